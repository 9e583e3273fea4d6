' Builds the sliceable polygons of a concrete section: octagonal, hollow circular, T, inverted-T
' and one-sided-flange outlines, each optionally given a reinforcement layout, plus user bar
' groups, prestress strand groups and embedded steel profiles. The outline setters replace the
' instance's MyPoly, and the steel-beam methods can add islands to it. So an outline setter must
' run before SetPolyAllSteelBeams, or a later setter discards the steel islands. Steel profiles
' are built at their local origin, rotated, moved to the beam position and stored one per entry in
' PolyBeams. Internal profiles are also cut out of the host concrete polygon as islands. Divisions
' and Incline on the instance feed every polygon that is built.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_PrestressedReinforcement

Partial Module MOD_ConcreteDetailSection

    Partial Public Class ConcreteDetailedSection

        ''' <summary>
        ''' DIAM is the corner-to-corner size, since the vertices lie on radius DIAM/2. Bars and the
        ''' shear hoop use the inscribed diameter DIAM·cos(22.5°), e.g. DIAM 1.0 gives 0.924, so
        ''' they follow the flat faces rather than the corners.
        ''' </summary>
        Public Sub SetFromOctagon(ByRef S As ConcreteSection, ByRef DIAM As Double, ByRef Xo As Double, ByRef Yo As Double, ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean)

            Dim Aix() As Double, Aiy() As Double
            Dim Ai As Integer
            Dim ai_ As Integer

            ' Slicing parameter for the outline. A Divisions of zero gives an infinite Double here
            ' rather than an exception.
            Dim AreaV As Double = DIAM / Me.Divisions

            Dim Nang As Integer = 8
            Dim Ra As Double = DIAM / 2
            AreaV = DIAM / Me.Divisions

            Dim TETAcir As Double

            ReDim Aix(Nang - 1), Aiy(Nang - 1)

            For Ai = 0 To Nang - 1
                ' Steps of 2π/8 start at angle 0, so one corner sits on the +x axis, e.g. Ai = 2
                ' lands on +y.
                TETAcir = 2 * Ai * Math.PI / Nang
                Aix(Ai) = Xo + Ra * Math.Cos(TETAcir)
                Aiy(Ai) = Yo + Ra * Math.Sin(TETAcir)
            Next Ai

            ai_ = Aix.GetUpperBound(0)


            Me.MyPoly = New classPolygonSlice(Aix, Aiy, Me.Incline, AreaV, OptReSlice)


            If OptSetReinforcement Then
                TETAcir = 2 * Math.PI / Nang
                Dim DMcir As Double = DIAM * Math.Cos(TETAcir / 2)
                SetReinforcement_Circular(S, 0.5 * DMcir, Xo, Yo)

                Dim K1 As Double = 1

                ' Hoop diameter: the inscribed diameter less two covers plus one top-bar and one
                ' stirrup diameter. Example: 0.924 − 2·0.05 + 0.02 + 0.01 = 0.854. K1 scales all
                ' three terms together.
                Dim Dv As Double = DMcir - S.RSbot(0).C * 2 * K1 + S.RStop(0).R.D * K1 + S.Rv.D * K1

                AddNewShearReinforcementCircular(Dv, 0, 0, S.Rv)


            End If


        End Sub


        ''' <summary>
        ''' Builds a 16-sided outer ring with a matching 16-sided inner island when 0 &lt;
        ''' DIAMinside &lt; DIAM. Bars are laid at the full outer radius.
        ''' </summary>
        Public Sub SetFromCircleHollow(ByRef S As ConcreteSection, ByRef DIAM As Double, ByRef nDIV As Integer, ByRef Xo As Double, ByRef Yo As Double, ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean, ByRef DIAMinside As Double)

            Dim i As Integer

            Dim AreaV As Double

            AreaV = DIAM / Me.Divisions
            Dim Ro As Double = DIAM / 2
            Dim Ri As Double = DIAMinside / 2
            AreaV = DIAM / Me.Divisions

            ' nDIV is ByRef, so the caller's value is ignored and its variable comes back as 16.
            nDIV = 16

            Dim TETAcir As Double

            Dim Aix(nDIV - 1) As Double, Aiy(nDIV - 1) As Double
            For i = 0 To nDIV - 1
                TETAcir = 2 * i * Math.PI / nDIV
                Aix(i) = Xo + Ro * Math.Cos(TETAcir)
                Aiy(i) = Yo + Ro * Math.Sin(TETAcir)
            Next i

            ' Uses the same angles as the outer ring, so each island vertex lies radially inward
            ' of an outer vertex.
            Dim XXIsl(nDIV - 1) As Double, YYIsl(nDIV - 1) As Double
            For i = 0 To nDIV - 1
                TETAcir = 2 * i * Math.PI / nDIV
                XXIsl(i) = Xo + Ri * Math.Cos(TETAcir)
                YYIsl(i) = Yo + Ri * Math.Sin(TETAcir)
            Next i


            ' Replaces both earlier DIAM/Divisions values, so the outline is always built with 3.
            AreaV = 3

            Me.MyPoly = New classPolygonSlice(Aix, Aiy, Me.Incline, AreaV, OptReSlice)
            ' A DIAMinside of zero, or one not smaller than DIAM, leaves a solid 16-gon with no
            ' island.
            If Ri > 0 And Ri < Ro Then
                If Me.MyPoly.spacing <= 0 Then
                    ' A non-positive Divisions is reset to 200 on the instance itself, so later
                    ' setters in this class also see 200.
                    If Me.Divisions <= 0 Then
                        Me.Divisions = 200
                    End If
                    Me.MyPoly.spacing = DIAM / Me.Divisions
                End If
                Me.MyPoly.klish = 0.5
                Me.MyPoly.spacing = 4
                Me.MyPoly.addIsland(XXIsl, YYIsl, OptReSlice)
            End If
            If OptSetReinforcement Then
                SetReinforcement_Circular(S, Ro, Xo, Yo)
                Dim K1 As Double = 1

                ' Same hoop rule as the octagon but from the full DIAM, e.g. 0.6 − 0.1 + 0.02 +
                ' 0.01 = 0.53.
                Dim Dv As Double = DIAM - S.RSbot(0).C * 2 * K1 + S.RStop(0).R.D * K1 + S.Rv.D * K1

                AddNewShearReinforcementCircular(Dv, 0, 0, S.Rv)
            End If

        End Sub


        ''' <summary>
        ''' Top-flanged T: flange from y = D − Tf to D, centred web from 0 up to the flange.
        ''' Example: Bf 1.0, Tf 0.2, D 0.8, Bw 0.3 gives B 0.5, web half-width 0.15 and flange
        ''' underside 0.6. Vertices run clockwise from the top-left corner.
        ''' </summary>
        Public Sub SetFromTsection(ByRef S As ConcreteSection, ByRef Bf As Double, ByRef Tf As Double, ByRef D As Double, ByRef Bw As Double, ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean)

            Dim AreaV As Double = D / Me.Divisions
            Dim B As Double = Bf / 2
            Dim Bwall As Double = Bw / 2
            Dim hf As Double = D - Tf

            Dim Aex(), Aey() As Double
            ReDim Aex(7), Aey(7)
            Aex(0) = -B : Aey(0) = D
            Aex(1) = B : Aey(1) = D
            Aex(2) = B : Aey(2) = hf
            Aex(3) = Bwall : Aey(3) = hf
            Aex(4) = Bwall : Aey(4) = 0
            Aex(5) = -Bwall : Aey(5) = 0
            Aex(6) = -Bwall : Aey(6) = hf
            Aex(7) = -B : Aey(7) = hf


            Dim Ai As Integer = Aex.GetUpperBound(0)

            Me.MyPoly = New classPolygonSlice(Aex, Aey, Me.Incline, AreaV, OptReSlice)

            Dim NS As Double = 1


            If OptSetReinforcement Then
                ' Longitudinal bars, minimum bars and stirrups are all sized from the web
                ' half-width and full depth, so the flange overhangs receive none from these
                ' calls.
                SetReinforcement_Rectangle(S, Bwall, D, 0)
                PlaceMinimumReinforcement_Rectangle(S, Bwall, D, 0)
                AddNewShearReinforcementRectVertical(-Bwall, Bwall, D, 0, S.Rv, S.RSbot(0).C * NS)
                If IsBeam And S.N_stirrup_legs = 4 Then
                    ' Extra legs for four-leg stirrups sit at ±Bwall/2, a quarter of the web width
                    ' from the centre, e.g. ±0.075 for Bw 0.3.
                    PositionInternalShearReinforcementLegs(S, S.RSbot(0).C * NS, -Bwall * 1 / 2, Bwall * 1 / 2, D, 0)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Mirror of the T section with the flange at the bottom, y = 0 to Tf, and the web rising
        ''' to D. The reinforcement calls are identical to the T section's.
        ''' </summary>
        Public Sub SetFromReverseTsection(ByRef S As ConcreteSection, ByRef Bf As Double, ByRef Tf As Double, ByRef D As Double, ByRef Bw As Double, ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean)


            Dim AreaV As Double = D / Me.Divisions
            Dim B As Double = Bf / 2
            Dim Bwall As Double = Bw / 2
            Dim hf As Double = Tf

            Dim Aex(), Aey() As Double
            ReDim Aex(7), Aey(7)
            Aex(0) = -B : Aey(0) = 0
            Aex(1) = B : Aey(1) = 0
            Aex(2) = B : Aey(2) = hf
            Aex(3) = Bwall : Aey(3) = hf
            Aex(4) = Bwall : Aey(4) = D
            Aex(5) = -Bwall : Aey(5) = D
            Aex(6) = -Bwall : Aey(6) = hf
            Aex(7) = -B : Aey(7) = hf

            Dim Ai As Integer = Aex.GetUpperBound(0)

            Me.MyPoly = New classPolygonSlice(Aex, Aey, Me.Incline, AreaV, OptReSlice)

            If OptSetReinforcement Then
                Dim NS As Double = 1
                SetReinforcement_Rectangle(S, Bwall, D, 0)
                PlaceMinimumReinforcement_Rectangle(S, Bwall, D, 0)
                AddNewShearReinforcementRectVertical(-Bwall, Bwall, D, 0, S.Rv, S.RSbot(0).C * NS)
                If IsBeam And S.N_stirrup_legs = 4 Then
                    PositionInternalShearReinforcementLegs(S, S.RSbot(0).C * NS, -Bwall * 1 / 2, Bwall * 1 / 2, D, 0)
                End If
            End If
        End Sub

        ''' <summary>
        ''' One-sided flange of total width Bf. B = Bf − Bw/2, so the flange spans −Bw/2 to B.
        ''' Example: Bf 0.8, Bw 0.3 gives −0.15 to 0.65. IsLeft mirrors it to −B…Bw/2. Six vertices,
        ''' with reinforcement taken from the web only.
        ''' </summary>
        Public Sub SetFromGammaSection(ByRef S As ConcreteSection, ByRef Bf As Double, ByRef Tf As Double, ByRef D As Double, ByRef Bw As Double, ByRef IsLeft As Boolean, ByRef OptSetReinforcement As Boolean, ByRef OptReSlice As Boolean)

            Dim AreaV As Double = D / Me.Divisions
            Dim B As Double = Bf - Bw + Bw / 2
            Dim Bwall As Double = Bw / 2
            Dim hf As Double = D - Tf

            Dim Aex(5), Aey(5) As Double
            If Not IsLeft Then
                Aex(0) = -Bwall : Aey(0) = D
                Aex(1) = B : Aey(1) = D
                Aex(2) = B : Aey(2) = hf
                Aex(3) = Bwall : Aey(3) = hf
                Aex(4) = Bwall : Aey(4) = 0
                Aex(5) = -Bwall : Aey(5) = 0
            Else
                Aex(0) = -B : Aey(0) = D
                Aex(1) = Bwall : Aey(1) = D
                Aex(2) = Bwall : Aey(2) = 0
                Aex(3) = -Bwall : Aey(3) = 0
                Aex(4) = -Bwall : Aey(4) = hf
                Aex(5) = -B : Aey(5) = hf
            End If


            Dim Ti As Integer = Aex.GetUpperBound(0)
            Me.MyPoly = New classPolygonSlice(Aex, Aey, Me.Incline, AreaV, OptReSlice)

            If OptSetReinforcement Then
                Dim NS As Double = 1
                SetReinforcement_Rectangle(S, Bwall, D, 0)
                PlaceMinimumReinforcement_Rectangle(S, Bwall, D, 0)
                AddNewShearReinforcementRectVertical(-Bwall, Bwall, D, 0, S.Rv, S.RSbot(0).C * NS)
                If IsBeam And S.N_stirrup_legs = 4 Then
                    PositionInternalShearReinforcementLegs(S, S.RSbot(0).C * NS, -Bwall * 1 / 2, Bwall * 1 / 2, D, 0)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Adds each user bar group as a straight line or a circle named by its list position. With
        ''' OptConsiderSectionPlacements, only groups placed at SEC_POS or at 0 are added.
        ''' </summary>
        Public Sub SetBarsFromUserLines(ByRef C As ConcreteSection, ByRef OptConsiderSectionPlacements As Boolean, ByRef SEC_POS As Integer)


            ' Any runtime error is skipped and execution continues. A failing group is therefore
            ' left out while the others are still added, and the caller sees no error.
            On Error Resume Next
            Dim i, NC As Integer

            If C.UserRebars Is Nothing Then
                Exit Sub
            End If
            If C.UserRebars.Count = 0 Then
                Exit Sub
            End If
            NC = C.UserRebars.Count
            Dim lname As String


            If Not OptConsiderSectionPlacements Then
                For i = 0 To NC - 1
                    ' False gives a straight bar line; 1 or True gives a circular layout. A value
                    ' matching neither adds nothing.
                    Select Case C.UserRebars(i).IsCircular
                        Case False
                            ' The addition binds before the concatenation, so i = 0 gives "Group
                            ' 1". Names follow the list index, so filtered groups leave gaps in
                            ' the numbering.
                            lname = "Group " & i + 1
                            Add_ReinforcementLine(C.UserRebars(i), lname)
                        Case 1, True
                            lname = "Group " & i + 1
                            Add_CircularReinforcement(C.UserRebars(i), lname)
                    End Select
                Next
            Else
                For i = 0 To NC - 1

                    ' Placement 0 matches every section position. For SEC_POS 2, placements 0 and
                    ' 2 are kept while 1 and 3 are skipped.
                    If C.UserRebars(i).Placement <> SEC_POS Then
                        If C.UserRebars(i).Placement <> 0 Then
                            Continue For
                        End If
                    End If
                    Select Case C.UserRebars(i).IsCircular
                        Case False
                            lname = "Group " & i + 1
                            Add_ReinforcementLine(C.UserRebars(i), lname)
                        Case 1, True
                            lname = "Group " & i + 1
                            Add_CircularReinforcement(C.UserRebars(i), lname)
                    End Select
                Next
            End If

        End Sub

        ''' <summary>
        ''' Same flow as SetBarsFromUserLines for prestress strand groups. Every group shares one
        ''' PrestressedReinforcement taken from the project list at PRS.PrestressBarIndex.
        ''' </summary>
        Public Sub SetBarsFromPrestressedUserLines(ByRef C As ConcreteSection, ByRef OptConsiderSectionPlacements As Boolean, ByRef SEC_POS As Integer, ByRef P3 As Project3D_Deep)


            On Error Resume Next
            Dim i, NC As Integer

            If C.PRS.PrestressStrands.Count = 0 Then
                Exit Sub
            End If
            NC = C.PRS.PrestressStrands.Count
            Dim lname As String

            ' Looked up once before the loop, so all strand groups get the same strand definition.
            Dim PS As PrestressedReinforcement = P3.PrestressedReinforcements(C.PRS.PrestressBarIndex)


            If Not OptConsiderSectionPlacements Then
                For i = 0 To NC - 1
                    Select Case C.PRS.PrestressStrands(i).IsCircular
                        Case False
                            lname = "Group " & i + 1
                            Add_PrestressedReinforcementLine(C.PRS.PrestressStrands(i), lname, PS)
                        Case 1, True
                            lname = "Group " & i + 1
                            Add_PrestressedCircularReinforcement(C.PRS.PrestressStrands(i), lname, PS)
                    End Select
                Next
            Else
                For i = 0 To NC - 1

                    If C.PRS.PrestressStrands(i).Placement <> SEC_POS Then
                        If C.PRS.PrestressStrands(i).Placement <> 0 Then
                            Continue For
                        End If
                    End If
                    Select Case C.PRS.PrestressStrands(i).IsCircular
                        Case False
                            lname = "Group " & i + 1
                            Add_PrestressedReinforcementLine(C.PRS.PrestressStrands(i), lname, PS)
                        Case 1, True
                            lname = "Group " & i + 1
                            Add_PrestressedCircularReinforcement(C.PRS.PrestressStrands(i), lname, PS)
                    End Select
                Next
            End If

        End Sub


        Public Sub SetPolyAllSteelBeams(ByRef C As ConcreteSection, ByRef OptReslice As Boolean)


            ' Clearing first keeps PolyBeams(i) aligned with SteelBMS(i). With no beams the list
            ' is simply left empty.
            PolyBeams.Clear()

            If C.SteelBMS.Count = 0 Then

                Exit Sub

            End If
            Dim POL As classPolygonSlice
            Dim i As Integer

            For i = 0 To C.SteelBMS.Count - 1

                ' Placeholder entry. It stays empty if the beam type matches no case in the
                ' dispatcher.
                POL = New classPolygonSlice

                PolyBeams.Add(POL)

                ' A list item passed ByRef goes through a temporary that VB writes back after the
                ' call. The polygon created inside therefore replaces the placeholder at index i.
                SetPolySteelBeamPositioned(C, C.SteelBMS(i), PolyBeams(i), OptReslice)

            Next i


        End Sub


        ''' <summary>
        ''' Dispatches on BM.Type (0 H, 1 pipe, 2 hollow rectangle, 3 channel, 10 double-H).
        ''' Internal profiles are cut from the instance's MyPoly. Unlisted types leave MyPOL
        ''' untouched. tempSP1 is always 1 and is capped later inside the H and channel builders.
        ''' </summary>
        Public Sub SetPolySteelBeamPositioned(ByRef C As ConcreteSection, ByRef PB As PositionedSteelBeam, ByRef MyPOL As classPolygonSlice, ByRef OptReslice As Boolean)

            Dim tempSP1 As Double

            Select Case PB.BM.Type

                Case 0 'H
                    tempSP1 = 1
                    Me.SetPolyHbeam(MyPOL, Me.MyPoly, PB, tempSP1, OptReslice)

                Case 3 'CB

                    tempSP1 = 1
                    Me.SetPolyCbeam(MyPOL, Me.MyPoly, PB, tempSP1, OptReslice, 0)

                Case 2 'HOLLOW RECTANGLE

                    tempSP1 = 1
                    Me.SetPolyHS(MyPOL, Me.MyPoly, PB, tempSP1, OptReslice)

                Case 1 'Pipe
                    tempSP1 = 1
                    Me.SetPolyPipe(MyPOL, Me.MyPoly, PB, tempSP1, OptReslice)

                Case 10 ''DOUBLE-H BEAM
                    tempSP1 = 1
                    Me.SetPolyDoubleHbeam(MyPOL, Me.MyPoly, PB, tempSP1, OptReslice, 0)

            End Select


        End Sub
        ''' <summary>
        ''' Same dispatch, but islands go into GENpol and THETAradBase is added to each profile's
        ''' own rotation. The pipe call takes no angle, so its position is used unrotated.
        ''' </summary>
        Public Sub SetPolySteelBeamPositioned(ByRef C As ConcreteSection, ByRef PB As PositionedSteelBeam, ByRef MyPOL As classPolygonSlice, ByRef OptReslice As Boolean, ByRef GENpol As classPolygonSlice, ByRef THETAradBase As Double)

            Dim tempSP1 As Double

            Select Case PB.BM.Type

                Case 0 'H
                    tempSP1 = 1
                    Me.SetPolyHbeam(MyPOL, GENpol, PB, tempSP1, OptReslice, THETAradBase)

                Case 3 'CB

                    tempSP1 = 1
                    Me.SetPolyCbeam(MyPOL, GENpol, PB, tempSP1, OptReslice, THETAradBase)

                Case 2 'HOLLOW RECTANGLE

                    tempSP1 = 1
                    Me.SetPolyHS(MyPOL, GENpol, PB, tempSP1, OptReslice, THETAradBase)

                Case 1 'Pipe
                    tempSP1 = 1
                    Me.SetPolyPipe(MyPOL, GENpol, PB, tempSP1, OptReslice)

                Case 10 ''DOUBLE-H BEAM
                    tempSP1 = 1
                    Me.SetPolyDoubleHbeam(MyPOL, GENpol, PB, tempSP1, OptReslice, THETAradBase)

            End Select


        End Sub
        ''' <summary>
        ''' Channel outline of 8 corners plus a repeated first point, with the web on the −x side
        ''' and the flanges opening to +x. Example: D 0.3, tf 0.02, bf 0.1, tw 0.01 gives half-depth
        ''' 0.15, inner flange face 0.13, half-width 0.05 and web inner face at x = −0.04.
        ''' </summary>
        Public Sub SetPolyCbeam(ByRef MyPOL As classPolygonSlice, ByRef GenPOL As classPolygonSlice, ByRef PB As PositionedSteelBeam, ByRef tempSP1 As Double, ByRef OptReslice As Boolean, ByRef THETAradbase As Double)

            Dim Xsteel(8), Ysteel(8) As Double

            Dim GP As New GraphicsPath

            Dim DdivTHICK As Double
            Dim D As Double


            DdivTHICK = 0.5 * (PB.BM.D - 2 * PB.BM.tf)
            D = 0.5 * PB.BM.D
            Ysteel(0) = -D
            Ysteel(1) = -D
            Ysteel(2) = -DdivTHICK
            Ysteel(3) = -DdivTHICK
            Ysteel(4) = DdivTHICK
            Ysteel(5) = DdivTHICK
            Ysteel(6) = D
            Ysteel(7) = D
            Ysteel(8) = Ysteel(0)

            ' DdivTHICK and D are reused here as the half flange width and the distance to the
            ' web's inner face.
            DdivTHICK = 0.5 * (PB.BM.bf)
            D = DdivTHICK - PB.BM.tw
            Xsteel(0) = -DdivTHICK
            Xsteel(1) = DdivTHICK
            Xsteel(2) = DdivTHICK
            Xsteel(3) = -D
            Xsteel(4) = -D
            Xsteel(5) = DdivTHICK
            Xsteel(6) = DdivTHICK
            Xsteel(7) = -DdivTHICK
            Xsteel(8) = Xsteel(0)


            Dim prec_sp1 As Double


            prec_sp1 = tempSP1
            ' Slice spacing is capped at 1% of the depth, e.g. 0.003 for D 0.3.
            prec_sp1 = Math.Min(prec_sp1, PB.BM.D / 100)

            Dim ROTvalue As Double = PB.BM.Rotation * Math.PI / 180 + THETAradbase
            ' Rotating about the local origin before translating turns the profile about its own
            ' bounding-box centre. Reversing the order would swing it about the section origin.
            If ROTvalue <> 0 Then Rotate_CoordinatesMult(Xsteel, Ysteel, 0, 0, ROTvalue)
            If PB.x <> 0 Or PB.y <> 0 Then Move_Coordinates(Xsteel, Ysteel, PB.x, PB.y)

            MyPOL = New classPolygonSlice(Xsteel, Ysteel, Me.Incline, prec_sp1, OptReslice)
            ' An internal profile's outline becomes a hole in the host concrete, so steel area is
            ' not counted twice.
            If PB.IsInternal Then GenPOL.addIsland(Xsteel, Ysteel, True)
            GP.Dispose()


        End Sub

        ''' <summary>
        ''' I-section outline of 12 corners plus a repeated first point, starting at the web's
        ''' lower-left junction and running round the bottom flange, up the right web face, round
        ''' the top flange and back. Only the profile's own rotation is applied.
        ''' </summary>
        Public Sub SetPolyHbeam(ByRef MyPOL As classPolygonSlice, ByRef GenPOL As classPolygonSlice, ByRef PB As PositionedSteelBeam, ByRef tempSP1 As Double, ByRef OptReslice As Boolean)

            Dim Xsteel(12), Ysteel(12) As Double
            Dim GP As New GraphicsPath
            Dim DdivTHICK As Double
            Dim D As Double


            DdivTHICK = 0.5 * (PB.BM.D - 2 * PB.BM.tf)
            D = 0.5 * PB.BM.D
            Ysteel(0) = -DdivTHICK
            Ysteel(1) = -DdivTHICK
            Ysteel(2) = -D
            Ysteel(3) = -D
            Ysteel(4) = -DdivTHICK
            Ysteel(5) = -DdivTHICK
            Ysteel(6) = DdivTHICK
            Ysteel(7) = DdivTHICK
            Ysteel(8) = D
            Ysteel(9) = D
            Ysteel(10) = DdivTHICK
            Ysteel(11) = DdivTHICK
            Ysteel(12) = Ysteel(0)

            DdivTHICK = 0.5 * (PB.BM.tw)
            D = 0.5 * PB.BM.bf
            Xsteel(0) = -DdivTHICK
            Xsteel(1) = -D
            Xsteel(2) = -D
            Xsteel(3) = D
            Xsteel(4) = D
            Xsteel(5) = DdivTHICK
            Xsteel(6) = DdivTHICK
            Xsteel(7) = D
            Xsteel(8) = D
            Xsteel(9) = -D
            Xsteel(10) = -D
            Xsteel(11) = -DdivTHICK
            Xsteel(12) = Xsteel(0)


            Dim prec_sp1 As Double


            prec_sp1 = tempSP1
            prec_sp1 = Math.Min(prec_sp1, PB.BM.D / 100)

            ' Skipped for zero rotation, so unrotated profiles keep their exact coordinates.
            If PB.BM.Rotation <> 0 Then
                Dim ROTvalue As Double = PB.BM.Rotation * Math.PI / 180
                Rotate_CoordinatesMult(Xsteel, Ysteel, 0, 0, ROTvalue)
            End If
            If PB.x <> 0 Or PB.y <> 0 Then Move_Coordinates(Xsteel, Ysteel, PB.x, PB.y)

            MyPOL = New classPolygonSlice(Xsteel, Ysteel, Me.Incline, prec_sp1, OptReslice)
            If PB.IsInternal Then GenPOL.addIsland(Xsteel, Ysteel, True)
            GP.Dispose()


        End Sub

        ''' <summary>
        ''' Same I-section as the overload above, with THETAradbase added to the degree rotation
        ''' converted to radians.
        ''' </summary>
        Public Sub SetPolyHbeam(ByRef MyPOL As classPolygonSlice, ByRef GenPOL As classPolygonSlice, ByRef PB As PositionedSteelBeam, ByRef tempSP1 As Double, ByRef OptReslice As Boolean, ByRef THETAradbase As Double)

            Dim Xsteel(12), Ysteel(12) As Double
            Dim GP As New GraphicsPath
            Dim DdivTHICK As Double
            Dim D As Double


            DdivTHICK = 0.5 * (PB.BM.D - 2 * PB.BM.tf)
            D = 0.5 * PB.BM.D
            Ysteel(0) = -DdivTHICK
            Ysteel(1) = -DdivTHICK
            Ysteel(2) = -D
            Ysteel(3) = -D
            Ysteel(4) = -DdivTHICK
            Ysteel(5) = -DdivTHICK
            Ysteel(6) = DdivTHICK
            Ysteel(7) = DdivTHICK
            Ysteel(8) = D
            Ysteel(9) = D
            Ysteel(10) = DdivTHICK
            Ysteel(11) = DdivTHICK
            Ysteel(12) = Ysteel(0)

            DdivTHICK = 0.5 * (PB.BM.tw)
            D = 0.5 * PB.BM.bf
            Xsteel(0) = -DdivTHICK
            Xsteel(1) = -D
            Xsteel(2) = -D
            Xsteel(3) = D
            Xsteel(4) = D
            Xsteel(5) = DdivTHICK
            Xsteel(6) = DdivTHICK
            Xsteel(7) = D
            Xsteel(8) = D
            Xsteel(9) = -D
            Xsteel(10) = -D
            Xsteel(11) = -DdivTHICK
            Xsteel(12) = Xsteel(0)


            Dim prec_sp1 As Double


            prec_sp1 = tempSP1
            prec_sp1 = Math.Min(prec_sp1, PB.BM.D / 100)

            Dim ROTvalue As Double = PB.BM.Rotation * Math.PI / 180 + THETAradbase
            If ROTvalue <> 0 Then
                Rotate_CoordinatesMult(Xsteel, Ysteel, 0, 0, ROTvalue)
            End If
            If PB.x <> 0 Or PB.y <> 0 Then Move_Coordinates(Xsteel, Ysteel, PB.x, PB.y)

            MyPOL = New classPolygonSlice(Xsteel, Ysteel, Me.Incline, prec_sp1, OptReslice)
            If PB.IsInternal Then GenPOL.addIsland(Xsteel, Ysteel, True)
            GP.Dispose()


        End Sub


        ''' <summary>
        ''' Pipe of outer diameter BM.D and wall tP, drawn as two 36-point circles at 10° steps
        ''' centred directly on the beam position. The bore is added to the pipe polygon as an
        ''' island.
        ''' </summary>
        Public Sub SetPolyPipe(ByRef MyPOL As classPolygonSlice, ByRef GenPOL As classPolygonSlice, ByRef PB As PositionedSteelBeam, ByRef tempSP1 As Double, ByRef OptReslice As Boolean)

            Dim ROut As Double = PB.BM.D

            ' Slicing parameter D/Divisions is used uncapped, unlike the D/100 cap in the H and
            ' channel builders.
            Dim AreaV As Double = ROut / Me.Divisions
            Dim Ra As Double = ROut / 2
            AreaV = ROut / Me.Divisions

            Dim Nang As Integer = 36

            Dim TETAcir As Double

            Dim Asx(Nang - 1), Asy(Nang - 1) As Double

            For i = 0 To Nang - 1
                TETAcir = 2 * i * Math.PI / Nang
                Asx(i) = PB.x + Ra * Math.Cos(TETAcir)
                Asy(i) = PB.y + Ra * Math.Sin(TETAcir)
            Next

            MyPOL = New classPolygonSlice(Asx, Asy, Me.Incline, AreaV, OptReslice)


            ' Inner radius, e.g. D 0.3 and tP 0.01 give 0.15 outer and 0.14 inner.
            Ra = Ra - PB.BM.tP
            For i = 0 To Nang - 1
                TETAcir = 2 * i * Math.PI / Nang
                Asx(i) = PB.x + Ra * Math.Cos(TETAcir)
                Asy(i) = PB.y + Ra * Math.Sin(TETAcir)
            Next

            MyPOL.addIsland(Asx, Asy, OptReslice)
            ' An internal pipe cuts only its wall out of the concrete, so the fill stays: the
            ' island runs round the outer circle, steps in at angle 0 and runs back round the hole.
            If PB.IsInternal Then
                ' Holds 74 points: 0–36 on the outer ring, where point 36 repeats angle 0 at 2π,
                ' and 37–73 on the inner ring from 2π back to 0.
                Dim Kx(2 * Nang + 1), Ky(2 * Nang + 1) As Double
                For i = 0 To 2 * Nang + 1
                    TETAcir = 2 * Math.PI * If(i <= Nang, i, 2 * Nang + 1 - i) / Nang
                    Kx(i) = PB.x + If(i <= Nang, Ra + PB.BM.tP, Ra) * Math.Cos(TETAcir)
                    Ky(i) = PB.y + If(i <= Nang, Ra + PB.BM.tP, Ra) * Math.Sin(TETAcir)
                Next
                GenPOL.addIsland(Kx, Ky, True)
            End If


        End Sub
        ''' <summary>
        ''' Hollow rectangle bf wide and D deep with wall tP. The outer corners run top-left,
        ''' top-right, bottom-right, bottom-left, with y pointing up. They are rotated and moved to
        ''' the beam position, and the inset inner rectangle becomes an island of the profile
        ''' polygon.
        ''' </summary>
        Public Sub SetPolyHS(ByRef MyPOL As classPolygonSlice, ByRef GenPOL As classPolygonSlice, ByRef PB As PositionedSteelBeam, ByRef tempSP1 As Double, ByRef OptReslice As Boolean)


            Dim BOuter As Double = PB.BM.D

            Dim AreaV As Double = BOuter / Me.Divisions
            Dim Ra As Double = BOuter / 2
            AreaV = BOuter / Me.Divisions

            Dim ASx(3), ASY(3) As Double

            ASx(0) = -0.5 * PB.BM.bf
            ASx(1) = 0.5 * PB.BM.bf
            ASx(2) = 0.5 * PB.BM.bf
            ASx(3) = -0.5 * PB.BM.bf
            ASY(0) = 0.5 * PB.BM.D
            ASY(1) = 0.5 * PB.BM.D
            ASY(2) = -0.5 * PB.BM.D
            ASY(3) = -0.5 * PB.BM.D



            ' THETA stays 0 when there is no rotation, and it is reused for the inner rectangle so
            ' both outlines turn together.
            Dim THETA As Double
            If PB.BM.Rotation <> 0 Then
                THETA = PB.BM.Rotation * Math.PI / 180
                Rotate_CoordinatesMult(ASx, ASY, 0, 0, THETA)

            End If
            Dim i As Integer


            For i = 0 To 3
                ASx(i) += PB.x
                ASY(i) += PB.y
            Next
            MyPOL = New classPolygonSlice(ASx, ASY, Me.Incline, AreaV, OptReslice)
            ' An internal profile cuts only its wall out of the concrete: the island runs round
            ' the outline, steps in at the first corner and runs back round the hole.
            Dim Kx(9), Ky(9) As Double
            ' The outer corners 0,1,2,3,0 must be copied into Kx before ASx is overwritten with
            ' the inner rectangle below.
            For i = 0 To 4
                Kx(i) = ASx(i Mod 4) : Ky(i) = ASY(i Mod 4)
            Next


            ASx(0) = -0.5 * PB.BM.bf
            ASx(1) = 0.5 * PB.BM.bf
            ASx(2) = 0.5 * PB.BM.bf
            ASx(3) = -0.5 * PB.BM.bf
            ASY(0) = 0.5 * PB.BM.D
            ASY(1) = 0.5 * PB.BM.D
            ASY(2) = -0.5 * PB.BM.D
            ASY(3) = -0.5 * PB.BM.D

            ' Each corner moves tP inward on both axes. Example: bf 0.2, D 0.3, tP 0.01 turns
            ' (−0.1, 0.15) into (−0.09, 0.14).
            ASx(0) += PB.BM.tP
            ASx(1) += -PB.BM.tP
            ASx(2) += -PB.BM.tP
            ASx(3) += PB.BM.tP

            ASY(0) += -PB.BM.tP
            ASY(1) += -PB.BM.tP
            ASY(2) += PB.BM.tP
            ASY(3) += PB.BM.tP


            If THETA <> 0 Then
                Rotate_CoordinatesMult(ASx, ASY, 0, 0, THETA)
            End If


            For i = 0 To 3
                ASx(i) += PB.x
                ASY(i) += PB.y
            Next
            MyPOL.addIsland(ASx, ASY, OptReslice)
            ' (9 − i) Mod 4 gives inner corners 0,3,2,1,0 for i = 5…9, so the hole runs opposite
            ' to the outline and closes back at the step-in corner.
            For i = 5 To 9
                Kx(i) = ASx((9 - i) Mod 4) : Ky(i) = ASY((9 - i) Mod 4)
            Next
            If PB.IsInternal Then GenPOL.addIsland(Kx, Ky, True)


        End Sub

    End Class

End Module
