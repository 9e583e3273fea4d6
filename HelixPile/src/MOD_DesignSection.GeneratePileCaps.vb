' Builds pile-cap footings from a prototype pile: rectangular grids, three-pile triangles and
' concentric circular rings, with spacing, plan size and thickness taken from the pile's shaft
' size or its largest helix plate. Each generator creates a new Footing, sizes its stage arrays,
' places the piles, sets the cap dimensions and then marks the cap active in every stage. The
' class also scales each stage's seismic accelerations by a soil-code factor and widens the model
' extents so caps and pile tips fit inside. It finds drawing scales for cap result plots, reports
' cost, copies report flags, adjusts water for floods and recomputes loads.
Imports CBIOS.AASHTOmain

Partial Module MOD_DesignSection

    Partial Public Class DesignSection

        ''' <summary>
        ''' Lays out an nX by ny grid whose spacing is SpaceFactor times the governing pile
        ''' diameter, then derives the plan size from that spacing. Example: SpaceFactor 3 and
        ''' diameter 1.0 give Dx = Dy = 3; with nX = 3, ny = 2 and UnitSystem 1, bmx = 2 and bmy =
        ''' 3, so Bx = 8, By = 6 and T = max(2, 3) = 3.
        ''' </summary>
        Public Function GenRectPileCapIfNotExists(ByRef nX As Integer, ByRef ny As Integer, ByVal SpaceFactor As Double, ByRef ProtoPile As Helical_Pile) As Footing
            Dim D1, Dx, Dy, mX, my, bmx, bmy, Tcap, chamfer As Double
            GenRectPileCapIfNotExists = New Footing(False)
            GenRectPileCapIfNotExists.RedimStages(GetNumberOfStages, False)
            GenRectPileCapIfNotExists.Shape = FootingShape.Rectangle
            If ProtoPile.IsHelical Then
                Dim D As Double = 0
                D1 = HelicalAnchors(ProtoPile.Index).Dp * ProjectInfo.ConvDX
                For i As Integer = 0 To HelicalAnchors(ProtoPile.Index).MyPlates.GetUpperBound(0)
                    D = Math.Max(D, HelicalAnchors(ProtoPile.Index).MyPlates(i).Dh * ProjectInfo.ConvDX)
                Next

                ' For helical piles D1 now holds the largest plate diameter, because D started at
                ' 0. Plates of 0.8 and 1.2 give D1 = 1.2 times ConvDX.
                D1 = D
            Else
                ' Non-helical piles are sized by the side dimension of their first segment.
                D1 = Project3D.NonHelicalSections(ProtoPile.Li(0).NonHelicalIndex).getDside(0, ProtoPile.Li(0).PreviousSection) * ProjectInfo.ConvDX
            End If
            Dim D2 As Double = D1
            If ProtoPile.IsHelical Then
                For i As Integer = 0 To HelicalAnchors(ProtoPile.Index).MyPlates.GetUpperBound(0)
                    D2 = Math.Max(D2, HelicalAnchors(ProtoPile.Index).MyPlates(i).Dh * ProjectInfo.ConvDX)
                Next
            End If
            ' Dx and Dy are equal, so the grid is square-spaced whatever nX and ny are.
            Dx = Math.Round(SpaceFactor * D2, 3)
            Dy = Math.Round(SpaceFactor * D2, 3)
            ' The pile length comes from the first pile support, not from ProtoPile.
            Dim PileLength As Double = PileSupports(0).MyPile.GetLength
            GenRectPileCapIfNotExists.GenerateRectPileCap(nX, ny, Dx, Dy, PileLength, ProtoPile)
            ' mX is the upper limit of the edge allowance: 3 for UnitSystem 1 or lower, 1 for
            ' larger unit systems.
            mX = 3
            If ProjectInfo.UnitSystem > 1 Then mX = 1
            bmx = Math.Min(mX, Math.Round(D1 * 2, 1))
            ' By gets one extra pile diameter of allowance compared with Bx.
            bmy = bmx + D1
            GenRectPileCapIfNotExists.Shape = FootingShape.Rectangle
            ' Spacing is rounded to 0.1 here, so the plan size can differ slightly from the
            ' 3-decimal spacing used to place the piles: Dx = 2.467 gives 2.5 per bay.
            GenRectPileCapIfNotExists.Bx = Math.Round((nX - 1) * Math.Round(Dx, 1) + bmx, 2)
            GenRectPileCapIfNotExists.By = Math.Round((ny - 1) * Math.Round(Dy, 1) + bmy, 2)
            GenRectPileCapIfNotExists.T = 1
            Tcap = 3
            If ProjectInfo.UnitSystem > 1 Then Tcap = 0.9
            ' Math.Round rounds halves to even, so D1 = 1 gives round(1.5) = 2, and the thickness
            ' is never less than Tcap.
            GenRectPileCapIfNotExists.T = Math.Max(Math.Round(D1 * 1.5, 0), Tcap)
            For i As Integer = 0 To GetNumberOfStages()
                GenRectPileCapIfNotExists.IsActive(i) = True
            Next
        End Function
        ''' <summary>
        ''' Works backwards from a given plan size: the piles are spread evenly between two edge
        ''' distances.
        ''' </summary>
        Public Function GenRectPileCapFixedDimensions(ByRef nX As Integer, ByRef ny As Integer, ByRef Bx As Double, ByRef By As Double, ByRef ProtoPile As Helical_Pile) As Footing
            Dim Dpile, D1, Dx, Dy, mX, my, bmx, bmy, Tcap, chamfer, PL, D2 As Double
            GenRectPileCapFixedDimensions = New Footing(False)
            GenRectPileCapFixedDimensions.RedimStages(GetNumberOfStages, False)
            GenRectPileCapFixedDimensions.Shape = FootingShape.Rectangle
            ' GeneralType 0 uses the non-helical side dimension, 1 the helical shaft diameter and
            ' 2 the stone column D, which is not multiplied by ConvDX. Any other value leaves
            ' Dpile at 0.
            Select Case ProtoPile.GeneralType
                Case 0
                    Dpile = Project3D.NonHelicalSections(ProtoPile.Li(0).NonHelicalIndex).getDside(0, ProtoPile.Li(0).PreviousSection) * ProjectInfo.ConvDX
                Case 1
                    Dpile = HelicalAnchors(ProtoPile.Index).Dp * ProjectInfo.ConvDX
                Case 2
                    Dpile = Project3D.StoneColumnSections(ProtoPile.Li(0).NonHelicalIndex).D
            End Select

            D1 = Dpile
            D2 = D1
            If ProtoPile.IsHelical Then
                For i As Integer = 0 To HelicalAnchors(ProtoPile.Index).MyPlates.GetUpperBound(0)
                    D2 = Math.Max(D2, HelicalAnchors(ProtoPile.Index).MyPlates(i).Dh * ProjectInfo.ConvDX)
                Next
            End If

            chamfer = 1
            If ProjectInfo.UnitSystem > 1 Then chamfer = 0.3
            ' The edge distance is the larger of the base value and half the diameter rounded to
            ' 0.1, plus half a diameter. With D2 = 1.2: max(1, 0.6) + 0.6 = 1.6.
            chamfer = Math.Max(chamfer, Math.Round(D2 * 0.5, 1)) + D2 / 2
            ' A single pile in a direction gets zero spacing, which also avoids dividing by nX - 1
            ' = 0.
            If nX = 1 Then
                Dx = 0
            Else
                ' With Bx = 10, nX = 3 and an edge distance of 1.6, Dx = (10 - 3.2) / 2 = 3.4.
                Dx = Math.Round((Bx - chamfer * 2) / (nX - 1), 3)
            End If
            If ny = 1 Then
                Dy = 0
            Else
                Dy = Math.Round((By - chamfer * 2) / (ny - 1), 3)
            End If

            PL = PileSupports(0).MyPile.GetLength()
            GenRectPileCapFixedDimensions.GenerateRectPileCap(nX, ny, Dx, Dy, PL, ProtoPile)
            ' A single row or column of piles is flagged as fixed, both on each pile and on the
            ' footing.
            If nX = 1 Or ny = 1 Then
                For Each item In GenRectPileCapFixedDimensions.Piles
                    item.PileIsFixed = True
                Next
                GenRectPileCapFixedDimensions.PilesAreFixed = True
            End If

            GenRectPileCapFixedDimensions.Shape = FootingShape.Rectangle
            GenRectPileCapFixedDimensions.Bx = Bx
            GenRectPileCapFixedDimensions.By = By
            GenRectPileCapFixedDimensions.T = 1
            Tcap = 3
            If ProjectInfo.UnitSystem > 1 Then Tcap = 0.9
            ' Thickness here uses the shaft size D1, not the plate diameter D2.
            GenRectPileCapFixedDimensions.T = Math.Max(Math.Round(D1 * 1.5, 0), Tcap)
            For i As Integer = 0 To GetNumberOfStages()
                GenRectPileCapFixedDimensions.IsActive(i) = True
            Next
        End Function
        ''' <summary>
        ''' Places three piles in a triangle whose centroid is at the cap origin, then moves the cap
        ''' to XpileCap, YpileCap.
        ''' </summary>
        Public Function GenPileCapTriangular(ByRef Bx As Double, ByRef By As Double, ByRef SideOffset As Double, ByRef ProtoPile As Helical_Pile, ByRef XpileCap As Double, ByRef YpileCap As Double) As Footing
            Dim Dpile, D1, L, Ex, Ey As Double
            GenPileCapTriangular = New Footing(False)
            GenPileCapTriangular.RedimStages(GetNumberOfStages, False)
            GenPileCapTriangular.Shape = FootingShape.Triangle

            Select Case ProtoPile.GeneralType
                Case 0
                    Dpile = Project3D.NonHelicalSections(ProtoPile.Li(0).NonHelicalIndex).getDside(0, ProtoPile.Li(0).PreviousSection) * ProjectInfo.ConvDX
                Case 1
                    Dpile = HelicalAnchors(ProtoPile.Index).Dp * ProjectInfo.ConvDX
                Case 2
                    Dpile = Project3D.StoneColumnSections(ProtoPile.Li(0).NonHelicalIndex).D
            End Select

            D1 = Dpile
            ' D1 becomes the larger of the shaft size and every plate diameter, and it sets the
            ' usable extent Ex, Ey.
            If ProtoPile.IsHelical Then
                For i As Integer = 0 To HelicalAnchors(ProtoPile.Index).MyPlates.GetUpperBound(0)
                    D1 = Math.Max(D1, HelicalAnchors(ProtoPile.Index).MyPlates(i).Dh * ProjectInfo.ConvDX)
                Next
            End If

            L = ProtoPile.GetLength()
            ' Example: Bx = By = 6, D1 = 1 and SideOffset = 0.5 give Ex = Ey = 4.5, so the piles
            ' sit at x = -1.5 (y = ±2.25) and x = 3.0.
            Ex = Bx - D1 - SideOffset
            Ey = By - D1 - SideOffset

            GenPileCapTriangular.Bx = Bx
            GenPileCapTriangular.By = By
            GenPileCapTriangular.chamfer = SideOffset
            GenPileCapTriangular.T = 1

            Dim PL As New List(Of Node3D)
            Dim PT(2) As Node3D
            PT(0) = New Node3D
            PT(1) = New Node3D
            PT(2) = New Node3D
            PT(0).X = Math.Round(-Ex / 3, 3)
            PT(0).Y = Math.Round(Ey / 2, 3)
            PT(1).X = Math.Round(-Ex / 3, 3)
            PT(1).Y = Math.Round(-Ey / 2, 3)
            ' PT(2).Y is not assigned and keeps the Node3D default. The x values -Ex/3, -Ex/3 and
            ' 2Ex/3 average to zero.
            PT(2).X = Math.Round(Ex * 2 / 3, 3)
            For i As Integer = 0 To 2
                ' Pile heads are set at Z = ProtoPile length.
                PT(i).Z = L
                PL.Add(PT(i))
            Next
            GenPileCapTriangular.AddListOfPilesAtPositions(PL, ProtoPile, 0)
            For i As Integer = 0 To GetNumberOfStages()
                GenPileCapTriangular.IsActive(i) = True
            Next
            GenPileCapTriangular.x = XpileCap
            GenPileCapTriangular.y = YpileCap

        End Function
        ''' <summary>
        ''' Fills a circular cap of diameter D1 with concentric rings of piles, outermost first,
        ''' plus a centre pile when there is more than one ring.
        ''' </summary>
        Public Function GenPileCapCircular(ByRef D1 As Double, ByRef PileSpaceFactor As Double, ByRef SideClear As Double, ByRef ProtoPile As Helical_Pile, ByRef XpileCap As Double, ByRef YpileCap As Double) As Footing
            Dim Dpile, D2, L, Raux As Double
            GenPileCapCircular = New Footing(False)
            GenPileCapCircular.RedimStages(GetNumberOfStages, False)
            ' Radius
            GenPileCapCircular.r = D1 / 2

            Select Case ProtoPile.GeneralType
                Case 0
                    Dpile = Project3D.NonHelicalSections(ProtoPile.Li(0).NonHelicalIndex).getDside(0, ProtoPile.Li(0).PreviousSection) * ProjectInfo.ConvDX
                Case 1
                    Dpile = HelicalAnchors(ProtoPile.Index).Dp * ProjectInfo.ConvDX
                Case 2
                    Dpile = Project3D.StoneColumnSections(ProtoPile.Li(0).NonHelicalIndex).D
            End Select

            D2 = Dpile
            If ProtoPile.IsHelical Then
                For k As Integer = 0 To HelicalAnchors(ProtoPile.Index).MyPlates.GetUpperBound(0)
                    D2 = Math.Max(D2, HelicalAnchors(ProtoPile.Index).MyPlates(k).Dh * ProjectInfo.ConvDX)
                Next
            End If
            L = ProtoPile.GetLength()
            ' Raux is the outer ring radius: the cap radius less half a pile and the side
            ' clearance.
            Raux = Math.Round(D1 / 2 - Dpile / 2 - SideClear, 3)

            Dim CurrentRadius As Double = Raux
            Dim InitialRadius As Double = Raux
            ' CappileWidth is the target chord between neighbouring piles on a ring.
            Dim CappileWidth As Double = D2 * PileSpaceFactor
            ' nRadii counts extra inner rings; Int truncates, so Raux = 4 and width 3 give nRadii
            ' = 1.
            Dim nRadii As Integer = CType(Int(Raux / CappileWidth), Integer)
            Dim OR1 As Integer
            Dim PileSpacingAngularAux As Double
            Dim PilesInTheCircleAux As Integer
            Dim MyAngles() As Double
            Dim i, j As Integer
            For i = 0 To Math.Max(nRadii, 0)
                ' The chord length turns into an angle; CType to Integer rounds the ring count,
                ' and the angle is then recomputed to space the piles evenly.
                PileSpacingAngularAux = 2 * Math.Asin(CappileWidth / (2 * CurrentRadius))
                PilesInTheCircleAux = CType(2 * Math.PI / PileSpacingAngularAux, Integer)
                PileSpacingAngularAux = 2 * Math.PI / PilesInTheCircleAux
                ReDim MyAngles(0 To PilesInTheCircleAux - 1)
                For j = 0 To PilesInTheCircleAux - 1
                    MyAngles(j) = (2 * Math.PI * j) / PilesInTheCircleAux
                Next
                GenPileCapCircular.AddListOfPilesAtAngularIntervals(0, 0, MyAngles, CurrentRadius, ProtoPile, OR1)
                ' Radii shrink in equal steps toward zero. Example: Raux = 4, width 3: the first
                ' ring at R = 4 gets 8 piles (2π / 0.769 ≈ 8.17), the second at R = 2 gets 4 (≈
                ' 3.70), and the next R = 0 ends the loop.
                If nRadii > 0 Then CurrentRadius = (InitialRadius * (nRadii - i)) / (nRadii + 1)
            Next
            ' With at least one inner ring, a pile is added at the centre, so the example cap
            ' holds 13 piles. OR1 is passed by reference through both placement calls.
            If nRadii >= 1 Then
                Dim PL As New List(Of Node3D)
                Dim Z As New Node3D
                Z.X = 0
                Z.Y = 0
                PL.Add(Z)
                GenPileCapCircular.AddListOfPilesAtPositions(PL, ProtoPile, OR1)
            End If
            For i = 0 To GetNumberOfStages()
                GenPileCapCircular.IsActive(i) = True
            Next
            GenPileCapCircular.x = XpileCap
            GenPileCapCircular.y = YpileCap

        End Function
        Public Sub AddPileCapFromCustomLine(ByRef tempLine As SurfaceLine)
        End Sub

        ''' <summary>
        ''' Returns 0 when the stage has no earthquake. Otherwise the stage's x acceleration is
        ''' scaled by the first soil entry's F_EQ, or by FS_EQ.ValMax when AASHTO definitions exist:
        ''' EQ_ax 0.2 and a factor of 1.2 give 0.24.
        ''' </summary>
        Public Function Return_EQx(ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode) As Double
            Return_EQx = 0
            If Not Stages(MyN).EQ_Use Then Exit Function
            Dim Fa As Double = tempUserCode.S(0).F_EQ
            If tempUserCode.HasAASHTOdefs Then Fa = tempUserCode.S(0).FS_EQ.ValMax
            Return_EQx = Stages(MyN).EQ_ax * Fa
            ' PGA * Fa 
        End Function
        ''' <summary>
        ''' Same rule as Return_EQx, applied to the y acceleration.
        ''' </summary>
        Public Function Return_EQy(ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode) As Double
            Return_EQy = 0
            If Not Stages(MyN).EQ_Use Then Exit Function
            Dim Fa As Double = tempUserCode.S(0).F_EQ
            If tempUserCode.HasAASHTOdefs Then Fa = tempUserCode.S(0).FS_EQ.ValMax
            Return_EQy = Stages(MyN).EQ_ay * Fa
        End Function
        ''' <summary>
        ''' Same rule as Return_EQx, applied to the vertical acceleration.
        ''' </summary>
        Public Function Return_EQz(ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode) As Double
            Return_EQz = 0
            If Not Stages(MyN).EQ_Use Then Exit Function
            Dim Fa As Double = tempUserCode.S(0).F_EQ
            If tempUserCode.HasAASHTOdefs Then Fa = tempUserCode.S(0).FS_EQ.ValMax
            Return_EQz = Stages(MyN).EQ_az * Fa
        End Function
        ''' <summary>
        ''' Widens the section and lowers its bottom so every footing, with a margin, fits inside
        ''' the model.
        ''' </summary>
        Public Sub ResizeForPileCaps()
            Dim myBottom As Double = ProjectInfo.Bottom
            Dim myleft As Double = ProjectInfo.Left
            Dim myright As Double = ProjectInfo.Right
            Dim oldleft As Double = myleft
            Dim oldright As Double = myright
            Dim MyC As Double
            For Each item In Footings
                ' Margin is three cap thicknesses, rounded: T = 3 gives MyC = 9, so the bottom
                ' reaches at least 54 below the lowest pile tip.
                MyC = Math.Round(item.T * 3, 0)
                myleft = Math.Min(myleft, item.ReturnMinX() - MyC)
                myright = Math.Max(myright, item.ReturnMaxX() + MyC)
                myBottom = Math.Min(myBottom, item.z)
                For Each pilecap In item.Piles
                    myBottom = Math.Min(myBottom, pilecap.GetPileTipElevation() - MyC * 6)
                Next
            Next

            ' The pad is subtracted before the next test, so the left edge also moves out by X
            ' whenever only the right edge grows.
            If oldleft > myleft Or oldright < myright Then
                Dim X As Double = 10
                If ProjectInfo.UnitSystem > 1 Then X = 3
                myleft = Math.Round(myleft - X, 0)
                If oldleft > myleft Then
                    For i As Integer = 0 To Stages().Count - 1
                        Dim n As Integer = Stages(i).SurfaceL.Count
                        ' Grows the array by one, and the loop shifts the points right so a new
                        ' first point can be inserted.
                        ReDim Preserve Stages(i).SurfaceL(n)
                        For j As Integer = n To 1 Step -1
                            Stages(i).SurfaceL(j) = Stages(i).SurfaceL(j - 1)
                        Next
                        Stages(i).SurfaceL(0).X = myleft
                        ' The new point copies the old first point's elevation, so the ground
                        ' surface continues level.
                        Stages(i).SurfaceL(0).Y = Stages(i).SurfaceL(1).Y
                    Next
                    ProjectInfo.Left = myleft
                    MyInfo.Left = myleft
                    GlobalXY.Xmin = myleft
                End If
                If myright > oldright Then
                    myright = Math.Round(myright + X, 0)
                    For i As Integer = 0 To Stages().Count - 1
                        Dim n As Integer = Stages(i).SurfaceL.Count
                        ReDim Preserve Stages(i).SurfaceL(n)
                        ' The appended last point copies the previous elevation, so the surface
                        ' extends level to the right.
                        Stages(i).SurfaceL(n).X = myright
                        Stages(i).SurfaceL(n).Y = Stages(i).SurfaceL(n - 1).Y
                    Next
                    ProjectInfo.Right = myright
                    MyInfo.Right = myright
                    GlobalXY.Xmax = myright
                End If
            End If

            ' The bottom can only move down, never up.
            If myBottom < ProjectInfo.Bottom Then
                ProjectInfo.Bottom = myBottom
                MyInfo.Bottom = myBottom
                MyInfo.Top = ProjectInfo.Top
                GlobalXY.Ymin = myBottom
                GlobalXY.Ymax = ProjectInfo.Top
            End If
            ' Keeps MyInfo's left edge in line with ProjectInfo even when no resize happened.
            MyInfo.Left = ProjectInfo.Left
        End Sub
        ''' <summary>
        ''' Returns pixels per result unit for the chosen result type and sets the axis range by
        ''' reference. Both limits start at 0, so the range always includes zero. Example: Dzmax
        ''' 0.5, Dzmin -1.5 and MyHeight 200 give 100. An empty range, or an unlisted result type,
        ''' returns 1.
        ''' </summary>
        Public Function ReturnResultDrawScalePileCaps(ByRef MySlabFEMresults As Integer, ByRef MyHeight As Integer, ByRef yAxisMin As Double, ByRef yAxisMax As Double) As Double
            ReturnResultDrawScalePileCaps = 1
            Select Case MySlabFEMresults
                Case 3 'deflection
                    Dim maxDz As Double = 0
                    Dim MinDz As Double = 0
                    If ModelType = 0 Then
                        For Each item In Footings
                            maxDz = Math.Max(item.RES.CapSummaryResults.Dzmax, maxDz)
                            MinDz = Math.Min(item.RES.CapSummaryResults.Dzmin, MinDz)
                        Next
                    Else
                        For Each item In Footings
                            maxDz = Math.Max(item.RES.CapSummaryResults.Dzmax, maxDz)
                            MinDz = Math.Min(item.RES.CapSummaryResults.Dzmin, MinDz)
                        Next
                    End If


                    yAxisMin = MinDz
                    yAxisMax = maxDz
                    If yAxisMax > yAxisMin Then
                        ReturnResultDrawScalePileCaps = MyHeight / Math.Abs(yAxisMax - yAxisMin)
                    End If

                ' Pressure takes both q1 and q2 extremes into one shared range.
                Case 4, 5 'Pressure
                    Dim maxq As Double = 0
                    Dim Minq As Double = 0

                    If ModelType = 0 Then
                        For Each item In Footings
                            maxq = Math.Max(item.RES.CapSummaryResults.q1max, maxq)
                            Minq = Math.Min(item.RES.CapSummaryResults.q1min, Minq)
                        Next
                        For Each item In Footings
                            maxq = Math.Max(item.RES.CapSummaryResults.q2max, maxq)
                            Minq = Math.Min(item.RES.CapSummaryResults.q2min, Minq)
                        Next
                    Else
                        For Each item In Footings
                            maxq = Math.Max(item.RES.CapSummaryResults.q1max, maxq)
                            Minq = Math.Min(item.RES.CapSummaryResults.q1min, Minq)
                        Next
                        For Each item In Footings
                            maxq = Math.Max(item.RES.CapSummaryResults.q2max, maxq)
                            Minq = Math.Min(item.RES.CapSummaryResults.q2min, Minq)
                        Next
                    End If


                    yAxisMin = Minq
                    yAxisMax = maxq
                    If yAxisMax > yAxisMin Then
                        ReturnResultDrawScalePileCaps = MyHeight / Math.Abs(yAxisMax - yAxisMin)
                    End If

                ' Moment combines m11 and m22 into one range.
                Case 6, 7 'moment
                    Dim maxm As Double = 0
                    Dim Minm As Double = 0

                    If ModelType = 0 Then
                        For Each item In Footings
                            maxm = Math.Max(item.RES.CapSummaryResults.m11max, maxm)
                            Minm = Math.Min(item.RES.CapSummaryResults.m11min, Minm)
                        Next
                        For Each item In Footings
                            maxm = Math.Max(item.RES.CapSummaryResults.m22max, maxm)
                            Minm = Math.Min(item.RES.CapSummaryResults.m22min, Minm)
                        Next
                    Else
                        For Each item In Footings
                            maxm = Math.Max(item.RES.CapSummaryResults.m11max, maxm)
                            Minm = Math.Min(item.RES.CapSummaryResults.m11min, Minm)
                        Next
                        For Each item In Footings
                            maxm = Math.Max(item.RES.CapSummaryResults.m22max, maxm)
                            Minm = Math.Min(item.RES.CapSummaryResults.m22min, Minm)
                        Next
                    End If

                    yAxisMin = Minm
                    yAxisMax = maxm
                    If yAxisMax > yAxisMin Then
                        ReturnResultDrawScalePileCaps = MyHeight / Math.Abs(yAxisMax - yAxisMin)
                    End If
                Case 8 'utilization
                    Dim maxR As Double = 0
                    Dim MinR As Double = 0
                    For Each item In Footings
                        maxR = Math.Max(item.RES.CapSummaryResults.rMax, maxR)
                        MinR = Math.Min(item.RES.CapSummaryResults.rMin, MinR)
                    Next
                    ' The utilization axis always starts at 0, and its scale is returned negated.
                    MinR = 0

                    yAxisMin = MinR
                    yAxisMax = maxR
                    If yAxisMax > yAxisMin Then
                        ReturnResultDrawScalePileCaps = MyHeight / Math.Abs(yAxisMax - yAxisMin)
                    End If
                    ReturnResultDrawScalePileCaps = ReturnResultDrawScalePileCaps * -1
            End Select

        End Function


        ''' <summary>
        ''' Returns the first pile support's cost only when DaldaDexanalysisMode is 0, and 0
        ''' otherwise.
        ''' </summary>
        Public Function CalculateCost()
            If DaldaDexanalysisMode = 0 Then
                Return PileSupports(0).MyPile.calculateCost
            Else
                Return 0
            End If

        End Function
        ''' <summary>
        ''' Same mode rule as CalculateCost, for the single-pile cost gradient.
        ''' </summary>
        Public Function CalculateCostGradient()
            If DaldaDexanalysisMode = 0 Then
                Return PileSupports(0).MyPile.CalculatesinglepileCostGradient
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Copies each stage's report flag into DS. An exception, such as DS having fewer stages,
        ''' stops the copy with the earlier stages already written.
        ''' </summary>
        Public Sub CopyReportStatusToDS(ByRef DS As DesignSection)
            Try
                For i As Integer = 0 To GetNumberOfStages()
                    DS.Stages(i).IncludeInReport = Stages(i).IncludeInReport
                Next

            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Applies the flood adjustment to every stage's water, from stage 0 through
        ''' GetNumberOfStages inclusive.
        ''' </summary>
        Public Sub SetWaterElevationsForFloods()
            For i As Integer = 0 To GetNumberOfStages()
                AdjustWaterElevationsForFlooding(Stages(i), Stages(i).Water)
            Next
        End Sub
        ''' <summary>
        ''' False when drawing is turned off; otherwise true only for a wave design method above 0.
        ''' </summary>
        Public Function HasWaves(ByRef MyN As Integer, Optional DrawWavesB As Boolean = True) As Boolean
            If Not DrawWavesB Then Return False
            If Stages(MyN).WaveSettings.DesignMethod > 0 Then Return True
            Return False
        End Function

        ''' <summary>
        ''' False when drawing is turned off; otherwise true only for a flood calculation mode above
        ''' 0.
        ''' </summary>
        Public Function HasFlood(ByRef MyN As Integer, Optional DrawFloodB As Boolean = True) As Boolean
            If Not DrawFloodB Then Return False
            If Stages(MyN).FloodSettings.CalculationMode > 0 Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Two separate Try blocks, so a failure in the pile-support loads still lets the footing
        ''' loads run. The two load sets receive -1 and 0 as their second argument.
        ''' </summary>
        Public Sub CalculateLoadsAllStages()
            Try
                For Each item In PileSupports
                    item.MyLoads.CalculateAllLoadsAllStages(Me, -1)
                    item.myLoadsTrap.CalculateAllLoadsAllStages(Me, 0)
                Next
            Catch ex As Exception

            End Try
            ' Footings may be Nothing, so they are checked first; errors in a footing's loads are
            ' ignored.
            Try
                If Not Footings Is Nothing Then
                    For Each item In Footings
                        item.CalculateAllLoads(Me)
                    Next
                End If
            Catch ex As Exception

            End Try
        End Sub

    End Class


End Module
