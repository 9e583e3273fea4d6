Imports DeepEx

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Optimizes a slope surface to find the critical surface for stability analysis
        ''' using a modified Cuckoo Search algorithm with adaptive parameters and enhanced
        ''' exploration-exploitation balance.
        ''' </summary>
        ''' <remarks>
        ''' This enhanced implementation features:
        ''' - Adaptive discovery rate and step size that evolve during optimization
        ''' - Elite selection strategy to preserve promising solutions
        ''' - Diversified search mechanisms (Levy flights with multiple variants)
        ''' - Dual-phase approach (exploration → exploitation) based on optimization progress
        ''' - Surface crossover operator for recombining promising solutions
        ''' - Constraint handling for maintaining valid cross-sections
        ''' - Convergence checks with early termination
        ''' - Stagnation detection with intensification strategies
        '''  
        ''' Fitness = FS (lower values are better)
        ''' </remarks>
        Public Sub AnalyzeSlopeStabilityCuckooSearch(ByRef MyN As Integer,
                                    ByRef DS As DesignSection,
                                    ByRef tempUserCode As General_SoilCode,
                                    ByRef DR_Side As Integer,
                                    ByRef MyB As Boring,
                                    ByRef MySoils As List(Of Soil),
                                    ByRef SL As SlopeSearch,
                                    ByRef Windex As Integer,
                                    ByRef SLP(,) As SlopePoint,
                                    ByRef SF As SlidingSurface,
                                    ByRef TXT_Up As TextBox,
                                    ByRef UserSoilCase1 As Integer,
                                    ByRef UseCustomLineMode As Boolean,
                                    ByRef Xground() As Double,
                                    ByRef Zground() As Double,
                                    ByRef UseSlopeCodeB As Boolean,
                                    ByRef y3Dmin As Double,
                                    ByRef y3Dmax As Double,
                                    ByRef MyFRM As FormMainNew,
                                    ByRef MyScratch As ScratchWriter,
                                    ByRef OptRecordScratch As Boolean,
                                    ByRef P3 As Project3D_Deep)
            ' A nest that cannot be generated, breaks the angle limits or fails the slice checks
            ' gets fitness 1000000, so it ranks last. nearestFSsurf starts at the same value,
            ' meaning no valid surface yet, and this decides whether the final results are
            ' written.
            Dim B As String
            TypeDescribe = "Cuckoo Search Algorithm"
            Const SearchForFthatFails = True
            Dim Xcenter_Surface As New SurfaceLine
            Dim EQ_FS_Rotational As Double
            Dim FSrotAct As Double
            Dim FSrotPas As Double
            Dim Pcent_act As New Dpoint
            Dim ForceBalanceExists As Boolean
            Dim TempSlice As New SlopePoint
            Dim UsePcentForBaseSearch As Boolean
            Dim Leftpt As New Dpoint
            Dim Activept As New Dpoint
            UsePcentForBaseSearch = False

            FSrotAct = SL.A_act
            FSrotPas = SL.A_pas

            Leftpt.X = SL.BL_PT1.X
            Leftpt.Y = SL.BL_PT1.Y
            Activept.X = SL.BL_PT2.X
            Activept.Y = SL.BL_PT2.Y
            ' Order the two boundary points so Leftpt always holds the smaller X, whichever order
            ' SL stores them in.
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                Activept.X = SL.BL_PT1.X
                Activept.Y = SL.BL_PT1.Y
                Leftpt.X = SL.BL_PT2.X
                Leftpt.Y = SL.BL_PT2.Y
            End If

            '####################################################################################################################################
            'Layout of my Cuckoo Search Algorithm
            '#####################################################################################################################################

            'Step_1===========================================================================================================
            'Initialize the algorithm: Set iteration limit and define n host nests (P).
            Dim N = 35 'Set Generator Size
            ' The search runs at least 200 generations. The Double result is rounded to Integer:
            ' AUTO_MaxIter = 150 gives 225, and 101 gives 151.5, which rounds to even 152.
            Dim testPer As Integer = Math.Max(200, SL.AUTO_MaxIter * 1.5) 'CS works better with more cycles

            ' Cuckoo Search algorithm set-up variables. 
            Dim discoveryRate As Double = 0.25 ' Fraction of nests abandoned each cycle
            Dim maxDiscoveryRate As Double = 0.5 ' Maximum value for adaptive discovery rate
            Dim alpha As Double = 0.01  ' Step size for Levy flights
            Dim LevyExponent As Double = 1.2  ' Levy exponent
            Dim eliteCount As Integer = 3     ' Number of elite nests to preserve between iterations

            ' Direction vectors to move boundary points
            Dim Nx1(8) As Integer, Ny1(8) As Integer
            AUTO_SetDirectionVectors(Nx1, Ny1)

            ' Track the best solution
            Dim FoundUserDefinedSurface = False
            ' Tolerance for the base-slice checks is ForceTolerance / 100 with a floor of 0.001,
            ' e.g. 0.5 gives 0.005 and 0.05 gives 0.001.
            Dim fitDiff As Double = Math.Max((SL.ForceTolerance / 100), 0.001)

            'Step_2===========================================================================================================
            'Initialize a population of n host nests 

            ' Components for surface generation
            Dim Surf(N - 1) As SurfaceLine
            Dim fit(N - 1) As Double

            ' New solutions in each cycle
            Dim SurfNew(N - 1) As SurfaceLine
            Dim fitNew(N - 1) As Double

            ' Elite population tracking
            Dim eliteSurf(eliteCount - 1) As SurfaceLine
            Dim eliteFit(eliteCount - 1) As Double

            ' Adaptive parameter control
            Dim stagnationCounter As Integer = 0
            Dim inDeepSearchMode As Boolean = False
            Dim nearestFSsurf As Double = 1000000
            Dim nearestFSsurfAct As New SurfaceLine

            ' First, generate initial population with user's preferred start if available
            If DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface Then
                Dim MyGenSlidingSurface As SurfaceLine
                MyGenSlidingSurface = GenerateSlidingSurfaceFromInitialLine(DS.Staging(0).S(MyN).SlopeAutoSearchStart, DS, MyN, DR_Side)

                If Not MyGenSlidingSurface Is Nothing Then

                    ' The user start surface is accepted on FSrotExists alone. Generated nests
                    ' below must also pass the angle limit check and BaseSliceChecksAreProper.
                    Call AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlice, EQ_FS_Rotational, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, Leftpt, Activept, FSrotAct, FSrotPas, MyGenSlidingSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1, ForceBalanceExists, Pcent_act, UsePcentForBaseSearch, SearchForFthatFails, MyScratch, OptRecordScratch, P3.WallSections, P3)
                    If FSrotExists Then
                        nearestFSsurf = FSrot
                        MyGenSlidingSurface.Copy(MyGenSlidingSurface, nearestFSsurfAct)
                        FoundUserDefinedSurface = True
                        B = "Cuckoo Search using user-defined start surface, FS= " & Math.Round(nearestFSsurf, 3) & vbCrLf
                        Calc_Message = B
                        Update_TXTbox(TXT_Up, B)
                    End If
                End If
            End If

            ' Generate nests with increased diversity
            For i2 = 0 To N - 1
                Surf(i2) = New SurfaceLine

                ' Nest 0 is seeded with the user surface, so the search starts from it rather than
                ' from a random surface.
                If i2 = 0 And FoundUserDefinedSurface <> False Then
                    nearestFSsurfAct.Copy(nearestFSsurfAct, Surf(i2))
                    fit(i2) = nearestFSsurf
                Else
                    ' Generate initial random surface
                    Dim randXleft = SL.AUTO_XLmin + (Rnd() * (SL.AUTO_XLmax - SL.AUTO_XLmin))
                    ' The right end is drawn between AUTO_XRmax and AUTO_XRmin; the formula covers
                    ' the same range whichever bound is larger.
                    Dim randXright = SL.AUTO_XRmax + (Rnd() * (SL.AUTO_XRmin - SL.AUTO_XRmax))
                    ' If the newer generator fails, the older one is tried with the same end
                    ' points before the nest is given up as invalid.
                    Dim generationSucceeded As Boolean = GenerateReasonableCustomSurfaceNew(MyN, DS, randXleft, randXright, Surf(i2), SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3)

                    ' Ensure we have a valid surface that meets constraints
                    If Not generationSucceeded Then generationSucceeded = GenerateReasonableCustomSurface(MyN, DS, randXleft, randXright, Surf(i2), SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3)

                    ' If we have a valid surface that meets angle constraints, calculate fitness
                    If generationSucceeded AndAlso SlopeSurfaceMeetsAngleLimitCriteria(Surf(i2), Xground, Zground, SL) Then
                        Call AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlice, EQ_FS_Rotational, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, Leftpt, Activept, FSrotAct, FSrotPas, Surf(i2), UseSlopeCodeB, y3Dmin, y3Dmax, 1, ForceBalanceExists, Pcent_act, UsePcentForBaseSearch, SearchForFthatFails, MyScratch, OptRecordScratch, P3.WallSections, P3)

                        ' Store fitness value (FS - lower is better)
                        If FSrotExists AndAlso BaseSliceChecksAreProper(Slices, fitDiff, DS.ProjectInfo, SearchForFthatFails) Then
                            fit(i2) = FSrot
                            If fit(i2) < nearestFSsurf Then
                                nearestFSsurf = fit(i2)
                                Surf(i2).Copy(Surf(i2), nearestFSsurfAct)
                            End If
                        Else
                            fit(i2) = 1000000
                        End If
                    Else
                        fit(i2) = 1000000
                    End If
                End If
            Next

            ' Initialize elite nests by copying the best ones from the initial population
            UpdateElitePopulation(Surf, fit, eliteSurf, eliteFit, eliteCount)

            'Step_3===========================================================================================================
            'While (t < iteration limit): 
            '   For each nest i:
            '    a) Get a cuckoo at random via Levy flights.
            '    b) Evaluate its fitness (Fi).
            '    c) Compare its fitness (Fi) to the fitness of nest i (Fj).
            '    If Fi < Fj, replace nest i with the cuckoo.
            '   Abandon a fraction of the n worst nests, and create new nests.
            '   Remember and rank the best nests, finding the current best solution.
            Dim intensificationCounter As Integer = 0
            Dim TimeLimit As Integer = 400
            Dim StartTime As DateTime = Now
            Dim IterationsSinceSignificantImprovement As Integer = 0
            ' Reference FS for the convergence test. It moves only on a significant improvement,
            ' see below.
            Dim previousBestFS As Double = nearestFSsurf
            ' Modified main optimization loop with enhanced cuckoo search evolution
            For t2 = 1 To testPer  ' Maximum generations

                ' Update adaptive parameters based on optimization progress
                UpdateAdaptiveParameters(intensificationCounter, nearestFSsurf, discoveryRate, maxDiscoveryRate, alpha,
                            inDeepSearchMode, stagnationCounter)

                ' Generate new solutions for each nest
                For i3 = 0 To N - 1
                    ' About 30% of nests are built by crossover of two elites; eliteSurf always
                    ' has 3 slots here, so the Length > 1 test passes. The rest come from a
                    ' constrained Levy flight starting at the current nest.
                    SurfNew(i3) = New SurfaceLine

                    ' 1. Generate a new solution using enhanced Levy flights with adaptive parameters
                    If Rnd() < 0.3 AndAlso eliteSurf.Length > 1 Then
                        ' Use hybrid approach with some solutions
                        PerformHybridCrossoverFlight(Surf(i3), SurfNew(i3), eliteSurf, alpha, LevyExponent, Xground, Zground, SL,
                                        DS, MyN, Nx1, Ny1, P3, inDeepSearchMode)
                    Else
                        ' Use constrained Levy flight with consideration for elite solutions
                        PerformEnhancedConstrainedLevyFlight(Surf(i3), SurfNew(i3), nearestFSsurfAct, alpha, LevyExponent, Xground, Zground, SL,
                                                 DS, MyN, Nx1, Ny1, P3, inDeepSearchMode)
                    End If

                    ' 2. Evaluate fitness function f(x)
                    Call AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL,
                                  TempSlice, EQ_FS_Rotational, Windex, UserSoilCase1, Xground, Zground,
                                  UseCustomLineMode, Leftpt, Activept, FSrotAct, FSrotPas,
                                  SurfNew(i3), UseSlopeCodeB, y3Dmin, y3Dmax, 1, ForceBalanceExists, Pcent_act,
                                  UsePcentForBaseSearch, SearchForFthatFails, MyScratch, OptRecordScratch, P3.WallSections, P3)

                    ' Same acceptance rule as the initial population: an FS counts only if it
                    ' exists and the base slices pass.
                    If FSrotExists AndAlso BaseSliceChecksAreProper(Slices, fitDiff, DS.ProjectInfo, SearchForFthatFails) Then
                        fitNew(i3) = FSrot
                    Else
                        fitNew(i3) = 1000000
                    End If

                    ' If new solution is better, replace the current nest
                    If fitNew(i3) < fit(i3) Then
                        ' Greedy replacement: a nest changes only on a strictly lower FS, so two
                        ' failed trials at 1000000 leave the old nest in place.
                        SurfNew(i3).Copy(SurfNew(i3), Surf(i3))
                        fit(i3) = fitNew(i3)

                        ' Update best solution if improved
                        If fit(i3) < nearestFSsurf Then
                            nearestFSsurf = fit(i3)
                            Surf(i3).Copy(Surf(i3), nearestFSsurfAct)
                            ' intensificationCounter counts generations since the best FS last
                            ' dropped by any amount. It also drives UpdateAdaptiveParameters.
                            intensificationCounter = 0

                            ' Copy to SF now, while Me still holds the slices of SurfNew(i3); the
                            ' next analysis call overwrites them.
                            Call Copy(Me, SF)
                            Call CopySlices(Me, SF)
                            Call CopySoilNailForceToSoilNails(MyN, Me, DS)
                            SF.DR_Side = DR_Side
                            ' The stage is marked calculated at the first improvement in this
                            ' loop, before the search ends.
                            DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                            B = "Stage " & MyN & ": Cuckoo Search Iter " & t2 & " => FS = " & Math.Round(nearestFSsurf, 4) & vbCrLf
                            Calc_Message = B
                            Update_TXTbox(TXT_Up, B)

                            If MyFRM IsNot Nothing Then
                                ' Show the user the current best slip surface while the optimization runs.
                                MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                ' The preview surface is updated on every improvement. The form is
                                ' repainted only once TimeFromStartExceedsLimit reports that
                                ' TimeLimit has passed since StartTime.
                                If TimeFromStartExceedsLimit(StartTime, TimeLimit) Then

                                    MyFRM.Refresh()

                                End If
                            End If
                        End If
                    End If
                Next

                ' Ensure we're preserving the best solutions
                UpdateElitePopulation(Surf, fit, eliteSurf, eliteFit, eliteCount)

                ' 3. Abandon a fraction (pa) of worst nests and replace with new solutions
                ' Enhanced version that prioritizes replacing worst nests while maintaining diversity
                Dim numToAbandon As Integer = N * discoveryRate
                ' Sort the nests by fitness
                Dim SortI() As Integer
                ' numToAbandon = N * discoveryRate, rounded to Integer: 0.25 gives 8.75 → 9 (ranks
                ' 26 to 34), the 0.5 cap gives 17.5 → 18, and the 0.15 floor gives 5.25 → 5. The
                ' loop treats the last ranks as worst, so SortI must list indices from lowest to
                ' highest FS.
                SortI = GetSortedIndicesByFitness(fit)

                ' Replace the worst nests with new solutions, preserving elite nests
                For i = N - numToAbandon To N - 1
                    ' The branches below split as 40% elite crossover, 0.6 × 0.7 = 42% deep search
                    ' and 18% random, because the ElseIf draws a fresh Rnd().
                    Dim index As Integer = SortI(i)

                    ' Don't replace elite nests
                    If IsEliteNest(index, SortI, eliteCount) Then Continue For

                    ' Generate a new solution with enhanced diversity
                    ' Use different strategies based on optimization progress
                    If Rnd() < 0.4 Then
                        ' Strategy 1: Blend elite solutions (exploitation)
                        PerformEliteCrossover(Surf(index), eliteSurf, SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, Xground, Zground)
                    ElseIf Rnd() < 0.7 Then
                        ' Strategy 2: Deep exploration around promising solutions
                        GenerateDeepSearchNest(Surf(index), nearestFSsurfAct, SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, Xground, Zground, inDeepSearchMode)
                    Else
                        ' Strategy 3: Random exploration (for diversity)
                        GenerateConstrainedRandomNest(Surf(index), nearestFSsurfAct, SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, Xground, Zground)
                    End If

                    ' Evaluate the new nest
                    Call AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL,
                              TempSlice, EQ_FS_Rotational, Windex, UserSoilCase1, Xground, Zground,
                              UseCustomLineMode, Leftpt, Activept, FSrotAct, FSrotPas,
                              Surf(index), UseSlopeCodeB, y3Dmin, y3Dmax, 1, ForceBalanceExists, Pcent_act,
                              UsePcentForBaseSearch, SearchForFthatFails, MyScratch, OptRecordScratch, P3.WallSections, P3)

                    ' Unlike the greedy step above, the abandoned nest and its fitness are
                    ' overwritten whether the new surface is better or not.
                    If FSrotExists AndAlso BaseSliceChecksAreProper(Slices, fitDiff, DS.ProjectInfo, SearchForFthatFails) Then
                        fit(index) = FSrot

                        ' Update best solution if improved
                        If fit(index) < nearestFSsurf Then
                            nearestFSsurf = fit(index)
                            Surf(index).Copy(Surf(index), nearestFSsurfAct)
                            ' Only nearestFSsurfAct is updated here. SF and the preview keep the
                            ' previous best until the final re-analysis.
                            intensificationCounter = 0 ' Reset stagnation counter on improvement
                        End If
                    Else
                        fit(index) = 1000000
                    End If
                Next

                ' 4. Track progress and check for convergence
                If Math.Abs(previousBestFS - nearestFSsurf) < 0.0001 Then
                    ' No significant improvement
                    IterationsSinceSignificantImprovement += 1
                    ' Improvements smaller than 0.0001 count as stagnation here, yet they still
                    ' reset intensificationCounter.
                    stagnationCounter += 1

                    ' Stopping needs both 25 generations without a 0.0001 gain and
                    ' intensificationCounter above 40.
                    If IterationsSinceSignificantImprovement >= 25 AndAlso intensificationCounter > 40 Then
                        ' Early termination when no progress has been made for a while
                        B = "Stage " & MyN & ": Enhanced Cuckoo Search converged after " & t2 &
                        " iterations. FS = " & Math.Round(nearestFSsurf, 4) & vbCrLf
                        Calc_Message = B
                        Update_TXTbox(TXT_Up, B)
                        Exit For
                    End If
                Else
                    ' Significant improvement - reset counters
                    IterationsSinceSignificantImprovement = 0
                    stagnationCounter = 0
                    ' previousBestFS moves only on a significant gain, so small gains accumulate.
                    ' With three drops of 0.00004, the first two count as stagnation and the third
                    ' (total 0.00012) resets the counters.
                    previousBestFS = nearestFSsurf
                End If

                ' Incremented after the stop test, so a generation that improves the best FS ends
                ' with the counter at 1.
                intensificationCounter += 1

                ' 5. Apply intensification for stuck solutions
                If intensificationCounter > 25 Then
                    ' Search different areas of the search space with decreasing intensity
                    B = "Stage " & MyN & ": Enhanced Cuckoo Search applying intensification at iteration " & t2 & vbCrLf
                    ' Intensification runs in every generation that ends with the counter above
                    ' 25.
                    Update_TXTbox(TXT_Up, B)
                    ApplyEnhancedIntensification(nearestFSsurfAct, eliteSurf, Surf, fit, MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Xground, Zground, Nx1, Ny1, P3, nearestFSsurf, intensificationCounter, inDeepSearchMode)
                End If
            Next t2

            ' Final cleanup - only do expensive calculations if we found a solution
            If nearestFSsurf < 1000000 Then
                ' Skipped when no valid surface was found, leaving SF and the stage results
                ' unchanged. The best surface is re-analyzed so Me's slices and FSrot match
                ' nearestFSsurfAct before copying; the last analyzed nest is generally a different
                ' surface.
                Call AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL,
                              TempSlice, EQ_FS_Rotational, Windex, UserSoilCase1, Xground, Zground,
                              UseCustomLineMode, Leftpt, Activept, FSrotAct, FSrotPas,
                              nearestFSsurfAct, UseSlopeCodeB, y3Dmin, y3Dmax, 1, ForceBalanceExists, Pcent_act,
                              UsePcentForBaseSearch, SearchForFthatFails, MyScratch, OptRecordScratch, P3.WallSections, P3)
                ' This runs between the re-analysis and the copy to SF, so whatever it changes on
                ' Me is included in the copy.
                Call CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, TempSlice, EQ_FS_Rotational, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, Leftpt, Activept, FSrotAct, FSrotPas, Xcenter_Surface, UseSlopeCodeB, y3Dmin, y3Dmax, ForceBalanceExists, Pcent_act, UsePcentForBaseSearch, MyScratch, OptRecordScratch, P3)

                Call Copy(Me, SF)
                Call CopySlices(Me, SF)
                Call CopySoilNailForceToSoilNails(MyN, Me, DS)
                SF.DR_Side = DR_Side
                DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                ' Stage results are set from SF only after SF holds the final best surface.
                Call SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)

                B = "Stage " & MyN & ": Cuckoo Search completed. Final FS = " & Math.Round(nearestFSsurf, 4) & vbCrLf
                Calc_Message = B
                Update_TXTbox(TXT_Up, B)

                If MyFRM IsNot Nothing Then

                    MyFRM.Refresh()

                End If
            End If
        End Sub

#Region "SearchFunctions"

        ''' <summary>
        ''' Called at the start of each generation with intensificationCounter as
        ''' iterationsSinceImprovement. Above 15, the discovery rate grows ×1.2 (0.25 → 0.30 → 0.36
        ''' → 0.432 → 0.5 cap). Below 5, it shrinks ×0.9 down to 0.15. From 5 to 15 it is kept.
        ''' </summary>
        Private Sub UpdateAdaptiveParameters(iterationsSinceImprovement As Integer, currentBestFS As Double,
                                    ByRef discoveryRate As Double, maxDiscoveryRate As Double,
                                    ByRef stepSizeAlpha As Double, ByRef deepSearchMode As Boolean,
                                    stagnationCounter As Integer)
            ' Adaptively update algorithm parameters based on optimization progress

            ' Increase discovery rate when stuck (more random exploration)
            If iterationsSinceImprovement > 15 Then
                ' Increase toward the maximum based on stagnation
                discoveryRate = Math.Min(maxDiscoveryRate, discoveryRate * 1.2)
            ElseIf iterationsSinceImprovement < 5 Then
                ' Decrease discovery rate when improving steadily
                discoveryRate = Math.Max(0.15, discoveryRate * 0.9)
            End If

            ' Adjust step size based on solution quality and stagnation
            If currentBestFS > 1.4 AndAlso stagnationCounter > 10 Then
                ' Deep search mode - increase step size to explore more broadly
                deepSearchMode = True
                ' The step grows ×1.5 up to 0.05 (0.01 → 0.015 → 0.0225 → 0.03375 → 0.05) while
                ' the best FS is above 1.4 and stagnationCounter exceeds 10. This also applies
                ' while no valid surface exists and the best FS is still 1000000.
                stepSizeAlpha = Math.Min(stepSizeAlpha * 1.5, 0.05)
            ElseIf currentBestFS < 1.38 Then
                ' Fine-tuning mode - decrease step size for precise optimization
                deepSearchMode = False
                ' Below 1.38 the step shrinks ×0.8 to a floor of 0.005. Between 1.38 and 1.4, or
                ' above 1.4 without stagnation, the step size and deepSearchMode keep their
                ' previous values.
                stepSizeAlpha = Math.Max(stepSizeAlpha * 0.8, 0.005)
            End If
        End Sub

        ''' <summary>
        ''' The elites are rebuilt from the current population on each call, not merged with the
        ''' previous elites. Slot i receives the nest ranked i by GetSortedIndicesByFitness, and
        ''' slots beyond nests.Length stay Nothing.
        ''' </summary>
        Private Sub UpdateElitePopulation(ByRef nests() As SurfaceLine, ByRef fitness() As Double, ByRef eliteNests() As SurfaceLine, ByRef eliteFitness() As Double, eliteCount As Integer)
            ' Update the elite population with the best nests found so far

            ' Sort the nests by fitness
            Dim sortedIndices() As Integer = GetSortedIndicesByFitness(fitness)

            ' Copy the best nests to elite population
            For i As Integer = 0 To Math.Min(eliteCount - 1, nests.Length - 1)
                ' Slots are allocated on first use; later calls refill the same SurfaceLine
                ' objects through Copy.
                If eliteNests(i) Is Nothing Then eliteNests(i) = New SurfaceLine
                Dim index As Integer = sortedIndices(i)
                nests(index).Copy(nests(index), eliteNests(i))
                eliteFitness(i) = fitness(index)
            Next
        End Sub

#End Region

#Region "CuckooSearchFunctions"

        Private Sub PerformHybridCrossoverFlight(ByRef currentNest As SurfaceLine, ByRef newNest As SurfaceLine,
                                    ByRef eliteNests() As SurfaceLine, alpha As Double, beta As Double,
                                    ByRef Xground() As Double, ByRef Yground() As Double,
                                    ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer,
                                    ByRef Nx1() As Integer, ByRef Ny1() As Integer,
                                    ByRef P3 As Project3D_Deep, deepSearchMode As Boolean)
            ' Randomly choose two different parent surfaces from elite nests
            Dim parent1 As Integer = Rnd() * (eliteNests.Length - 1)
            ' Rnd() * 2 is rounded to an index, so with three elites index 1 is picked about half
            ' the time and 0 and 2 about a quarter each.
            Dim parent2 As Integer = Rnd() * (eliteNests.Length - 1)
            ' The Length > 1 test keeps this loop from spinning forever when only one elite
            ' exists.
            While parent2 = parent1 AndAlso eliteNests.Length > 1
                parent2 = Rnd() * (eliteNests.Length - 1)
            End While

            ' Perform crossover operation - this creates new geometry by blending two parent geometries
            Call PerformSurfaceCrossover(eliteNests(parent1), eliteNests(parent2), newNest)

            ' Apply a smaller Levy flight to the crossover result for fine-tuning
            For i As Integer = 1 To newNest.PT.GetUpperBound(0) - 1
                ' Smaller step size after crossover
                Dim currentStepSize As Double = GenerateLevyStep(beta) * alpha * 0.5

                ' Use Gaussian distribution scaled by step size
                Dim deltaX As Double = currentStepSize * AUTO_ReturnNormalDelta(1)
                ' Only interior points move here, at half the normal Levy step; the end points
                ' keep parent1's positions.
                Dim deltaY As Double = currentStepSize * AUTO_ReturnNormalDelta(1)

                ' In deep search mode, bias Y moves downward
                If deepSearchMode Then
                    ' Downward bias: a rise of 1.0 becomes 0.7 and a drop of 1.0 becomes 1.3.
                    deltaY = deltaY - (Math.Abs(deltaY) * 0.3)
                End If

                ' Apply constrained movement
                Dim OriginalPoint As Dpoint = newNest.PT(i)
                Dim PointAdjusted As Boolean = False
                ' maxTries rounds to a value from 1 to 9, with 1 and 9 about half as likely as the
                ' others.
                Dim maxTries As Integer = CInt(Rnd() * 8) + 1

                Call AUTO_MovePoints(newNest, DS, MyN, i, deltaX, deltaY, SL, Nx1, Ny1, maxTries, PointAdjusted, Xground, Yground, OriginalPoint, DS.ProjectInfo, P3)

                If PointAdjusted Then
                    newNest.PT(i) = OriginalPoint
                End If
            Next i

            ' Verify the new nest meets constraints
            If Not SlopeSurfaceMeetsAngleLimitCriteria(newNest, Xground, Yground, SL) Then
                ' If surface doesn't meet constraints, revert to current nest
                currentNest.Copy(currentNest, newNest)
                ' On an angle-limit failure the crossover is discarded and newNest becomes a copy
                ' of currentNest; this is the only use of currentNest here.
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' The child gets parent1's point count and end points. parent2 must have at least as many
        ''' points, since it is indexed with parent1's bounds.
        ''' </summary>
        Private Sub PerformSurfaceCrossover(ByRef parent1 As SurfaceLine, ByRef parent2 As SurfaceLine, ByRef child As SurfaceLine)
            ' Implements a weighted crossover operator for slope surfaces

            ' Number of points taken from the first parent
            Dim numPoints As Integer = parent1.PT.GetUpperBound(0)
            child.PT = New Dpoint(numPoints) {}

            ' Copy fixed points (first and last)
            child.PT(0) = parent1.PT(0)
            child.PT(numPoints) = parent1.PT(numPoints)

            ' Perform weighted average crossover for middle points
            For i As Integer = 1 To numPoints - 1
                ' Random blend weight
                Dim weight As Double = Rnd()

                ' Blend Y coordinates with random weight
                child.PT(i).Y = weight * parent1.PT(i).Y + (1 - weight) * parent2.PT(i).Y

                ' Calculate normalized X position
                Dim parent1XNorm As Double = (parent1.PT(i).X - parent1.PT(0).X) /
                                  (parent1.PT(numPoints).X - parent1.PT(0).X)
                ' X is blended as a fraction of each parent's span. A point at 40% of parent1's
                ' span and 60% of parent2's, with weight 0.5, lands at 50% of the child's span,
                ' which equals parent1's span.
                Dim parent2XNorm As Double = (parent2.PT(i).X - parent2.PT(0).X) /
                                  (parent2.PT(numPoints).X - parent2.PT(0).X)

                ' Blend normalized positions
                Dim xNormChild As Double = weight * parent1XNorm + (1 - weight) * parent2XNorm
                ' Each interior point uses the same random weight for its X fraction and its Y.
                child.PT(i).X = child.PT(0).X + xNormChild * (child.PT(numPoints).X - child.PT(0).X)
            Next i

            ' Ensure X coordinates are properly ordered (no crossing lines)
            For i As Integer = 1 To numPoints
                ' This forces strictly increasing X with a 0.1 gap, e.g. 10.0 followed by 9.95
                ' becomes 10.1. The loop includes the last index, so the fixed end point can also
                ' be shifted.
                If child.PT(i).X <= child.PT(i - 1).X Then
                    ' If crossing occurs, create a small separation
                    Dim gap As Double = 0.1 ' Small gap in ft
                    child.PT(i).X = child.PT(i - 1).X + gap
                End If
            Next i
        End Sub

        ''' <summary>
        ''' In deepSearchMode, a downward push follows the standard flight. The angle limits are
        ''' then re-checked, and the whole trial is discarded on failure.
        ''' </summary>
        Private Sub PerformEnhancedConstrainedLevyFlight(ByRef currentNest As SurfaceLine, ByRef newNest As SurfaceLine,
                                           ByRef bestNest As SurfaceLine, alpha As Double, beta As Double,
                                           ByRef Xground() As Double, ByRef Yground() As Double,
                                           ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer,
                                           ByRef Nx1() As Integer, ByRef Ny1() As Integer,
                                           ByRef P3 As Project3D_Deep, deepSearchMode As Boolean)
            ' Enhanced Levy flight that considers the best solution found so far

            ' First perform the standard constrained Levy flight
            Call PerformConstrainedLevyFlight(currentNest, newNest, bestNest, alpha, beta,
                                      Xground, Yground, SL, DS, MyN, Nx1, Ny1, P3)

            ' If in deep search mode, apply more aggressive movement
            If deepSearchMode Then
                ' Apply stronger downward bias for channel formation
                For i As Integer = 1 To newNest.PT.GetUpperBound(0) - 1
                    ' More aggressive downward movement (dig deeper)
                    Dim groundY As Double = InterpolateGroundElevation(newNest.PT(i).X, Xground, Yground)
                    ' Net effect: new depth = 0.7 × d + 0.3 × 1.15 × d = 1.045 × d, so a point 20
                    ' below ground moves to 20.9. A point above ground moves further above by the
                    ' same factor.
                    Dim deepDepth As Double = (groundY - newNest.PT(i).Y) * 1.15 ' 15% deeper
                    Dim deepY As Double = groundY - deepDepth

                    ' Blend current position with deeper position
                    newNest.PT(i).Y = 0.7 * newNest.PT(i).Y + 0.3 * deepY

                    ' Ensure within bounds
                    If newNest.PT(i).Y < groundY - 100 Then
                        ' Points are held no more than 100 below the interpolated ground.
                        newNest.PT(i).Y = groundY - 100
                    End If
                Next i

                ' Re-check constraints after aggressive movement
                If Not SlopeSurfaceMeetsAngleLimitCriteria(newNest, Xground, Yground, SL) Then
                    ' If constraints violated, revert to current nest
                    currentNest.Copy(currentNest, newNest)
                    Exit Sub
                End If
            End If
        End Sub

        ''' <summary>
        ''' Unlike the crossover path, this loop also moves the first and last points. newNest
        ''' starts as a copy of currentNest, and an angle-limit failure returns it to that copy.
        ''' </summary>
        Private Sub PerformConstrainedLevyFlight(ByRef currentNest As SurfaceLine, ByRef newNest As SurfaceLine,
                                   ByRef bestNest As SurfaceLine, alpha As Double, beta As Double,
                                   ByRef Xground() As Double, ByRef Yground() As Double,
                                   ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer,
                                   ByRef Nx1() As Integer, ByRef Ny1() As Integer,
                                   ByRef P3 As Project3D_Deep)
            ' Perform a Levy flight while enforcing surface constraints

            Dim length2 = currentNest.PT.GetUpperBound(0)

            ' Start with current nest
            currentNest.Copy(currentNest, newNest)

            ' Modify slope surfacing points using adaptive directions
            For iii As Integer = 0 To length2
                ' Generate a step using Levy flight
                Dim currentStepSize As Double = GenerateLevyStep(beta) * alpha
                ' The random value rounds to 1 to 9 and is passed as maxTries.
                Dim DirectionVector As Integer = CInt(Rnd() * 8) + 1 ' Random direction

                ' Use Gaussian distribution scaled by step size
                Dim deltaX As Double = currentStepSize * AUTO_ReturnNormalDelta(1)
                Dim deltaY As Double = currentStepSize * AUTO_ReturnNormalDelta(1)
                Dim OriginalPoint As Dpoint = newNest.PT(iii)
                Dim PointAdjusted As Boolean = False
                Dim maxTries As Integer = DirectionVector

                ' Apply constrained movement
                Call AUTO_MovePoints(newNest, DS, MyN, iii, deltaX, deltaY, SL, Nx1, Ny1, maxTries, PointAdjusted, Xground, Yground, OriginalPoint, DS.ProjectInfo, P3)

                If PointAdjusted Then
                    ' If movement failed, restore original point and try a smaller move
                    newNest.PT(iii) = OriginalPoint
                    ' Try smaller movement in different direction
                    Dim altDirection As Integer = ((DirectionVector + 4) Mod 8) + 1
                    ' Retry at half the step with maxTries = ((DirectionVector + 4) Mod 8) + 1,
                    ' e.g. 2 → 7 and 5 → 2; both 1 and 9 map to 6.
                    deltaX = currentStepSize * 0.5 * AUTO_ReturnNormalDelta(1)
                    deltaY = currentStepSize * 0.5 * AUTO_ReturnNormalDelta(1)
                    maxTries = altDirection
                    Call AUTO_MovePoints(newNest, DS, MyN, iii, deltaX, deltaY, SL, Nx1, Ny1, maxTries, PointAdjusted, Xground, Yground, OriginalPoint, DS.ProjectInfo, P3)

                    If PointAdjusted Then
                        ' If the retry is also adjusted, the point is set to OriginalPoint for
                        ' this trial.
                        newNest.PT(iii) = OriginalPoint
                    End If
                End If
            Next iii

            ' Ensure the new surface meets constraints
            If Not SlopeSurfaceMeetsAngleLimitCriteria(newNest, Xground, Yground, SL) Then
                ' If surface doesn't meet constraints, revert to current nest
                currentNest.Copy(currentNest, newNest)
            End If
        End Sub

        ''' <summary>
        ''' This is used on abandoned nests, so the result replaces the nest whatever its FS. No
        ''' angle-limit check is made here; the caller's evaluation sets its fitness.
        ''' </summary>
        Private Sub PerformEliteCrossover(ByRef nest As SurfaceLine, ByRef eliteNests() As SurfaceLine,
                                 ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer,
                                 DR_Side As Integer, ByRef tempUserCode As General_SoilCode,
                                 ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                 ByRef P3 As Project3D_Deep,
                                 ByRef Xground() As Double, ByRef Yground() As Double)
            ' Generate a new solution by blending elite solutions

            If eliteNests.Length < 2 Then
                ' If only one elite exists, use a constrained random nest instead
                Call GenerateConstrainedRandomNest(nest, eliteNests(0), SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, Xground, Yground)
                Exit Sub
            End If

            ' Choose two different elite solutions
            Dim index1 As Integer = Rnd() * (eliteNests.Length - 1)
            ' The earlier Length < 2 exit guarantees a second distinct index exists, so this loop
            ' ends. With three elites the index odds are 1/4, 1/2, 1/4, as in
            ' PerformHybridCrossoverFlight.
            Dim index2 As Integer = Rnd() * (eliteNests.Length - 1)
            While index2 = index1
                index2 = Rnd() * (eliteNests.Length - 1)
            End While

            ' Create a new solution by blending the elites
            Call PerformSurfaceCrossover(eliteNests(index1), eliteNests(index2), nest)

            ' Add some small random perturbations to the crossover result
            For i As Integer = 1 To nest.PT.GetUpperBound(0) - 1
                If Rnd() < 0.3 Then  ' Perturb ~30% of points
                    ' Only interior points are perturbed, each with a 30% chance; the end points
                    ' stay those of eliteNests(index1).
                    nest.PT(i).Y += AUTO_ReturnNormalDelta(1.5)
                End If
            Next i

        End Sub

#End Region

    End Class


End Module
