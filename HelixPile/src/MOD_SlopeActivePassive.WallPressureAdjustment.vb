Imports HelixPile.MOD_SoilSpringDeepEX
Imports HelixPile.MOD_WallResults

Partial Module MOD_SlopeActivePassive


    Partial Public Class ActivePassivePressureCalculator

        ''' <summary>
        ''' Fills one search object with a horizontal window for the surface's exit point, a
        ''' starting step, a tolerance and a slice width, all scaled by the height between EL and
        ''' ELtop.
        ''' </summary>
        Public Sub SetCriticalSearchSettings(ByRef CF As CriticalFailureSearch, ByRef EL As Double, ByRef ELtop As Double, ByRef MySide As Integer, ByRef MyX As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim mDX As Double = ELtop - EL
            ' A side of zero or less puts the window left of MyX, otherwise right. For example,
            ' with mDX 20, mMin 0.5 and mMax 2 on the left, MyX 50 gives limits 10 to 40.
            If MySide <= 0 Then
                CF.XlimitMIN = MyX - mDX * mMax
                CF.XlimitMAX = MyX - mDX * mMin
            Else
                CF.XlimitMIN = MyX + mDX * mMin
                CF.XlimitMAX = MyX + mDX * mMax
            End If
            ' The start step shrinks as nP grows: mDX 20 with nP 3 gives 20 / 20 = 1, and the
            ' tolerance is then at most 0.05.
            CF.MyDXstart = mDX / ((nP + 1) * 5)
            CF.MyDXtol = Math.Min(DXtol, CF.MyDXstart / 20)
            CF.PTbase.X = MyX
            CF.PTbase.Y = EL
            CF.DXslice = 5
            ' Any UnitSystem above 1 uses a slice width of 1.5 instead of 5.
            If MyI.UnitSystem > 1 Then
                CF.DXslice = 1.5
            End If
            ' The slice can never exceed a fifth of the minimum window width: mDX 20 and mMin 0.5
            ' cap it at 2.
            CF.DXslice = Math.Min(CF.DXslice, mDX * mMin / 5)
            CF.nPoints = nP
            CF.DR_Side = MySide
        End Sub


        ''' <summary>
        ''' Returns the vertical stress on the ST.DR_Side side at a depth of Limit3DHP times a
        ''' height below the higher ground surface at the wall, with that depth capped by a positive
        ''' Width3D.
        ''' </summary>
        Public Function MaxLimitingSVE3D(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer) As Double
            Dim SVE As Double
            ' The reference surface is the higher of the two ground points touching the wall, but
            ' never above WallTopActive. Surfaces at 100 and 90 with a wall top at 105 give 100,
            ' so Hslope is 10, and a wall bottom at 60 gives Hwall 40.
            Dim SURFACEL As Double = Math.Min(Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y), ST.WallTopActive)
            Dim Hwall As Double = SURFACEL - ST.WallBottomActive
            Dim Hslope As Double = SURFACEL - Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
            Dim MyW3D As Double
            If UseHwall3D Then
                MyW3D = Hwall * Limit3DHP
            Else
                MyW3D = Hslope * Limit3DHP
            End If
            ' A Width3D of zero does not limit the width.
            If Width3D > 0 Then MyW3D = Math.Min(MyW3D, Width3D)
            Dim LimitY As Double = SURFACEL - MyW3D
            ' The node index is clamped into the node range, so a depth beyond the wall reads the
            ' stress at the first or last node instead of going out of bounds.
            Dim IL As Integer = Find_iAtEL(MyW, LimitY)
            IL = Math.Min(IL, MyW.RES.EL.GetUpperBound(0))
            IL = Math.Max(IL, 0)
            If ST.DR_Side <= 0 Then
                SVE = MyW.SvL(IL, MyN)
            Else
                SVE = MyW.SvR(IL, MyN)
            End If
            Return SVE
        End Function

        ''' <summary>
        ''' Runs the active search on every MyCFS entry after giving each a fresh sliding surface
        ''' and the calculator's shared 3D, side and search settings.
        ''' </summary>
        Private Sub AnalyzeCriticalSurfaces(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
            Dim NC As Integer = MyCFS.GetUpperBound(0)
            Dim i As Integer
            ' The Try wraps the whole loop, so an exception in one search shows a message box and
            ' skips all remaining entries.
            Try
                For i = 0 To NC
                    MyCFS(i).MySurface = New SlidingSurface
                    MyCFS(i).Is3D = Is3D
                    MyCFS(i).RC_Side = RC_Side
                    MyCFS(i).SVE3Dmax = SVEmaxLIM3D
                    MyCFS(i).UseSVE3DLimit = UseLimitSVE3D
                    MyCFS(i).Width3D = Width3D
                    ' A Width3D of zero is replaced by 10000 for the search, so the width is
                    ' effectively unlimited.
                    If MyCFS(i).Width3D = 0 Then MyCFS(i).Width3D = 10000
                    MyCFS(i).IncludeNailsInRes = Me.IncludeNailsInRes
                    MyCFS(i).InitialIncrementType = InitialIncrementType
                    MyCFS(i).StepIncrement = StepIncrement
                    MyCFS(i).SearchAlgorithm = SearchAlgorithm
                    MyCFS(i).AnalyzeActiveSurfaceAutoIterationWithAlgorithmSelection(MyN, DS, MyB, MySoils, MyCFS(i).MySurface, TXT_Up, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, False, MyScratch, OptRecordScratch, P3, Windex)
                Next i
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Resets both spring ends at every wall node on one side to Rankine active pressure from
        ''' the vertical stress at that node.
        ''' </summary>
        Private Sub SetUpLateralSoilPressuresActive(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySIDE As Integer, ByRef ST As Stage)
            Dim iTOP, iBOT As Integer
            Dim SURFACEL As Object
            Dim SURFACER As Object
            If MySIDE <= 0 Then
                SURFACEL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0))
            Else
                SURFACER = ST.SurfaceR(0)
            End If
            iTOP = Find_iAtEL(MyW, ST.WallTopActive)
            iBOT = Find_iAtEL(MyW, ST.WallBottomActive)
            Dim i As Integer
            ' Only sides -1 and 1 are handled, so a side of 0 leaves all springs unchanged.
            Select Case MySIDE
                Case -1
                    For i = 0 To MyW.RES.EL.GetUpperBound(0)
                        SetSpringKaRankine(MyW.SpLI(i), MyN, MyW.SvL(i, MyN))
                        SetSpringKaRankine(MyW.SpLJ(i), MyN, MyW.SvL(i, MyN))
                    Next i
                Case 1
                    For i = 0 To MyW.RES.EL.GetUpperBound(0)
                        SetSpringKaRankine(MyW.SpRI(i), MyN, MyW.SvR(i, MyN))
                        SetSpringKaRankine(MyW.SpRJ(i), MyN, MyW.SvR(i, MyN))
                    Next i
            End Select
        End Sub

        ''' <summary>
        ''' Springs inactive at stage MyN are left alone. If Ka is 1/3, then with a vertical stress
        ''' of 30 and c of 2, Sa = 10 - 4 × 0.577 ≈ 7.69. Negative results from cohesion are floored
        ''' at 0, and R is set equal to Sa.
        ''' </summary>
        Private Sub SetSpringKaRankine(ByRef SP As SoilSpring, ByRef MyN As Integer, ByRef MySVE As Double)
            If SP.IsActive(MyN) Then
                Dim Ka As Double = Rankine_Ka(SP.Fr(MyN), True)
                SP.Sa(MyN) = Ka * MySVE - 2 * SP.c(MyN) * Math.Sqrt(Ka)
                SP.Sa(MyN) = Math.Max(SP.Sa(MyN), 0)
                SP.R(MyN) = SP.Sa(MyN)
            End If
        End Sub

        Private Function IntegrateWallForce(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer) As Double
            Dim FXTOT As Double
            Dim i As Integer
            Select Case MySide
                Case -1
                    For i = i1 To i2 - 1
                        FXTOT += (MyW.SpLJ(i).R(MyN) + MyW.SpLI(i + 1).R(MyN)) * 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1))
                    Next i

                Case 1
                    For i = i1 To i2 - 1
                        FXTOT += (MyW.SpRJ(i).R(MyN) + MyW.SpRI(i + 1).R(MyN)) * 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1))
                    Next i
            End Select
            Return FXTOT
        End Function

        ''' <summary>
        ''' Rescales pressures interval by interval, from iTOP down to each surface base in turn, so
        ''' that each interval carries the difference in the cumulative surface force between its
        ''' ends.
        ''' </summary>
        Private Sub AdjustPressuresOnWall(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef iTOP As Integer, ByRef MySide As Integer, ByRef IsActiveB As Boolean)
            Dim i1, i2 As Integer
            Dim i As Integer
            For i = 0 To MyCFS.GetUpperBound(0)
                ' Only the first interval starts at iTOP. Each later one starts at the previous
                ' base through i1 = i2.
                If i = 0 Then
                    i1 = iTOP
                    i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                Else
                    i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                End If
                AdjustPressuresOnInterval(MyN, i1, i2, MyW, MySide, iTOP, IsActiveB, MyCFS(i).FX)
                i1 = i2
            Next i
            ' The J spring at the deepest base starts the element below all surfaces, and it is
            ' zeroed so that no pressure carries past the last base.
            Select Case MySide
                Case -1
                    MyW.SpLJ(i2).R(MyN) = 0
                Case 1
                    MyW.SpRJ(i2).R(MyN) = 0
            End Select
            For i = 0 To MyCFS.GetUpperBound(0)
                i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                AdjustNodePointPressures(MyN, MyW, MySide, i2)
            Next
        End Sub

        ''' <summary>
        ''' Active variant of AdjustPressuresOnWall. It adds a water-aware force check and a lower
        ''' bound on the scale factor, which depends on the shape of the ground surface.
        ''' </summary>
        Private Sub AdjustPressuresOnWallActiveSearch(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef iTOP As Integer, ByRef MySide As Integer, ByRef IsActiveB As Boolean, ByRef ST As Stage, ByRef DS As DesignSection)
            Dim i1, i2 As Integer
            Dim i As Integer
            Dim FX As Double
            Dim DFXA As Double = 1
            Dim YCheck As Double
            ' DFXA stays 1 unless any surface point on the chosen side lies more than 0.25 below
            ' that side's surface elevation. When it is 1, the interval scale factor can never
            ' drop below 1, so pressures are never reduced. When it is 0, the factor has no floor.
            Select Case MySide
                Case -1, 0
                    YCheck = ST.GetSurfaceELleft
                    For i = 0 To ST.SurfaceL.GetUpperBound(0)
                        If ST.SurfaceL(i).Y < YCheck - 0.25 Then
                            DFXA = 0
                            Exit For
                        End If
                    Next

                Case 1
                    YCheck = ST.GetSurfaceELright
                    For i = 0 To ST.SurfaceR.GetUpperBound(0)
                        If ST.SurfaceR(i).Y < YCheck - 0.25 Then
                            DFXA = 0
                            Exit For
                        End If
                    Next
            End Select

            For i = 0 To MyCFS.GetUpperBound(0)
                If i = 0 Then
                    i1 = iTOP
                    i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                    FX = MyCFS(i).FX
                Else
                    i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                    ' FX here is the force increment between this base and the previous one,
                    ' whereas the cumulative FX of the entry is what gets passed as MyCFS_FORCE.
                    FX = MyCFS(i).FX - MyCFS(i - 1).FX
                End If
                AdjustPressuresOnIntervalActive(MyN, i1, i2, MyW, MySide, iTOP, IsActiveB, MyCFS(i).FX, ST, DS, FX, DFXA)
                i1 = i2
            Next i
            Select Case MySide
                Case -1
                    MyW.SpLJ(i2).R(MyN) = 0
                Case 1
                    MyW.SpRJ(i2).R(MyN) = 0
            End Select
            For i = 0 To MyCFS.GetUpperBound(0)
                i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                AdjustNodePointPressures(MyN, MyW, MySide, i2)
            Next
        End Sub

        ''' <summary>
        ''' Keeps the passive surface forces rising with depth. Any entry whose FX is not below the
        ''' FX of the next deeper entry is replaced by the deeper force scaled by the ratio of base
        ''' depths below EL(iTOP), raised to the power 1.25.
        ''' </summary>
        Private Sub AdjustPassiveWedgeForceForLowerForce(ByRef MyN As Integer, ByRef MyW As WallResults, iTOP As Integer)
            Dim i As Integer
            Dim N As Integer
            Dim Force1, Force2 As Double
            Dim Y As Double
            Dim m As Double
            N = MyCFS.GetUpperBound(0)
            ' With a single entry there is nothing to compare. An empty MyCFS gives a start of -2,
            ' so the loop does not run.
            If N = 0 Then Exit Sub
            Dim iPreviousForce As Integer = N - 1
            Y = MyW.RES.EL(iTOP)
            m = 1.25
            ' Working from the bottom up lets each corrected force feed the check above it. Depths
            ' of 10 and 20 with a deeper FX of 100 give 0.5 ^ 1.25 × 100 ≈ 42.0.
            For i = iPreviousForce To 0 Step -1
                If MyCFS(i).FX >= MyCFS(i + 1).FX Then
                    Force1 = (Y - MyCFS(i).PTbase.Y)
                    Force2 = (Y - MyCFS(i + 1).PTbase.Y)
                    MyCFS(i).FX = ((Force1 / Force2) ^ m) * MyCFS(i + 1).FX
                End If
            Next
        End Sub

        Private Sub AdjustPressuresOnInterval(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef iTOP As Integer, ByRef IsActiveB As Boolean, ByRef MyCFS_FORCE As Double)
            'positive FX provides retaining action
            Dim FXTOT As Double = IntegrateWallForce(MyN, MyW, i1, i2, MySide) 'Positive = resistance force for active
            Dim FXCFS As Double
            ' FXCFS is the target force for the interval, read from the surface-force curve, while
            ' FXTOT is what the springs currently carry.
            FXCFS = NetForceBetweelElevations(MyW.RES.EL(i1), MyW.RES.EL(i2), iTOP, MyW)
            ' A passive interval whose surface force is negative has all its pressures zeroed.
            If IsActiveB = False And MyCFS_FORCE < 0 Then
                MultiplyPressuresByFactor(MyN, 0, i1, i2, MyW, MySide, IsActiveB)
                Exit Sub
            End If
            ' A negative target leaves the interval untouched.
            If FXCFS >= 0 Then
                ' Below the top, a passive interval first tries to continue linearly from the
                ' pressure already set at i1, and it keeps that result when the soil is uniform.
                If i1 > iTOP And IsActiveB = False Then
                    If AdjustPressuresOnSegFromPrevious(MyN, MyW, MySide, i1, i2, FXCFS, IsActiveB) Then
                        Exit Sub
                    End If
                End If
                ' Scaling keeps the current pressure shape: a current 50 and a target 75 give a
                ' factor of 1.5. With no current force, a shape proportional to vertical stress is
                ' built instead.
                If FXTOT > 0 Then
                    MultiplyPressuresByFactor(MyN, FXCFS / FXTOT, i1, i2, MyW, MySide, IsActiveB) 'this simply multiplies the pressures on the wall by a factor
                Else
                    AdjustPressuresOnSegmentBySVE(MyN, FXCFS, i1, i2, MyW, MySide, IsActiveB)
                End If
            End If
        End Sub

        Private Sub AdjustPressuresOnIntervalActive(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef iTOP As Integer, ByRef IsActiveB As Boolean, ByRef MyCFS_FORCE As Double, ByRef ST As Stage, ByRef DS As DesignSection, ByRef DFXprevious As Double, ByRef minFactor As Double)
            'positive FX provides retaining action
            Dim FXTOT As Double = IntegrateWallForce(MyN, MyW, i1, i2, MySide) 'Positive = resistance force for active
            Dim FXTOTrw As Double = FXTOT
            Dim FXCFS As Double
            ' For water modes 2, 4 and 5, the comparison force is recomputed as the effective
            ' Rankine active force from the stresses, instead of using the spring integral.
            If ST.Water.Mode = 2 Or ST.Water.Mode = 4 Or ST.Water.Mode = 5 Then
                'Now use the lateral pressures based on methodology (for the current iteration)
                FXTOT = RankineActiveFromNodeToNode(MyN, MyW, ST, i1, i2, MySide, DS)
            End If
            FXCFS = NetForceBetweelElevations(MyW.RES.EL(i1), MyW.RES.EL(i2), iTOP, MyW)
            If ST.Water.Mode = 2 Or ST.Water.Mode = 4 Or ST.Water.Mode = 5 Then
                ' If the spring integral is more than twice the Rankine value, the force moves 20%
                ' toward it: Rankine 40 and springs 100 give 40 + 0.2 × 60 = 52.
                If FXTOTrw > 2 * FXTOT Then FXTOT += 0.2 * (FXTOTrw - FXTOT)
            End If
            If IsActiveB = False And MyCFS_FORCE < 0 Then
                MultiplyPressuresByFactor(MyN, 0, i1, i2, MyW, MySide, IsActiveB)
                Exit Sub
            End If
            ' Unlike AdjustPressuresOnInterval, a target of exactly zero also exits here.
            If FXCFS <= 0 Then Exit Sub
            If i1 > iTOP And IsActiveB = False Then
                If AdjustPressuresOnSegFromPrevious(MyN, MyW, MySide, i1, i2, FXCFS, IsActiveB) Then
                    Exit Sub
                End If
            End If
            If FXTOT > 0 Then
                ' The factor is floored at minFactor, the DFXA chosen from the surface shape in
                ' AdjustPressuresOnWallActiveSearch.
                MultiplyPressuresByFactor(MyN, Math.Max(FXCFS / FXTOT, minFactor), i1, i2, MyW, MySide, IsActiveB) 'this simply multiplies the pressures on the wall by a factor
            Else
                AdjustPressuresOnSegmentBySVE(MyN, FXCFS, i1, i2, MyW, MySide, IsActiveB)
            End If
        End Sub

        ''' <summary>
        ''' Effective Rankine active force between nodes i1 and i2, with Ka taken from each spring's
        ''' friction angle in radians. Pore pressure below the side's water level is subtracted from
        ''' total vertical stress. Water pressure itself is not added.
        ''' </summary>
        Public Function RankineActiveFromNodeToNode(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef i1 As Integer, ByRef i2 As Integer, ByRef DR_SIDE As Integer, ByRef DS As DesignSection) As Double
            Dim RKx(MyW.Nd) As Double
            Dim EFFSIG(MyW.Nd) As Double
            Dim RKy(MyW.Nd) As Double
            Dim MyST2 As New Stage
            Dim ELsl As Double
            Dim ELsr As Double

            MyST.GetLeftRightWaterElev(ELsl, ELsr, MyW.RES.x)

            Dim AvgUNITW As Double = DS.Water(0).g * DS.ProjectInfo.ConvG
            Dim waterLWR As Double
            Dim waterAVG As Double
            Dim VSEG As Double
            Dim KeffectA As Double
            Dim SVEdelta As Double
            Dim i As Integer
            If DR_SIDE <= 0 Then
                For i = i1 To i2
                    KeffectA = (1 - Math.Sin(MyW.SpLI(i).Fr(MyN))) / (1 + Math.Sin(MyW.SpLI(i).Fr(MyN)))
                    ' Pore pressure is the head above the node times the water unit weight. A node
                    ' 2 below the water level with unit weight 10 gets 20, so a total stress of 50
                    ' leaves 30, which with c = 0 becomes 10.
                    waterLWR = Math.Max(ELsl - MyW.RES.EL(i), 0) * AvgUNITW
                    SVEdelta = MyW.SvTL(i, MyN) - waterLWR
                    EFFSIG(i) = Math.Max(SVEdelta * KeffectA - 2 * MyW.SpLI(i).c(MyN) * Math.Sqrt(KeffectA), 0)

                    KeffectA = (1 - Math.Sin(MyW.SpLJ(i).Fr(MyN))) / (1 + Math.Sin(MyW.SpLJ(i).Fr(MyN)))
                    RKy(i) = Math.Max(SVEdelta * KeffectA - 2 * MyW.SpLJ(i).c(MyN) * Math.Sqrt(KeffectA), 0)
                Next
            Else
                ' The right side fills every node, not only i1 to i2, but the sum below reads only
                ' the interval.
                For i = 0 To MyW.Nd
                    KeffectA = (1 - Math.Sin(MyW.SpRI(i).Fr(MyN))) / (1 + Math.Sin(MyW.SpRI(i).Fr(MyN)))
                    waterLWR = Math.Max(ELsr - MyW.RES.EL(i), 0) * AvgUNITW
                    SVEdelta = MyW.SvTR(i, MyN) - waterLWR
                    EFFSIG(i) = Math.Max(SVEdelta * KeffectA - 2 * MyW.SpRI(i).c(MyN) * Math.Sqrt(KeffectA), 0)

                    KeffectA = (1 - Math.Sin(MyW.SpRJ(i).Fr(MyN))) / (1 + Math.Sin(MyW.SpRJ(i).Fr(MyN)))
                    RKy(i) = Math.Max(SVEdelta * KeffectA - 2 * MyW.SpRJ(i).c(MyN) * Math.Sqrt(KeffectA), 0)
                Next
            End If

            For i = i1 + 1 To i2
                VSEG = (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) * (RKy(i - 1) + EFFSIG(i)) / 2
                RankineActiveFromNodeToNode += VSEG
            Next
        End Function

        ''' <summary>
        ''' Difference of the cumulative surface force between the two elevations, which is positive
        ''' when EL2 is deeper and the curve rises.
        ''' </summary>
        Public Function NetForceBetweelElevations(ByRef EL1 As Double, ByRef EL2 As Double, ByRef iTOP As Integer, ByRef MyW As WallResults) As Double
            Dim FX1, FX2 As Double
            FX1 = ForceAtElevation(EL1, iTOP, MyW)
            FX2 = ForceAtElevation(EL2, iTOP, MyW)
            Return FX2 - FX1
        End Function

        ''' <summary>
        ''' Builds a curve of base depth below EL(iTOP) against the cumulative force of each MyCFS
        ''' entry, starting from (0, 0) at the top, and looks up the force at myEL's depth through
        ''' Find_VALatX.
        ''' </summary>
        Public Function ForceAtElevation(ByRef myEL As Double, ByRef iTOP As Integer, ByRef MyW As WallResults) As Double
            Dim N As Integer = MyCFS.GetUpperBound(0) + 1
            Dim i As Integer
            Dim aECHG As Integer
            Dim mY(N) As Double
            Dim mX(N) As Double
            mY(0) = 0
            mX(0) = 0
            For i = 1 To N
                aECHG = i - 1
                mY(i) = MyW.RES.EL(iTOP) - MyCFS(aECHG).PTbase.Y
                mX(i) = MyCFS(aECHG).FX
            Next
            Dim DY As Double = MyW.RES.EL(iTOP) - myEL
            Dim ForceA As Double
            Find_VALatX(mY, mX, DY, ForceA, 0)
            Return ForceA
        End Function

        Public Sub MultiplyPressuresByFactor(ByRef MyN As Integer, ByRef mFactor As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef IsActiveB As Boolean)
            Dim i As Integer
            If IsActiveB Then
                Select Case MySide
                    Case -1
                        For i = i1 To i2 - 1
                            MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).R(MyN) * mFactor
                            MyW.SpLJ(i).Sa(MyN) = MyW.SpLJ(i).Sa(MyN) * mFactor
                        Next i
                        For i = (i1 + 1) To i2
                            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).R(MyN) * mFactor
                            MyW.SpLI(i).Sa(MyN) = MyW.SpLI(i).Sa(MyN) * mFactor
                        Next i
                    Case 1
                        For i = i1 To i2 - 1
                            MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).R(MyN) * mFactor
                            MyW.SpRJ(i).Sa(MyN) = MyW.SpRJ(i).Sa(MyN) * mFactor
                        Next
                        For i = (i1 + 1) To i2
                            MyW.SpRI(i).R(MyN) = MyW.SpRI(i).R(MyN) * mFactor
                            MyW.SpRI(i).Sa(MyN) = MyW.SpRI(i).Sa(MyN) * mFactor
                        Next i
                End Select
            Else
                Select Case MySide
                    Case -1
                        For i = i1 To i2 - 1
                            MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).R(MyN) * mFactor
                            MyW.SpLJ(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN) * mFactor
                        Next
                        For i = (i1 + 1) To i2
                            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).R(MyN) * mFactor
                            MyW.SpLI(i).Sp(MyN) = MyW.SpLI(i).Sp(MyN) * mFactor
                        Next i
                    Case 1
                        For i = i1 To i2 - 1
                            MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).R(MyN) * mFactor
                            MyW.SpRJ(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN) * mFactor
                        Next
                        For i = (i1 + 1) To i2
                            MyW.SpRI(i).R(MyN) = MyW.SpRI(i).R(MyN) * mFactor
                            MyW.SpRI(i).Sp(MyN) = MyW.SpRI(i).Sp(MyN) * mFactor
                        Next i
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Builds end pressures proportional to vertical stress whose average equals FXTOT / DY, so
        ''' the trapezoid carries FXTOT. For example, FXTOT 40 over DY 4 gives an average of 10, and
        ''' stresses of 20 and 60 give 5 and 15. The interval needs a nonzero height and average
        ''' stress.
        ''' </summary>
        Private Sub AdjustPressuresOnSegmentBySVE(ByRef MyN As Integer, ByRef FXTOT As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef IsActiveB As Boolean)
            Dim sv1 As Double
            Dim sv2 As Double
            Select Case MySide
                Case -1
                    sv1 = MyW.SvL(i1, MyN)
                    sv2 = MyW.SvL(i2, MyN)
                Case 1
                    sv1 = MyW.SvR(i1, MyN)
                    sv2 = MyW.SvR(i2, MyN)
            End Select

            Dim DY As Double = MyW.RES.EL(i1) - MyW.RES.EL(i2)
            Dim aThick As Double = FXTOT / DY
            Dim SVavg As Double = (sv1 + sv2) / 2
            Dim shL1, shL2 As Double
            shL1 = aThick * sv1 / SVavg
            shL2 = aThick * sv2 / SVavg
            DistributeForcesOnSeg(MyN, shL1, shL2, i1, i2, MyW, MySide, IsActiveB)
        End Sub


        ''' <summary>
        ''' Overwrites the interval with a pressure that varies linearly from sh1 at EL(i1) to sh2
        ''' at EL(i2), setting Sa or Sp equal to R. With sh1 5, sh2 15 and DY 4, a node 2 below i1
        ''' gets 10.
        ''' </summary>
        Private Sub DistributeForcesOnSeg(ByRef MyN As Integer, ByRef sh1 As Double, ByRef sh2 As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef IsActiveB As Boolean)
            Dim DY As Double = MyW.RES.EL(i1) - MyW.RES.EL(i2)
            Dim mSLOPE As Double = (sh2 - sh1) / DY
            Dim i As Integer
            If IsActiveB Then
                Select Case MySide
                    Case -1
                        For i = i1 To i2 - 1
                            MyW.SpLJ(i).R(MyN) = sh1 + (MyW.RES.EL(i1) - MyW.RES.EL(i)) * mSLOPE
                            MyW.SpLJ(i).Sa(MyN) = MyW.SpLJ(i).R(MyN)
                        Next i
                        For i = (i1 + 1) To i2
                            MyW.SpLI(i).R(MyN) = sh1 + (MyW.RES.EL(i1) - MyW.RES.EL(i)) * mSLOPE
                            MyW.SpLI(i).Sa(MyN) = MyW.SpLI(i).R(MyN)
                        Next i
                    Case 1
                        For i = i1 To i2 - 1
                            MyW.SpRJ(i).R(MyN) = sh1 + (MyW.RES.EL(i1) - MyW.RES.EL(i)) * mSLOPE
                            MyW.SpRJ(i).Sa(MyN) = MyW.SpRJ(i).R(MyN)
                        Next i
                        For i = (i1 + 1) To i2
                            MyW.SpRI(i).R(MyN) = sh1 + (MyW.RES.EL(i1) - MyW.RES.EL(i)) * mSLOPE
                            MyW.SpRI(i).Sa(MyN) = MyW.SpRI(i).R(MyN)
                        Next i
                End Select

            Else
                Select Case MySide
                    Case -1
                        For i = i1 To i2 - 1
                            MyW.SpLJ(i).R(MyN) = sh1 + (MyW.RES.EL(i1) - MyW.RES.EL(i)) * mSLOPE
                            MyW.SpLJ(i).Sp(MyN) = MyW.SpLJ(i).R(MyN)
                        Next i
                        For i = (i1 + 1) To i2
                            MyW.SpLI(i).R(MyN) = sh1 + (MyW.RES.EL(i1) - MyW.RES.EL(i)) * mSLOPE
                            MyW.SpLI(i).Sp(MyN) = MyW.SpLI(i).R(MyN)
                        Next i
                    Case 1
                        For i = i1 To i2 - 1
                            MyW.SpRJ(i).R(MyN) = sh1 + (MyW.RES.EL(i1) - MyW.RES.EL(i)) * mSLOPE
                            MyW.SpRJ(i).Sp(MyN) = MyW.SpRJ(i).R(MyN)
                        Next i
                        For i = (i1 + 1) To i2
                            MyW.SpRI(i).R(MyN) = sh1 + (MyW.RES.EL(i1) - MyW.RES.EL(i)) * mSLOPE
                            MyW.SpRI(i).Sp(MyN) = MyW.SpRI(i).R(MyN)
                        Next i
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Where the same soil lies on both sides of a node, both spring ends take the larger
        ''' pressure, which removes the step left at a surface base. A change of soil keeps the
        ''' step.
        ''' </summary>
        Private Sub AdjustNodePointPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef iNode As Integer)
            Select Case MySide
                Case -1
                    If MyW.SpLI(iNode).SoilIndex(MyN) = MyW.SpLJ(iNode).SoilIndex(MyN) Then
                        MyW.SpLJ(iNode).R(MyN) = Math.Max(MyW.SpLJ(iNode).R(MyN), MyW.SpLI(iNode).R(MyN))
                        MyW.SpLI(iNode).R(MyN) = MyW.SpLJ(iNode).R(MyN)
                    End If
                Case 1
                    If MyW.SpRI(iNode).SoilIndex(MyN) = MyW.SpRJ(iNode).SoilIndex(MyN) Then
                        MyW.SpRJ(iNode).R(MyN) = Math.Max(MyW.SpRJ(iNode).R(MyN), MyW.SpRI(iNode).R(MyN))
                        MyW.SpRI(iNode).R(MyN) = MyW.SpRJ(iNode).R(MyN)
                    End If
            End Select
        End Sub

        Private Function AdjustPressuresOnSegFromPrevious(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef DFX1 As Double, ByRef IsActiveB As Boolean) As Boolean
            Dim DY As Double
            Dim ShB1 As Double
            Dim ShE2 As Double
            Select Case MySide
                Case -1
                    If MyW.SpLJ(i1).SoilIndex(MyN) <> MyW.SpLI(i1).SoilIndex(MyN) Then
                        Exit Function
                    End If
                    If MyW.SpLI(i2).SoilIndex(MyN) <> MyW.SpLJ(i1).SoilIndex(MyN) Then
                        Exit Function
                    End If
                    DY = MyW.RES.EL(i1) - MyW.RES.EL(i2)
                    ShB1 = MyW.SpLI(i1).R(MyN)
                    ' DFX1 60 over DY 4 with a start of 10 gives 2 × 60 / 4 - 10 = 20, and (10 +
                    ' 20) / 2 × 4 = 60.
                    ShE2 = 2 * DFX1 / DY - ShB1
                    DistributeForcesOnSeg(MyN, ShB1, ShE2, i1, i2, MyW, MySide, IsActiveB)
                Case 1
                    If MyW.SpRJ(i1).SoilIndex(MyN) <> MyW.SpRI(i1).SoilIndex(MyN) Then
                        Exit Function
                    End If
                    If MyW.SpRI(i2).SoilIndex(MyN) <> MyW.SpRJ(i1).SoilIndex(MyN) Then
                        Exit Function
                    End If
                    DY = MyW.RES.EL(i1) - MyW.RES.EL(i2)
                    ShB1 = MyW.SpRI(i1).R(MyN)
                    ShE2 = 2 * DFX1 / DY - ShB1
                    DistributeForcesOnSeg(MyN, ShB1, ShE2, i1, i2, MyW, MySide, IsActiveB)
            End Select
            ' Side 0 also reaches here and returns True without changing any pressures.
            Return True
        End Function

        ''' <summary>
        ''' Passes the node range from iTOP (clamped to at least 0) to the last node to
        ''' ApplyOscillationFocusedSmoothing, once per side. Walls with fewer than three nodes are
        ''' skipped.
        ''' </summary>
        Private Sub AdjustPressuresOnWallEnhanced(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef iTOP As Integer, ByRef MySide As Integer, ByRef IsActiveB As Boolean, ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef Windex As Integer)
            Dim iBOT As Integer = MyW.RES.EL.GetUpperBound(0)
            If iBOT < 2 Then Exit Sub

            Dim iEnd As Integer = iBOT
            Dim iStart As Integer = Math.Max(0, iTOP)

            ' Determine which wall sides to process
            Dim sides() As Integer
            ' A side of 0 means both sides, -1 and then 1.
            If MySide = 0 Then
                sides = New Integer() {-1, 1}  ' Process both sides
            Else
                sides = New Integer() {MySide}  ' Process specific side
            End If

            ' Apply focused smoothing for each wall side
            For Each side As Integer In sides
                ApplyOscillationFocusedSmoothing(MyN, MyW, side, iStart, iEnd, IsActiveB, P3, DS, Windex)
            Next

        End Sub

    End Class

End Module
