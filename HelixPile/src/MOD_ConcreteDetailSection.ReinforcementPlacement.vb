' Builds the geometry a detailed concrete section works with: slice polygons for steel shapes set
' in the concrete, and the lists of positioned bars and strands. Each polygon routine builds a
' classPolygonSlice outline about the origin, turns it by the beam's own rotation plus a base
' angle, moves it to the beam's position, and cuts an inner island out of it. The reinforcement
' routines turn section layer data into straight lines or circles of bars. They pass these to the
' line and circle builders, which append to the shared MyRB list for ordinary bars or
' MyRBprestress for strands. None of the placement routines clears MyRB itself, so
' Reinforcement_Reset must run before a rebuild or new bars are appended after the old ones.
' ReturnReinforcementBarTotalArea then sums whatever MyRB holds.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_ConcreteSections.ConcreteSection
Imports HelixPile.MOD_ConcreteSections.PositionedSteelBeam
Imports HelixPile.MOD_Graphics


Imports HelixPile.MOD_PrestressedReinforcement

Imports HelixPile.Mod_Math

Partial Module MOD_ConcreteDetailSection



    Partial Public Class ConcreteDetailedSection


        ''' <summary>
        ''' Models the steel as a rectangle bf wide and D deep with a hollow core set in by the wall
        ''' thickness tP on every side. Both rectangles are built about the origin, turned, then
        ''' moved to (PB.x, PB.y), so the shape turns about its own centre. The outline gets slice
        ''' spacing D / Divisions, and the core is added to MyPOL as an island.
        ''' </summary>
        Public Sub SetPolyHS(ByRef MyPOL As classPolygonSlice, ByRef GenPOL As classPolygonSlice, ByRef PB As PositionedSteelBeam, ByRef tempSP1 As Double, ByRef OptReslice As Boolean, ByRef THETAradBase As Double)
            Dim H As Double
            Dim S As Double
            Dim I As Double
            Dim j As Integer
            Dim NC As Integer
            Dim PX(0 To 3) As Double
            Dim PY(0 To 3) As Double
            Dim THETArad As Double
            H = PB.BM.D
            ' Slice spacing: with D = 300 and Divisions = 30 the outline is sliced every 10 units.
            S = H / Divisions
            I = H / 2
            S = H / Divisions

            ' Corners go in the order (+,+), (+,-), (-,-), (-,+), so the outline runs round the
            ' rectangle without crossing itself.
            PX(0) = PB.BM.bf / 2
            PX(1) = PB.BM.bf / 2
            PX(2) = -PB.BM.bf / 2
            PX(3) = -PB.BM.bf / 2

            PY(0) = PB.BM.D / 2
            PY(1) = -PB.BM.D / 2
            PY(2) = -PB.BM.D / 2
            PY(3) = PB.BM.D / 2

            ' Beam rotation is held in degrees and converted, while the base angle is already in
            ' radians and is simply added; Rotation = 90 with a zero base gives π/2.
            THETArad = PB.BM.Rotation * Math.PI / 180 + THETAradBase


            If THETArad <> 0 Then
                Call Rotate_CoordinatesMult(PX, PY, 0.0#, 0.0#, THETArad)
            End If
            ' Translation comes after rotation; the other order would swing the beam about the
            ' section origin instead of about its own centre.
            For j = 0 To 3
                PX(j) += PB.x
                PY(j) += PB.y
            Next j

            MyPOL = New classPolygonSlice(PX, PY, Incline, S, OptReslice)


            ' The corner arrays are refilled from scratch because their previous values have
            ' already been rotated and moved.
            PX(0) = PB.BM.bf / 2
            PX(1) = PB.BM.bf / 2
            PX(2) = -PB.BM.bf / 2
            PX(3) = -PB.BM.bf / 2

            PY(0) = PB.BM.D / 2
            PY(1) = -PB.BM.D / 2
            PY(2) = -PB.BM.D / 2
            PY(3) = PB.BM.D / 2

            ' Each corner is pulled towards the centre by tP. With bf = 200, D = 300 and tP = 10
            ' the outer rectangle spans ±100 by ±150 and the core spans ±90 by ±140.
            PX(0) += -PB.BM.tP
            PX(1) += -PB.BM.tP
            PX(2) += PB.BM.tP
            PX(3) += PB.BM.tP

            PY(0) += -PB.BM.tP
            PY(1) += PB.BM.tP
            PY(2) += PB.BM.tP
            PY(3) += -PB.BM.tP

            If THETArad <> 0 Then
                Call Rotate_CoordinatesMult(PX, PY, 0.0#, 0.0#, THETArad)
            End If
            For j = 0 To 3
                PX(j) += PB.x
                PY(j) += PB.y
            Next j

            ' The core must be turned and moved exactly as the outline was, or the void would not
            ' line up with the wall.
            MyPOL.addIsland(PX, PY, OptReslice)


        End Sub


        ''' <summary>
        ''' Models two I-shapes side by side as one outline: flanges 2·bf wide and tf thick at top
        ''' and bottom, joined by two webs of thickness tw centred at x = ±bf/2. The space between
        ''' the webs is then removed as an island.
        ''' </summary>
        Public Sub SetPolyDoubleHbeam(ByRef MyPOL As classPolygonSlice, ByRef GenPOL As classPolygonSlice, ByRef PB As PositionedSteelBeam, ByRef tempSP1 As Double, ByRef OptReslice As Boolean, ByRef THETAradbase As Double)
            Dim PX(0 To 12) As Double
            Dim PY(0 To 12) As Double

            Dim Grp As New System.Drawing.Drawing2D.GraphicsPath

            Dim tx As Double
            Dim ty As Double
            Dim tt As Double

            ' At this point tt is half the clear height between the flanges and ty is half the
            ' overall depth; tx keeps tt before tt is reused for x values.
            tt = 0.5 * (PB.BM.D - 2 * PB.BM.tf)
            ty = 0.5 * PB.BM.D
            tx = tt
            PY(0) = -tt
            PY(1) = -tt
            PY(2) = -ty
            PY(3) = -ty

            PY(4) = -tt
            PY(5) = -tt

            PY(6) = tt
            PY(7) = tt
            PY(8) = ty
            PY(9) = ty
            PY(10) = tt
            PY(11) = tt
            ' Point 12 repeats point 0, so the outline is closed explicitly.
            PY(12) = PY(0)

            ' tt now becomes the x of the outer web faces, bf/2 + tw/2, and ty the flange tip at
            ' bf. With bf = 100 and tw = 10 the outer web faces sit at ±55 and the flanges reach
            ' ±100.
            tt = PB.BM.tw / 2 + PB.BM.bf / 2
            ty = PB.BM.bf
            PX(0) = -tt
            PX(1) = -ty
            PX(2) = -ty
            PX(3) = ty
            PX(4) = ty
            PX(5) = tt
            PX(6) = tt
            PX(7) = ty
            PX(8) = ty
            PX(9) = -ty
            PX(10) = -ty
            PX(11) = -tt
            PX(12) = PX(0)

            ' these factors will influence calculation expense
            Dim minSP As Double
            ' Slice spacing is the caller's value but never coarser than 1% of the depth: D = 300
            ' with tempSP1 = 5 gives 3.
            minSP = tempSP1
            minSP = Math.Min(minSP, PB.BM.D / 100)

            Dim THETArad As Double
            THETArad = PB.BM.Rotation * Math.PI / 180 + THETAradbase
            If THETArad <> 0 Then
                Call Rotate_CoordinatesMult(PX, PY, 0.0#, 0.0#, THETArad)
            End If

            ' The shift is skipped for a beam at the origin; the island below is moved under the
            ' same test, so the two stay aligned.
            If PB.x <> 0 Or PB.y <> 0 Then
                Call Move_Coordinates(PX, PY, PB.x, PB.y)
            End If

            MyPOL = New classPolygonSlice(PX, PY, Incline, minSP, OptReslice)


            Dim XT(0 To 3) As Double
            Dim YT(0 To 3) As Double
            ' The island lies between the two webs, built about the origin and then turned and
            ' moved with the outline. Its half-width is bf/2 - tw/2 and its half-height is tx,
            ' the web clear height. With bf = 100, tw = 10 it spans ±45.
            ty = (PB.BM.bf / 2 - PB.BM.tw / 2)
            YT(0) = -tx
            YT(1) = tx
            YT(2) = tx
            YT(3) = -tx
            XT(0) = -ty
            XT(1) = -ty
            XT(2) = ty
            XT(3) = ty

            If THETArad <> 0 Then
                Call Rotate_CoordinatesMult(XT, YT, 0.0#, 0.0#, THETArad)
            End If

            If PB.x <> 0 Or PB.y <> 0 Then
                Call Move_Coordinates(XT, YT, PB.x, PB.y)
            End If

            MyPOL.addIsland(XT, YT, OptReslice)
            Grp.Dispose()


        End Sub

        ''' <summary>
        ''' Only clears MyRB; the section passed in is not read here, so bars must be added
        ''' afterwards by the other routines.
        ''' </summary>
        Public Sub SetReinforcementFromTypes(ByRef S As ConcreteSection)
            Call Reinforcement_Reset()
        End Sub

        ''' <summary>
        ''' Places the bars of a rectangle symmetric about both axes, with half-width DX1 and
        ''' half-height DY1. Every layer uses the cover of the first bottom layer as its inset, so
        ''' RSbot must hold at least one element. Top and bottom layers need two or more bars, which
        ''' run corner to corner; side layers also accept a single bar at mid-height.
        ''' </summary>
        Public Sub SetReinforcement_Rectangle(ByRef S As ConcreteSection, ByRef DX1 As Double, ByRef DY1 As Double)
            Dim n As Integer
            Dim i As Integer
            Dim D As Double
            Dim d1 As Double
            Dim d2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double


            D = S.RSbot(0).C * 1

            x1 = DX1 - D
            y1 = DY1 - D

            If Not (S.RStop Is Nothing) Then
                For i = 0 To S.RStop.GetUpperBound(0)
                    n = S.RStop(i).N

                    x1 = -DX1 + D
                    x2 = DX1 - D
                    y1 = DY1 - D
                    y2 = DY1 - D


                    ' A top or bottom layer with fewer than two bars adds nothing.
                    If (n > 1) Then

                        Call Add_ReinforcementLine(x1, x2, y1, y2, S.RStop(i).R, n, "Top", MyRB, 0)
                    End If

                Next
            End If


            If Not (S.RSbot Is Nothing) Then
                For i = 0 To S.RSbot.GetUpperBound(0)
                    n = S.RSbot(i).N

                    x1 = -DX1 + D
                    x2 = DX1 - D
                    y1 = -DY1 + D
                    y2 = -DY1 + D

                    If (n > 1) Then

                        Call Add_ReinforcementLine(x1, x2, y1, y2, S.RSbot(i).R, n, "Bottom", MyRB, 0)
                    End If
                Next
            End If


            If Not (S.RSleft Is Nothing) Then
                For i = 0 To S.RSleft.GetUpperBound(0)
                    n = S.RSleft(i).N
                    If (n > 1) Then
                        ' Side bars sit between the corner bars already placed by the top and
                        ' bottom lines, so the line is shortened by d1 at each end. With DY1 =
                        ' 250, D = 50 and n = 3, d1 = 100 and the bars land at y = -100, 0 and
                        ' 100, evenly 100 apart from the corners at ±200.
                        d1 = (DY1 - D) * 2 / (n + 1)
                        y1 = -DX1 + D
                        y2 = -DX1 + D
                        x1 = -DY1 + D + d1
                        x2 = DY1 - D - d1
                        ' The call passes y1, y2 as the x end points and x1, x2 as the y end
                        ' points, so the bars lie on the vertical line x = -DX1 + D.
                        Call Add_ReinforcementLine(y1, y2, x1, x2, S.RSleft(i).R, n, "Left", MyRB, 0)
                    ElseIf (n = 1) Then
                        x2 = -DX1 + D

                        x1 = -DX1 + D
                        y1 = 0
                        y2 = 0
                        ' A single side bar goes at mid-height, y = 0.
                        Call Add_ReinforcementLine(x2, x1, y1, y2, S.RSleft(i).R, n, "Left", MyRB, 0)

                    End If
                Next
            End If

            If Not (S.RSright Is Nothing) Then
                For i = 0 To S.RSright.GetUpperBound(0)
                    n = S.RSright(i).N
                    If (n > 1) Then
                        ' Uses the same spacing as the left side, mirrored to x = DX1 - D.
                        d1 = (DY1 - D) * 2 / (n + 1)
                        y1 = -DY1 + D + d1
                        y2 = DY1 - D - d1
                        x1 = DX1 - D
                        x2 = DX1 - D
                        Call Add_ReinforcementLine(x1, x2, y1, y2, S.RSright(i).R, n, "Right", MyRB, 0)

                    ElseIf (n = 1) Then
                        y1 = 0
                        y2 = 0
                        x1 = DX1 - D
                        x2 = DX1 - D
                        Call Add_ReinforcementLine(x1, x2, y1, y2, S.RSright(i).R, n, "Right", MyRB, 0)

                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Variant for a rectangle whose top and bottom edges lie at DYTOP and DYBOT, which need
        ''' not be symmetric about y = 0. Each top and bottom layer is set in by its own cover,
        ''' while the side inset still comes from the cover of the first bottom layer.
        ''' </summary>
        Public Sub SetReinforcement_Rectangle(ByRef S As ConcreteSection, ByRef DX1 As Double, ByRef DYTOP As Double, ByRef DYBOT As Double)
            Dim n As Integer
            Dim i As Integer
            Dim D As Double
            Dim d1 As Double
            Dim d2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double
            Dim cat As Double
            ' cat scales every cover; at 1 the covers are used as stored.
            cat = 1
            D = S.RSbot(0).C * cat

            x1 = DX1 - D
            y1 = DYTOP - D

            If Not (S.RStop Is Nothing) Then
                For i = 0 To S.RStop.GetUpperBound(0)
                    n = S.RStop(i).N
                    ' Top layers step down by their own cover, so layers with different covers
                    ' form separate rows.
                    y1 = DYTOP - S.RStop(i).C * cat

                    If (n > 1) Then
                        x1 = -DX1 + D
                        x2 = DX1 - D

                        Call Add_ReinforcementLine(x1, x2, y1, y1, S.RStop(i).R, n, "Top", MyRB, 0)
                    End If

                Next
            End If

            If Not (S.RSbot Is Nothing) Then
                For i = 0 To S.RSbot.GetUpperBound(0)
                    n = S.RSbot(i).N
                    ' DYBOT is the coordinate of the bottom edge, so the cover is added to move up
                    ' into the section.
                    y1 = DYBOT + S.RSbot(i).C * cat
                    If (n > 1) Then
                        x1 = -DX1 + D
                        x2 = DX1 - D

                        Call Add_ReinforcementLine(x1, x2, y1, y1, S.RSbot(i).R, n, "Bottom", MyRB, 0)
                    End If
                Next
            End If

            If Not (S.RSleft Is Nothing) Then
                For i = 0 To S.RSleft.GetUpperBound(0)
                    n = S.RSleft(i).N
                    If (n > 1) Then
                        ' Here the spacing divides the full height, not the height less cover:
                        ' DYTOP = 300, DYBOT = -300 and n = 5 give d1 = 100 and bars at 200, 100,
                        ' 0, -100 and -200.
                        d1 = (DYTOP - DYBOT) / (n + 1)
                        x1 = -DX1 + D
                        x2 = -DX1 + D
                        y1 = DYTOP - d1
                        y2 = DYBOT + d1
                        Call Add_ReinforcementLine(x1, x2, y1, y2, S.RSleft(i).R, n, "Left", MyRB, 0)
                    ElseIf (n = 1) Then
                        y2 = -DX1 + D

                        y1 = -DX1 + D
                        ' A single side bar sits halfway between DYTOP and DYBOT; the names are
                        ' swapped, but the call still passes the x values first.
                        x1 = 0.5 * (DYTOP + DYBOT)
                        x2 = 0.5 * (DYTOP + DYBOT)
                        Call Add_ReinforcementLine(y2, y1, x1, x2, S.RSleft(i).R, n, "Left", MyRB, 0)

                    End If
                Next
            End If

            If Not (S.RSright Is Nothing) Then
                For i = 0 To S.RSright.GetUpperBound(0)
                    n = S.RSright(i).N
                    If (n > 1) Then
                        d1 = (DYTOP - DYBOT) / (n + 1)
                        x1 = DYTOP - d1
                        x2 = DYBOT + d1
                        y1 = DX1 - D
                        y2 = DX1 - D
                        Call Add_ReinforcementLine(y1, y2, x1, x2, S.RSright(i).R, n, "Right", MyRB, 0)

                    ElseIf (n = 1) Then
                        x2 = 0.5 * (DYTOP + DYBOT)
                        x1 = 0.5 * (DYTOP + DYBOT)
                        y1 = DX1 - D
                        y2 = DX1 - D
                        Call Add_ReinforcementLine(y1, y2, x1, x2, S.RSright(i).R, n, "Right", MyRB, 0)

                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Gives a section with bars on only one face two D6 bars on the other face. The layer
        ''' counts in S are updated as well as the bars added, so later code sees the filled layer.
        ''' RStop and RSbot must both have element 0; if both faces are empty, or both have bars,
        ''' nothing changes.
        ''' </summary>
        Sub PlaceMinimumReinforcement_Rectangle(ByRef S As ConcreteSection, ByRef DX1 As Double, ByRef DYTOP As Double, ByRef DYBOT As Double)

            Dim RB As Rebar = RebarFrom(Rebars, "D6")
            Dim x1, x2, y1, y2 As Double

            Dim cat As Double

            cat = 1

            Dim C As Double = S.RSbot(0).C * cat

            Dim X As Double
            Dim Y As Double

            X = DX1 - C
            Y = DYTOP - C

            If S.RSbot(0).N = 0 And S.RStop(0).N > 0 Then
                S.RSbot(0).N = 2
                S.RSbot(0).R = RB
                y1 = DYBOT + C
                y2 = -X
                x1 = -X
                x2 = X
                ' The bars run from -X to X, the same inset as the corners, at y = DYBOT + C.
                Call Add_ReinforcementLine(y2, x2, y1, y1, S.RSbot(0).R, 2, "Bottom", MyRB, 0)
            End If

            ' This test cannot also fire after the first branch, because that branch needs top
            ' bars to be present.
            If S.RSbot(0).N > 0 And S.RStop(0).N = 0 Then
                S.RStop(0).N = 2

                S.RStop(0).R = RB

                y1 = DYTOP - C
                y2 = -X
                x1 = -X
                x2 = X
                Call Add_ReinforcementLine(y2, x2, y1, y1, S.RStop(0).R, 2, "Top", MyRB, 0)
            End If

        End Sub

        ''' <summary>
        ''' Symmetric form: bottom bars go at y = -(DY1 - C) and top bars at y = DY1 - C.
        ''' </summary>
        Sub PlaceMinimumReinforcement_Rectangle(ByRef S As ConcreteSection, ByRef DX1 As Double, ByRef DY1 As Double)

            Dim RB As Rebar = RebarFrom(Rebars, "D6")
            Dim x1, x2, y1, y2 As Double


            Dim cat As Double
            cat = 1
            Dim C As Double = S.RSbot(0).C * cat

            Dim X As Double
            Dim Y As Double

            X = DX1 - C
            Y = DY1 - C

            If S.RSbot(0).N = 0 And S.RStop(0).N > 0 Then
                S.RSbot(0).N = 2
                S.RSbot(0).R = RB

                y2 = -X
                x1 = -Y
                x2 = -Y
                ' The arguments map to the line from (-X, -Y) to (X, -Y).
                Call Add_ReinforcementLine(y2, X, x1, x2, S.RSbot(0).R, 2, "Bottom", MyRB, 0)
            End If

            If S.RSbot(0).N > 0 And S.RStop(0).N = 0 Then
                S.RStop(0).N = 2

                S.RStop(0).R = RB

                x2 = -X
                Call Add_ReinforcementLine(x2, X, Y, Y, S.RStop(0).R, 2, "Top", MyRB, 0)
            End If
        End Sub


        ''' <summary>
        ''' Places the strands of a rectangular prestressed section directly on the given
        ''' half-dimensions, with no cover inset. nTOP strands go on both the top and the bottom
        ''' line and nSIDE strands on each side; all of them go to MyRBprestress.
        ''' </summary>
        Sub SetReinforcement_PrestressSquare(ByRef S As ConcreteSection, ByRef DX1 As Double, ByRef DY1 As Double, ByRef nTOP As Integer, ByRef nSIDE As Integer, ByRef RB As PrestressedReinforcement)
            Dim n As Integer
            Dim i As Integer
            Dim D As Double
            Dim d1 As Double
            Dim d2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double


            D = 0
            x1 = DX1 - D
            y1 = DY1 - D

            'Top
            If nTOP > 0 Then
                n = nTOP

                x1 = -DX1 + D
                x2 = DX1 - D
                y1 = DY1 - D
                y2 = DY1 - D

                ' With nTOP = 1, neither the top nor the bottom line is placed.
                If (n > 1) Then
                    Call Add_PrestressedReinforcementLine(x1, x2, y1, y2, RB, n, "Top", MyRBprestress, 0)
                End If

                x1 = -DX1 + D
                x2 = DX1 - D
                y1 = -DY1 + D
                y2 = -DY1 + D

                If (n > 1) Then
                    Call Add_PrestressedReinforcementLine(x1, x2, y1, y2, RB, n, "Bottom", MyRBprestress, 0)
                End If
            End If


            If nSIDE > 0 Then
                n = nSIDE


                If (n > 1) Then
                    ' D is reused as the side spacing. With DY1 = 150 and nSIDE = 2, D = 100 and
                    ' the strands sit at y = -50 and 50, evenly between the corners at ±150.
                    D = DY1 * 2 / (n + 1)
                    y1 = -DX1
                    y2 = -DX1
                    x1 = -DY1 + D
                    x2 = DY1 - D
                    Call Add_PrestressedReinforcementLine(y1, y2, x1, x2, RB, n, "Left", MyRBprestress, 0)
                ElseIf (n = 1) Then
                    x1 = -DX1
                    x2 = -DX1
                    y1 = 0
                    y2 = 0
                    Call Add_PrestressedReinforcementLine(x1, x2, y1, y2, RB, n, "Left", MyRBprestress, 0)

                End If

                If (n > 1) Then
                    D = DY1 * 2 / (n + 1)
                    y1 = -DY1 + D
                    y2 = DY1 - D
                    x1 = DX1
                    x2 = DX1
                    Call Add_PrestressedReinforcementLine(x1, x2, y1, y2, RB, n, "Right", MyRBprestress, 0)

                ElseIf (n = 1) Then
                    y1 = 0
                    y2 = 0
                    x1 = DX1
                    x2 = DX1
                    Call Add_PrestressedReinforcementLine(x1, x2, y1, y2, RB, n, "Right", MyRBprestress, 0)

                End If
            End If
        End Sub


        ''' <summary>
        ''' Only ordinary bars are cleared; MyRBprestress keeps its strands.
        ''' </summary>
        Public Sub Reinforcement_Reset()
            MyRB = Nothing
        End Sub


        ''' <summary>
        ''' The layer-based overloads forward the layer's end points, count, bar and placement; this
        ''' one always targets MyRB.
        ''' </summary>
        Public Sub Add_ReinforcementLine(ByRef U As ReinforcementLayer, ByRef GNAME As String)
            Call Add_ReinforcementLine(U.X1, U.X2, U.Y1, U.Y2, U.R, U.nBars, GNAME, MyRB, U.Placement)
        End Sub

        Public Sub Add_PrestressedReinforcementLine(ByRef U As ReinforcementLayer, ByRef GNAME As String, ByRef RB As PrestressedReinforcement)
            Call Add_PrestressedReinforcementLine(U.X1, U.X2, U.Y1, U.Y2, RB, U.nBars, GNAME, MyRBprestress, U.Placement)
        End Sub


        Public Sub Add_ReinforcementLine(ByRef U As ReinforcementLayer, ByRef GNAME As String, ByRef RB1() As RebarPositioned)
            Call Add_ReinforcementLine(U.X1, U.X2, U.Y1, U.Y2, U.R, U.nBars, GNAME, RB1, U.Placement)
        End Sub


        ''' <summary>
        ''' Core builder: appends nR bars to RB1 rather than replacing its contents. RB1 is ByRef
        ''' because ReDim Preserve makes a new array, which the caller's variable must receive. An
        ''' empty list starts from upper bound -1, so its first bar lands at index 0.
        ''' </summary>
        Public Sub Add_ReinforcementLine(ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double, ByRef RB As Rebar, ByRef nR As Integer, ByRef GNAME As String, ByRef RB1() As RebarPositioned, ByRef MyPlace As Integer)

            Dim i As Integer
            Dim nPreviousRegBARS As Integer
            Dim nbars As Integer
            nPreviousRegBARS = -1
            If Not (RB1 Is Nothing) Then
                nPreviousRegBARS = RB1.GetUpperBound(0)
            End If


            nbars = nPreviousRegBARS + nR

            ReDim Preserve RB1(0 To nbars)

            Dim cc As Integer

            Dim D1 As Double


            cc = 0
            If nR > 1 Then

                For i = nPreviousRegBARS + 1 To nbars

                    cc += 1

                    ' Bars are spread evenly with both end points included: x1 = -200, x2 = 200
                    ' and nR = 5 give -200, -100, 0, 100 and 200.
                    RB1(i).X = x1 + (cc - 1) * (x2 - x1) / (nR - 1)
                    RB1(i).Y = y1 + (cc - 1) * (y2 - y1) / (nR - 1)
                    RB1(i).RB = RB
                    RB1(i).GROUP = GNAME
                    RB1(i).PLACEMENT = MyPlace
                Next
            Else

                ' A single bar takes the start point (x1, y1), and the end point is ignored.
                RB1(nbars).X = x1
                RB1(nbars).Y = y1
                RB1(nbars).RB = RB
                RB1(nbars).GROUP = GNAME
                RB1(nbars).PLACEMENT = MyPlace
            End If


        End Sub

        ''' <summary>
        ''' Same as the bar version, but appends strands and copies the strand's bar, its modulus E
        ''' and its Pu onto each entry.
        ''' </summary>
        Public Sub Add_PrestressedReinforcementLine(ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double, ByRef RB As PrestressedReinforcement, ByRef nR As Integer, ByRef GNAME As String, ByRef RB1() As RebarPositioned, ByRef MyPlace As Integer)

            Dim i As Integer
            Dim nPreviousRegBARS As Integer
            Dim nbars As Integer
            nPreviousRegBARS = -1
            If Not (RB1 Is Nothing) Then
                nPreviousRegBARS = RB1.GetUpperBound(0)
            End If


            nbars = nPreviousRegBARS + nR

            ReDim Preserve RB1(0 To nbars)

            Dim cc As Integer

            Dim D1 As Double


            cc = 0
            If nR > 1 Then

                For i = nPreviousRegBARS + 1 To nbars

                    cc += 1

                    RB1(i).X = x1 + (cc - 1) * (x2 - x1) / (nR - 1)
                    RB1(i).Y = y1 + (cc - 1) * (y2 - y1) / (nR - 1)
                    RB1(i).RB = RB.R
                    RB1(i).Euser = RB.E
                    RB1(i).Pu_strand = RB.Pu
                    RB1(i).GROUP = GNAME
                    RB1(i).PLACEMENT = MyPlace
                Next
            Else

                RB1(nbars).X = x1
                RB1(nbars).Y = y1
                RB1(nbars).RB = RB.R
                RB1(nbars).Euser = RB.E
                RB1(nbars).Pu_strand = RB.Pu
                RB1(nbars).GROUP = GNAME
                RB1(nbars).PLACEMENT = MyPlace
            End If


        End Sub


        ''' <summary>
        ''' Appends nR bars to MyRB, evenly spaced round a circle of radius R about (Xo, Yo),
        ''' starting on the +x axis and going anticlockwise. With nR = 4 and R = 100 at the origin
        ''' the bars fall at (100, 0), (0, 100), (-100, 0) and (0, -100), give or take rounding.
        ''' </summary>
        Public Sub Add_CircularReinforcement(ByRef R As Double, ByRef Xo As Double, ByRef Yo As Double, ByRef nR As Integer, ByRef RB As Rebar, ByRef GNAME As String, ByRef MyPlace As Integer)

            Dim D As Double
            Dim i As Integer
            Dim ii As Integer
            Dim nPreviousRegBARS As Integer
            Dim nbars As Integer
            nPreviousRegBARS = -1
            If Not (MyRB Is Nothing) Then
                nPreviousRegBARS = MyRB.GetUpperBound(0)
            End If


            nbars = nPreviousRegBARS + nR

            ReDim Preserve MyRB(0 To nbars)

            Dim cc As Integer

            Dim D1 As Double

            ' cc starts at the old upper bound, so the first new bar is written just past the
            ' existing ones.
            cc = nPreviousRegBARS
            For ii = 0 To nR - 1 Step 1

                cc += 1

                MyRB(cc).X = Xo + R * Math.Cos(ii * 2 * Math.PI / nR)
                MyRB(cc).Y = Yo + R * Math.Sin(ii * 2 * Math.PI / nR)
                MyRB(cc).RB = RB
                MyRB(cc).GROUP = GNAME
                MyRB(cc).PLACEMENT = MyPlace
            Next

        End Sub


        ''' <summary>
        ''' Strand version of the circle builder: it writes to MyRBprestress and copies E and Pu
        ''' from the strand.
        ''' </summary>
        Public Sub Add_CircularReinforcementPrestressed(ByRef R As Double, ByRef Xo As Double, ByRef Yo As Double, ByRef nR As Integer, ByRef RB As PrestressedReinforcement, ByRef GNAME As String, ByRef MyPlace As Integer)

            Dim D As Double
            Dim i As Integer
            Dim ii As Integer
            Dim nPreviousRegBARS As Integer
            Dim nbars As Integer
            nPreviousRegBARS = -1
            If Not (MyRBprestress Is Nothing) Then
                nPreviousRegBARS = MyRBprestress.GetUpperBound(0)
            End If


            nbars = nPreviousRegBARS + nR

            ReDim Preserve MyRBprestress(0 To nbars)

            Dim cc As Integer

            Dim D1 As Double

            cc = nPreviousRegBARS
            For ii = 0 To nR - 1 Step 1

                cc += 1

                MyRBprestress(cc).X = Xo + R * Math.Cos(ii * 2 * Math.PI / nR)
                MyRBprestress(cc).Y = Yo + R * Math.Sin(ii * 2 * Math.PI / nR)
                MyRBprestress(cc).RB = RB.R
                MyRBprestress(cc).Euser = RB.E
                MyRBprestress(cc).Pu_strand = RB.Pu
                MyRBprestress(cc).GROUP = GNAME
                MyRBprestress(cc).PLACEMENT = MyPlace
            Next

        End Sub

        ''' <summary>
        ''' The layer supplies the radius RA and the centre (X1, Y1).
        ''' </summary>
        Public Sub Add_CircularReinforcement(ByRef U As ReinforcementLayer, ByRef GNAME As String)

            Call Add_CircularReinforcement(U.RA, U.X1, U.Y1, U.nBars, U.R, GNAME, U.Placement)

        End Sub

        Public Sub Add_PrestressedCircularReinforcement(ByRef U As ReinforcementLayer, ByRef GNAME As String, ByRef RB As PrestressedReinforcement)

            Call Add_CircularReinforcementPrestressed(U.RA, U.X1, U.Y1, U.nBars, RB, GNAME, U.Placement)

        End Sub
        ''' <summary>
        ''' Places one ring of bars per top layer, at radius MyR less that layer's cover and centred
        ''' at (Xo, Yo). S.RStop must not be Nothing, since its upper bound is read first.
        ''' </summary>
        Public Sub SetReinforcement_Circular(ByRef S As ConcreteSection, ByRef MyR As Double, ByRef Xo As Double, ByRef Yo As Double)
            Dim n As Integer
            Dim i As Integer
            Dim nbars As Double
            Dim D As Double
            Dim cat As Double
            cat = 1
            D = S.RSbot(0).C

            Dim nbarsEXISTING As Integer


            nbarsEXISTING = S.RStop.GetUpperBound(0)

            If Not (S.RStop Is Nothing) Then
                ReDim Preserve S.RStop(nbarsEXISTING)

                For i = 0 To S.RStop.GetUpperBound(0)
                    n = S.RStop(i).N
                    ' An empty layer is placed with six bars, but S is not updated, so the layer
                    ' still reads zero afterwards.
                    If n = 0 Then
                        n = 6
                    End If
                    D = MyR - S.RStop(i).C * cat

                    If (n > 1) Then
                        Call Add_CircularReinforcement(D, Xo, Yo, n, S.RStop(i).R, "Circular", 0)
                    End If
                Next
            End If


        End Sub

        ''' <summary>
        ''' Places one ring of strands at radius MyRadius, with no cover deducted, using the strand
        ''' type that the section indexes in Project3D.PrestressedReinforcements.
        ''' </summary>
        Public Sub SetPRSReinforcement_Circular(ByRef S As ConcreteSection, ByRef MyRadius As Double, ByRef Xo As Double, ByRef Yo As Double)
            Dim n As Integer
            Dim D As Double
            Dim D1 As Double
            Dim D2 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double

            n = S.PRS.PrestressSet_NbarsX


            ' Unlike the bar version, this writes the default of four strands back to S.PRS, so
            ' later reads see it.
            If n = 0 Then
                n = 4
                S.PRS.PrestressSet_NbarsX = n
            End If

            x1 = Xo
            y1 = Yo

            D = MyRadius

            ' A single strand is not placed.
            If (n > 1) Then
                Call Add_CircularReinforcementPrestressed(D, Xo, Yo, n, Project3D.PrestressedReinforcements(S.PRS.PrestressBarIndex), "Circular", 0)
            End If

        End Sub

        ''' <summary>
        ''' Sums the Ast of every bar in MyRB and returns 0 when MyRB is empty; strands in
        ''' MyRBprestress are not counted.
        ''' </summary>
        Function ReturnReinforcementBarTotalArea() As Double
            Dim i As Integer
            ReturnReinforcementBarTotalArea = 0
            If Not (MyRB Is Nothing) Then
                If (MyRB.GetUpperBound(0) >= 0) Then

                    For i = 0 To MyRB.GetUpperBound(0)
                        ReturnReinforcementBarTotalArea = ReturnReinforcementBarTotalArea + MyRB(i).RB.Ast
                    Next
                End If
            End If


        End Function

    End Class

End Module
