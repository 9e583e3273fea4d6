' Searches automatically for the slip surface with the lowest factor of safety for one design
' stage and side, then hands the best candidate to a finer search and stores the result. A seed
' surface comes either from the stage's own start line or from a coarse sweep of entry and exit
' positions. That sweep uses either straight sampling or node pairs for steep ground. When the
' sweep runs, its best seed is refined over an entry/exit grid and the winner is analyzed again,
' so the instance and SF hold its slices and soil-nail forces. Optional soft-layer candidates may
' then replace the working surface before the specific search runs. Each candidate is judged by
' calling AnalyzeSlopeStabilityCase and then reading the members FSrotExists and FSrot, so every
' call overwrites the state the previous one left.
Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Shares instance state (FSrot, FSrotExists, Slices, DR_Side) with the analysis calls.
        ''' Through ByRef, the caller sees the rewritten SL.AUTO_DXi and the replaced SLP array. If
        ''' no seed surface is found the method returns early, so SetSlopeStabilityResultsForDS is
        ''' not reached and the stage stays flagged as not calculated.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityAutomaticIteration(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode,
ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP As SlopePoint(,),
ByRef SF As SlidingSurface,
ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean,
ByRef P3 As Project3D_Deep)
            ' calculation_DR_side: 
            '   *  -1  = use both left and right sides (design case #1)
            '   *   0  = use left side (design case #2)
            '   *  +1  = use right side (design case #3)

            Dim ik As Integer
            Dim i As Integer
            Dim iRow As Integer
            Dim iCol As Integer
            Dim nx_max As Integer
            Dim ny_max As Integer

            Dim Xc_low As Double
            Dim XC_high As Double
            Dim Zc_low As Double
            Dim zc_high As Double
            Dim dxx As Double
            Dim dzz As Double
            Dim Fi As Double
            Dim Mxndiv As Integer

            Dim PT_left As Dpoint
            Dim PT_right As Dpoint
            Dim CenterPt As Dpoint
            Dim XL_grid As Dpoint
            Dim XR_grid As Dpoint
            Dim SLPi As SlopePoint

            Dim dummy_FS As Double
            Dim computerBUSY As Boolean
            Dim SL_Altered As Boolean
            Dim AL_grid As Double
            Dim AR_grid As Double

            Dim XL As Double
            Dim XR As Double
            Dim dxL As Double
            Dim dXR As Double
            Dim NSx As Integer

            Dim FSertia As Double
            Dim FSprev As Double
            Dim FscriticalAll As Double
            Dim FSlook As Double

            Dim DL_temp As Double
            Dim DR_temp As Double
            Dim xl_dum As Double
            Dim xr_dum As Double

            Dim moveSurfOK As Boolean
            Dim foundNewCriticalFS As Boolean
            Dim NewOptimizeFound As Boolean

            Dim ec As Integer
            Dim SurfaceGenerated As Boolean
            Dim NodeOrder_L As List(Of NODE)
            Dim NodeOrder_R As List(Of NODE)

            Dim LS_Full As String

            TypeDescribe = "Automatic-MonteCarlo search"

            Dim JUSTONEANALYSIS As Boolean
            JUSTONEANALYSIS = True

            Dim SlipSurface_OPTIMIZATION_last As New SurfaceLine

            Dim counter_status_message As Integer
            counter_status_message = 0
            Dim MAXcountStatus As Integer
            MAXcountStatus = 10

            ' Active and passive grid angles, passed unchanged to every AnalyzeSlopeStabilityCase
            ' call below.
            AL_grid = SL.A_act
            AR_grid = SL.A_pas

            ' Stored on the instance so instance-level code sees the same side value as the
            ' arguments passed in this method.
            Me.DR_Side = DR_Side

            nx_max = 0
            ny_max = 0
            Xc_low = SL.Xc
            XC_high = Xc_low + SL.DXX
            Zc_low = SL.Yc
            zc_high = Zc_low + SL.DZZ
            dxx = (XC_high - Xc_low) / SL.nX
            dzz = (zc_high - Zc_low) / SL.nY
            nx_max = 0
            ny_max = 0

            ' Orders the two SL.BL points by X so that PT_left has the smaller X; e.g.
            ' BL_PT1=(20,5) and BL_PT2=(8,3) give PT_left=(8,3) and PT_right=(20,5). These points
            ' are passed to CallSoilNailMobilization.
            PT_left.X = SL.BL_PT1.X
            PT_left.Y = SL.BL_PT1.Y
            PT_right.X = SL.BL_PT2.X
            PT_right.Y = SL.BL_PT2.Y
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                PT_right.X = SL.BL_PT1.X
                PT_right.Y = SL.BL_PT1.Y
                PT_left.X = SL.BL_PT2.X
                PT_left.Y = SL.BL_PT2.Y
            End If

            ' With nx_max and ny_max at zero, the caller's SLP becomes a single 1x1 cell. iRow and
            ' iCol are still zero, so the next lines fill that one cell with the grid's lower-left
            ' corner.
            ReDim SLP(nx_max, ny_max)

            Fi = SL.Rotation * Math.PI / 180.0
            ' Cleared first so any early Exit Sub leaves the stage marked as not calculated.
            ' Within this method it is set True again only after the sweep's final analysis.
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = False
            Mxndiv = Math.Max(SL.BL_Ndiv, 0)

            SLP(iRow, iCol).X = Xc_low
            SLP(iRow, iCol).Y = Zc_low
            SLP(iRow, iCol).FSrotExists = False

            Dim SlipSurface_LookDown_Criterion As New SurfaceLine
            Dim SlipSurface_PerftectSearch_LOOKDOWN As New SurfaceLine
            Dim SlipSurface_PerftectSearch_LOOKUP As New SurfaceLine
            Dim SlipSurface_FOR_PerftectSearch_last As New SurfaceLine

            ' Converts the percent tolerance to a fraction with a floor of 0.001; e.g.
            ' ForceTolerance 0.05 gives 0.0005, which is raised to 0.001. It is the tolerance
            ' handed to BaseSliceChecksAreProper.
            FSertia = SL.ForceTolerance / 100.0
            FSertia = Math.Max(FSertia, 0.001)

            ' NSx intervals give NSx+1 samples per sweep. FscriticalAll starts at 1000 so that any
            ' analyzed FS below 1000 becomes the best.
            NSx = 5
            FscriticalAll = 1000.0
            ' dxL runs from XLmin toward XLmax while dXR runs from XRmax toward XRmin, so the
            ' sweep walks XL up and XR down. For example, XL 0..10 and XR 30..50 give dxL=2 and
            ' dXR=-4, and the pairs are (0,50), (2,46) … (10,30), widest surface first.
            dxL = (SL.AUTO_XLmax - SL.AUTO_XLmin) / NSx
            dXR = (SL.AUTO_XRmin - SL.AUTO_XRmax) / NSx

            If DR_Side <= 0 Then
                ' design case #1 and #2
                XL = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                XR = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)
            Else   ' this is case #3
                XL = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                XR = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)
            End If

            ' A non-positive step is replaced by 1.0 and written back into SL, so the caller and
            ' later searches see the default.
            If SL.AUTO_DXi <= 0.0 Then
                SL.AUTO_DXi = 1.0
            End If

            moveSurfOK = False
            ' Decided once, here, from the ground profile, SL and the 75.0 argument. It picks both
            ' the seed sweep below and which specific search runs at the end, even when a start
            ' surface is used.
            moveSurfOK = ShouldUseSurfaceFollowingMethod(Xground, Zground, SL, 75.0)

            ' When the stage supplies its own start line, a valid analysis of it becomes the seed.
            ' The whole sweep-and-refine block is then skipped, and control goes straight to
            ' soft-layer exploration and the specific search.
            If DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface Then
                SlipSurface_LookDown_Criterion = GenerateSlidingSurfaceFromInitialLine(DS.Staging(0).S(MyN).SlopeAutoSearchStart, DS, MyN, DR_Side)
                If Not SlipSurface_LookDown_Criterion Is Nothing Then

                    ' A negative return forces FSrotExists False, so a failed analysis is never
                    ' read as a result.
                    If AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPi, dummy_FS, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                                 XL_grid, XR_grid, AL_grid, AR_grid, SlipSurface_LookDown_Criterion, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, computerBUSY, CenterPt, SL_Altered, True,
                                                 MyScratch, OptRecordScratch, P3.WallSections, P3) < 0 Then
                        FSrotExists = False
                    End If

                    If FSrotExists Then

                        ' The start surface ends up in the working criterion surface, LOOKDOWN and
                        ' LOOKUP alike, so the final search receives the same seed in each.
                        FscriticalAll = FSrot
                        SlipSurface_LookDown_Criterion.Copy(SlipSurface_LookDown_Criterion, SlipSurface_PerftectSearch_LOOKDOWN)
                        SlipSurface_PerftectSearch_LOOKDOWN.Copy(SlipSurface_PerftectSearch_LOOKDOWN, SlipSurface_PerftectSearch_LOOKUP)
                        foundNewCriticalFS = True
                        FSprev = FSrot
                        FscriticalAll = FSprev
                        LS_Full = "Auto search start user surface, FS= " & Math.Round(FSprev, 3) & vbNewLine

                        Calc_Message = LS_Full
                        FSlook = FSrot
                        Update_TXTbox(TXT_Up, LS_Full)
                    End If
                End If
            End If

            If Not foundNewCriticalFS Then

                If Not moveSurfOK Then

                    ' Straight sampling: six paired entry/exit positions (ik 0 to 5) are tried,
                    ' and the surface with the lowest FS is kept in LOOKDOWN.
                    For ik = 0 To NSx
                        XL = SL.AUTO_XLmin + dxL * ik
                        XR = SL.AUTO_XRmax + dXR * ik
                        ' If any one surface cannot be generated, the whole method aborts with a
                        ' message, without trying the remaining pairs and without storing results.
                        If Not MOD_SlopeStabl.GenerateReasonableCustomSurfaceNew(MyN, DS, XL, XR, SlipSurface_LookDown_Criterion, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3) Then
                            LS_Full = "Stage " & CStr(MyN) & ": Slope Stability => Automatic failure surface initial surface generation failed. Aborting calculations."
                            Calc_Message = LS_Full
                            Update_TXTbox(TXT_Up, LS_Full)
                            Exit Sub
                        End If

                        ' Surfaces rejected by the angle-limit check are skipped without analysis.
                        If SlopeSurfaceMeetsAngleLimitCriteria(SlipSurface_LookDown_Criterion, Xground, Zground, SL) Then

                            If AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPi, dummy_FS, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                                         XL_grid, XR_grid, AL_grid, AR_grid, SlipSurface_LookDown_Criterion, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, computerBUSY, CenterPt, SL_Altered, True,
                                                         MyScratch, OptRecordScratch, P3.WallSections, P3) < 0 Then
                                FSrotExists = False
                            End If
                            If FSrotExists Then
                                ' Only a strictly lower FS replaces the best, so on ties the
                                ' earlier, wider surface is kept.
                                If FSrot < FscriticalAll Then

                                    FscriticalAll = FSrot
                                    SlipSurface_LookDown_Criterion.Copy(SlipSurface_LookDown_Criterion, SlipSurface_PerftectSearch_LOOKDOWN)
                                    foundNewCriticalFS = True
                                End If
                            End If

                        End If

                    Next

                Else
                    NodeOrder_L = New List(Of NODE)
                    NodeOrder_R = New List(Of NODE)

                    ' Steep-ground sampling doubles the sample count to 10 before the node lists
                    ' are filled.
                    NSx = NSx * 2

                    If GenerateEntryExitPointsForSteepSurface(MyN, DS, SL, DR_Side, P3, Xground, Zground, NSx, NodeOrder_L, NodeOrder_R) Then
                        ' Left nodes are taken in order and right nodes in reverse; e.g. 3 left
                        ' and 5 right nodes pair L0-R4, L1-R3, L2-R2. The loop stops at the
                        ' shorter list.
                        ec = NodeOrder_R.Count - 1

                        For i = 0 To Math.Min(NodeOrder_L.Count - 1, NodeOrder_R.Count - 1)
                            ec = Math.Max(ec, 0)

                            ' Unlike the straight sweep, a failed generation here only skips that
                            ' pair.
                            SurfaceGenerated = GenerateReasonableCustomSurfaceFromNodes(MyN, DS, NodeOrder_L(i), NodeOrder_R(ec), SlipSurface_LookDown_Criterion, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3, Xground, Zground, True)
                            ec = ec - 1
                            If SurfaceGenerated AndAlso SlopeSurfaceMeetsAngleLimitCriteria(SlipSurface_LookDown_Criterion, Xground, Zground, SL) Then

                                If AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPi, dummy_FS, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                                             XL_grid, XR_grid, AL_grid, AR_grid, SlipSurface_LookDown_Criterion, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, computerBUSY, CenterPt, SL_Altered, True,
                                                             MyScratch, OptRecordScratch, P3.WallSections, P3) < 0 Then
                                    FSrotExists = False
                                End If
                                If FSrotExists Then
                                    If FSrot < FscriticalAll Then

                                        FscriticalAll = FSrot
                                        SlipSurface_LookDown_Criterion.Copy(SlipSurface_LookDown_Criterion, SlipSurface_PerftectSearch_LOOKDOWN)
                                        foundNewCriticalFS = True
                                    End If
                                End If

                            End If
                        Next
                    End If
                End If

                ' With no seed at all, return now, skipping soft-layer exploration, the specific
                ' search and result storage.
                If Not foundNewCriticalFS Then
                    Exit Sub
                End If

                ' LOOKUP keeps an untouched copy of the best seed as a fallback. The seed is then
                ' analyzed again because the trial loop left FSrot and Slices from the last
                ' surface tried, not the best one.
                SlipSurface_PerftectSearch_LOOKDOWN.Copy(SlipSurface_PerftectSearch_LOOKDOWN, SlipSurface_PerftectSearch_LOOKUP)
                AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPi, dummy_FS, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                          XL_grid, XR_grid, AL_grid, AR_grid, SlipSurface_PerftectSearch_LOOKDOWN, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, computerBUSY, CenterPt, SL_Altered, True,
                                          MyScratch, OptRecordScratch, P3.WallSections, P3)
                FSprev = FSrot
                FscriticalAll = FSprev

                ' Refinement spacing divides one range into 5 steps and the other into 4,
                ' depending on DR_Side, with a minimum step of 1.0. For example, DR_Side -1 with
                ' XL 0..10 and XR 30..50 gives DL_temp 2 and DR_temp 5.
                If DR_Side <= 0 Then
                    DL_temp = Math.Max(Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 5.0, 1.0)
                    DR_temp = Math.Max(Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 4.0, 1.0)
                Else
                    DL_temp = Math.Max(Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 4.0, 1.0)
                    DR_temp = Math.Max(Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 5.0, 1.0)
                End If

                ' XL runs from XLmax down to XLmin and XR from XRmin up to XRmax; the example
                ' above gives 6 x 5 = 30 trials. If a max lies below its min, that loop does not
                ' run.
                For xl_dum = SL.AUTO_XLmax To SL.AUTO_XLmin Step -DL_temp
                    XL = xl_dum
                    For xr_dum = SL.AUTO_XRmin To SL.AUTO_XRmax Step DR_temp
                        XR = xr_dum
                        ' VB's And evaluates both operands in order, so the comparison uses FSprev
                        ' as it stands after the call. A trial counts only if the call returns
                        ' True and FSprev is then below the best so far.
                        If ExamineSlidingSurfaceToExistingAuto(MyN, FSprev, SlipSurface_PerftectSearch_LOOKDOWN, XL, XR, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode,
                                                               Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, SLPi, dummy_FS, XL_grid, XR_grid, AL_grid, AR_grid, computerBUSY, CenterPt, SL_Altered,
                                                               MyScratch, OptRecordScratch, P3) And FSprev < FscriticalAll Then
                            ' A lower FS whose slice base checks fail is dropped, and
                            ' FscriticalAll stays unchanged for that trial.
                            If FSrotExists AndAlso Not BaseSliceChecksAreProper(Slices, FSertia, DS.ProjectInfo, JUSTONEANALYSIS) Then
                                FSrotExists = False
                            End If
                            If FSrotExists Then
                                FscriticalAll = FSprev
                                NewOptimizeFound = True
                                ' Whatever surface LOOKDOWN holds after the accepted trial is
                                ' copied into the working criterion surface.
                                SlipSurface_LookDown_Criterion.Copy(SlipSurface_PerftectSearch_LOOKDOWN, SlipSurface_LookDown_Criterion)
                                Try
                                    counter_status_message = counter_status_message + 1
                                    ' The status box is cleared once the counter passes
                                    ' MAXcountStatus, that is on every eleventh accepted trial.
                                    ' Display errors are swallowed so they cannot stop the search.
                                    If counter_status_message > MAXcountStatus Then
                                        If TXT_Up IsNot Nothing Then
                                            TXT_Up.Text = ""
                                        End If
                                        counter_status_message = 0
                                    End If
                                    LS_Full = "Auto search xl= " & Math.Round(XL, 3) & ", xR= " & Math.Round(XR, 3) & ", FS= " & Math.Round(FSprev, 3) & vbNewLine
                                    Update_TXTbox(TXT_Up, LS_Full)
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    Next
                Next

                ' If refinement improved nothing, the seed kept in LOOKUP becomes the working
                ' surface. foundNewCriticalFS is always True here, so NewOptimizeFound ends True
                ' on this path.
                If Not NewOptimizeFound And foundNewCriticalFS Then
                    SlipSurface_PerftectSearch_LOOKUP.Copy(SlipSurface_PerftectSearch_LOOKUP, SlipSurface_LookDown_Criterion)
                    NewOptimizeFound = True
                End If

                If NewOptimizeFound Then
                    ' The final analysis of the chosen surface makes FSrot, Slices and related
                    ' members describe that surface before the mobilization call and the copies
                    ' into SF.
                    computerBUSY = False
                    AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPi, dummy_FS, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                              XL_grid, XR_grid, AL_grid, AR_grid, SlipSurface_LookDown_Criterion, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, computerBUSY, CenterPt, SL_Altered, True,
                                              MyScratch, OptRecordScratch, P3.WallSections, P3)
                    CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPi, dummy_FS, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                             PT_left, PT_right, AL_grid, AR_grid, SlipSurface_OPTIMIZATION_last, UseSlopeCodeB, y3Dmin, y3Dmax,
                                             computerBUSY, CenterPt, SL_Altered, MyScratch, OptRecordScratch, P3)

                    FSlook = FSrot

                    ' The instance's result and slices go into SF, and soil-nail forces are
                    ' written back to the design section, before the stage is flagged as
                    ' calculated.
                    Copy(Me, SF)
                    CopySlices(Me, SF)
                    Call CopySoilNailForceToSoilNails(MyN, Me, DS)

                    DS.Staging(0).S(MyN).SlopeStabIsCalculated = True
                    ' LOOKDOWN is synced to the final working surface so both surfaces handed to
                    ' the specific search agree.
                    SlipSurface_LookDown_Criterion.Copy(SlipSurface_LookDown_Criterion, SlipSurface_PerftectSearch_LOOKDOWN)
                End If
            End If

            ' Each generated soft-layer surface that meets the angle limits is analyzed, and one
            ' with valid slices and a lower FS replaces the working surface. Exceptions, both per
            ' surface and for the whole pass, are swallowed, so a failure leaves the earlier
            ' choice in place.
            If SL.UseSoftLayerExploration Then
                Try
                    Dim softLayerSurfaces As New List(Of SurfaceLine)

                    GenerateEnhancedSoftLayerExplorationSurfaces(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, SL.AUTO_nP, softLayerSurfaces, Xground, Zground)

                    For Each SoftLayerSurface As SurfaceLine In softLayerSurfaces
                        Try
                            If SlopeSurfaceMeetsAngleLimitCriteria(SoftLayerSurface, Xground, Zground, SL) Then
                                AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPi, dummy_FS, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                                          XL_grid, XR_grid, AL_grid, AR_grid, SoftLayerSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, computerBUSY, CenterPt, SL_Altered, True,
                                                          MyScratch, OptRecordScratch, P3.WallSections, P3)
                                ' The winner is copied only into the working criterion surface;
                                ' LOOKDOWN and SF are not updated here.
                                If FSrotExists AndAlso BaseSliceChecksAreProper(Slices, FSertia, DS.ProjectInfo, JUSTONEANALYSIS) AndAlso FSrot < FscriticalAll Then
                                    FscriticalAll = FSrot
                                    SoftLayerSurface.Copy(SoftLayerSurface, SlipSurface_LookDown_Criterion)
                                    LS_Full = "Soft layer exploration found FS = " & Math.Round(FSrot, 4) & vbNewLine
                                    Calc_Message = LS_Full
                                    Update_TXTbox(TXT_Up, LS_Full)
                                End If
                            End If

                        Catch ex As Exception

                        End Try

                    Next
                Catch ex As Exception

                End Try
            End If

            ' The same flag that chose the seed sweep picks the specific search. Both variants
            ' receive the working surface, LOOKDOWN and -1.
            If Not moveSurfOK Then

                AnalyzeSlopeStabilityAutoSpecific(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax,
                                                  MyFRM, MyScratch, OptRecordScratch, P3, SlipSurface_LookDown_Criterion, SlipSurface_PerftectSearch_LOOKDOWN, -1)

            Else

                AnalyzeSlopeStabilityAutoSpecificFollowSurface(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax,
                                                               MyFRM, MyScratch, OptRecordScratch, P3, SlipSurface_LookDown_Criterion, SlipSurface_PerftectSearch_LOOKDOWN, -1)

            End If

            ' Reached on every path that does not return early; the stage results are set from SF
            ' and SL.
            SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)

        End Sub
    End Class

End Module
