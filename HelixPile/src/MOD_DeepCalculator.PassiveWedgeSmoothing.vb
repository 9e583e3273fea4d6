Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Rebuilds passive pressures from the cumulative wedge resultant Rps, with elevations taken to
    ''' fall as the node index rises. Below the surface node, an optional linear ramp replaces a
    ''' too-steep first step. Each later node then gets the pressure implied by its resultant
    ''' increment. Finally each soil-layer run is smoothed.
    ''' </summary>
    Public Sub PassiveWedgeSmoothSpikes(ByRef RS_Side As Integer, ByRef MyST As Stage, ByRef MyW As WallResults, ByRef MyN As Integer, ByRef Rps() As Double, ByRef tempKPI() As Double, ByRef tempKPJ() As Double)
        Dim YS As Double
        Dim [iS] As Integer
        Dim SlopeBreakThreshold As Double

        Dim nFlatStart As Integer
        Dim MaxSlope As Double
        Dim FirstNode As Integer

        ' -1 selects the left side, and every other value falls through to the right branch.
        If RS_Side = -1 Then
            YS = MyST.GetSurfaceELleft
            [iS] = MOD_Walls.Find_iAtEL(MyW.RES.EL, YS)
            ' nFlatStart is the index Mod_Math.ArrayFind1stPositiveIndex returns for Rps; the ramp
            ' is only tried when it lies more than three nodes below the surface node.
            nFlatStart = Mod_Math.ArrayFind1stPositiveIndex(Rps)
            SlopeBreakThreshold = 1.5
            FirstNode = 1
            If nFlatStart > [iS] + 3 Then
                Dim iMiddle As Integer
                iMiddle = CInt(0.5 * (nFlatStart + [iS]))
                ' This is the node pressure that would carry the whole resultant Rps(nFlatStart)
                ' as a triangle over one segment. Example: Rps = 20 over a 1 m segment gives 40.
                MaxSlope = 2 * Rps(nFlatStart) / (MyW.RES.EL(nFlatStart - 1) - MyW.RES.EL(nFlatStart))
                Dim Rp As Double
                ' The ramp is used only when that pressure exceeds 1.5 × vertical stress × tempKPJ
                ' at the same node.
                If MaxSlope > MyW.SvL(nFlatStart, MyN) * SlopeBreakThreshold * tempKPJ(nFlatStart) Then
                    ' Worked example: Rps = 20, EL(iMiddle) = 0, EL(nFlatStart-1) = -4 gives Rp =
                    ' 5. The loop then sets 0 at iMiddle, 2.5 at EL -2.5, and 5 at EL(nFlatStart)
                    ' = -5.
                    Rp = Rps(nFlatStart) / (MyW.RES.EL(iMiddle) - MyW.RES.EL(nFlatStart - 1))
                    For i = iMiddle To nFlatStart
                        MyW.SpLI(i).Sp(MyN) = Rp * (MyW.RES.EL(iMiddle) - MyW.RES.EL(i)) / (MyW.RES.EL(iMiddle) - MyW.RES.EL(nFlatStart))
                        AdjustJsoilSpringPassivePressureFromI(MyW.SpLI(i), MyN, MyW.SpLJ(i), tempKPI(i), tempKPJ(i))
                    Next i
                End If
                ' Nodes up to nFlatStart are left to the ramp (or as they were), so the increment
                ' loop starts just below.
                FirstNode = nFlatStart + 1
            End If
            For i = FirstNode To MyW.Nd
                MaxSlope = 2 * (Rps(i) - Rps(i - 1)) / (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) - MyW.SpLJ(i - 1).Sa(MyN)
                If MaxSlope > 0 Then
                    MyW.SpLI(i).Sp(MyN) = MaxSlope
                    AdjustJsoilSpringActivePressureFromI(MyW.SpLI(i), MyN, MyW.SpLJ(i), tempKPI(i), tempKPJ(i))
                End If
            Next i
            Dim LastiS As Integer
            LastiS = [iS]
            MyW.Nd()
            nFlatStart = MyW.Nd
            ' Walks down from the surface node and smooths each stretch of equal soil index
            ' separately. The final node always closes the last stretch, so no layer is left
            ' unsmoothed.
            For i = [iS] To MyW.Nd()
                If (MyW.SpLI(i).SoilIndex(MyN) <> MyW.SpLJ(LastiS).SoilIndex(MyN)) Or (i = nFlatStart) Then
                    MyW.Smooth_SPLI_l_pass(MyN, LastiS, i, True, 10)
                    LastiS = i
                End If
            Next i
        Else
            YS = MyST.GetSurfaceELright
            [iS] = MOD_Walls.Find_iAtEL(MyW.RES.EL, YS)
            nFlatStart = Mod_Math.ArrayFind1stPositiveIndex(Rps)
            SlopeBreakThreshold = 1.5
            FirstNode = 1
            If nFlatStart > [iS] + 3 Then
                Dim iMiddle As Integer
                ' Unlike the left branch, the right-side ramp starts at the surface node itself
                ' rather than halfway down.
                iMiddle = [iS]
                MaxSlope = 2 * Rps(nFlatStart) / (MyW.RES.EL(nFlatStart - 1) - MyW.RES.EL(nFlatStart))
                Dim Rp As Double
                If MaxSlope > MyW.SvR(nFlatStart, MyN) * SlopeBreakThreshold * tempKPJ(nFlatStart) Then
                    Rp = Rps(nFlatStart) / (MyW.RES.EL(iMiddle) - MyW.RES.EL(nFlatStart - 1))
                    For i = iMiddle To nFlatStart
                        MyW.SpRI(i).Sp(MyN) = Rp * (MyW.RES.EL(iMiddle) - MyW.RES.EL(i)) / (MyW.RES.EL(iMiddle) - MyW.RES.EL(nFlatStart))
                        AdjustJsoilSpringPassivePressureFromI(MyW.SpRI(i), MyN, MyW.SpRJ(i), tempKPI(i), tempKPJ(i))
                    Next i
                End If
                FirstNode = nFlatStart + 1
            End If
            For i = FirstNode To MyW.Nd()
                MaxSlope = 2 * (Rps(i) - Rps(i - 1)) / (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) - MyW.SpRJ(i - 1).Sa(MyN)
                If MaxSlope > 0 Then
                    MyW.SpRI(i).Sp(MyN) = MaxSlope
                    AdjustJsoilSpringActivePressureFromI(MyW.SpRI(i), MyN, MyW.SpRJ(i), tempKPI(i), tempKPJ(i))
                End If
            Next i
            Dim LastiS As Integer
            LastiS = [iS]
            MyW.Nd()
            nFlatStart = MyW.Nd
            For i = [iS] To MyW.Nd()
                If (MyW.SpRI(i).SoilIndex(MyN) <> MyW.SpRJ(LastiS).SoilIndex(MyN)) Or (i = nFlatStart) Then
                    MyW.Smooth_SPRI_R_pass(MyN, LastiS, i, True, 10)
                    LastiS = i
                End If
            Next i

        End If

    End Sub


    ''' <summary>
    ''' Returns a step length as the smaller of 1/nF of the height above the wall point and 1/(3·nF)
    ''' of the horizontal offset. Example: TOPEL = 10, Y = 4, offset 9, nF = 6 gives Min(1, 0.5) =
    ''' 0.5. An nF of 0 yields an infinite or NaN step, since the division is floating-point.
    ''' </summary>
    Public Function RT_PassPT_Dx(ByRef TOPEL As Double, ByRef PTatWall As NODE, ByRef PT As Dpoint, ByRef nF As Integer) As Double
        RT_PassPT_Dx = Math.Min((TOPEL - PTatWall.Y) / nF, Math.Abs(PT.X - PTatWall.X) / (3 * nF))
    End Function

    ''' <summary>
    ''' Builds the ordered ground-surface polyline between x1 and x2 on the chosen side. The ends
    ''' are pinned to surface elevations from MOD_SVE.Y_Surface, and the result is densified so that
    ''' no piece exceeds roughly a fifth of the span.
    ''' </summary>
    Public Function StageSurfaceAssemblePointList(ByRef ST As Stage, ByRef MyW As WallInstance, ByRef x1 As Double, ByRef x2 As Double, ByRef LookDirect1 As Integer, ByRef MySide As Integer, ByRef P3 As Project3D_Deep) As List(Of Dpoint)

        StageSurfaceAssemblePointList = New List(Of Dpoint)

        Dim xmin_1 As Double = x1
        Dim xmax_2 As Double = x2
        Dim Ymin As Double
        Dim Ymax As Double

        Dim dx As Double

        ' The swap lets callers pass the bounds in either order; direction of travel is set by
        ' LookDirect1, not by argument order.
        If xmin_1 > xmax_2 Then
            Mod_Math.SwapValues(xmin_1, xmax_2)
        End If
        Ymin = MOD_SVE.Y_Surface(-1, xmin_1, ST, MyW, P3, False)
        Ymax = MOD_SVE.Y_Surface(-1, xmax_2, ST, MyW, P3, False)
        If MySide <= 0 Then
            StageSurfacePointListAddPTS(ST.SurfaceL, StageSurfaceAssemblePointList, xmin_1, xmax_2, Ymin, Ymax, LookDirect1)
        Else
            StageSurfacePointListAddPTS(ST.SurfaceR, StageSurfaceAssemblePointList, xmin_1, xmax_2, Ymin, Ymax, LookDirect1)
        End If
        ' Equal x1 and x2 give dx = 0, which SplitSurfacePointList treats as "do not split".
        dx = (xmax_2 - xmin_1) / 5
        SplitSurfacePointList(StageSurfaceAssemblePointList, dx)


    End Function

    ''' <summary>
    ''' Appends to VAL the start endpoint, the surface vertices inside [xmin, xmax] in LookDir1
    ''' order, and then the end endpoint. A positive LookDir1 runs from xmin to xmax; a negative one
    ''' runs backwards.
    ''' </summary>
    Public Sub StageSurfacePointListAddPTS(ByRef S() As Dpoint, ByRef VAL As List(Of Dpoint), ByRef xmin As Double, ByRef xmax As Double, ByRef Ymin As Double, ByRef Ymax As Double, ByRef LookDir1 As Integer)

        Dim n As Integer
        Dim LAdd As Dpoint
        n = S.GetUpperBound(0)

        If LookDir1 > 0 Then
            LAdd.X = xmin
            LAdd.Y = Ymin
            VAL.Add(LAdd)
        Else
            LAdd.X = xmax
            LAdd.Y = Ymax
            VAL.Add(LAdd)
        End If
        Dim ifrom As Integer
        If LookDir1 < 0 Then
            ' ifrom starts at 0, so this swap makes the loop run from the last vertex down to 0
            ' with step -1.
            Mod_Math.SwapValues(ifrom, n)
        End If
        For i = ifrom To n Step LookDir1
            ' Vertices strictly inside the range are always kept.
            If S(i).X > xmin And S(i).X < xmax Then
                VAL.Add(S(i))
            ElseIf S(i).X = xmin Then
                If S(i).Y <> Ymin Then
                    VAL.Add(S(i))
                End If
            ElseIf S(i).X = xmax Then
                If S(i).Y <> Ymax Then
                    VAL.Add(S(i))
                End If
            End If
        Next i
        If LookDir1 < 0 Then
            LAdd.X = xmin
            LAdd.Y = Ymin
            VAL.Add(LAdd)
        Else
            LAdd.X = xmax
            LAdd.Y = Ymax
            VAL.Add(LAdd)
        End If

    End Sub
    ''' <summary>
    ''' Densifies VAL in place: each segment whose Node_DistancePlan length exceeds DL is cut into
    ''' nSplit equal pieces. Lists with fewer than two points and a DL of 0 are returned unchanged.
    ''' </summary>
    Public Sub SplitSurfacePointList(ByRef VAL As List(Of Dpoint), ByRef DL As Double)
        Dim nSplit As Integer
        Dim iEND As Integer
        If VAL.Count <= 1 Then
            Exit Sub
        End If
        If DL = 0 Then
            Exit Sub
        End If
Ninit:
        ' The For bound is evaluated once, so after insertions the GoTo restarts the loop to pick
        ' up the new Count. iEND resumes at the original end point of the split segment, and the
        ' inserted points are not rechecked.
        For i = iEND To VAL.Count - 2
            Dim LP As Double
            Dim pTo As Dpoint
            Dim pAdd As Dpoint
            LP = Node_DistancePlan(VAL(i), VAL(i + 1))
            If LP > DL Then
                ' The quotient is rounded to an integer with a floor of 2. Example: LP = 7 and DL
                ' = 2 give 3.5, rounded to 4, so three points are inserted at the quarters. LP =
                ' 4.9 gives 2, leaving 2.45-long pieces.
                nSplit = LP / DL
                nSplit = Math.Max(nSplit, 2)
                pTo.X = VAL(i + 1).X
                pTo.Y = VAL(i + 1).Y
                For ii = 1 To (nSplit - 1)
                    pAdd.X = VAL(i).X + (pTo.X - VAL(i).X) * ii / nSplit
                    pAdd.Y = VAL(i).Y + (pTo.Y - VAL(i).Y) * ii / nSplit
                    VAL.Insert(i + ii, pAdd)
                Next ii
                iEND = i + nSplit
                GoTo Ninit
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Inserts the midpoint of VAL(i1) and VAL(i2) at the larger index, which falls between them
    ''' when they are adjacent.
    ''' </summary>
    Public Sub SplitSurfacePointMiddle(ByRef VAL As List(Of Dpoint), ByRef i1 As Integer, ByRef i2 As Integer)
        Dim pAdd As Dpoint
        pAdd.X = (VAL(i1).X + VAL(i2).X) * 0.5
        pAdd.Y = (VAL(i1).Y + VAL(i2).Y) * 0.5
        VAL.Insert(Math.Max(i1, i2), pAdd)
    End Sub
    Public Function SplitSurfacePointMiddle(ByRef VP1 As Dpoint, ByRef VP2 As Dpoint) As Dpoint

        Dim pAdd As Dpoint
        pAdd.X = (VP1.X + VP2.X) * 0.5
        pAdd.Y = (VP1.Y + VP2.Y) * 0.5
        SplitSurfacePointMiddle = pAdd

    End Function
    Public Sub Set_SoilForceArray(ByRef SUMFF() As Double, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef MyN As Integer)
        SUMFF(0) = 0

        Dim i As Integer
        If MySide <= 0 Then
            For i = 1 To MyW.Nd
                SUMFF(i) += SUMFF(i - 1) + 0.5 * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) * (MyW.SpLJ(i - 1).Sp(MyN) + MyW.SpLI(i).Sp(MyN))
            Next i
        Else
            For i = 1 To MyW.Nd
                SUMFF(i) += SUMFF(i - 1) + 0.5 * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) * (MyW.SpRJ(i - 1).Sp(MyN) + MyW.SpRI(i).Sp(MyN))
            Next i

        End If


    End Sub

    Public Sub Multiply_PassPressures(ByRef MyW As WallResults, ByRef MySide As Integer, ByRef MyN As Integer, ByRef m As Double)
        Dim j As Integer
        If MySide <= 0 Then
            For j = 0 To MyW.RES.EL.GetUpperBound(0)
                MyW.SpLI(j).Sp(MyN) *= m
                MyW.SpLJ(j).Sp(MyN) *= m
            Next
        Else
            For j = 0 To MyW.RES.EL.GetUpperBound(0)
                MyW.SpRI(j).Sp(MyN) *= m
                MyW.SpRJ(j).Sp(MyN) *= m
            Next
        End If
    End Sub

    ''' <summary>
    ''' Scales each node's passive pressure by the ratio of the wedge resultant RPS to the reference
    ''' resultant RPSF, then mirrors Sp into R.
    ''' </summary>
    Public Sub PassiveP_Slope_AdjustSoilPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef nExc As Double, ByRef R_Side As Integer, ByRef RPS() As Double, ByRef RPSF() As Double, ByRef MyST As Stage, ByRef xf() As Double, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)

        Dim i As Integer
        Dim Mlt As Double
        Dim bFlat As Boolean
        If R_Side = -1 Then
            For i = 0 To MyW.Nd
                ' Either resultant being non-positive zeroes both ends of the node. Example: RPS =
                ' 30 and RPSF = 40 give Mlt = 0.75.
                If (RPSF(i) > 0) And (RPS(i) > 0) Then
                    Mlt = RPS(i) / RPSF(i)
                    ' At node nExc (except the last node), the ratio of the node below is used
                    ' instead, or 0 if that node's RPSF is not positive.
                    If i = nExc And i < MyW.Nd Then
                        If RPSF(i + 1) > 0 Then
                            Mlt = RPS(i + 1) / RPSF(i + 1)
                        Else
                            Mlt = 0
                        End If
                    End If
                    ' Nodes that CheckFlat reports as flat keep their pressures unscaled, unless
                    ' the stage forces passive wedge scaling.
                    bFlat = CheckFlat(MyN, MyST, R_Side, xf(i), Winst, P3)
                    If MyST.WedgeSettings.Wedge_ForcePAS Then
                        bFlat = False
                    End If
                    If bFlat = False Then
                        MyW.SpLI(i).Sp(MyN) = MyW.SpLI(i).Sp(MyN) * Mlt
                        MyW.SpLJ(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN) * Mlt
                    Else
                        MyW.SpLI(i).Sp(MyN) = MyW.SpLI(i).Sp(MyN)
                        MyW.SpLJ(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN)
                    End If
                Else
                    MyW.SpLI(i).Sp(MyN) = 0
                    MyW.SpLJ(i).Sp(MyN) = 0
                End If
                MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN)
                MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).Sp(MyN)
            Next i
            i = MyW.Nd
            MyW.SpLJ(MyW.Nd).Sp(MyN) = 0
            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN)
            MyW.SpLJ(i).R(MyN) = MyW.SpLI(i).Sp(MyN) 'sli from 2 
        Else
            For i = 0 To MyW.Nd
                If (RPSF(i) > 0) And (RPS(i) > 0) Then
                    Mlt = RPS(i) / RPSF(i)
                    If i = nExc And i < MyW.Nd Then
                        If RPSF(i + 1) > 0 Then
                            Mlt = RPS(i + 1) / RPSF(i + 1)
                        Else
                            Mlt = 0
                        End If
                    End If
                    bFlat = CheckFlat(MyN, MyST, R_Side, xf(i), Winst, P3)
                    If MyST.WedgeSettings.Wedge_ForcePAS Then
                        bFlat = False
                    End If
                    If bFlat = False Then
                        MyW.SpRI(i).Sp(MyN) = MyW.SpRI(i).Sp(MyN) * Mlt
                        MyW.SpRJ(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN) * Mlt
                    Else
                        MyW.SpRI(i).Sp(MyN) = MyW.SpRI(i).Sp(MyN)
                        MyW.SpRJ(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN)
                    End If
                Else
                    MyW.SpRI(i).Sp(MyN) = 0
                    MyW.SpRJ(i).Sp(MyN) = 0
                End If
                MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sp(MyN)
                MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).Sp(MyN)
            Next i
            i = MyW.Nd
            MyW.SpRJ(MyW.Nd).Sp(MyN) = 0
            MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sp(MyN)
            MyW.SpRJ(i).R(MyN) = MyW.SpRI(i).Sp(MyN) 'sli from 2 
        End If

    End Sub

    Public Sub PassiveP_Slope_LimitPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef R_Side As Integer, ByRef SPImax() As Double, ByRef SPJmax() As Double)

        Dim i As Integer

        If R_Side = -1 Then
            For i = 0 To MyW.Nd
                MyW.SpLI(i).Sp(MyN) = Math.Min(MyW.SpLI(i).Sp(MyN), SPImax(i))
                MyW.SpLJ(i).Sp(MyN) = Math.Min(MyW.SpLJ(i).Sp(MyN), SPJmax(i))
                MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN)
                MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).Sp(MyN)
            Next i
            i = MyW.Nd
            MyW.SpLJ(MyW.Nd).Sp(MyN) = 0
            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN)
            MyW.SpLJ(i).R(MyN) = MyW.SpLI(i).Sp(MyN) 'sli from 2 
        Else
            For i = 0 To MyW.Nd
                MyW.SpRI(i).Sp(MyN) = Math.Min(MyW.SpRI(i).Sp(MyN), SPImax(i))
                MyW.SpRJ(i).Sp(MyN) = Math.Min(MyW.SpRJ(i).Sp(MyN), SPJmax(i))
                MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sp(MyN)
                MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).Sp(MyN)
            Next i
        End If


    End Sub


    ''' <summary>
    ''' Re-derives node pressures from resultant increments, falling back to plain RPS/RPSF scaling.
    ''' Because J(i-1) is updated before node i is processed, each node builds on the already
    ''' adjusted value above.
    ''' </summary>
    Public Sub PassiveP_Slope_AdjustSoilPressuresNetMethod(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef R_Side As Integer, ByRef RPS() As Double, ByRef RPSF() As Double)

        Dim i As Integer
        Dim dRp As Double
        Dim Rp_as As Double
        Dim Sp As Double

        If R_Side = -1 Then
            i = 0
            ' The top node carries no passive pressure in this method.
            MyW.SpLI(i).Sp(MyN) = 0
            MyW.SpLJ(i).Sp(MyN) = 0
            For i = 1 To MyW.Nd
                If RPSF(i) > 0 Then
                    dRp = RPS(i) - RPS(i - 1)
                    Rp_as = Math.Max(2 * dRp / (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) - MyW.SpLJ(i - 1).Sp(MyN), 0)
                    Sp = MyW.SpLI(i).Sp(MyN)
                    If Rp_as > 0 Then
                        ' The increment-based value is rejected when it is below 60% of the scaled
                        ' pressure. Example: Sp = 10 and ratio 0.8: Rp_as = 4 gives 0.4 < 0.48, so
                        ' Sp becomes 8; Rp_as = 6 is kept. An Sp of 0 makes the quotient infinite,
                        ' so Rp_as is taken.
                        If Rp_as / Sp < 0.6 * RPS(i) / RPSF(i) Then
                            MyW.SpLI(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                        Else
                            MyW.SpLI(i).Sp(MyN) = Rp_as
                        End If
                    Else
                        MyW.SpLI(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                    End If
                    ' Within one soil the J end matches I. At a layer boundary J is scaled on its
                    ' own, keeping the pressure jump.
                    If MyW.SpLJ(i).SoilIndex(MyN) = MyW.SpLI(i).SoilIndex(MyN) Then
                        MyW.SpLJ(i).Sp(MyN) = MyW.SpLI(i).Sp(MyN)
                    Else
                        MyW.SpLJ(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                    End If
                Else
                    MyW.SpLI(i).Sp(MyN) = 0
                    MyW.SpLJ(i).Sp(MyN) = 0
                End If
            Next i
        Else
            i = 0
            MyW.SpRI(i).Sp(MyN) = 0
            MyW.SpRJ(i).Sp(MyN) = 0
            For i = 1 To MyW.Nd
                If RPSF(i) > 0 Then
                    dRp = RPS(i) - RPS(i - 1)
                    Rp_as = Math.Max(2 * dRp / (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) - MyW.SpRJ(i - 1).Sp(MyN), 0)
                    Sp = MyW.SpRI(i).Sp(MyN)
                    If Rp_as > 0 Then
                        If Rp_as / Sp < 0.6 * RPS(i) / RPSF(i) Then
                            MyW.SpRI(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                        Else
                            MyW.SpRI(i).Sp(MyN) = Rp_as
                        End If
                    Else
                        MyW.SpRI(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                    End If
                    If MyW.SpRJ(i).SoilIndex(MyN) = MyW.SpRI(i).SoilIndex(MyN) Then
                        MyW.SpRJ(i).Sp(MyN) = MyW.SpRI(i).Sp(MyN)
                    Else
                        MyW.SpRJ(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                    End If
                Else
                    MyW.SpRI(i).Sp(MyN) = 0
                    MyW.SpRJ(i).Sp(MyN) = 0
                End If
            Next i

        End If

    End Sub

    ''' <summary>
    ''' Replaces a J pressure below the first passive nodes with a linear interpolation of its
    ''' neighbours when it exceeds Rankine Kp × Flimit. The neighbours must lie in one soil with a
    ''' positive pressure above. Node range comes from RPS's upper bound.
    ''' </summary>
    Public Sub PassiveP_Slope_Wedge_SmoothSpikes(ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef Flimit As Double, ByRef MyW As WallResults, ByRef RPS() As Double)

        Dim i As Integer
        Dim iPassive As Integer
        Dim nTotNd As Integer
        Dim nNegStart As Integer
        Dim MaxP As Double
        Dim Fl_kP As Double
        nTotNd = RPS.GetUpperBound(0)
        ' Count the first passive nodes (at most ten)
        For i = 0 To nTotNd
            If RPS(i) > 0 Then
                ' The count includes every positive RPS entry, not only contiguous ones. Reaching
                ' 10 makes it 11, so scanning starts at node 12 at the latest.
                iPassive = iPassive + 1
                If iPassive = 10 Then
                    iPassive = 11
                    Exit For
                End If
            End If
        Next i

        ' --- Too few nodes left below the passive start, exit ---
        If iPassive + 1 >= nTotNd Then
            Exit Sub
        End If
        ' The scan starts one node past the count, and stops one node short of the end because
        ' node i+1 is read.
        nNegStart = iPassive + 1
        If R_SIDE = 1 Then
            For i = nNegStart To nTotNd - 1
                If (MyW.SpRJ(i - 1).SoilIndex(MyN) = MyW.SpRI(i + 1).SoilIndex(MyN) AndAlso MyW.SpRJ(i - 1).Sp(MyN) > 0) Then
                    Dim t As Double
                    t = MyW.SvR(i, MyN) - MyW.SvR(i - 1, MyN)
                    Fl_kP = Rankine_Kp(MyW.SpRI(i).Fr(MyN), True)
                    MaxP = MyW.SpRJ(i - 1).Sp(MyN)
                    ' Interpolation is at EL(i) between (EL(i-1), J(i-1)) and (EL(i+1), I(i+1)).
                    ' I(i) is then set equal so the node carries no jump.
                    If MyW.SpRJ(i).Sp(MyN) > Fl_kP * Flimit Then
                        MyW.SpRJ(i).Sp(MyN) = Find_VALinBetweenX(MyW.RES.EL(i), MyW.RES.EL(i - 1), MyW.SpRJ(i - 1).Sp(MyN), MyW.RES.EL(i + 1), MyW.SpRI(i + 1).Sp(MyN))
                        MyW.SpRI(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN)
                    End If
                End If



            Next i


        Else

            For i = nNegStart To nTotNd - 1
                If MyW.SpLJ(i - 1).SoilIndex(MyN) = MyW.SpLI(i + 1).SoilIndex(MyN) AndAlso MyW.SpLJ(i - 1).Sp(MyN) > 0 Then
                    ' --- Smooth the spike with a linear interpolation ---
                    Dim t As Double
                    t = MyW.SvL(i, MyN) - MyW.SvL(i - 1, MyN)
                    Dim kp As Double
                    kp = Rankine_Kp(MyW.SpLI(i).Fr(MyN), True)
                    MaxP = MyW.SpLJ(i - 1).Sp(MyN)
                    If MyW.SpLJ(i).Sp(MyN) > kp * Flimit Then
                        MyW.SpLJ(i).Sp(MyN) = Find_VALinBetweenX(MyW.RES.EL(i), MyW.RES.EL(i - 1), MyW.SpLJ(i - 1).Sp(MyN), MyW.RES.EL(i + 1), MyW.SpLI(i + 1).Sp(MyN))
                        MyW.SpLI(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN)
                    End If
                End If
            Next i

        End If

    End Sub

    Public Sub PassiveP_NoiseAdaptiveSmoothing(ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef MyW As WallResults)

        ' Parameters
        Dim nNodes As Integer = MyW.Nd
        Dim nWindowSize As Integer = 10 ' Rolling average window size
        Dim nLFSW As Integer = 20 ' Local fitting sliding window size. Must be divisible by nWindowSize IMPORTANT
        Dim NoiseThreshold As Double = 0.3 '30% maybe worth increasing
        ' k stays -1 when no J pressure is positive, and the routine then does nothing.
        Dim k As Integer = -1
        For i = 0 To nNodes
            If R_SIDE = 1 Then
                If MyW.SpRJ(i).Sp(MyN) > 0 Then
                    k = i
                    Exit For
                End If
            Else
                If MyW.SpLJ(i).Sp(MyN) > 0 Then
                    k = i
                    Exit For
                End If
            End If
        Next i
        If k = -1 Then Exit Sub
        Dim Noise_Profile(nNodes) As Double

        ' Each 10-node window stores its coefficient of variation (sample standard deviation /
        ' mean) at its centre node. Example: mean 10 and std 2 give 0.2. Centres never reached
        ' keep 0.
        For i = k To nNodes - nWindowSize
            Dim subset(nWindowSize - 1) As Double
            For j = 0 To nWindowSize - 1
                If R_SIDE = 1 Then
                    subset(j) = MyW.SpRJ(i + j).Sp(MyN)
                Else
                    subset(j) = MyW.SpLJ(i + j).Sp(MyN)
                End If
            Next
            Dim mean As Double = 0
            For j = 0 To nWindowSize - 1
                mean += subset(j)
            Next
            mean /= nWindowSize

            Dim variance As Double = 0
            For j = 0 To nWindowSize - 1
                variance += (subset(j) - mean) ^ 2
            Next
            variance /= (nWindowSize - 1)
            ' Near-zero means are recorded as zero noise to avoid dividing by a tiny value.
            If mean > 0.001 Then
                Noise_Profile(i + nWindowSize \ 2) = Math.Sqrt(variance) / mean
            Else
                Noise_Profile(i + nWindowSize \ 2) = 0
            End If

        Next

        ' --- Second Pass: Apply Smoothing and Reconstruction ---
        For i = k + nLFSW \ 2 To nNodes - nLFSW \ 2
            Dim useLocalFitting As Boolean = True
            Dim soilIndexRef As Integer
            If R_SIDE = 1 Then
                soilIndexRef = MyW.SpRJ(i).SoilIndex(MyN)
                ' The fit is only applied when all 21 nodes from i-10 to i+10 share the centre's
                ' soil index, so no layer boundary is smoothed across.
                For j = i - nLFSW \ 2 To i + nLFSW \ 2
                    If MyW.SpRJ(j).SoilIndex(MyN) <> soilIndexRef Then
                        useLocalFitting = False
                        Exit For
                    End If
                Next
            Else
                soilIndexRef = MyW.SpLJ(i).SoilIndex(MyN)
                For j = i - nLFSW \ 2 To i + nLFSW \ 2
                    If MyW.SpLJ(j).SoilIndex(MyN) <> soilIndexRef Then
                        useLocalFitting = False
                        Exit For
                    End If
                Next
            End If

            If useLocalFitting Then
                ' Smoothing runs in place from the top down, so later windows see values already
                ' changed at earlier centres.
                If Noise_Profile(i) < NoiseThreshold Then
                    ApplyLinearFittingPassiveSprings(MyW, MyN, R_SIDE, i, nLFSW)
                Else
                    ApplyRollingAveragePassiveSprings(MyW, MyN, R_SIDE, i, nLFSW)
                End If
            End If
        Next
        ' Same-soil nodes copy J into I. At layer boundaries AdjustJsoilSpringPassivePressureFromI
        ' is called with unit factors instead.
        For i = k To nNodes
            If R_SIDE = 1 Then
                If MyW.SpRI(i).SoilIndex(MyN) = MyW.SpRJ(i).SoilIndex(MyN) Then
                    MyW.SpRI(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN)
                Else
                    AdjustJsoilSpringPassivePressureFromI(MyW.SpRI(i), MyN, MyW.SpRJ(i), 1.0, 1.0)
                End If
            Else
                If MyW.SpLI(i).SoilIndex(MyN) = MyW.SpLJ(i).SoilIndex(MyN) Then
                    MyW.SpLI(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN)
                Else
                    AdjustJsoilSpringPassivePressureFromI(MyW.SpLI(i), MyN, MyW.SpLJ(i), 1.0, 1.0)
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Fits a least-squares line of J pressure against elevation over windowSize nodes starting
    ''' halfWindow above the centre (the node at centre+halfWindow is not included), and evaluates
    ''' it at the centre.
    ''' </summary>
    Private Sub ApplyLinearFittingPassiveSprings(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef centerIndex As Integer, ByRef windowSize As Integer)
        ' Determine the range of indices for the local window
        Dim halfWindow As Integer = windowSize \ 2
        Dim startIdx As Integer = centerIndex - halfWindow
        Dim endIdx As Integer = centerIndex + halfWindow

        ' Create arrays for x and y values in the local window
        Dim xValues(windowSize - 1) As Double
        Dim yValues(windowSize - 1) As Double

        For k = 0 To windowSize - 1
            xValues(k) = MyW.RES.EL(startIdx + k)
            If R_SIDE = 1 Then
                yValues(k) = MyW.SpRJ(startIdx + k).Sp(MyN)
            Else
                yValues(k) = MyW.SpLJ(startIdx + k).Sp(MyN)
            End If
        Next

        ' Initialize variables for the linear regression calculation
        Dim sumX As Double = 0
        Dim sumY As Double = 0
        Dim sumXY As Double = 0
        Dim sumXX As Double = 0

        ' Perform the linear regression calculations to fit a line to the local window data
        For k = 0 To windowSize - 1
            sumX += xValues(k)
            sumY += yValues(k)
            sumXY += xValues(k) * yValues(k)
            sumXX += xValues(k) * xValues(k)
        Next

        ' If every elevation in the window is equal, both numerator and denominator are 0, so the
        ' slope is NaN. The comparison below is then false and nothing is replaced.
        Dim slope As Double = (windowSize * sumXY - sumX * sumY) / (windowSize * sumXX - sumX * sumX)
        Dim intercept As Double = (sumY - slope * sumX) / windowSize

        ' Replace the local data with the predicted values from the local window's linear model
        Dim fittedValue As Double = slope * MyW.RES.EL(centerIndex) + intercept
        ' Example: neighbours 4 and 6 average 5; a centre of 12 exceeds 10 and a fitted value of 6
        ' is below 12, so 6 is written. Only the J end changes here.
        If R_SIDE = 1 Then
            Dim centerValue As Double = MyW.SpRJ(centerIndex).Sp(MyN)
            Dim adjacentAverage As Double = (MyW.SpRJ(centerIndex - 1).Sp(MyN) + MyW.SpRJ(centerIndex + 1).Sp(MyN)) / 2.0
            ' Only replace if the center value is significantly higher than the local adjacent values,
            ' and the fitted value is lower than the center (the noise creates a spike).
            If centerValue > 2 * adjacentAverage And fittedValue < centerValue Then
                MyW.SpRJ(centerIndex).Sp(MyN) = fittedValue
            End If
        Else
            Dim centerValue As Double = MyW.SpLJ(centerIndex).Sp(MyN)
            Dim adjacentAverage As Double = (MyW.SpLJ(centerIndex - 1).Sp(MyN) + MyW.SpLJ(centerIndex + 1).Sp(MyN)) / 2.0
            ' Only replace if the center value is significantly higher than the local adjacent values,
            ' and the fitted value is lower than the center (the noise creates a spike).
            If centerValue > 2 * adjacentAverage And fittedValue < centerValue Then
                MyW.SpLJ(centerIndex).Sp(MyN) = fittedValue
            End If
        End If
    End Sub
End Module
