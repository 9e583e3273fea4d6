' Searches for the critical sliding surface of one design-section stage by moving surface points
' one at a time, scoring each trial with AnalyzeSlopeStabilityCase and keeping the lowest
' rotational safety factor (FSrot) in a caller-supplied SlidingSurface.
' AnalyzeSlopeStabilityAutoSpecificFollowSurface runs that point-by-point search for one pair of
' surface lines; the two MultipleSearch methods build four independent search sets, run them one
' after another or as parallel tasks, and pick the set with the lowest valid FSrot.
' CopySlidingSurfaceResultsToDS and SetSlopeStabilityResultsForDS then write the chosen surface,
' its factor and a label position into stage 0 of the DesignSection. The search works on Me as
' scratch state: every evaluation overwrites Me.FSrot, Me.FSrotExists and Me.Slices, so the best
' result must be copied out before the next trial.
Partial Module MOD_SlopeStabl


    Partial Public Class SlidingSurface


        ''' <summary>
        ''' Shear profiles held by this surface; the threaded search adds each of these entries to
        ''' the list of every parallel set's surface, so it must be filled before that method runs.
        ''' </summary>
        Public SupportElemShearProfiles As List(Of SupportElementShearProfile)

        ''' <summary>
        ''' Runs a pattern search on the points of CustomSL2, with CustomSL1 holding the surface
        ''' from the end of the previous sweep. Each pass moves one point, re-analyses, and keeps
        ''' the move only if FSrot drops. A full sweep then triggers an extrapolation step. The best
        ''' surface goes into SF. If Me already had a valid FSrot on entry, that surface is treated
        ''' as the baseline and is restored at the end when the search does no better.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityAutoSpecificFollowSurface(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer,
                                                           ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface,
                                        ByRef TXT_Up As Windows.Forms.TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double,
                                                           ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef CustomSL1 As SurfaceLine, ByRef CustomSL2 As SurfaceLine, Optional IndxForView As Integer = -1)
            Dim i As Integer = 0
            Dim BL_UpperLeft As New Dpoint
            Dim BL_LowerRocht As New Dpoint
            Dim FS As New Dpoint
            BL_UpperLeft.X = SL.BL_PT1.X
            BL_UpperLeft.Y = SL.BL_PT1.Y

            BL_LowerRocht.X = SL.BL_PT2.X
            BL_LowerRocht.Y = SL.BL_PT2.Y


            ' Orders the two search-box corners so that BL_UpperLeft always has the smaller X;
            ' both are only passed on to CallSoilNailMobilization.
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                BL_LowerRocht.X = SL.BL_PT1.X
                BL_LowerRocht.Y = SL.BL_PT1.Y
                BL_UpperLeft.X = SL.BL_PT2.X
                BL_UpperLeft.Y = SL.BL_PT2.Y
            End If

            Dim Ndiv As Integer = Math.Max(SL.BL_Ndiv, 0)

            Dim OrientationPt1 As New Dpoint
            Dim OrientationPt2 As New Dpoint
            Dim UseSameSideToMoveXY As Boolean = True
            Dim Calcmsg As String

            Dim SoilNailsLine As New SurfaceLine
            Dim NailSucc As Integer = 0
            Dim NailSuccMax As Integer = 10
            ' Sentinels well above any realistic factor of safety, so the first valid evaluation
            ' always counts as an improvement. FS_Rot_Best_ForSurface_NotInitiated stays at 1000
            ' unless an entry FSrot exists.
            Dim FS_Rot_Best_Surface_Limit = 1000000.0
            Dim FS_Rot_Best_For_Set = 1000000.0
            Dim FS_Rot As Double
            Dim FS_Rot_Best_ForSurface_NotInitiated = 1000.0
            Dim SFTemp As New SlidingSurface
            Dim SFInitilized As Boolean = False

            ' A valid FSrot on entry seeds all three limits with it, so only trials that beat the
            ' entry surface are accepted. A snapshot goes to SFTemp for restoring at the end.
            If FSrotExists Then
                FS_Rot_Best_Surface_Limit = FSrot
                FS_Rot_Best_For_Set = FS_Rot_Best_Surface_Limit
                FS_Rot_Best_ForSurface_NotInitiated = FS_Rot_Best_Surface_Limit
                SFInitilized = True
                CopyTo(SFTemp)
                CopySlicesTo(SFTemp)
            End If

            Dim CustomSLcopy As New SurfaceLine
            ' Slice-check accuracy is 1% of the force tolerance, floored at 0.001; for example a
            ' ForceTolerance of 0.05 gives 0.0005, which becomes 0.001.
            Dim Xacc As Double = SL.ForceTolerance / 100.0
            Xacc = Math.Max(Xacc, 0.001)
            Dim A_act As Double = SL.A_act
            Dim A_pas As Double = SL.A_pas

            Dim SurfaceFailure As Boolean
            Dim SurfaceImproved As Boolean
            Dim SurfaceFailureValue As Boolean
            Dim CalcResult As Integer
            Dim ModSide As New SlopePoint
            Dim DX_normalArr(8) As Integer
            Dim DY_normalArr(8) As Integer

            ' Fills the nine-entry (0 to 8) direction tables that AUTO_MovePointsFollowSurface
            ' uses to choose move directions.
            Call AUTO_SetDirectionVectors(DX_normalArr, DY_normalArr)

            ' One horizontal and one vertical step size is kept per point of CustomSL2. The steps
            ' grow after a successful move and shrink after failed ones.
            Dim NumberOfXdivMax As Integer = CustomSL2.PT.GetUpperBound(0)
            Dim DeltaXstart(NumberOfXdivMax) As Double
            Dim DeltaYstart(NumberOfXdivMax) As Double

            Call AUTO_PassInitialDeltas(DeltaXstart, DeltaYstart, SL)
            DeltaYstart(0) = 0
            DeltaYstart(NumberOfXdivMax) = 0

            Dim DX_normal As Integer = 1
            Dim Mx, Mx_init As Integer
            Dim StopFirstFound As Integer = 0
            Dim FReturn As Boolean
            Dim CurrentPoint As Dpoint


            Dim Xtol As Double = 0.001

            Dim NumXdiv As Integer = CustomSL1.PT.GetUpperBound(0)
            Dim j As Integer


            Dim SearchRunSucc As Boolean
            Dim StopXtol As Double = 0.1
            Dim ExistsExtrapolatedSurface As Boolean
            Dim MaxLoops As Integer = 400

            Dim DateStartCalcLoops As Date = Now
            Dim NumberOfCalcLoops As Integer = 0


            ' Mx starts one index outside the sweep range because each pass first advances it by
            ' DX_normal. DR_Side -1 therefore visits index 0 first and counts up; DR_Side 1 visits
            ' NumXdiv first and counts down.
            Select Case DR_Side
                Case -1 '..means that we starts calculations at the RIGHTMOST point of the FREEFACE (Left-to-right)
                    Mx = -1
                    DX_normal = 1
                Case 1 '..means that we start calculations at the LEFTMOST point of the FREEFACE (Right-to-left)
                    Mx = NumXdiv + 1
                    DX_normal = -1
            End Select
            ' Kept so that Mx can be reset to the start position after each full sweep.
            Mx_init = Mx
            ' StopFirstFound is shared by reference with the move routine. The code keeps retrying
            ' the same point until it reaches 8, and resets it to 0 after an improvement or at the
            ' end of a point's turn.
            StopFirstFound = 6
            ' The loop runs MaxIterations + 1 passes (0 to MaxIterations inclusive), with at least
            ' 1501. Each pass ends after one accepted improvement or after one point has used up
            ' its retries.
            Dim MaxIterations As Integer = Math.Max(1500, SL.AUTO_MaxIter)

            For i = 0 To MaxIterations
                Try
                    SearchRunSucc = False
                    ' Pass 0 moves nothing; it only evaluates the surface as given, to set the
                    ' baseline factor.
                    If i = 0 Then GoTo NextStage
step_back_intoLoops:
                    Mx = Mx + DX_normal
                    Select Case DR_Side
                        Case -1
                            Mx = Math.Min(Mx, NumXdiv)
                        Case 1
                            Mx = Math.Max(Mx, 0)
                    End Select
                    Dim xTemp As Double
                    Dim yTemp As Double
                    ' Step sizes are taken as magnitudes; the direction comes from the direction
                    ' tables, not from the sign of the stored delta.
                    xTemp = Math.Abs(Me.AUTO_ReturnNormalDelta(DeltaXstart(Mx)))
                    yTemp = Math.Abs(Me.AUTO_ReturnNormalDelta(DeltaYstart(Mx)))
                    If Mx = 0 Or Mx = NumberOfXdivMax Then
                        yTemp = 0
                    End If

                    CurrentPoint = CustomSL2.PT(Mx)

step_in:
                    FReturn = False
                    ' Moves point Mx of CustomSL2 according to the current steps and direction
                    ' state. FReturn is set when the move gives nothing to evaluate, and
                    ' StopFirstFound may advance.
                    Call AUTO_MovePointsFollowSurface(CustomSL2, DS, MyN, Mx, xTemp, yTemp, SL, DX_normalArr, DY_normalArr, StopFirstFound, FReturn, Xground, Zground, CurrentPoint, False, 0, False, 0)

                    ' An unusable move is retried while StopFirstFound is below 8. Otherwise the
                    ' search goes to the next point, or to the next pass when this was the last
                    ' index of the sweep.
                    If FReturn Then
                        If StopFirstFound < 8 Then GoTo step_in
                        Select Case DR_Side
                            Case -1
                                If Mx = NumXdiv Then Continue For
                            Case 1
                                If Mx = 0 Then Continue For
                        End Select
                        GoTo step_back_intoLoops
                    End If
NextStage:
                    SurfaceFailure = False
                    Dim ModSoil As Double
                    ' Evaluates CustomSL2 into Me (FSrot, FSrotExists, Slices). A negative result
                    ' marks a failed analysis.
                    CalcResult = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, ModSide, ModSoil, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                                       OrientationPt1, OrientationPt2, A_act, A_pas, CustomSL2, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, SurfaceFailure, FS, SurfaceFailureValue, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                    If FSrotExists Then
                        ' A factor is accepted only when the base slices pass the geometric check
                        ' at accuracy Xacc; otherwise the trial is treated as invalid.
                        If Not BaseSliceChecksAreProper(Slices, Xacc, DS.ProjectInfo, UseSameSideToMoveXY) Then
                            FSrotExists = False
                        End If
                    End If


                    If CalcResult < 0 Then
                        FSrotExists = False
                    End If

                    ' Valid trial: record the factor, mark the stage as calculated, and mobilise
                    ' soil-nail forces for this surface before it is compared.
                    If FSrotExists Then
                        FS_Rot = FSrot
                        DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                        Call CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, ModSide, ModSoil, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, BL_UpperLeft, BL_LowerRocht, A_act, A_pas, SoilNailsLine, UseSlopeCodeB, y3Dmin, y3Dmax, SurfaceFailure, FS, SurfaceFailureValue, MyScratch, OptRecordScratch, P3)


                        ' Comparing at 8 decimals stops rounding noise from counting as an
                        ' improvement. The change is measured against the previous best, so the
                        ' first valid trial always shows a large change, about 1,000,000 minus FS.
                        If Math.Round(FS_Rot, 8) < Math.Round(FS_Rot_Best_For_Set, 8) Then
                            Dim FSrotChange = Math.Abs(FS_Rot - FS_Rot_Best_For_Set)
                            Calcmsg = "Stage " & MyN & ": Slope Stability => " & Math.Round(FS_Rot, 4) & vbNewLine
                            j = Slices.GetUpperBound(0)
                            Calc_Message = Calcmsg

                            FS_Rot_Best_For_Set = FS_Rot
                            Try

                                ' Counts progress messages. On every eleventh improvement the
                                ' textbox is cleared before the message is appended, so the log
                                ' stays short.
                                NailSucc = NailSucc + 1
                                If NailSucc > NailSuccMax Then
                                    If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                                    NailSucc = 0
                                End If
                                Call Update_TXTbox(TXT_Up, Calcmsg)

                                ' Shows the current trial in the main form. A full Refresh happens
                                ' only once TimeFromStartExceedsLimit reports that the limit has
                                ' passed since the loop started. Any UI exception is swallowed so
                                ' that it cannot end the search.
                                If MyFRM IsNot Nothing Then
                                    If IndxForView < 0 Then
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                        If TimeFromStartExceedsLimit(DateStartCalcLoops, MaxLoops) Then
                                            MyFRM.Refresh()
                                        End If
                                    Else
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me, IndxForView)
                                    End If
                                End If


                            Catch ex As Exception

                            End Try

                            SurfaceImproved = True
                            ' Improvements that also reach the global limit are copied into SF,
                            ' together with slices, nail forces and side, so SF always holds the
                            ' best surface found so far.
                            If FS_Rot <= FS_Rot_Best_Surface_Limit Then
                                FS_Rot_Best_Surface_Limit = FS_Rot
                                CopyTo(SF)
                                CopySlicesTo(SF)
                                CopySoilNailForceToSoilNails(MyN, Me, DS)
                                SF.DR_Side = DR_Side
                            End If

                            ' Pass 0 only sets the baseline; no convergence test is made against
                            ' the sentinel.
                            If i = 0 Then Continue For

                            ' Converged when the last improvement changed FSrot by less than 0.001
                            ' and the step tolerance check against StopXtol passes. The result is
                            ' then pushed into SF and DS and the loop ends early.
                            If FSrotChange < Xtol Then
                                If AUTO_DXiCheckTolerance(DeltaXstart, DeltaYstart, StopXtol) Then
                                    SearchRunSucc = True
                                    FSrotExists = True
                                    SF.FSrotExists = True
                                    SF.FSrot = FS_Rot
                                    FSrot = FS_Rot
                                    CopySlidingSurfaceResultsToDS(SF, MyN, DS)
                                    If IndxForView < 0 Then
                                        If MyFRM IsNot Nothing Then MyFRM.Refresh()
                                    End If
                                    Exit For
                                Else
                                    If Not SurfaceImproved Then
                                        DeltaXstart(Mx) *= 0.75
                                        DeltaYstart(Mx) *= 0.75
                                    End If
                                End If
                            End If

                            ' Speeds up a successful direction: each step still above StopXtol
                            ' grows by the distance the point actually moved. For example, a step
                            ' of 0.5 with a move from X=10 to X=10.5 becomes 1.0.
                            If SurfaceImproved Then
                                If DeltaXstart(Mx) > StopXtol Then DeltaXstart(Mx) += Math.Abs(CustomSL2.PT(Mx).X - CurrentPoint.X)
                                If DeltaYstart(Mx) > StopXtol Then DeltaYstart(Mx) += Math.Abs(CustomSL2.PT(Mx).Y - CurrentPoint.Y)
                            End If

                            StopFirstFound = 0
                            Select Case DR_Side
                                Case -1
                                    If Mx = NumberOfXdivMax Then Mx = -1
                                Case 1
                                    If Mx = 0 Then Mx = NumberOfXdivMax + 1
                            End Select
                            Continue For
                        End If

                        ' Rejected trial: put the point back. Once the move routine has used up
                        ' its retries (StopFirstFound = 8), halve both steps for this point so
                        ' later sweeps probe more finely.
                        If i = 0 Then Continue For
                        CustomSL2.PT(Mx) = CurrentPoint
                        If StopFirstFound = 8 Then
                            DeltaXstart(Mx) *= 0.5
                            DeltaYstart(Mx) *= 0.5
                        End If
                    Else
                        ' A failed analysis on pass 0 leaves no baseline, and the search simply
                        ' goes on to pass 1.
                        If i = 0 Then Continue For
                    End If

                    ' Retries at this point go on until StopFirstFound reaches 8; only then does
                    ' the code move on to the end-of-sweep handling.
                    If StopFirstFound <> 8 Then GoTo step_in

                    ' Reaching the last index of the sweep completes a sweep. Mx returns to its
                    ' start value and an extrapolated surface is tried.
                    NumberOfCalcLoops = NumberOfCalcLoops + 1
                    ExistsExtrapolatedSurface = False
                    Select Case DR_Side
                        Case -1 ' The search have been done from the rightmost point
                            If Mx = NumXdiv Then
                                Mx = Mx_init
                                ExistsExtrapolatedSurface = True
                            End If
                        Case 1
                            If Mx = 0 Then
                                Mx = Mx_init
                                ExistsExtrapolatedSurface = True
                            End If
                    End Select


                    If ExistsExtrapolatedSurface Then

                        ' Sur2 is the new surface extrapolated from sur1, and
                        ' Sur1 is the new surface resulting from the move
                        ' around point UpCrackK
                        If Me.AUTO_ExtrapolateSurface(CustomSL1, CustomSL2, CustomSLcopy, Xground, Zground) Then

                            CalcResult = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, ModSide, ModSoil, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                                               OrientationPt1, OrientationPt2, A_act, A_pas, CustomSLcopy, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, SurfaceFailure, FS, SurfaceFailureValue, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                            If CalcResult < 0 Then
                                FSrotExists = False
                            End If
                            If FSrotExists Then
                                If FSrot < FS_Rot_Best_For_Set Then
                                    FS_Rot = FSrot
                                    FS_Rot_Best_For_Set = FSrot
                                    FS_Rot_Best_Surface_Limit = FS_Rot_Best_For_Set
                                    CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, ModSide, ModSoil, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, BL_UpperLeft, BL_LowerRocht, A_act, A_pas, SoilNailsLine, UseSlopeCodeB, y3Dmin, y3Dmax, SurfaceFailure, FS, SurfaceFailureValue, MyScratch, OptRecordScratch, P3)

                                    If FS_Rot <= FS_Rot_Best_Surface_Limit Then
                                        FS_Rot_Best_Surface_Limit = FS_Rot
                                        Copy(Me, SF)
                                        CopySlices(Me, SF)
                                        CopySoilNailForceToSoilNails(MyN, Me, DS)
                                        SF.DR_Side = DR_Side
                                    End If

                                    ' The extrapolated points become the working surface for the
                                    ' next sweep.
                                    CustomSLcopy.Copy(CustomSLcopy, CustomSL2)
                                End If

                            End If
                        End If
                        ' Stores this sweep's final surface as the previous one, so the next
                        ' extrapolation uses the two most recent sweeps.
                        CustomSL2.Copy(CustomSL2, CustomSL1)
                    End If
                    ' Clears the retry state so the next point starts fresh.
                    StopFirstFound = 0

                Catch ex As Exception

                End Try

            Next i
            ' Restores the entry surface when it beat the search result, or when the last
            ' evaluation left Me invalid. In the second case Me is marked valid again with the
            ' entry factor.
            If SFInitilized Then
                If FSrotExists Then
                    If SF.FSrot > FS_Rot_Best_ForSurface_NotInitiated Then
                        SF.FSrot = FS_Rot_Best_ForSurface_NotInitiated
                        SFTemp.CopyTo(SF)
                        SFTemp.CopySlicesTo(SF)
                    End If
                Else
                    SFTemp.CopyTo(SF)
                    SFTemp.CopySlicesTo(SF)
                    Me.FSrot = FS_Rot_Best_ForSurface_NotInitiated
                    Me.FSrotExists = True
                End If

            End If


        End Sub

        ''' <summary>
        ''' Copies Me into SF along with slices and nail forces, flags the stage from FSrotExists,
        ''' and places the critical-surface label above the slip surface.
        ''' </summary>
        Public Sub CopySlidingSurfaceResultsToDS(ByRef SF As SlidingSurface, ByRef MyN As Integer, ByRef DS As DesignSection)
            CopyTo(SF)
            CopySlicesTo(SF)
            CopySoilNailForceToSoilNails(MyN, Me, DS)
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = FSrotExists

            ' Label height above the higher slip end: 10 for UnitSystem 0 or 1, 3 for any larger
            ' value.
            Dim DZcriticalLeft As Double = 10
            If DS.ProjectInfo.UnitSystem > 1 Then DZcriticalLeft = 3

            Select Case DR_Side
                Case -1
                    ' For example, with first-slice Xs1 = 2 and last-slice Xs2 = 10, the X is 10 −
                    ' 0.25·(10 + 2) = 7 for DR_Side −1 and 2 + 3 = 5 for DR_Side 1. Y is the
                    ' higher of the two end tops plus the offset. Any other DR_Side leaves SLPcrit
                    ' unchanged.
                    DS.Staging(0).S(MyN).SLPcrit.X = Slices(Slices.GetUpperBound(0)).Xs2 - 0.25 * (Slices(Slices.GetUpperBound(0)).Xs2 - (-Slices(0).Xs1))
                    DS.Staging(0).S(MyN).SLPcrit.Y = Math.Max(Slices(Slices.GetUpperBound(0)).ZT2, Slices(0).ZT1) + DZcriticalLeft
                Case 1
                    DS.Staging(0).S(MyN).SLPcrit.X = Slices(0).Xs1 + 0.25 * (Slices(Slices.GetUpperBound(0)).Xs2 - (-Slices(0).Xs1))
                    DS.Staging(0).S(MyN).SLPcrit.Y = Math.Max(Slices(Slices.GetUpperBound(0)).ZT2, Slices(0).ZT1) + DZcriticalLeft
            End Select
        End Sub

        ''' <summary>
        ''' Runs four search sets one after another. For each it uses the point-following search or
        ''' the plain automatic search, depending on ShouldUseSurfaceFollowingMethod with the 75.0
        ''' argument. The lowest valid FSrot is then stored in SF and DS.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityAutomaticIterationMultipleSearch(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer,
                                                           ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface,
                                        ByRef TXT_Up As Windows.Forms.TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double,
                                                           ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)
            TypeDescribe = "Automatic-MonteCarlo search"

            Dim NumSets As Integer = 4
            Dim ListOfSets As New List(Of AutoSlopeSlidingSurfaceSet)

            'Define List of Sets...All sets are beginning with the same definiton, but will be dynamically re-named in the adjustment process
            Call AutoSearchSetInitial(ListOfSets, NumSets, MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3, MyFRM, False)

            Dim IndxBest As Integer
            Dim FSbest As Double


            ' The method choice is made once and applies to all sets; each set searches with its
            ' own surface, result holder and pair of surface lines.
            If Not ShouldUseSurfaceFollowingMethod(Xground, Zground, SL, 75.0) Then
                For i As Integer = 0 To ListOfSets.Count - 1
                    ListOfSets(i).MySur.AnalyzeSlopeStabilityAutoSpecific(MyN, DS, tempUserCode, DR_Side,
                                           MyB, MySoils, SL, Windex, SLP, ListOfSets(i).SF,
                                           TXT_Up, UserSoilCase1, UseCustomLineMode, Xground,
                                           Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3, ListOfSets(i).CustomSL1, ListOfSets(i).CustomSL2, -1)
                Next
            Else
                For i As Integer = 0 To ListOfSets.Count - 1
                    ListOfSets(i).MySur.AnalyzeSlopeStabilityAutoSpecificFollowSurface(MyN, DS, tempUserCode, DR_Side,
                                           MyB, MySoils, SL, Windex, SLP, ListOfSets(i).SF,
                                           TXT_Up, UserSoilCase1, UseCustomLineMode, Xground,
                                           Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3, ListOfSets(i).CustomSL1, ListOfSets(i).CustomSL2, -1)
                Next
            End If
            ' FSbest starts at 100, so a set is picked only when its FSrot is below 100. If none
            ' qualifies, IndxBest stays −1 and SF keeps whatever it held before.
            IndxBest = -1 'Init variables
            FSbest = 100

            For i As Integer = 0 To ListOfSets.Count - 1 'Finally what results must we get out of this?
                If ListOfSets(i).SF.FSrotExists Then
                    If ListOfSets(i).SF.FSrot < FSbest Then
                        IndxBest = i
                        FSbest = ListOfSets(i).SF.FSrot
                    End If
                End If
            Next

            If IndxBest >= 0 Then
                ListOfSets(IndxBest).SF.CopySlidingSurfaceResultsToDS(SF, MyN, DS)
            End If

            ' Runs even when no set was picked. With an invalid SF, it clears the stage's
            ' calculated flag.
            SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)
        End Sub

        ''' <summary>
        ''' Same as the sequential version, but each set's search runs as a separate Task. Each set
        ''' first gets its own DesignSection initialised, and the sets are kept in the shared
        ''' MyGlobalSlideSets list so the watcher task can reach them.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityAutomaticIterationMultipleSearchWithTreading(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer,
                                                           ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface,
                                        ByRef TXT_Up As Windows.Forms.TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double,
                                                           ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)
            TypeDescribe = "Automatic-MonteCarlo search"

            Dim NumSets As Integer = 4

            ' Replaced on every call, so any earlier results in MyGlobalSlideSets are dropped
            ' before the new search starts.
            MyGlobalSlideSets = New List(Of AutoSlopeSlidingSurfaceSet)

            'Define List of Sets...All sets are beginning with the same definiton, but will be dynamically re-named in the adjustment process
            Call AutoSearchSetInitial(MyGlobalSlideSets, NumSets, MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3, MyFRM, True)

            ' Each set's DesignSection and sliding mass are prepared before any task starts, so
            ' the tasks do not share this instance's section state. Each set also receives this
            ' surface's shear-profile entries.
            For Each ASS In MyGlobalSlideSets
                SoilNails_SetElementsAll(ASS.DS)
                ASS.MySur.InitializeDesignSectionAndSlidingMass(MyN, ASS.DS, ASS.MySoils, ASS.MyB, ASS.tempUserCode, UseCustomLineMode, UseSlopeCodeB, ASS.SL, P3, MyScratch, False)

                For Each SEP In SupportElemShearProfiles
                    ASS.MySur.SupportElemShearProfiles.Add(SEP)
                Next
            Next

            Dim Tlist As New List(Of Task)


            ' Evaluated once on the calling thread; every task receives the same method choice.
            Dim ShouldFollow As Boolean = ShouldUseSurfaceFollowingMethod(Xground, Zground, SL, 75.0)

            For i As Integer = 0 To MyGlobalSlideSets.Count - 1
                Tlist.Add(Task.Run(Sub()
                                       If ShouldFollow Then
                                           MyGlobalSlideSets(i).Follow(ShouldFollow)
                                       Else
                                           MyGlobalSlideSets(i).Follow(ShouldFollow)
                                       End If
                                   End Sub))
            Next

            ' When all tasks complete, update the slope results.
            ' If we just wait for all, then we can't first update what's ready
            Tlist.Add(Task.Run(Sub() CheckForThreadCalcsToFinish()))

            ' Blocks until every search task and the watcher task have finished, so the selection
            ' below reads only final results.
            Task.WaitAll(Tlist.ToArray())

            ' Picks the lowest valid FSrot below 100, exactly as in the sequential version.
            Dim IndxBest As Integer = -1
            Dim FSbest As Double = 100
            For i As Integer = 0 To MyGlobalSlideSets.Count - 1 ' Finally what results must we get out of this?
                If MyGlobalSlideSets(i).SF.FSrotExists Then
                    If MyGlobalSlideSets(i).SF.FSrot < FSbest Then
                        IndxBest = i
                        FSbest = MyGlobalSlideSets(i).SF.FSrot
                    End If
                End If
            Next

            If IndxBest >= 0 Then
                MyGlobalSlideSets(IndxBest).SF.CopySlidingSurfaceResultsToDS(SF, MyN, DS)
            End If

            SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)
        End Sub


        ''' <summary>
        ''' Publishes SF to stage MyN of stage 0. This happens only when SF is valid and the stage
        ''' was marked as calculated, normally by CopySlidingSurfaceResultsToDS; otherwise the flag
        ''' is cleared.
        ''' </summary>
        Public Sub SetSlopeStabilityResultsForDS(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SL As SlopeSearch, ByRef SF As SlidingSurface)
            If SF.FSrotExists Then
                If DS.Staging(0).S(MyN).SlopeStabIsCalculated Then
                    DS.Staging(0).S(MyN).SLPcrit.FSrot = SF.FSrot
                    DS.Staging(0).S(MyN).SLPcrit.FSrotExists = True
                    ' Starts from the search centre, but with more than one slice the label is
                    ' overwritten below, which also replaces the position set by
                    ' CopySlidingSurfaceResultsToDS.
                    DS.Staging(0).S(MyN).SLPcrit.X = SL.Xc
                    DS.Staging(0).S(MyN).SLPcrit.Y = SL.Yc

                    ' MemberwiseClone makes a shallow copy, so the stored surface shares its
                    ' reference members, such as Slices, with SF.
                    DS.Staging(0).S(MyN).SlopeSur = SF.MemberwiseClone
                    If SF.Slices IsNot Nothing AndAlso SF.Slices.GetUpperBound(0) > 0 Then
                        ' Mid-span of the slip surface: Xs1 = 2 on the first slice and Xs2 = 10 on
                        ' the last gives X = 6. Y is halfway between the higher ground elevation
                        ' at either side and the project top.
                        DS.Staging(0).S(MyN).SLPcrit.X = 0.5 * (SF.Slices(0).Xs1 + SF.Slices(SF.Slices.GetUpperBound(0)).Xs2)
                        DS.Staging(0).S(MyN).SLPcrit.Y = 0.5 * (Math.Max(DS.Staging(0).S(MyN).GetSurfaceELleft, DS.Staging(0).S(MyN).GetSurfaceELright) + DS.ProjectInfo.Top)
                    End If
                End If
            Else
                DS.Staging(0).S(MyN).SlopeStabIsCalculated = False
            End If

        End Sub

    End Class


End Module
