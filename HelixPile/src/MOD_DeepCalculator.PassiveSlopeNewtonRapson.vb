' Computes the passive resistance on a sloping side of a wall and reshapes the wall's passive
' pressure profile to match it. For each wall node below the ground at the wall,
' Calculate_PassiveP_Slope_Wall_NewtonRapsonOpt asks Calculate_RpassAtElevationNewton for the
' smallest trial wedge resistance. That function finds it by scanning surface points in front of
' the wall and then bisecting near the best one. The sub also builds a level-ground Rankine
' pressure profile and its running total, then passes both to a pressure-rating or a net
' adjustment routine, with optional scaling and smoothing and a final limit step. R_Side selects
' mirrored left or right code paths.
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_StageClass
Imports HelixPile.MODsoils
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_3D_Project

Partial Module MOD_DeepCalculator

#Region "PASS SURFACE WEDGES"

    'Main sub that determines final modifications to the passive pressure array incase one side is on a slope
    Public Sub Calculate_PassiveP_Slope_Wall_NewtonRapsonOpt(ByVal MyN As Integer, ByVal R_Side As Integer, ByRef myW As WallResults, ByRef GWT As MODwater.GroundWaterStageData,
                                                             ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As Boring, ByVal PlaceInArray As Boolean, ByRef PP() As Double, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                                                             ByRef DS As DesignSection, ByRef UseOptimizationB As Boolean, ByRef UseCustomLineMode As Boolean, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
        Dim i As Double 'index
        Dim dArea As Double
        Dim SurfEl As Double
        Dim iStart As Integer
        ' Relative tolerance for the search: refinement stops once the best resistance changes by
        ' less than 0.05 percent between accepted passes.
        Dim TOLER As Double = 0.0005
        Dim MyNd As Double = myW.Nd
        Dim RxCrit() As Double
        Dim Rp() As Double
        ' Per-node arrays with indices 0 to Nd, one entry for each wall node.
        ReDim RxCrit(MyNd)
        ReDim Rp(MyNd)

        Dim WaterElL As Double
        Dim WaterElR As Double
        ' Water levels on both sides at the wall X; the left branch uses WaterElL and the right
        ' branch uses WaterElR.
        MyST.GetLeftRightWaterElev(WaterElL, WaterElR, myW.RES.x)

        Dim TopEl As Double
        Dim PTatWall As New NODE(False)

        ' On the left side, the last left-surface point is the ground at the wall. On the right
        ' side, the first right-surface point is.
        If R_Side <= 0 Then
            TopEl = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            PTatWall.X = myW.RES.x
        Else
            TopEl = MyST.SurfaceR(0).Y
            PTatWall.X = MyST.SurfaceR(0).X
        End If

        ' Node index at the ground surface, clamped to 0 when the lookup returns a negative index.
        iStart = MOD_Walls.Find_iAtEL(myW, TopEl)
        iStart = Math.Max(iStart, 0)

        Dim PTcrit() As Dpoint
        Dim RpCum() As Double
        Dim PPi() As Double
        Dim PPj() As Double
        Dim PPiMax() As Double
        Dim PPjMax() As Double
        Dim stZero As Stage
        Dim KpI() As Double
        Dim KpJ() As Double
        Dim MaxSurfEl As Double
        Dim SigV As Double
        Dim ELstartX As Double
        Dim ELendX As Double
        Dim SoilForce As Double
        Dim LevelGroundRp As Double = 0
        Dim XsurfR As Double
        Dim SoilForceArr() As Double
        Dim ScaleFactor As Double
        Dim cz1 As Integer

        ' Nodes at or above the ground surface carry no wedge resistance.
        For i = 0 To iStart
            Rp(i) = 0
        Next

        ReDim PTcrit(myW.Nd)

        If R_Side <= 0 Then
            For i = iStart + 1 To myW.Nd
                PTatWall.Y = myW.RES.EL(i)

                If myW.SpLI(i).SoilIndex(MyN) <> myW.SpLJ(i).SoilIndex(MyN) Then
                    PTatWall.Y += 0.00000001
                End If

                ' The wedge uses the weaker friction of the two ends, for example 30 degrees when
                ' the ends have 30 and 34. RxCrit keeps the X of the critical surface point for
                ' the pressure-rating method.
                Rp(i) = CDbl(Calculate_RpassAtElevationNewton(MyN, myW, GWT, PTatWall, TopEl, R_Side, MyST, MySTF, MyB, MySoils, tempUserCode, DS, UseCustomLineMode, Math.Min(myW.SpLI(i).Fr(MyN), myW.SpLJ(i).Fr(MyN)), TOLER, PTcrit(i), Winst, P3))
                RxCrit(i) = PTcrit(i).X
            Next
        Else
            For i = iStart + 1 To myW.Nd
                PTatWall.Y = myW.RES.EL(i)

                If myW.SpRI(i).SoilIndex(MyN) <> myW.SpRJ(i).SoilIndex(MyN) Then
                    PTatWall.Y += 0.00000001
                End If

                Rp(i) = CDbl(Calculate_RpassAtElevationNewton(MyN, myW, GWT, PTatWall, TopEl, R_Side, MyST, MySTF, MyB, MySoils, tempUserCode, DS, UseCustomLineMode, Math.Min(myW.SpRI(i).Fr(MyN), myW.SpRJ(i).Fr(MyN)), TOLER, PTcrit(i), Winst, P3))
                RxCrit(i) = PTcrit(i).X
            Next
        End If

        Call Resist_Kp(MyN, myW, R_Side)

        ReDim RpCum(myW.Nd)
        ReDim PPi(myW.Nd)
        ReDim PPj(myW.Nd)
        ReDim PPiMax(myW.Nd)
        ReDim PPjMax(myW.Nd)
        stZero = New Stage
        ReDim KpI(myW.Nd)
        ReDim KpJ(myW.Nd)

        ' Captured before any pressure adjustment; the final step compares it with the
        ' level-ground total at the bottom node.
        SoilForce = MOD_NL.SoilForceOnWallSide(myW, MyN, 0, myW.Nd, True, R_Side, False, 0)

        If R_Side = -1 Then
            SurfEl = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            MaxSurfEl = SurfEl
            For i = 1 To MyST.SurfaceL.GetUpperBound(0)
                MaxSurfEl = Math.Max(MaxSurfEl, MyST.SurfaceL(i).Y)
            Next

            ' The level-ground resistance is only computed when the active wall top lies below the
            ' ground at the wall.
            If MyST.WallTopActive < SurfEl Then
                LevelGroundRp = PassiveP_LevelGround(MyN, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X, SurfEl, MyST.WallTopActive, 0.25, DS, ELstartX, ELendX, Winst, WaterElL, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
            End If

            'level ground at the surface next to the wall
            ReDim stZero.SurfaceL(1)
            ' stZero is a blank stage with only a flat two-point surface at SurfEl spanning the
            ' original surface's X range, so SVE returns the vertical stress for level ground at
            ' the wall.
            stZero.SurfaceL(0).X = MyST.SurfaceL(0).X
            stZero.SurfaceL(0).Y = SurfEl
            stZero.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            stZero.SurfaceL(1).Y = SurfEl

            For i = 0 To myW.Nd
                If myW.RES.EL(i) <= SurfEl Then
                    ' Rankine coefficient; for a friction of 30 degrees, sin = 0.5 and Kp = 1.5 /
                    ' 0.5 = 3. Nodes above SurfEl keep zero pressure.
                    KpI(i) = (1 + Math.Sin(myW.SpLI(i).Fr(MyN))) / (1 - Math.Sin(myW.SpLI(i).Fr(MyN)))
                    SigV = MOD_SVE.SVE(P3.Slabs, MyN, myW.RES.x, myW.RES.EL(i), WaterElL, myW.WpresL(i, MyN), stZero, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    PPi(i) = SigV * KpI(i) + 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(KpI(i))
                    KpJ(i) = (1 + Math.Sin(myW.SpLJ(i).Fr(MyN))) / (1 - Math.Sin(myW.SpLJ(i).Fr(MyN)))
                    PPj(i) = SigV * KpJ(i) + 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(KpJ(i))
                End If
            Next

            'level ground at the highest surface point
            If MaxSurfEl >= SurfEl Then
                ' MaxSurfEl starts at SurfEl, so this block runs every time. The flat surface is
                ' raised to the highest surface point, and the resulting PPiMax and PPjMax
                ' profiles feed the limit step at the end. ELstartX and ELendX hold values only
                ' when PassiveP_LevelGround ran above.
                stZero.SurfaceL(0).X = MyST.SurfaceL(0).X
                stZero.SurfaceL(0).Y = MaxSurfEl
                stZero.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
                stZero.SurfaceL(1).Y = MaxSurfEl

                For i = 0 To myW.Nd
                    If myW.RES.EL(i) <= MaxSurfEl Then
                        KpI(i) = ReturnKP_LevelGround(myW.SpLI(i).Fr(MyN), Winst, MyST, ELstartX, ELendX)
                        SigV = MOD_SVE.SVE(P3.Slabs, MyN, myW.RES.x, myW.RES.EL(i), WaterElL, myW.WpresL(i, MyN), stZero, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        PPiMax(i) = SigV * KpI(i) + 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(KpI(i))
                        KpJ(i) = ReturnKP_LevelGround(myW.SpLJ(i).Fr(MyN), Winst, MyST, ELstartX, ELendX)
                        PPjMax(i) = SigV * KpJ(i) + 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(KpJ(i))
                    End If
                Next
            End If

            RpCum(0) = 0
            For i = 1 To myW.Nd
                ' Trapezoid area of one element, from the J-end pressure at the upper node to the
                ' I-end pressure at the lower node. Elevations 10 to 9 with pressures 0 and 20
                ' give 1 × 20 / 2 = 10.
                dArea = (myW.RES.EL(i - 1) - myW.RES.EL(i)) * (PPj(i - 1) + PPi(i)) / 2
                RpCum(i) = RpCum(i - 1) + dArea
            Next

            ' The level-ground resistance is added as a constant offset from the excavation node
            ' down to the bottom.
            If LevelGroundRp > 0 Then
                For i = myW.RES.iExc(MyN) To myW.Nd
                    RpCum(i) += LevelGroundRp
                Next
            End If
        Else
            SurfEl = MyST.SurfaceR(0).Y
            MaxSurfEl = SurfEl
            For i = 1 To MyST.SurfaceR.GetUpperBound(0)
                MaxSurfEl = Math.Max(MaxSurfEl, MyST.SurfaceR(i).Y)
            Next

            If MyST.WallTopActive < MyST.SurfaceR(0).Y Then
                LevelGroundRp = PassiveP_LevelGround(MyN, MyST.SurfaceR(0).X, MyST.SurfaceR(0).Y, MyST.WallTopActive, 0.25, DS, ELstartX, ELendX, Winst, WaterElR, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
            End If

            'level ground at the surface next to the wall
            ReDim stZero.SurfaceR(1)
            stZero.SurfaceR(0).X = MyST.SurfaceR(0).X
            stZero.SurfaceR(0).Y = SurfEl
            stZero.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            stZero.SurfaceR(1).Y = SurfEl

            ' On the right side, vertical stress is taken at the first right-surface point's X
            ' rather than at the wall X.
            XsurfR = MyST.SurfaceR(0).X
            For i = 0 To myW.Nd
                If myW.RES.EL(i) <= SurfEl Then
                    KpI(i) = (1 + Math.Sin(myW.SpRI(i).Fr(MyN))) / (1 - Math.Sin(myW.SpRI(i).Fr(MyN)))
                    SigV = MOD_SVE.SVE(P3.Slabs, MyN, XsurfR, myW.RES.EL(i), WaterElR, myW.WpresR(i, MyN), stZero, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    PPi(i) = SigV * KpI(i) + 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(KpI(i))
                    KpJ(i) = (1 + Math.Sin(myW.SpRJ(i).Fr(MyN))) / (1 - Math.Sin(myW.SpRJ(i).Fr(MyN)))
                    PPj(i) = SigV * KpJ(i) + 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(KpJ(i))
                End If
            Next

            'level ground at the highest surface point
            If MaxSurfEl >= SurfEl Then
                stZero.SurfaceR(0).X = MyST.SurfaceR(0).X
                stZero.SurfaceR(0).Y = MaxSurfEl
                stZero.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
                stZero.SurfaceR(1).Y = MaxSurfEl

                For i = 0 To myW.Nd
                    If myW.RES.EL(i) <= MaxSurfEl Then
                        KpI(i) = ReturnKP_LevelGround(myW.SpRI(i).Fr(MyN), Winst, MyST, ELstartX, ELendX)
                        SigV = MOD_SVE.SVE(P3.Slabs, MyN, XsurfR, myW.RES.EL(i), WaterElR, myW.WpresR(i, MyN), stZero, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        PPiMax(i) = SigV * KpI(i) + 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(KpI(i))
                        KpJ(i) = ReturnKP_LevelGround(myW.SpRJ(i).Fr(MyN), Winst, MyST, ELstartX, ELendX)
                        PPjMax(i) = SigV * KpJ(i) + 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(KpJ(i))
                    End If
                Next
            End If

            RpCum(0) = 0
            ' Integration starts just below the node at SurfEl, so entries at and above it stay
            ' zero.
            For i = Math.Max(MOD_Walls.Find_iAtEL(myW, SurfEl), 0) + 1 To myW.Nd
                dArea = (myW.RES.EL(i - 1) - myW.RES.EL(i)) * (PPj(i - 1) + PPi(i)) / 2
                RpCum(i) = RpCum(i - 1) + dArea
            Next

            If LevelGroundRp > 0 Then
                For i = myW.RES.iExc(MyN) To myW.Nd
                    RpCum(i) += LevelGroundRp
                Next
            End If
        End If

        ' The pressure-rating method also needs iStart and the critical surface X values. The net
        ' method is followed by a scale-down check and optional smoothing.
        If MyST.WedgeSettings.UsePressureRatingMethod Then
            PassiveP_Slope_AdjustSoilPressures(MyN, myW, iStart, R_Side, Rp, RpCum, MyST, RxCrit, Winst, P3)
        Else
            PassiveP_Slope_AdjustSoilPressuresNetMethod(MyN, myW, R_Side, Rp, RpCum)

            ReDim SoilForceArr(myW.Nd)
            Set_SoilForceArray(SoilForceArr, myW, R_Side, MyN)
            ' If the adjusted soil force at the bottom exceeds the wedge resistance, all passive
            ' pressures are scaled down; for example, 120 against 100 gives a factor of 0.8333.
            If Math.Round(SoilForceArr(myW.Nd), 3) > Math.Round(Rp(myW.Nd), 3) Then
                ScaleFactor = Rp(myW.Nd) / SoilForceArr(myW.Nd)
                Multiply_PassPressures(myW, R_Side, MyN, ScaleFactor)
            End If

            If MyST.WedgeSettings.SmoothPassivePressures Then
                ' The smoothing steps run in a fixed order: spikes (with cz1 = 3), then noise,
                ' then layers, then bottom-up fitting.
                cz1 = 3
                PassiveP_Slope_Wedge_SmoothSpikes(MyN, R_Side, cz1, myW, Rp)
                PassiveP_NoiseAdaptiveSmoothing(MyN, R_Side, myW)
                PassiveP_AdaptiveLayerSmoothing(MyN, R_Side, myW)
                Call PassiveP_BottomUpNoiseFitting(myW, MyN, R_Side)
            End If
        End If

        ' The limit step runs only when the soil force measured before adjustment equals the
        ' level-ground total to four decimals.
        If Math.Round(SoilForce, 4) = Math.Round(RpCum(myW.Nd), 4) Then
            PassiveP_Slope_LimitPressures(MyN, myW, R_Side, PPiMax, PPjMax)
        End If

    End Sub

    Public Function Calculate_RpassAtElevationNewton(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByRef PTatWall As NODE, ByRef TOPEL As Double,
                                               ByRef R_Side As Integer, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                                               ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef FRrad As Double, ByRef TOLER As Double, ByRef PTcrit As Dpoint, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep) As Object
        ' Stays 0 on every failure path; the value is returned as Object and the caller converts
        ' it with CDbl.
        Dim Result As Double = 0
        Dim ERRX As Integer = 0
        Dim FoundValid As Boolean = False
        Dim Rpscrit As Double = 0
        Dim CompareRp As Double
        Dim MinFactor As Double
        Dim MaxFactor As Double
        Dim dx As Double
        Dim IterCount As Double = 20

        ' With settings of 0.75 and 0, MaxFactor becomes 0.75, then 0.85 because it equals
        ' MinFactor, then 1.0625 after the 1.25 widening.
        MinFactor = MyST.WedgeSettings.Wedge_PASmin
        MaxFactor = MyST.WedgeSettings.Wedge_PASmax
        If MinFactor = 0 Then
            MinFactor = 0.75
        End If
        MaxFactor = Math.Max(MaxFactor, MinFactor)
        If MaxFactor = MinFactor Then
            MaxFactor = MinFactor + 0.1
        End If
        MaxFactor = Math.Max(MinFactor, 1.25 * MaxFactor)

        ' Depth of the trial point below the ground at the wall.
        Dim H As Double = TOPEL - PTatWall.Y
        Dim XStart As Double
        Dim XEnd As Double
        Dim iMin As Integer = -1
        Dim Attempts As Integer = 0
        Dim SurfacePts As List(Of Dpoint)
        Dim RpList As List(Of Double)
        Dim idx As Integer
        Dim MinRp As Double
        Dim iBest As Integer
        Dim iNext As Integer
        Dim PtA As Dpoint
        Dim PtB As Dpoint
        Dim PtMid As Dpoint
        Dim MaxIter As Integer
        Dim Iter As Integer
        Dim MinIter As Integer
        Dim PtLeft As Dpoint
        Dim PtRight As Dpoint
        Dim RpLeft As Double
        Dim RpRight As Double

        'search the surface points in front of the wall for the smallest passive resistance
        Do
            ' The horizontal reach of a Rankine passive wedge is H*tan(45 + phi/2). With H = 4 and
            ' phi = 30 degrees, tan 60 = 1.732, giving a search range of 5.20 to 7.36 from the
            ' wall, outward on the chosen side.
            XStart = H * MinFactor * Math.Tan(Math.PI / 4 + FRrad / 2)
            XEnd = H * MaxFactor * Math.Tan(Math.PI / 4 + FRrad / 2)
            If R_Side <= 0 Then
                XStart = PTatWall.X - XStart
                XEnd = PTatWall.X - XEnd
            Else
                XStart = PTatWall.X + XStart
                XEnd = PTatWall.X + XEnd
            End If

            SurfacePts = New List(Of Dpoint)
            SurfacePts = StageSurfaceAssemblePointList(MyST, Winst, XStart, XEnd, R_Side, R_Side, P3)
            RpList = New List(Of Double)

            For idx = 0 To SurfacePts.Count - 1
                ' A trial counts as valid only when ERRX > 1. Invalid trials are stored as -1 so
                ' RpList stays aligned with SurfacePts.
                dx = RT_PassPT_Dx(TOPEL, PTatWall, SurfacePts(idx), IterCount)
                CompareRp = Rx_Pass_PT(MyN, MyW, GWT, R_Side, PTatWall.Y, PTatWall.X, SurfacePts(idx), MyST, MySTF, MyB, 0, dx, 0, ERRX, MySoils, tempUserCode, DS, UseCustomLineMode, Winst, P3)
                If ERRX > 1 Then
                    RpList.Add(CompareRp)
                    FoundValid = True
                Else
                    RpList.Add(-1)
                End If
            Next

            MinRp = 1.0E+15
            If FoundValid Then
                For idx = 0 To SurfacePts.Count - 1
                    If RpList(idx) >= 0 AndAlso RpList(idx) < MinRp Then
                        iMin = idx
                        MinRp = RpList(idx)
                    End If
                Next
            End If

            If Not FoundValid Then
                Return Result
            End If

            ' An interior minimum is refined below. A minimum at the far end may lie beyond the
            ' range, so the range is widened by 1.5 up to three times before giving up with 0.
            If iMin <> SurfacePts.Count - 1 Then
                Exit Do
            End If

            'the minimum is at the far end so widen the search
            MaxFactor *= 1.5
            Attempts += 1
            FoundValid = False
        Loop Until Attempts = 3

        ' Attempts reaches 3 only when every pass ended with the minimum at the far end.
        If Attempts = 3 Then
            Return Result
        End If

        ' Seeds the running minimum from the first strictly positive resistance. That entry
        ' stays best unless a later valid entry is lower.
        iBest = 0
        For idx = 0 To SurfacePts.Count - 1
            If RpList(idx) > 0 Then
                Rpscrit = RpList(idx)
                iBest = idx
                Exit For
            End If
        Next

        ' PTcrit is written here only when a later entry beats the seeded one.
        iNext = iBest + 1
        For idx = iNext To SurfacePts.Count - 1
            If RpList(idx) >= 0 And RpList(idx) < Rpscrit Then
                iBest = idx
                Rpscrit = RpList(idx)
                PTcrit.X = SurfacePts(idx).X
                PTcrit.Y = SurfacePts(idx).Y
            End If
        Next

        ' Reaching this point means the minimum was not the last point, so at least two points
        ' exist. The neighbour is the adjacent point with the lower resistance, or the only
        ' neighbour at either end.
        If iBest = 0 Then
            iNext = 1
        ElseIf iBest = RpList.Count - 1 Then
            iNext = RpList.Count - 2
        ElseIf RpList(iBest - 1) < RpList(iBest + 1) Then
            iNext = iBest - 1
        Else
            iNext = iBest + 1
        End If

        Rpscrit = RpList(iBest)
        PtA.X = SurfacePts(iBest).X
        PtA.Y = SurfacePts(iBest).Y
        PtB.X = SurfacePts(iNext).X
        PtB.Y = SurfacePts(iNext).Y

        MaxIter = 50
        Iter = -1
        MinIter = 3

        ' CompareRp holds the resistance at the current middle point and tracks the best value
        ' found during bisection.
        PtMid = SplitSurfacePointMiddle(PtA, PtB)
        dx = RT_PassPT_Dx(TOPEL, PTatWall, PtMid, IterCount)
        CompareRp = Rx_Pass_PT(MyN, MyW, GWT, R_Side, PTatWall.Y, PTatWall.X, PtMid, MyST, MySTF, MyB, 0, dx, 0, ERRX, MySoils, tempUserCode, DS, UseCustomLineMode, Winst, P3)

        'bisect between the best point and its lower neighbour
        Do
            ' Iter starts at -1, so the first pass is 0 and at most 51 passes run.
            Iter += 1

            PtLeft = SplitSurfacePointMiddle(PtA, PtMid)
            dx = RT_PassPT_Dx(TOPEL, PTatWall, PtLeft, IterCount)
            RpLeft = Rx_Pass_PT(MyN, MyW, GWT, R_Side, PTatWall.Y, PTatWall.X, PtLeft, MyST, MySTF, MyB, 0, dx, 0, ERRX, MySoils, tempUserCode, DS, UseCustomLineMode, Winst, P3)

            PtRight = SplitSurfacePointMiddle(PtB, PtMid)
            dx = RT_PassPT_Dx(TOPEL, PTatWall, PtRight, IterCount)
            RpRight = Rx_Pass_PT(MyN, MyW, GWT, R_Side, PTatWall.Y, PTatWall.X, PtRight, MyST, MySTF, MyB, 0, dx, 0, ERRX, MySoils, tempUserCode, DS, UseCustomLineMode, Winst, P3)

            ' The half with the lower resistance is kept. The middle point moves to that half's
            ' sample only if the sample does not exceed the current best.
            If RpLeft < RpRight Then
                PtB.X = PtMid.X
                PtB.Y = PtMid.Y
                If RpLeft <= CompareRp Then
                    CompareRp = RpLeft
                    PtMid.X = PtLeft.X
                    PtMid.Y = PtLeft.Y
                    PTcrit.X = PtMid.X
                    PTcrit.Y = PtMid.Y
                End If
            Else
                PtA.X = PtMid.X
                PtA.Y = PtMid.Y
                If RpRight <= CompareRp Then
                    CompareRp = RpRight
                    PtMid.X = PtRight.X
                    PtMid.Y = PtRight.Y
                    PTcrit.X = PtMid.X
                    PTcrit.Y = PtMid.Y
                End If
            End If

            ' ERRX reflects the last Rx_Pass_PT call, which is the right-hand sample.
            If ERRX > 1 Then
                If CompareRp = 0 Then
                    Return Result
                End If
                ' Convergence is checked only from the fifth pass. For example, a previous best of
                ' 100.04 against 100 gives 0.0004, which is below 0.0005, so 100 is returned.
                If CompareRp <= Rpscrit And Iter > MinIter Then
                    Dim dRp As Double = Rpscrit - CompareRp
                    PTcrit.X = PtMid.X
                    PTcrit.Y = PtMid.Y
                    If Math.Abs(dRp / CompareRp) < TOLER And Iter > MinIter Then
                        Result = CompareRp
                        Return Result
                    End If
                    Rpscrit = CompareRp
                End If
            Else
                ' An invalid trial ends the search with the best accepted resistance so far.
                Result = Rpscrit
                Return Result
            End If
        Loop While Iter <= MaxIter

        ' After all passes, the lower of the current and the last accepted resistance is returned.
        Result = Math.Min(CompareRp, Rpscrit)
        Return Result
    End Function
#End Region

End Module
