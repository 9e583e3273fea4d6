' Runs the automatic slope-stability search for one stage. One function picks a starting sliding
' surface within the limits held in SL, and one sub refines a supplied surface node by node until
' the factor of safety stops dropping. Both score every candidate through
' AnalyzeSlopeStabilityCase, which leaves its result in the shared FSrotExists, FSrot and Slices
' members. Each candidate must therefore be read back right after its analysis, before the next
' analysis overwrites those members. The sub copies each new minimum into SF and, on convergence,
' writes the result back into the design section.
Option Strict Off
Option Explicit On
Imports GeometryLibNet
Imports HelixPile.Mod_Math
Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface


        ''' <summary>
        ''' Returns the lowest-FS starting surface found in up to four stages: a user start surface
        ''' (returned at once if it yields an FS), a six-pair sweep that narrows both ends together,
        ''' a grid of end positions capped at 100 evaluations, and extra exploration surfaces when
        ''' HasSteepSurface is set. Returns Nothing when the sweep finds nothing and HasSteepSurface
        ''' is False, and also when any exception is raised, which discards surfaces already found.
        ''' </summary>
        Private Function FindInitialSlopeSurfaceFromLimits(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef TXT_Up As TextBox, Optional ByVal HasSteepSurface As Boolean = False) As SurfaceLine

            Dim FS1 As Double
            Try

                FindInitialSlopeSurfaceFromLimits = Nothing
                Dim BestSetFS As SurfaceLine = Nothing
                ' Large starting value so that the first surface yielding an FS replaces it.
                Dim lowestFS As Double = 1.0E+06

                Dim FoundSurface As Boolean = False
                ' SL.ForceTolerance is divided by 100 and floored at 0.001. For example, 5 gives
                ' 0.05, while 0.05 gives 0.0005 and is raised to 0.001. Only the grid stage passes
                ' this to the slice checks.
                Dim tempForcetol As Double = SL.ForceTolerance / 100.0#
                tempForcetol = Math.Max(tempForcetol, 0.001)

                Dim RequireAllPointsBelowCrestAndAbove As Boolean = True
                Dim NumIterations As Integer = 5
                Dim StepFactorLeft As Double
                Dim StepFactorRight As Double

                Dim tempXL As Double
                Dim tempXR As Double

                Dim tempSurface As New SurfaceLine
                Dim tempSurface2 As New SurfaceLine

                Dim Act As Double = SL.A_act
                Dim Pas As Double = SL.A_pas

                Dim ReverseSearchDirection As Boolean = False
                Dim FirstReversalPoint As New Dpoint
                Dim SecondReversalPoint As New Dpoint
                Dim StartActive As New Dpoint
                Dim FoundReversalPoints As Boolean = False

                Dim TempSlopePoint As New SlopePoint
                Dim ReturnDecision As Integer
                Dim mySeismicFactor As Double = 0.0#

                ' A user-defined start line takes priority. If it builds, analyzes with a
                ' non-negative decision and produces an FS, the limit-based search is skipped
                ' entirely.
                If DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface = True Then
                    tempSurface = Me.GenerateSlidingSurfaceFromInitialLine(DS.Staging(0).S(MyN).SlopeAutoSearchStart, DS, MyN, DR_Side)
                    If tempSurface IsNot Nothing Then
                        ReturnDecision = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlopePoint, mySeismicFactor, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, FirstReversalPoint, SecondReversalPoint, Act, Pas, tempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0#, ReverseSearchDirection, StartActive, FoundReversalPoints, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                        If ReturnDecision >= 0 Then
                            If Me.FSrotExists = True Then
                                lowestFS = Me.FSrot
                                BestSetFS = New SurfaceLine
                                tempSurface.Copy(tempSurface, BestSetFS)
                                FoundSurface = True
                                If Not TXT_Up Is Nothing Then
                                    Call Update_TXTbox(TXT_Up, String.Format("Initial search using user surface, FS = {0:F3}", lowestFS))
                                End If
                                Return BestSetFS
                            End If
                        End If
                    End If
                End If

                ' Both ends move inward together. With XLmin=0, XLmax=10, XRmax=50 and XRmin=40,
                ' the left step is 2 and the right step is -2, giving the pairs (0,50), (2,48) and
                ' so on up to (10,40).
                StepFactorLeft = (SL.AUTO_XLmax - SL.AUTO_XLmin) / NumIterations
                StepFactorRight = (SL.AUTO_XRmin - SL.AUTO_XRmax) / NumIterations

                ' Runs 0 To NumIterations inclusive, so six end pairs are tried, including both
                ' extremes.
                For i As Integer = 0 To NumIterations
                    tempXL = SL.AUTO_XLmin + StepFactorLeft * i
                    tempXR = SL.AUTO_XRmax + StepFactorRight * i

                    If GenerateReasonableCustomSurfaceNew(MyN, DS, tempXL, tempXR, tempSurface, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3) = True Then
                        ' A candidate is analyzed only if the builder produced a surface and it
                        ' passes the angle limits. Rejected pairs leave lowestFS unchanged.
                        If SlopeSurfaceMeetsAngleLimitCriteria(tempSurface, Xground, Zground, SL) = True Then
                            ReturnDecision = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlopePoint, mySeismicFactor, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, FirstReversalPoint, SecondReversalPoint, Act, Pas, tempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0#, ReverseSearchDirection, StartActive, FoundReversalPoints, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                            If ReturnDecision >= 0 Then
                                If Me.FSrotExists = True Then
                                    If Me.FSrot < lowestFS Then
                                        lowestFS = Me.FSrot
                                        If BestSetFS Is Nothing = True Then BestSetFS = New SurfaceLine
                                        tempSurface.Copy(tempSurface, BestSetFS)
                                        FoundSurface = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next i

                ' With no sweep result and no steep terrain there is nothing to refine, so the
                ' caller gets Nothing. With steep terrain the search continues even though
                ' BestSetFS may still be Nothing.
                If FoundSurface = False And HasSteepSurface = False Then
                    Return Nothing
                End If
                'Now we have a shot in the dark for a surface
                Dim StepXLeft As Double
                Dim StepXRight As Double

                ' The end on the DR_Side side gets the finer step: the left span is split into 5
                ' when DR_Side <= 0, otherwise the right span is. Each step is at least 1.0, so a
                ' span of 3 gives one step of 1.0 rather than 0.6 or 0.75.
                If DR_Side <= 0 Then
                    StepXLeft = Math.Max(Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 5.0#, 1.0#)
                    StepXRight = Math.Max(Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 4.0#, 1.0#)
                Else
                    StepXLeft = Math.Max(Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 4.0#, 1.0#)
                    StepXRight = Math.Max(Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 5.0#, 1.0#)
                End If
                'Do an exhaustive search here
                Dim maxIterations As Integer
                Dim myIteration As Integer = 0
                ' Caps the grid at 100 evaluations. The counter is incremented before the test, so
                ' the 101st pair breaks the inner loop, and the matching test after it breaks the
                ' outer loop.
                maxIterations = 100
                ' FS1 is passed by reference into ExamineSlidingSurfaceToExistingAuto. It starts
                ' at the best sweep FS, and a pair is kept only if the value that comes back is
                ' lower than lowestFS.
                FS1 = lowestFS

                ' The left end walks from XLmax down to XLmin while, for each left position, the
                ' right end walks from XRmin up to XRmax. The combinations nearest the narrowest
                ' surface are therefore tried first, before the cap can cut the grid short.
                For xx As Double = SL.AUTO_XLmax To SL.AUTO_XLmin Step -StepXLeft
                    For yy As Double = SL.AUTO_XRmin To SL.AUTO_XRmax Step StepXRight
                        myIteration += 1
                        If myIteration > maxIterations Then
                            Exit For
                        End If
                        tempXL = xx
                        tempXR = yy

                        If ExamineSlidingSurfaceToExistingAuto(MyN, FS1, tempSurface2, tempXL, tempXR, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, TempSlopePoint, mySeismicFactor, FirstReversalPoint, SecondReversalPoint, Act, Pas, ReverseSearchDirection, StartActive, FoundReversalPoints, MyScratch, OptRecordScratch, P3) = True Then
                            If FS1 < lowestFS Then
                                If Me.FSrotExists = True Then
                                    ' Unlike the sweep, the grid stage also requires the
                                    ' base-slice force checks to pass, using the floored
                                    ' tolerance, before a lower FS replaces the best surface.
                                    If BaseSliceChecksAreProper(Slices, tempForcetol, DS.ProjectInfo, RequireAllPointsBelowCrestAndAbove) = True Then
                                        lowestFS = FS1
                                        tempSurface2.Copy(tempSurface2, BestSetFS)
                                        If Not TXT_Up Is Nothing Then
                                            Call Update_TXTbox(TXT_Up, String.Format("Initial search: XL={0:F2}, XR={1:F2}, FS={2:F3}", tempXL, tempXR, lowestFS))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Propagates the evaluation cap out of the outer loop after the inner loop has
                    ' broken.
                    If myIteration > maxIterations Then
                        Exit For
                    End If
                Next
                If HasSteepSurface = True Then
                    Dim tempGridOutsideListDump As New List(Of SurfaceLine)
                    ' Exploration surfaces use the point count of the best surface found so far.
                    ' The upper bound of its PT array is used, and AUTO_nP is the fallback when
                    ' there is no best surface yet.
                    Dim surfaceNumPoints As Integer = SL.AUTO_nP
                    If BestSetFS IsNot Nothing Then
                        If BestSetFS.PT IsNot Nothing Then
                            surfaceNumPoints = BestSetFS.PT.GetUpperBound(0)
                        End If
                    End If

                    ' Fills tempGridOutsideListDump with candidate surfaces, each of which is then
                    ' analyzed. Only a lower FS replaces the best surface, and no slice check is
                    ' applied here.
                    GenerateExplorationSurfacesForSteepTerrain(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, surfaceNumPoints, tempGridOutsideListDump, 8, Xground, Zground)

                    For i As Integer = 0 To tempGridOutsideListDump.Count - 1
                        'Calculate this puppy now
                        ReturnDecision = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlopePoint, mySeismicFactor, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, FirstReversalPoint, SecondReversalPoint, Act, Pas, tempGridOutsideListDump(i), UseSlopeCodeB, y3Dmin, y3Dmax, 1.0#, ReverseSearchDirection, StartActive, FoundReversalPoints, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                        If ReturnDecision >= 0 Then
                            If Me.FSrotExists = True Then
                                If Me.FSrot < lowestFS Then
                                    lowestFS = FSrot
                                    If BestSetFS Is Nothing = True Then BestSetFS = New SurfaceLine
                                    tempGridOutsideListDump(i).Copy(tempGridOutsideListDump(i), BestSetFS)
                                    FoundSurface = True
                                End If
                            End If
                        End If

                    Next
                End If

                Return BestSetFS

            Catch ex As Exception
                ' Any exception abandons the whole search and returns Nothing, even if BestSetFS
                ' already holds a surface.
                Return Nothing
            End Try

        End Function


        ''' <summary>
        ''' Refines CustomSL2 by coordinate search. Each iteration moves one node, analyzes, and
        ''' keeps the move if the FS drops, otherwise restores the node and tries another direction.
        ''' At the end of each sweep it also tries an extrapolated surface built from the previous
        ''' sweep (CustomSL1) and the current one. Improvements are copied into SF, and convergence
        ''' is reached when the FS gain falls below 0.001 and AUTO_DXiCheckTolerance passes. An FS
        ''' already held on entry is restored at the end if the search did worse.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityAutoSpecific(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef CustomSL1 As SurfaceLine, ByRef CustomSL2 As SurfaceLine, Optional ByVal IndxForView As Integer = -1)

            Dim i As Integer
            Dim FS2 As Double
            Dim NumAdjustCount As Integer = 0
            Dim BackAng1 As New Dpoint, BackAng2 As New Dpoint, BackAng3 As New Dpoint
            BackAng1.X = SL.BL_PT1.X
            BackAng1.Y = SL.BL_PT1.Y
            BackAng2.X = SL.BL_PT2.X
            BackAng2.Y = SL.BL_PT2.Y
            ' Orders the two back-angle points so that BackAng1 has the smaller X, whatever order
            ' SL stores them in.
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                BackAng2.X = SL.BL_PT1.X
                BackAng2.Y = SL.BL_PT1.Y
                BackAng1.X = SL.BL_PT2.X
                BackAng1.Y = SL.BL_PT2.Y
            End If
            Dim BackAngGrid1 As New Dpoint, BackAngGrid2 As New Dpoint
            Dim TempSlopePoint As New SlopePoint
            Dim ReturnDecision As Integer
            Dim mySeismicFactor As Double
            Dim NewBestSurfaceFS As Boolean = True
            Dim delstr As String
            Dim tempSurface As New SurfaceLine
            Dim MaxTestIterations As Integer = 10
            Dim lowestFS As Double = 1.0E+06
            Dim lowestFS2 As Double = 1.0E+06
            Dim ExistingFS As Double = 1000.0#
            Dim tempSlidingSurface As New SlidingSurface
            Dim RestoreExistingFSrot As Boolean = False
            ' Snapshots an existing result so that it serves as the target to beat and can be put
            ' back into SF if the search ends worse or without an FS.
            If FSrotExists = True Then
                lowestFS = FSrot
                lowestFS2 = lowestFS
                ExistingFS = lowestFS
                RestoreExistingFSrot = True
                CopyTo(tempSlidingSurface)
                CopySlicesTo(tempSlidingSurface)
            End If

            Dim initialSL1 As New SurfaceLine
            Dim tempForcetol As Double = SL.ForceTolerance / 100.0#
            tempForcetol = Math.Max(tempForcetol, 0.001)
            Dim Act As Double = SL.A_act
            Dim Pas As Double = SL.A_pas
            Dim FoundReversalPoints As Boolean = False

            Dim RequireAllPointsBelowCrestAndAbove As Boolean = True
            'Now we can begin searching for the minimum correctly!

            Dim dupptr(8) As Integer  '-1 indicates leftward movement, 1 indicates rightward movement
            Dim ddnptr(8) As Integer  '-1 indicates downward movement, 1 indicates upward movement
            ' Fills the nine-entry direction tables. Each index pairs a horizontal sign (dupptr)
            ' with a vertical sign (ddnptr) for moving a node.
            Call AUTO_SetDirectionVectors(dupptr, ddnptr)

            Dim tempUB As Integer  'gives us the number of points in coordinate locking search
            ' Node count of the working surface. dxold and dyold hold one step size per node,
            ' indexed the same way as CustomSL2.PT.
            tempUB = CustomSL2.PT.GetUpperBound(0)

            Dim dxold(tempUB) As Double
            Dim dyold(tempUB) As Double
            Call AUTO_PassInitialDeltas(dxold, dyold, SL)
            ' The two end nodes never get a vertical step, because their dy is zeroed here and ddn
            ' is also forced to 0 for them below.
            dyold(0) = 0.0#  'we will never move X point
            dyold(tempUB) = 0.0#

            Dim dptr As Integer  'directional pointer
            Dim HoldResult As Integer = 1
            Dim HoldSteps As Integer = 0
            Dim ddn As Double
            Dim dup As Double

            Dim zcoord As Dpoint

            Dim MaxNodes As Integer
            Dim IterProcessed As Integer
            Dim NewMinNotVert As Boolean  'this variable indicates whether a new minimizing FS was found that is not a vertical subdivision of the sliding surface
            Dim PointsReversed As Boolean
            Dim Tolerance As Double = 0.001
            ' MaxNodes comes from CustomSL1 but is used to clamp indexes into CustomSL2 and dxold,
            ' so both surfaces are expected to have the same point count.
            MaxNodes = CustomSL1.PT.GetUpperBound(0)
            Dim DeltaFS As Double
            Dim MaxMovement As Double = 0.1
            Dim IterBackOneReverseSearch As Integer = 0
            Dim StartTime As DateTime
            Dim MinTimeUpdate As Integer = 400
            StartTime = Now

            ' DR_Side -1 sweeps nodes upward from index 0, and DR_Side 1 sweeps downward from
            ' MaxNodes. The starting value sits one past the first node so that the first
            ' increment lands on it. For any other DR_Side, dptr stays 0 and HoldResult stays 1.
            Select Case DR_Side
                Case -1
                    dptr = -1
                    HoldResult = 1
                Case 1
                    dptr = MaxNodes + 1
                    HoldResult = -1
            End Select


            ' Remembers the pre-sweep index so that each later sweep can restart from the same
            ' node.
            IterProcessed = dptr

            ' Starts partway through the direction tables. Direction attempts at a node continue
            ' until HoldSteps reaches 8, which is also the value that ends a node and the sweep.
            HoldSteps = 6
            ' At least 1500 iterations run, with the upper bound inclusive. Iteration 0 only
            ' analyzes the unmodified surface to set the baseline.
            Dim TempMaxIter As Integer = Math.Max(1500, SL.AUTO_MaxIter)
            For Iter As Integer = 0 To TempMaxIter
                Try
                    NewMinNotVert = False
                    If Iter > 0 Then
SearchNext:
                        ' Advances to the next node and clamps the index at the far end, so the
                        ' sweep cannot step past the last node.
                        dptr = dptr + HoldResult
                        Select Case DR_Side
                            Case -1
                                dptr = Math.Min(dptr, MaxNodes)  'move from top to bottom
                            Case 1
                                dptr = Math.Max(dptr, 0)  'move from bottom to top
                        End Select
                        ' dup and ddn are the absolute horizontal and vertical step sizes for this
                        ' node, taken from its stored deltas.
                        dup = Math.Abs(AUTO_ReturnNormalDelta(dxold(dptr)))
                        ddn = Math.Abs(AUTO_ReturnNormalDelta(dyold(dptr)))
                        If dptr = 0 Or dptr = tempUB Then
                            ddn = 0.0#
                        End If
                        ' Holds the node's position before the move, so that it can be put back
                        ' when the move does not lower the FS.
                        zcoord = CustomSL2.PT(dptr)

RestartLoop:
                        PointsReversed = False
                        ' Moves the node along the current direction. When AUTO_MovePoints reports
                        ' the points reversed, the next direction is tried at once without
                        ' analysis, until HoldSteps reaches 8.
                        Call AUTO_MovePoints(CustomSL2, DS, MyN, dptr, dup, ddn, SL, dupptr, ddnptr, HoldSteps, PointsReversed, Xground, Zground, zcoord, DS.ProjectInfo, P3)
                        If PointsReversed Then
                            If HoldSteps < 8 Then
                                GoTo RestartLoop
                            Else
                                ' Once the directions are used up at a reversed node, a node at
                                ' the end of the sweep ends this iteration, and any other node
                                ' moves on to the next node without being analyzed.
                                Select Case DR_Side
                                    Case -1
                                        If dptr = MaxNodes Then
                                            Continue For
                                        End If
                                    Case 1
                                        If dptr = 0 Then
                                            Continue For
                                        End If
                                End Select
                                GoTo SearchNext
                            End If
                        End If
                    End If

                    NewBestSurfaceFS = False
                    ReturnDecision = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlopePoint, mySeismicFactor, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, BackAngGrid1, BackAngGrid2, Act, Pas, CustomSL2, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0#, NewBestSurfaceFS, BackAng3, FoundReversalPoints, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                    If Me.FSrotExists = True Then
                        ' A surface counts only if it has an FS, its base slices pass the force
                        ' checks, and its decision is non-negative. Otherwise FSrotExists is
                        ' cleared so the rest of the iteration treats it as a failure.
                        If Not Me.BaseSliceChecksAreProper(Slices, tempForcetol, DS.ProjectInfo, RequireAllPointsBelowCrestAndAbove) Then
                            Me.FSrotExists = False
                        End If
                    End If
                    If ReturnDecision < 0 Then
                        Me.FSrotExists = False
                    End If
                    If Me.FSrotExists = True Then
                        FS2 = FSrot
                        DS.Staging(0).S(MyN).SlopeStabIsCalculated = True
                        ' Runs the soil-nail mobilization for every accepted surface, before it is
                        ' compared with the best so far.
                        Call CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlopePoint, mySeismicFactor, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, BackAng1, BackAng2, Act, Pas, initialSL1, UseSlopeCodeB, y3Dmin, y3Dmax, NewBestSurfaceFS, BackAng3, FoundReversalPoints, MyScratch, OptRecordScratch, P3)

                        ' Rounding to 8 decimals keeps floating-point noise from counting as an
                        ' improvement.
                        If Math.Round(FS2, 8) < Math.Round(lowestFS2, 8) Then
                            DeltaFS = Math.Abs(FS2 - lowestFS2)
                            delstr = "Stage " & CStr(MyN) & ": Slope Stability => " & CStr(Math.Round(FS2, 4)) & vbCrLf
                            i = Slices.GetUpperBound(0)
                            Calc_Message = delstr

                            lowestFS2 = FS2
                            Try
                                ' After 10 updates the 11th clears the text box and resets the
                                ' count, so the status box never grows without limit.
                                NumAdjustCount = NumAdjustCount + 1
                                If NumAdjustCount > MaxTestIterations Then
                                    If TXT_Up IsNot Nothing Then
                                        TXT_Up.Text = ""
                                    End If
                                    NumAdjustCount = 0
                                End If
                                Call Update_TXTbox(TXT_Up, delstr)


                                If Not MyFRM Is Nothing Then
                                    If IndxForView < 0 Then
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                        ' Without a view index, the form redraws only once
                                        ' TimeFromStartExceedsLimit reports that MinTimeUpdate has
                                        ' elapsed since StartTime.
                                        If TimeFromStartExceedsLimit(StartTime, MinTimeUpdate) = True Then
                                            MyFRM.Refresh()
                                        End If
                                    Else
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me, IndxForView)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                            NewMinNotVert = True

                            ' SF receives the surface, slices and nail forces only when FS2 is at
                            ' or below lowestFS. On entry with an existing FS, lowestFS holds that
                            ' value, so SF keeps the saved surface until it is matched or beaten.
                            If FS2 <= lowestFS Then
                                lowestFS = FS2
                                CopyTo(SF)
                                CopySlicesTo(SF)
                                CopySoilNailForceToSoilNails(MyN, Me, DS)
                                SF.DR_Side = DR_Side

                            End If
                            ' Iteration 0 only records the baseline and never moves a node.
                            If Iter = 0 Then
                                Continue For
                            End If

                            ' Converges when this improvement is under 0.001 and
                            ' AUTO_DXiCheckTolerance accepts the step sizes against MaxMovement.
                            ' The result is then written into SF and DS, and the search stops.
                            If DeltaFS < Tolerance Then
                                'need to check this auto X Y
                                If AUTO_DXiCheckTolerance(dxold, dyold, MaxMovement) = True Then
                                    FSrotExists = True
                                    SF.FSrotExists = True
                                    SF.FSrot = FS2
                                    FSrot = FS2
                                    CopySlidingSurfaceResultsToDS(SF, MyN, DS)
                                    If IndxForView < 0 AndAlso MyFRM IsNot Nothing Then
                                        MyFRM.Refresh()
                                    End If
                                    Exit For  'we have completed the job
                                Else
                                    If NewMinNotVert = False Then  'we only want to reverse our path if there's no vertical edit here
                                        dxold(dptr) *= 0.75
                                        dyold(dptr) *= 0.75
                                    End If
                                End If
                            End If

                            If NewMinNotVert = True Then
                                'check dx and dy here
                                If dxold(dptr) > MaxMovement Then
                                    ' Each successful move widens that node's step by the distance
                                    ' just moved. For example, dx 0.5 after a 0.3 move in X
                                    ' becomes 0.8, so productive directions take larger steps next
                                    ' time.
                                    dxold(dptr) += Math.Abs(CustomSL2.PT(dptr).X - zcoord.X)
                                End If
                                If dyold(dptr) > MaxMovement Then
                                    dyold(dptr) += Math.Abs(CustomSL2.PT(dptr).Y - zcoord.Y)
                                End If
                            End If
                            ' A successful move resets the direction count so the next node starts
                            ' from the first direction.
                            HoldSteps = 0

                            ' Wraps the index back before the first node once a sweep has passed
                            ' the last one, so the next increment starts a new sweep.
                            Select Case DR_Side
                                Case -1
                                    If dptr = tempUB Then 'move from top to bottom
                                        dptr = -1
                                    End If
                                Case 1
                                    If dptr = 0 Then 'move from bottom to top
                                        dptr = tempUB + 1
                                    End If
                            End Select

                            Continue For
                        End If
                        If Iter = 0 Then
                            Continue For
                        End If
                        'reposition control point
                        CustomSL2.PT(dptr) = zcoord
                        ' After every direction has failed at this node, its steps are halved so
                        ' that later sweeps probe it more finely. For example, 0.4 becomes 0.2.
                        If HoldSteps = 8 Then
                            'lowest FS is the focus here
                            dxold(dptr) *= 0.5
                            dyold(dptr) *= 0.5
                        End If
                    Else
                        If Iter = 0 Then
                            Continue For
                        End If
                    End If
AfterAvgForces:
                    ' Jumps back to try the next direction at the same node until HoldSteps is 8.
                    ' Only then does the code below run.
                    If HoldSteps <> 8 Then
                        GoTo RestartLoop
                    End If
                    IterBackOneReverseSearch = IterBackOneReverseSearch + 1
                    Dim ProcAverageFx As Boolean = False
                    ' The end node of a sweep triggers the extrapolation step and resets dptr to
                    ' the saved starting index for the next sweep.
                    Select Case DR_Side
                        Case -1
                            If dptr = MaxNodes Then
                                'move from top to bottom
                                dptr = IterProcessed
                                ProcAverageFx = True
                            End If
                        Case 1
                            If dptr = 0 Then
                                dptr = IterProcessed
                                ProcAverageFx = True
                            End If
                    End Select

                    If ProcAverageFx = True Then
                        ' Tries a surface extrapolated from the previous sweep's surface
                        ' (CustomSL1) and the current one (CustomSL2). If it beats the best FS, it
                        ' replaces CustomSL2.
                        If AUTO_ExtrapolateSurface(CustomSL1, CustomSL2, tempSurface, Xground, Zground) = True Then
                            ReturnDecision = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlopePoint, mySeismicFactor, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, BackAngGrid1, BackAngGrid2, Act, Pas, tempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0#, NewBestSurfaceFS, BackAng3, FoundReversalPoints, True, MyScratch, OptRecordScratch, P3.WallSections, P3)


                            If ReturnDecision < 0 Then
                                Me.FSrotExists = False
                            End If
                            If FSrotExists = True Then
                                If FSrot < lowestFS2 Then
                                    FS2 = FSrot
                                    lowestFS2 = FSrot
                                    lowestFS = lowestFS2

                                    CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlopePoint, mySeismicFactor, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, BackAng1, BackAng2, Act, Pas, initialSL1, UseSlopeCodeB, y3Dmin, y3Dmax, NewBestSurfaceFS, BackAng3, FoundReversalPoints, MyScratch, OptRecordScratch, P3)

                                    If FS2 <= lowestFS Then
                                        lowestFS = FS2
                                        Copy(Me, SF)
                                        CopySlices(Me, SF)
                                        CopySoilNailForceToSoilNails(MyN, Me, DS)
                                        SF.DR_Side = DR_Side
                                    End If

                                    tempSurface.Copy(tempSurface, CustomSL2)
                                End If

                            End If
                        End If
                        ' Saves this sweep's surface as the reference for the next sweep's
                        ' extrapolation.
                        CustomSL2.Copy(CustomSL2, CustomSL1)

                    End If

                    ' Clears the direction count so the next node starts fresh. An exception in
                    ' any iteration is swallowed, and the loop continues with the next iteration.
                    HoldSteps = 0

                Catch ex As Exception
                End Try
            Next
            ' When a result existed on entry, SF and its slices are put back if the search
            ' finished with a higher FS. If the final analysis left no FS, the saved surface and
            ' FS are restored as well.
            If RestoreExistingFSrot = True Then
                If FSrotExists = True Then
                    If SF.FSrot > ExistingFS Then
                        SF.FSrot = ExistingFS
                        tempSlidingSurface.CopyTo(SF)
                        tempSlidingSurface.CopySlicesTo(SF)
                    End If
                Else
                    'Should never be the case that this triggers
                    tempSlidingSurface.CopyTo(SF)
                    tempSlidingSurface.CopySlicesTo(SF)

                    ' Restores the entry FS on this object too, so the caller still sees a valid
                    ' result.
                    FSrot = ExistingFS
                    FSrotExists = True
                End If
            End If

        End Sub


    End Class

End Module
