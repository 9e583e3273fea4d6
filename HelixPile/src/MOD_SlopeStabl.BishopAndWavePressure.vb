' Extends the sliding-surface class for slope stability with routines that turn reinforcement,
' soil-nail and wall wave loads into slice forces or moments, locate slices by point or wall
' index, build a line through nail end points, and iterate a moment-equilibrium factor of safety.
' The placement routines read per-stage activity flags and write per-index results both onto the
' surface (force, intersection point, slice index) and onto the design-section items (running
' maxima per stage). Slope_Bishop reads slice fields such as SUM_FY, c, L, FR, R and the external
' moment fields. It iterates a resisting-to-driving ratio until two successive values agree within
' SL.TOL. After that it makes one extra pass that only sums horizontal force imbalances.
Partial Module MOD_SlopeStabl
    Partial Public Class SlidingSurface

        ''' <summary>
        ''' External resisting moment added in Slope_Bishop after division by the current trial
        ''' ratio, so it scales down as the ratio grows.
        ''' </summary>
        Public MexternalVerticalEndsRES As Double



        ''' <summary>
        ''' For each reinforcement active at stage MyN, gets its tension capacity for this surface
        ''' and stores force, intersection point and slice index at the same index on S. It keeps
        ''' the stage maximum on the reinforcement and, when the force is positive, applies the
        ''' force to slice II at the reinforcement angle. It returns at once when there are no
        ''' reinforcements or SUP_Type is 3. Any exception ends the loop silently, so later
        ''' reinforcements are left untouched for this surface.
        ''' </summary>
        Public Sub MP_PlaceSoilReinforcementsFxFyMXY_MobilizedShear(ByRef S As SlidingSurface, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef SL As SlopeSearch, ByRef P3 As Project3D_Deep, ByRef UseSlopeCodeB As Boolean)
            If DS.SoilReinforcements.Count = 0 Then Exit Sub
            If SL.SUP_Type = 3 Then Exit Sub
            Dim Fmax As Double
            Dim i As Integer
            Dim angD As Double, distA As Double
            Dim xSNailEND As Double
            Dim zSNailEND As Double, tempINT As Integer, ZnailEND As Double, addHLEVEL As Boolean
            Dim xINTs As Double
            Dim zINTs As Double
            Dim II As Integer

            Try
                For i = 0 To DS.SoilReinforcements.Count - 1
                    ' The arrays are created on first use with upper bound GetNumberOfStages, so
                    ' any stage index MyN from 0 to that count is addressable.
                    If DS.SoilReinforcements(i).XintShearMAX Is Nothing Then
                        ReDim DS.SoilReinforcements(i).XintShearMAX(DS.GetNumberOfStages())
                        ReDim DS.SoilReinforcements(i).ZintShearMAX(DS.GetNumberOfStages())
                        ReDim DS.SoilReinforcements(i).IintShearMAX(DS.GetNumberOfStages())
                    End If

                    If DS.SoilReinforcements(i).IsActive(MyN) Then
                        ' Reset before the capacity call so a slice index from the previous
                        ' reinforcement cannot carry over when this one sets none.
                        tempINT = -1
                        Fmax = DS.SoilReinforcements(i).CAP_SoilReinf_Tension(MyN, DS.SoilReinforcements(i), S, MyB, xSNailEND, zSNailEND, DR_Side, DS.MyInfo.UnitSystem, MySoils, tempUserCode, DS, xINTs, zINTs, II, addHLEVEL, tempINT, P3, UseSlopeCodeB, SL.SOILREINF_TYPE)

                        S.SoilRForces(i) = Fmax
                        S.SoilRXint(i) = xINTs
                        S.SoilRZint(i) = zINTs
                        S.SoilRIint(i) = tempINT
                        ' FxMAX holds the largest tension seen for this stage over every surface
                        ' evaluated so far.
                        DS.SoilReinforcements(i).FxMAX(MyN) = Math.Max(Fmax, DS.SoilReinforcements(i).FxMAX(MyN))

                        If Fmax > 0.0R Then
                            ' Equality means this surface set or tied the stage maximum, so its
                            ' intersection replaces the stored one; on a tie the latest surface
                            ' wins.
                            If DS.SoilReinforcements(i).FxMAX(MyN) = Fmax Then
                                DS.SoilReinforcements(i).XintShearMAX(MyN) = xINTs
                                DS.SoilReinforcements(i).ZintShearMAX(MyN) = zINTs
                                DS.SoilReinforcements(i).IintShearMAX(MyN) = tempINT
                            End If
                            DS.SoilReinforcements(i).DRside(MyN) = DR_Side

                            ' The force is divided by the reinforcement's S before it is applied,
                            ' and the angle is converted from degrees to radians for the slice
                            ' routine.
                            Fmax = Fmax / DS.SoilReinforcements(i).S
                            angD = DS.SoilReinforcements(i).Angle * Math.PI / 180.0R
                            S.Slices(II).Force_GenerateNormalNailForcesToSlices(Fmax, angD, DR_Side)
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Applies wave pressure for every staging entry from index 0 through GetNumberOfWalls
        ''' inclusive, with a load factor of 1.
        ''' </summary>
        Public Sub MP_WavePressureQx_MFX(ByRef MyN As Integer, ByRef S() As SlopeSlice, ByRef DR_Side As Integer, ByRef DS As MOD_DesignSection.DesignSection)
            Dim MyLF As Double
            MyLF = 1.0

            For i = 0 To DS.GetNumberOfWalls()
                MP_WavePressureQx_MFX(DS.Staging(i).Wres, MyN, S, DR_Side, MyLF, DS.Staging(i))
            Next


        End Sub



        ''' <summary>
        ''' Finds the slice at the left wall face (wall X) and at the right face, probing 0.1 below
        ''' the wall top. For each slice found, it evaluates the wave force from uWaveL or uWaveR
        ''' down to that slice's base elevation and applies it as a horizontal force. The right-side
        ''' force is negated, so the two faces push in opposite directions. A zero force is not
        ''' applied.
        ''' </summary>
        Public Sub MP_WavePressureQx_MFX(ByRef Wres As WallResults, ByRef MyN As Integer, ByRef S() As SlopeSlice, ByRef DR_Side As Integer, ByRef MyLF As Double, ByRef ST As StageHolder)


            Dim PP As Double
            Dim PPline1 As Double
            Dim zINT1 As Double, xINT1 As Double
            Dim zINT2 As Double, xINT2 As Double
            Dim tempINT1 As Integer = -1
            Dim tempINT2 As Integer = -1

            PPline1 = WallResults.ForceAndLocation(Wres.uWaveL, Wres.RES.EL, MyN, zINT1, xINT1)
            'also find x interseption with surface.....


            Dim xSurfaceWall1 As Object = ST.MyWall.X
            Dim xSurfaceWall2

            ' For an RT wall, the right-face x comes from the RT limits at mid-height (Top minus
            ' half of L), and the left x is set back to the wall X after that call. Otherwise, the
            ' right x is the first point of the stage surface SurfaceR.
            If ST.MyWall.UseRT_Wall Then
                Find_RT_Xlimits_AtEL(ST.RT_Wal, ST.MyWall.Top - 0.5R * ST.MyWall.L, xSurfaceWall1, xSurfaceWall2)
                xSurfaceWall1 = ST.MyWall.X
            Else
                xSurfaceWall2 = ST.S(0).SurfaceR(0).X
            End If

            tempINT1 = ReturnSliceIndexAtPoint(S, xSurfaceWall1, ST.MyWall.Top - 0.1)
            tempINT2 = ReturnSliceIndexAtPoint(S, xSurfaceWall2, ST.MyWall.Top - 0.1)

            If ST.MyWall.UseRT_Wall Then
                ' If the RT right-face probe hits no slice but its x still lies within the slices'
                ' span, it retries at the elevation of stage MyN's first SurfaceR point.
                If tempINT2 < 0 Then
                    If xSurfaceWall2 < S(S.GetUpperBound(0)).Xs2 And xSurfaceWall2 >= S(0).Xs1 Then
                        tempINT2 = ReturnSliceIndexAtPoint(S, xSurfaceWall2, ST.S(MyN).SurfaceR(0).Y)
                    End If
                End If
            End If

            If tempINT1 >= 0 Then
                ' The left force is evaluated with zINT1 set to the slice's Zs1, and the right
                ' force further down with the slice's Zs2, and each is applied using the x
                ' location returned with it.
                zINT1 = S(tempINT1).Zs1
                PP = WallResults.ForceAndLocation(Wres.uWaveL, Wres.RES.EL, MyN, zINT1, xINT1)
                If PP <> 0.0R Then
                    S(tempINT1).Force_GenerateMomentsForcesXYToSlices(PP * MyLF, 0.0, xSurfaceWall1, xINT1, DR_Side, True, False)
                End If
            End If

            If tempINT2 >= 0 Then
                zINT2 = S(tempINT2).Zs2
                PPline1 = -WallResults.ForceAndLocation(Wres.uWaveR, Wres.RES.EL, MyN, zINT2, xINT2)
                If PPline1 <> 0.0R Then
                    S(tempINT2).Force_GenerateMomentsForcesXYToSlices(PPline1 * MyLF, 0.0, xSurfaceWall2, xINT2, DR_Side, True, False)
                End If
            End If


        End Sub

        ''' <summary>
        ''' Without the design-section option, or for a wall that is not an RT wall, it returns the
        ''' first slice whose WallIndex equals Windex. For an RT wall it instead finds the slice
        ''' whose x span holds xSP1 and returns it only if zSP1 lies above that slice's base value
        ''' at xSP1. A point on or below the base stops the search and gives -1. The result is an
        ''' Integer returned as Object.
        ''' </summary>
        Public Function ReturnSliceAtWallIndex(ByRef S() As SlopeSlice, ByRef Windex As Integer, ByRef OptUseDSifApplicable As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef xSP1 As Double, ByRef zSP1 As Double) As Object
            Dim tempINT1 As Integer = -1
            Dim i As Integer
            Dim zS1 As Double

            If OptUseDSifApplicable = False Then
                For i = 0 To S.GetUpperBound(0)
                    If S(i).WallIndex = Windex Then Return i
                Next

            Else 'use DS geometry ... For RT Walls, Slice geometry is STAIRS

                If Not DS.Staging(Windex).MyWall.UseRT_Wall Then
                    'If NOT Use RT Wall then return Slice Index = Wind Staging Index....
                    For i = 0 To S.GetUpperBound(0)
                        If S(i).WallIndex = Windex Then Return i
                    Next
                Else
                    'find zS1 at DS point
                    For i = 0 To S.GetUpperBound(0)
                        If (xSP1 > S(i).Xs1 And xSP1 <= S(i).Xs2) Then
                            ' The base elevation comes from Find_VALinBetweenX between the slice's
                            ' two end points at the point's x.
                            zS1 = Find_VALinBetweenX(xSP1, S(i).Xs1, S(i).Zs1, S(i).Xs2, S(i).Zs2)
                            If zSP1 <= zS1 Then Exit For
                            Return i
                        End If
                    Next
                End If
            End If

            Return tempINT1
        End Function

        ''' <summary>
        ''' Returns -1 at once for an x at or beyond the outer ends of the slice span, since the
        ''' bounds are strict; otherwise it returns the first slice whose PointInSlice accepts the
        ''' point, or -1.
        ''' </summary>
        Public Function ReturnSliceIndexAtPoint(ByRef S() As SlopeSlice, ByRef X1 As Double, ByRef Z1 As Double) As Integer

            ReturnSliceIndexAtPoint = -1

            If X1 <= S(0).Xs1 Or X1 >= S(S.GetUpperBound(0)).Xs2 Then Exit Function

            For i = 0 To S.GetUpperBound(0)
                If S(i).PointInSlice(X1, Z1) Then
                    Return i
                End If
            Next

            Return -1
        End Function

        ''' <summary>
        ''' Collects head and end coordinates of the nails active at stage MyN and sorts them by end
        ''' elevation, highest first, so the last entry is the lowest nail. It then writes a
        ''' polyline through nail ends into L1. A single active nail builds no line. The Boolean
        ''' result is never assigned, so it stays False, and exceptions are swallowed.
        ''' </summary>
        Public Function GenerateSoilNailMassLine(ByRef L1 As SurfaceLine, ByRef S1 As List(Of SoilNail), ByRef MyN As Integer) As Boolean

            If S1.Count = 0 Then Exit Function
            Dim NAILXend() As Double
            Dim NAILZend() As Double

            Dim NAILX() As Double
            Dim NAILZ() As Double
            Dim nCount As Integer = -1
            Dim NMax As Double
            Dim NMin As Double

            Try


                For i = 0 To S1.Count - 1
                    If S1(i).IsActive(MyN) Then
                        nCount += 1

                        ReDim Preserve NAILXend(nCount)
                        ReDim Preserve NAILZend(nCount)
                        ReDim Preserve NAILX(nCount)
                        ReDim Preserve NAILZ(nCount)
                        NAILX(nCount) = S1(i).X
                        NAILXend(nCount) = S1(i).X2
                        NAILZend(nCount) = S1(i).Z2
                        NAILZ(nCount) = S1(i).Z
                    End If
                Next

                ' No active nails: L1 is left unchanged.
                If nCount < 0 Then Exit Function

                NMax = Array_FindMax(NAILX)
                NMin = Array_FindMin(NAILX)

                If nCount = 0 Then
                ElseIf nCount > 0 Then

                    ' Exchange sort on NAILZend in descending order; the other three arrays are
                    ' swapped in step so each index still describes one nail.
                    For i = 0 To nCount - 1
                        Dim j As Integer
                        For j = i + 1 To nCount
                            If NAILZend(i) < NAILZend(j) Then
                                Mod_Math.SwapValues(NAILZend(i), NAILZend(j))
                                Mod_Math.SwapValues(NAILXend(i), NAILXend(j))
                                Mod_Math.SwapValues(NAILX(i), NAILX(j))
                                Mod_Math.SwapValues(NAILZ(i), NAILZ(j))

                            End If
                        Next j
                    Next i

                    'now build mass line if head is below nail line
                    If NAILX(nCount) >= NAILXend(nCount) Then
                        ' When the lowest nail's head x is at or beyond its end x, the line starts
                        ' at NMax, halfway in elevation between that nail's head and end, then
                        ' runs to its end. Higher nail ends are added only while their x keeps
                        ' decreasing. Example, with ends sorted (9,9), (8,7), (10,5): it gives
                        ' start, (10,5), then (8,7), and skips (9,9) because 9 is not below 8.
                        ReDim Preserve L1.PT(1)
                        L1.PT(0).X = NMax
                        L1.PT(0).Y = NAILZ(nCount) - 0.5R * (NAILZ(nCount) - NAILZend(nCount))
                        L1.PT(1).X = NAILXend(nCount)
                        L1.PT(1).Y = NAILZend(nCount)
                        Dim k As Integer = 1
                        For i = nCount - 1 To 0 Step -1
                            If NAILXend(i) < L1.PT(k).X Then
                                k += 1
                                ReDim Preserve L1.PT(k)
                                L1.PT(k).X = NAILXend(i)
                                L1.PT(k).Y = NAILZend(i)
                            End If
                        Next i


                        ' The points were added in falling x, so ReverseIfRequired is relied on to
                        ' put them in the order the line expects.
                        L1.ReverseIfRequired()
                    Else
                        'simple mass line
                        ReDim Preserve L1.PT(1)
                        ' Otherwise the line starts at the smallest head x, level with the lowest
                        ' nail end, and adds higher nail ends only while their x keeps increasing.
                        L1.PT(0).X = NMin
                        L1.PT(0).Y = NAILZend(nCount)
                        L1.PT(1).X = NAILXend(nCount)
                        L1.PT(1).Y = NAILZend(nCount)

                        Dim k As Integer = 1
                        For i = nCount - 1 To 0 Step -1
                            If NAILXend(i) > L1.PT(k).X Then
                                k += 1
                                ReDim Preserve L1.PT(k)
                                L1.PT(k).X = NAILXend(i)
                                L1.PT(k).Y = NAILZend(i)
                            End If
                        Next i

                    End If

                End If


            Catch ex As Exception

            End Try
        End Function
        ''' <summary>
        ''' True only when SoilNailMassLine exists, MyX lies between its first and last point x, and
        ''' MyZ is on or above the line at MyX. Every other case, including a runtime error, gives
        ''' the default False.
        ''' </summary>
        Public Function UseSoilMassParameters(ByRef MyX As Double, ByRef MyZ As Double) As Boolean

            On Error GoTo UseSoilMassParameters_Error
            If SoilNailMassLine IsNot Nothing AndAlso SoilNailMassLine.PT IsNot Nothing Then
                If MyX >= SoilNailMassLine.PT(0).X And MyX <= SoilNailMassLine.PT(SoilNailMassLine.PT.GetUpperBound(0)).X Then

                    Dim ZLine As Double = SoilNailMassLine.Y_Surface(MyX)

                    If MyZ >= ZLine Then
                        UseSoilMassParameters = True
                    End If

                End If

            End If

            Exit Function

UseSoilMassParameters_Error:
        End Function


        ''' <summary>
        ''' Fellinus and Bishop method procedure
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Slope_Bishop(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef S As SlidingSurface, ByRef SL As SlopeSearch, ByRef MyB As Boring, ByRef DR_Side As Integer, ByRef SLP As SlopePoint, ByRef y3D1 As Double, ByRef y3D2 As Double, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode)
            ' Uses R2 as the trial ratio, starting at 1.0. Each pass computes slice normals, the
            ' resisting moment R*(c*L + N*tanFR) plus tieback shear, and the driving moment
            ' R*sin*SUM_FY, then adds the external moments. When the new ratio falls within SL.TOL
            ' of R2, it stores the results and jumps back to RepeatIteration for one pass that
            ' sums horizontal imbalances and exits. Otherwise it moves halfway toward the new
            ' ratio. If nIter+1 passes all fail, FSrotExists is set False.
            Dim i As Integer

            Dim TL As Double, TR As Double
            Dim Mdrive As Double, Mdrive2 As Double, Mresist As Double
            Dim MdriveTotal As Double, MresistTotal As Double
            Dim NTL As Double
            Dim NiterB As Integer

            Dim cosAX() As Double
            Dim sinAX() As Double
            Dim TANfr() As Double
            Dim Lastslice As Integer = S.Slices.GetUpperBound(0)

            Dim FS As Double = tempUserCode.S(0).F_LV

            ReDim cosAX(Lastslice)
            ReDim sinAX(Lastslice)
            ReDim TANfr(Lastslice)

            For i = 0 To Lastslice
                cosAX(i) = Math.Cos(S.Slices(i).an)
                sinAX(i) = Math.Sin(S.Slices(i).an)
                ' SetSumFy must run here because SUM_FY is read for every slice in each pass
                ' below.
                S.Slices(i).SetSumFy()
                TANfr(i) = Math.Tan(S.Slices(i).FR)
            Next i
            ' For DR_Side 1 the sine is negated, so base inclinations are measured in the sliding
            ' direction before moments are formed.
            If DR_Side = 1 Then
                For i = 0 To Lastslice
                    sinAX(i) = -sinAX(i)
                Next i
            End If


            Dim R2 As Double = 1.0, R_New As Double = 1.0, MexternalW As Double = MexternalWalls
            Dim Mexternal As Double
            Dim MexternalV As Double = MexternalVerticalEndsRES
            Dim FirstE As Double = 0.0
            Dim tempFOS As Double
            Dim COSaxB As Boolean = SL.UseWallShear
            Dim MC_done As Boolean = False

            'check moments
            Dim MDRIVE_CHECK() As Double
            Dim MRESIST_CHECK() As Double
            Dim n_CHECK() As Double
            Dim SUM_DE_CHECK() As Double
            Dim FR() As Double
            Dim MSRFORCES() As Double

            ReDim MDRIVE_CHECK(Lastslice)
            ReDim MRESIST_CHECK(Lastslice)
            ReDim n_CHECK(Lastslice)
            ReDim SUM_DE_CHECK(Lastslice)
            ReDim FR(Lastslice)
            ReDim MSRFORCES(Lastslice)

            ' The code's F_Slope, floored at 1, scales the trial ratio in the normal-force
            ' denominator.
            tempFOS = Math.Max(tempUserCode.S(0).F_Slope, 1.0)
            For NiterB = 0 To SL.nIter
RepeatIteration:
                Mresist = 0.0
                Mdrive2 = 0.0
                S.SUM_DE = 0.0
                For i = 0 To Lastslice
                    ' Example: an=0.5 rad, friction 30 degrees, tempFOS*R2=1.5 gives 0.8776 +
                    ' 0.5774*0.4794/1.5 = 1.0621.
                    FR(i) = cosAX(i) + TANfr(i) * sinAX(i) / (tempFOS * R2)
                    ' Vertical equilibrium with mobilized cohesion: with SUM_FY=100 and c*L=10 in
                    ' the example above, N = (100 - 10*0.4794/1.5)/1.0621 = 91.14.
                    S.Slices(i).N = (S.Slices(i).SUM_FY - S.Slices(i).c * S.Slices(i).L * sinAX(i) / (tempFOS * R2)) / (cosAX(i) + TANfr(i) * sinAX(i) / (tempFOS * R2))
                    ' A negative normal is clamped to zero so it cannot produce negative
                    ' frictional resistance.
                    S.Slices(i).N = Math.Max(S.Slices(i).N, 0.0)
                    n_CHECK(i) = S.Slices(i).N
                    SUM_DE_CHECK(i) = S.Slices(i).SUM_FY
                    NTL = S.Slices(i).SUM_FY - S.Slices(i).UbF * cosAX(i) - (S.Slices(i).UtF + S.Slices(i).uTwave) * Math.Cos(S.Slices(i).aT)
                    Mdrive = S.Slices(i).R * sinAX(i) * S.Slices(i).SUM_FY
                    MSRFORCES(i) = S.Slices(i).c * S.Slices(i).L + S.Slices(i).N * TANfr(i)
                    ' tB is the shear mobilized on the slice base at the current ratio; the final
                    ' pass uses it for horizontal balance.
                    S.Slices(i).tB = MSRFORCES(i) / (tempUserCode.S(0).F_Slope * R2)
                    Mresist = Mresist + FirstE * Mexternal + S.Slices(i).R * MSRFORCES(i) + S.Slices(i).tBtiebacks * cosAX(i) * S.Slices(i).R
                    Mdrive2 += Mdrive
                Next i

                ' Reached only after convergence: the pass recomputes N and tB at the converged
                ' ratio. It then adds each slice's horizontal force components, including side
                ' forces, water, base shear and normal, top water, surface load and FsupX, into
                ' SUM_DE.
                If MC_done Then
                    S.SUM_DE = 0.0
                    For i = 0 To Lastslice
                        S.Slices(i).DELTA_FEx = (S.Slices(i).FEQ_X + S.Slices(i).TL + S.Slices(i).ULF - S.Slices(i).URF - S.Slices(i).TR + DR_Side * S.Slices(i).tB * cosAX(i) - DR_Side * (S.Slices(i).UbF + S.Slices(i).N) * sinAX(i) + DR_Side * (S.Slices(i).UtF + S.Slices(i).uTwave) * Math.Sin(S.Slices(i).aT) + S.Slices(i).QsurX) * DR_Side + S.Slices(i).FsupX
                        S.SUM_DE += S.Slices(i).DELTA_FEx
                    Next i
                    Exit Sub
                End If

                ' Taking the absolute driving moment keeps the ratio positive whichever direction
                ' the surface slides.
                MdriveTotal = Math.Abs(Mdrive2) + S.MexternalLOADS + S.MexternalEQK
                MresistTotal = Mresist + S.MexternalSupports + MexternalW + MexternalV / R2
                Try
                    R_New = MresistTotal / MdriveTotal
                Catch ex As Exception
                End Try

                ' Convergence band: with R2=1.40 and TOL=0.01, any new ratio from 1.386 to 1.414
                ' is accepted.
                If R_New >= R2 * (1.0 - SL.TOL) And R_New <= R2 * (1.0 + SL.TOL) Then
                    R_New = MresistTotal / MdriveTotal
                    S.FSrot = R_New
                    S.FSrotExists = True
                    S.MdriveALL = MdriveTotal
                    S.MresistALL = MresistTotal
                    MC_done = True
                    S.Slices(0).TL = TL / R2
                    S.Slices(Lastslice).TR = TR / R2
                    R2 = R_New
                    GoTo RepeatIteration
                End If

                Try
                    ' Damped update, halfway to the new estimate: R2=1.2 and R_New=1.6 give 1.4.
                    R_New = R2 + (R_New - R2) / 2.0
                Catch ex As Exception
                End Try
                R2 = R_New
            Next NiterB

            S.FSrotExists = False
            S.FSrot = R2

        End Sub
        ''' <summary>
        ''' Water moment on the entry side of the surface: first slice for DR_SIde 0 or less, last
        ''' slice otherwise. The arm is SLP.Y minus that side's water elevation, and the water force
        ''' is floored at zero. Example: SLP.Y=20, YWL_EL=12, ULF=50 gives 400.
        ''' </summary>
        Public Function Slope_FirstSliceWaterMoment(ByRef SL As SlidingSurface, ByRef SLP As SlopePoint, ByRef DR_SIde As Integer) As Double
            Dim i As Integer
            Dim MyE As Double, MyQ As Double

            If DR_SIde <= 0 Then
                i = 0
                MyE = SLP.Y - SL.Slices(i).YWL_EL
                MyQ = Math.Max(SL.Slices(i).ULF, 0)
            Else
                i = SL.Slices.GetUpperBound(0)
                MyE = SLP.Y - SL.Slices(i).YWR_EL
                MyQ = Math.Max(SL.Slices(i).URF, 0)
            End If
            Return MyE * MyQ
        End Function
        ''' <summary>
        ''' Nail counterpart of the reinforcement routine: it scales capacity by MOB_FACTOR, records
        ''' per-nail results and stage maxima, and returns the sum of absolute nail moments about
        ''' SLP without loading slices. NailsAreInteresectedB becomes True when any nail carries
        ''' positive force. The function returns 0 when there are no nails or SUP_Type is 3, and an
        ''' exception keeps whatever sum was reached.
        ''' </summary>
        Public Function Bishop_PlaceSoilNailFxFyMXY(ByRef S As SlidingSurface, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef SL As SlopeSearch, ByRef SLP As SlopePoint, ByRef MOB_FACTOR As Double, ByRef NailsAreInteresectedB As Boolean, ByRef P3 As Project3D_Deep) As Double
            NailsAreInteresectedB = False
            Bishop_PlaceSoilNailFxFyMXY = 0.0R
            Dim Mny As Double
            If DS.SoilNails.Count = 0 Then Exit Function
            If SL.SUP_Type = 3 Then Exit Function 'no FX in Condition 3
            Dim Fmax As Double
            Dim T As Double

            Dim i As Integer

            Dim angD As Double, distA As Double
            Dim xSNailEND As Double
            Dim zSNailEND As Double, tempINT As Integer, ZnailEND As Double, addHLEVEL As Boolean
            Dim xINTs As Double 'used for shear behavior
            Dim zINTs As Double 'used for shear behavior
            Dim TC As Double
            Dim II As Integer

            Try

                For i = 0 To DS.SoilNails.Count - 1
                    If DS.SoilNails(i).XintShearMAX Is Nothing Then
                        ReDim DS.SoilNails(i).XintShearMAX(DS.GetNumberOfStages())
                        ReDim DS.SoilNails(i).ZintShearMAX(DS.GetNumberOfStages())
                        ReDim DS.SoilNails(i).IintShearMAX(DS.GetNumberOfStages())
                    End If


                    If DS.SoilNails(i).IsActive(MyN) Then
                        tempINT = -1
                        Fmax = DS.SoilNails(i).CAP_SoilNail_Tension(MyN, DS.SoilNails(i), S, MyB, P3.Tiebacks, xSNailEND, zSNailEND, DR_Side, DS.MyInfo.UnitSystem, MySoils, tempUserCode, DS, xINTs, zINTs, II, addHLEVEL, tempINT)

                        Fmax *= MOB_FACTOR

                        S.NailForces(i) = Fmax
                        S.NailXint(i) = xINTs
                        S.NailZint(i) = zINTs
                        S.NailIint(i) = tempINT
                        DS.SoilNails(i).FxMAX(MyN) = Math.Max(Fmax, DS.SoilNails(i).FxMAX(MyN))

                        If Fmax > 0.0R Then
                            NailsAreInteresectedB = True

                            If DS.SoilNails(i).FxMAX(MyN) = Fmax Then
                                DS.SoilNails(i).XintShearMAX(MyN) = xINTs
                                DS.SoilNails(i).ZintShearMAX(MyN) = zINTs
                                DS.SoilNails(i).IintShearMAX(MyN) = tempINT
                            End If

                            Fmax = Fmax / DS.SoilNails(i).S
                            angD = DS.SoilNails(i).Angle * Math.PI / 180.0R

                            ' Tension moment uses the horizontal component times the vertical arm:
                            ' 40 per nail's S, at 15 degrees, with arm 6 gives 40*0.9659*6 =
                            ' 231.8.
                            Mny = Fmax * Math.Cos(angD) * (SLP.Y - zINTs) 'these are only for the nail forces used to determine the NORMAL forces for FX,FY,MXY sections

                            Bishop_PlaceSoilNailFxFyMXY += Math.Abs(Mny)

                            ' Shear is added only when the capacity call named an intersected
                            ' slice and the nail includes shear.
                            If tempINT >= 0 And DS.SoilNails(i).IncludeShear = True Then
                                TC = DS.SoilNails(i).CAP_SoilNail_GEO_Shear(MyN, DS.SoilNails(i), Fmax, P3.Tiebacks, DR_Side, MySoils, tempUserCode, DS.MyInfo, xINTs, zINTs, tempINT, 0.0R, True, True, NailTC, i)

                                TC *= MOB_FACTOR
                                NailT(i) = TC
                                ' T keeps, per intersected slice index and stage, the largest
                                ' shear seen over all surfaces.
                                DS.SoilNails(i).T(tempINT, MyN) = Math.Max(TC, DS.SoilNails(i).T(tempINT, MyN))

                                If TC > 0.0R Then
                                    TC /= DS.SoilNails(i).S
                                    ' The shear acts at right angles to the nail, turned +90
                                    ' degrees for DR_Side 1 and -90 for -1. Its horizontal part
                                    ' therefore equals minus or plus the sine of the nail angle,
                                    ' taken about the horizontal arm SLP.X minus xINTs.
                                    angD = angD + DR_Side * Math.PI / 2.0R

                                    Mny = TC * Math.Cos(angD) * (SLP.X - xINTs) 'these are only for the nail forces used to determine the SHEAR forces for FX,FY,MXY sections

                                    Bishop_PlaceSoilNailFxFyMXY += Math.Abs(Mny)
                                End If
                            End If

                        End If

                    End If
                Next
            Catch ex As Exception
            End Try


        End Function

    End Class

End Module
