' Fits pile-model parameters to a measured load-settlement curve by running the full capacity and
' settlement analysis again and again and scoring each run against the test. The CPT routines
' write candidate side and fs settings into the design section's stage, rerun capacity and
' settlement with torque and depth analysis turned off, and score the predicted curve; the
' settings they write stay on the design section. The SPT path is a cascade of one-variable
' searches: first the side factor PHI_SIDE, then the tip base factor, then the tip elastic factor.
' Each search starts from the winners of the one before and stops once the ratio from
' EvaluateSPTFitness lies within 0.02 of 1.0. A running evaluation count, passed by reference
' through all three stages, bounds the work, and the plunging-failure flag is decided once from
' the test points and reused by every evaluation.
Imports HelixPile.MOD_HelicalPileResults
Imports Microsoft.Office.Interop
Imports DeepEx.LoadTestFittingCalculator

Partial Module MOD_FitSettlementAnalysis


    Partial Public Class LoadTestFittingCalculator
        ''' <summary>
        ''' Evaluate CPT parameter set using end-to-end settlement analysis
        ''' </summary>
        Private Function EvaluateCPTFitness(ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                           ByVal cptParams As CPTOptimizationParameters,
                                           ByVal PYsettlement As PYresponse,
                                           ByVal SP As MOD_Helical.Helical_Pile,
                                           ByRef DS As MOD_DesignSection.DesignSection,
                                           ByVal MyST As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                           ByVal RES As HelicalPileResults,
                                           ByVal stageNum As Integer,
                                           ByRef myCalc As MOD_PileSettlementAnalysis.PileAnalysisCalculator,
                                           ByVal originalSoils As List(Of MODsoils.Soil),
                                            ByRef currentRatio As Double,
                                           ByVal IsPlungingFailure As Boolean) As Double

            ' Any exception in the analysis chain is caught below and turned into the worst
            ' possible score, so one bad candidate does not abort the search that calls this.
            Try

                'apply current parameters to design section
                DS.Stages(stageNum).HelicalSettings.CPT_fs_PercentToUpper = cptParams.CPT_fs_PercentToUpper
                ' The stage settings on DS are changed in place and are not restored, so after the
                ' call the design section keeps the last candidate's values for stageNum.
                DS.Stages(stageNum).HelicalSettings.PHI_SIDE_LOADTESTFIT = cptParams.PHI_SIDE(stageNum)
                'performance initialization
                Dim CurrentPHI_SIDE_SettingsList As New List(Of Double)
                ' Side factors for stages 0 to DS.Stages.Count - 1 are collected so the capacity
                ' calculation receives every stage's PHI_SIDE, not only the fitted one;
                ' cptParams.PHI_SIDE must therefore have at least as many entries as DS.Stages.
                For i As Integer = 0 To DS.Stages.Count - 1
                    CurrentPHI_SIDE_SettingsList.Add(cptParams.PHI_SIDE(i))
                Next

                ' Each evaluation starts from a fresh list filled from originalSoils, so the
                ' analysis runs on CopiedSoils rather than on the caller's list.
                Dim CopiedSoils As New List(Of MODsoils.Soil)
                MODsoils.Soil.CopyArray(originalSoils, CopiedSoils, True, True)
                Dim nStages As Integer = DS.GetNumberOfStages()

                'analysis settings 
                'define tip base resistance only for the current stage for speed
                Dim myList_HelicalAnalysisSettings As New List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
                ' The inclusive bound builds one settings object for each index 0 through nStages,
                ' so DS.Stages must have an entry at index nStages, and stageNum must be a valid
                ' index into this list.
                For i_stage As Integer = 0 To nStages
                    Dim MyNewSettings = New MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings(DS.ProjectInfo)
                    ' Each copy starts from that stage's own settings, so stages other than
                    ' stageNum keep their configured analysis choices apart from the flags
                    ' switched off below.
                    DS.Stages(i_stage).HelicalSettings.CopyTo(MyNewSettings, DS.ProjectInfo)
                    'IMPORTANT: DISABLED UNECESSARY PERFORMANCE SUBROUTINES:
                    MyNewSettings.PerformTorqueAnalysis = False
                    MyNewSettings.TorqueFactorProfile = MOD_HelicalPileAnalysisSettings.TorqueFactorProfileType.NO_PROFILE
                    MyNewSettings.PerformDepthAnalysis = False
                    myList_HelicalAnalysisSettings.Add(MyNewSettings)
                Next
                ' MyST is copied over the entry for stageNum after the loop, so the fitted stage
                ' takes its settings from MyST rather than from its own stage in DS.
                MyST.CopyTo(myList_HelicalAnalysisSettings(stageNum), DS.ProjectInfo)

                ' The project's boring at DS.BoringIndex is copied into B, and the analysis is
                ' handed B rather than the project's boring.
                Dim B = New MOD_BoringClass.Boring(False, False)
                P3.Borings(DS.BoringIndex).CopyTo(B, False, False)
                ' These three calls run in this order on the same calculator and RES, and the
                ' scoring below reads RES.PultGEO and RES.PYresponse for stageNum only after all
                ' of them have finished.
                myCalc.InitializeResultsetc(SP, RES, DS)

                myCalc.CalculateSupportCapacities(DS, SP, CopiedSoils, RES.MyXML, RES, B, nStages, myList_HelicalAnalysisSettings,
                                                  False, CurrentPHI_SIDE_SettingsList, CurrentPHI_SIDE_SettingsList, P3, True, True)
                myCalc.PerformSettlementAnalysis(CopiedSoils, SP, DS, myList_HelicalAnalysisSettings, RES, True, P3)

                ' Calculate error between model and load test data
                Dim pultZ = RES.PultGEO(stageNum)

                ' The displacement limit is 0.15 in the base unit system; when UnitSystem is above
                ' 1 it becomes 0.0035 scaled by ConvLD, so a ConvLD of 1000 would give 3.5.
                Dim largeDisplacement As Double = 0.15 'set low plunging failure criteria!
                If DS.ProjectInfo.UnitSystem > 1 Then largeDisplacement = 0.0035 * DS.ProjectInfo.ConvLD

                ' The predicted curve for stageNum is scored against the measured PYsettlement,
                ' with pultZ and the displacement limit also passed in; currentRatio is passed by
                ' reference, so the caller gets the ratio alongside the returned fitness.
                Return CalculateSettlementFitness(RES.PYresponse(stageNum), PYsettlement, stageNum, currentRatio, IsPlungingFailure, pultZ, largeDisplacement, Nothing, Nothing, 0.03)

            Catch ex As Exception
                Console.WriteLine($"CPT fitness evaluation failed: {ex.Message}")
                ' On failure the ratio becomes -1 and the score Double.MaxValue, so a caller that
                ' keeps the lowest score ranks this candidate last and a check for a positive
                ' ratio rejects it.
                currentRatio = -1.0
                Return Double.MaxValue
            End Try
        End Function

        ''' <summary>
        ''' Apply CPT optimization parameters to soil strength parameters
        ''' </summary>
        Private Function ApplyCPTParameters(ByVal bestParams As CPTOptimizationParameters,
                                          ByVal originalSoils As List(Of MODsoils.Soil),
                                          ByVal DS As MOD_DesignSection.DesignSection,
                                          ByVal stageNum As Integer) As List(Of MODsoils.Soil)

            ' The winning values are written into the stage settings of DS, which is where they
            ' take effect; the soil list returned below is filled from originalSoils and no
            ' parameter is applied to it here.
            DS.Stages(stageNum).HelicalSettings.CPT_fs_PercentToUpper = bestParams.CPT_fs_PercentToUpper
            DS.Stages(stageNum).HelicalSettings.PHI_SIDE_LOADTESTFIT = bestParams.PHI_SIDE(stageNum)
            Dim modifiedSoils As New List(Of MODsoils.Soil)
            MODsoils.Soil.CopyArray(originalSoils, modifiedSoils, True, True)
            Return modifiedSoils
        End Function

        ''' <summary>
        ''' Fits three SPT multipliers in turn to bring the ratio to 1.0 within 0.02, counting
        ''' scored runs against a limit of 60, and returns the soils built by ApplySPTParameters
        ''' from the winning values. Each stage starts from the winners of the stage before. The
        ''' method returns as soon as a stage converges, which leaves any later multipliers at 1.0.
        ''' geneticParams.BestRatioFitted receives the final ratio on every return path.
        ''' </summary>
        Private Function FitSPTParametersCascaded(ByVal pileBaseElevation As Double,
                                          ByVal PYsettlement As PYresponse,
                                          ByRef MyCalc As MOD_PileSettlementAnalysis.PileAnalysisCalculator,
                                          ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                          ByVal MyB As MOD_BoringClass.Boring,
                                          ByVal DS As MOD_DesignSection.DesignSection,
                                          ByVal SP As MOD_Helical.Helical_Pile,
                                          ByVal MyST As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                          ByVal MySoilsInit As List(Of MODsoils.Soil),
                                          ByVal RES As HelicalPileResults,
                                          ByVal stageNum As Integer,
                                          ByVal geneticParams As GeneticParametersSettlementAnalysis) As List(Of MODsoils.Soil)

            Console.WriteLine("Cascaded SPT Parameter Optimization: Direct Search Method")
            Console.WriteLine("======================================================")
            Console.WriteLine("Stage 1: PHI_SIDE optimization (60% priority)")
            Console.WriteLine("Stage 2: mTipBaseResistance optimization (25% priority)")
            Console.WriteLine("Stage 3: mTipElasticResponse optimization (15% priority)")

            Dim nStages As Integer = DS.GetNumberOfStages()

            ' Create SPT optimization parameters structure
            Dim sptParams As New SPTOptimizationParameters(nStages)

            ' Convergence means a ratio within 0.02 of 1.0, so 0.985 or 1.02 ends the search and
            ' 1.03 does not; maxEvals caps the running evaluation count shared by the three
            ' stages.
            Dim targetRatio As Double = 1.0
            Dim tolerance As Double = 0.02
            Dim maxEvals As Integer = 60

            ' sptParams is built with nStages, but this loop writes indices 0 through nStages, so
            ' its PHI_SIDE array must hold nStages + 1 entries.
            For i As Integer = 0 To nStages
                sptParams.PHI_SIDE(i) = 1.0
            Next
            ' All three multipliers start at 1.0; this is the baseline evaluated first and the
            ' value each stage's search steps away from.
            sptParams.mTipBaseResistance = 1.0
            sptParams.mTipElasticResponse = 1.0


            ' Create plunging failure points for fitness evaluation
            Dim myNewTest As New PileLoadTestCalibration
            Dim myPoints As New List(Of LoadTestPoint)
            ' The measured curve becomes load-displacement points paired by index, so
            ' PYsettlement.y needs at least as many entries as PYsettlement.P.
            For ii = 0 To PYsettlement.P.GetUpperBound(0)
                myPoints.Add(New LoadTestPoint With {
                    .Load = PYsettlement.P(ii),
                    .Displacement = PYsettlement.y(ii)
                })
            Next
            ' The threshold is 0.5 in the base unit system and 0.015 scaled by ConvLD when
            ' UnitSystem is above 1, the same unit switch EvaluateCPTFitness uses for its
            ' displacement limit.
            myNewTest.PlungingThreshold = 0.5       '1.2cm
            If DS.ProjectInfo.UnitSystem > 1 Then myNewTest.PlungingThreshold = 0.015 * DS.ProjectInfo.ConvLD

            ' Plunging is decided once from the measured test, and the same flag is passed to
            ' every later evaluation, so it never changes between candidates.
            Dim IsPlungingFailure As Boolean = myNewTest.IsPlungingFailure(myPoints)

            ' Get baseline ratio
            Dim baselineRatio As Double = -1.0
            ' This baseline run with every multiplier at 1.0 is counted as the first evaluation;
            ' each stage helper rescores its own baseline without counting it.
            Dim baselineFitness = EvaluateSPTFitness(P3, sptParams, PYsettlement, SP, DS, MyST, RES,
                                                   stageNum, MyCalc, MySoilsInit, baselineRatio, IsPlungingFailure)
            Console.WriteLine($"Initial baseline: PHI_SIDE=1.0, mTipBase=1.0, mTipElastic=1.0, Ratio={baselineRatio:F3}")

            Dim bestRatio As Double = baselineRatio
            Dim evalCount As Integer = 1

            ' === STAGE 1: PHI_SIDE OPTIMIZATION ===
            Console.WriteLine("")
            Console.WriteLine("=== STAGE 1: PHI_SIDE Optimization (Primary - 60% impact) ===")
            ' evalCount is passed by reference and advanced inside the helper, and Stage 1 gets
            ' the full 60 as its limit.
            Dim stage1Results = OptimizeSPTPHISide(sptParams, targetRatio, tolerance, maxEvals,
                                                    P3, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoilsInit, evalCount, IsPlungingFailure)

            ' Update best parameters
            For i As Integer = 0 To nStages
                ' The single best side factor is written to every stage index, which is how the
                ' helper tested it.
                sptParams.PHI_SIDE(i) = stage1Results.BestPHI
            Next
            bestRatio = stage1Results.BestRatio
            Dim bestFitness As Double = stage1Results.BestFitness
            ' After the by-reference update evalCount already holds this total, so the assignment
            ' leaves it unchanged.
            evalCount = stage1Results.EvaluationCount

            Console.WriteLine($"Stage 1 complete: Best PHI_SIDE={sptParams.PHI_SIDE(stageNum):F3}, Ratio={bestRatio:F3}, Improvement={stage1Results.RatioImprovement:F3}")

            ' Check if we've achieved convergence
            If Math.Abs(bestRatio - targetRatio) <= tolerance Then
                ' Converging in Stage 1 returns here, so mTipBaseResistance and
                ' mTipElasticResponse stay at 1.0 in the parameters that are applied.
                Console.WriteLine("🎉 SUCCESS: Target ratio achieved in Stage 1!")
                Console.WriteLine($"Final PHI_SIDE: {sptParams.PHI_SIDE(stageNum):F3}")
                Console.WriteLine($"Final mTipBaseResistance: {sptParams.mTipBaseResistance:F3} (unchanged)")
                Console.WriteLine($"Final mTipElasticResponse: {sptParams.mTipElasticResponse:F3} (unchanged)")
                Console.WriteLine($"Final ratio: {bestRatio:F3}")
                Console.WriteLine($"Total evaluations: {evalCount}")

                'store results:
                geneticParams.BestRatioFitted = bestRatio
                Return ApplySPTParameters(sptParams, MySoilsInit, DS, stageNum, SP, MyST)
            End If

            ' === STAGE 2: mTipBaseResistance OPTIMIZATION ===
            Console.WriteLine("")
            Console.WriteLine("=== STAGE 2: mTipBaseResistance Optimization (Secondary - 25% impact) ===")
            Console.WriteLine($"Stage 1 didn't achieve target. Current ratio: {bestRatio:F3} (target: {targetRatio:F3})")

            ' The budget passed is maxEvals - evalCount, and the helper compares it with the
            ' running total: if Stage 1 ended with evalCount 11, the limit is 49 and Stage 2 can
            ' add at most 38 evaluations.
            Dim stage2Results = OptimizeSPTTipBase(sptParams, targetRatio, tolerance, maxEvals - evalCount,
                                                    P3, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoilsInit, evalCount, IsPlungingFailure)

            ' Update best parameters
            sptParams.mTipBaseResistance = stage2Results.BestTipBase
            bestRatio = stage2Results.BestRatio
            bestFitness = stage2Results.BestFitness
            evalCount = stage2Results.EvaluationCount

            Console.WriteLine($"Stage 2 complete: Best mTipBase={sptParams.mTipBaseResistance:F3}, Ratio={bestRatio:F3}, Improvement={stage2Results.RatioImprovement:F3}")

            ' Check if we've achieved convergence
            If Math.Abs(bestRatio - targetRatio) <= tolerance Then
                ' A Stage 2 success returns with mTipElasticResponse still at 1.0 and PHI_SIDE at
                ' the Stage 1 winner.
                Console.WriteLine("🎉 SUCCESS: Target ratio achieved in Stage 2!")
                Console.WriteLine($"Final PHI_SIDE: {sptParams.PHI_SIDE(stageNum):F3}")
                Console.WriteLine($"Final mTipBaseResistance: {sptParams.mTipBaseResistance:F3}")
                Console.WriteLine($"Final mTipElasticResponse: {sptParams.mTipElasticResponse:F3} (unchanged)")
                Console.WriteLine($"Final ratio: {bestRatio:F3}")
                Console.WriteLine($"Total evaluations: {evalCount}")

                'store results:
                geneticParams.BestRatioFitted = bestRatio
                Return ApplySPTParameters(sptParams, MySoilsInit, DS, stageNum, SP, MyST)
            End If

            ' === STAGE 3: mTipElasticResponse OPTIMIZATION ===
            Console.WriteLine("")
            Console.WriteLine("=== STAGE 3: mTipElasticResponse Optimization (Tertiary - 15% impact) ===")
            Console.WriteLine($"Stage 2 didn't achieve target. Current ratio: {bestRatio:F3} (target: {targetRatio:F3})")

            ' Stage 3 searches the elastic factor with both earlier winners held fixed; with the
            ' same budget rule, an evalCount of 30 after Stage 2 gives a limit of 30, and the
            ' stage scores no candidate.
            Dim stage3Results = OptimizeSPTTipElastic(sptParams, targetRatio, tolerance, maxEvals - evalCount,
                                                      P3, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoilsInit, evalCount, IsPlungingFailure)

            ' Update best parameters
            sptParams.mTipElasticResponse = stage3Results.BestTipElastic
            bestRatio = stage3Results.BestRatio
            bestFitness = stage3Results.BestFitness
            evalCount = stage3Results.EvaluationCount

            Console.WriteLine($"Stage 3 complete: Best mTipElastic={sptParams.mTipElasticResponse:F3}, Ratio={bestRatio:F3}, Improvement={stage3Results.RatioImprovement:F3}")

            ' === FINAL RESULTS ===
            Console.WriteLine("")
            Console.WriteLine("=== CASCADED SPT OPTIMIZATION COMPLETE ===")
            ' Stage 3 has no early return; this check only chooses the message, and the best
            ' parameters found are applied either way.
            If Math.Abs(bestRatio - targetRatio) <= tolerance Then
                Console.WriteLine("🎉 SUCCESS: Target ratio achieved!")
            Else
                Console.WriteLine("⚠️ Target not fully achieved, but best possible result found")
            End If
            Console.WriteLine($"Final PHI_SIDE: {sptParams.PHI_SIDE(stageNum):F3}")
            Console.WriteLine($"Final mTipBaseResistance: {sptParams.mTipBaseResistance:F3}")
            Console.WriteLine($"Final mTipElasticResponse: {sptParams.mTipElasticResponse:F3}")
            Console.WriteLine($"Final ratio: {bestRatio:F3} (target: {targetRatio:F3})")
            Console.WriteLine($"Total evaluations: {evalCount} (vs ~2000+ for GA)")
            ' evalCount is at least 1 because the baseline run is counted, so this division is
            ' never by zero.
            Console.WriteLine($"Efficiency gain: {2000.0 / evalCount:F1}x faster")

            'store results:
            geneticParams.BestRatioFitted = bestRatio
            Return ApplySPTParameters(sptParams, MySoilsInit, DS, stageNum, SP, MyST)
        End Function

        ''' <summary>
        ''' Line-searches one shared PHI_SIDE value in steps of 0.1. It moves up toward 2.0 when the
        ''' baseline ratio is above the target and down toward 0.3 otherwise, and returns the
        ''' candidate closest to the target with its ratio. It stops on convergence, on reaching
        ''' maxEvals in the shared counter, or when a candidate lands much farther from the target
        ''' than the best so far. baseParams is only read; candidates are built on clones.
        ''' </summary>
        Private Function OptimizeSPTPHISide(ByRef baseParams As SPTOptimizationParameters,
                                   ByVal targetRatio As Double,
                                   ByVal tolerance As Double,
                                   ByVal maxEvals As Integer,
                                   ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                   ByVal PYsettlement As PYresponse,
                                   ByVal SP As MOD_Helical.Helical_Pile,
                                   ByRef DS As MOD_DesignSection.DesignSection,
                                   ByVal MyST As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                   ByVal RES As HelicalPileResults,
                                   ByVal stageNum As Integer,
                                   ByRef MyCalc As MOD_PileSettlementAnalysis.PileAnalysisCalculator,
                                   ByVal MySoils As List(Of MODsoils.Soil),
                                   ByRef evalCount As Integer,
                                    ByRef IsPlungingFailure As Boolean) As SPTOptimizationResults

            ' The Best parameter fields and BestRatio start at the baseline, so a search with no
            ' winner returns the values it was given, while BestFitness is written only when a
            ' candidate wins.
            Dim results As New SPTOptimizationResults()

            ' Initialize results with current parameters
            results.BestPHI = baseParams.PHI_SIDE(stageNum)
            results.BestTipBase = baseParams.mTipBaseResistance
            results.BestTipElastic = baseParams.mTipElasticResponse
            results.EvaluationCount = evalCount

            ' Evaluate baseline
            Dim baseRatio As Double = -1.0
            ' The baseline is scored again here without adding to evalCount, because the search
            ' direction is chosen from the ratio of the exact parameters this helper receives.
            Dim baseFitness = EvaluateSPTFitness(P3, baseParams, PYsettlement, SP, DS, MyST, RES,
                                                stageNum, MyCalc, MySoils, baseRatio, IsPlungingFailure)
            results.InitialRatio = baseRatio
            results.BestRatio = baseRatio

            Console.WriteLine($"Starting PHI_SIDE optimization from {baseParams.PHI_SIDE(stageNum):F1} (ratio: {baseRatio:F3})")

            ' Determine search direction based on initial ratio
            Dim needsIncrease As Boolean = (baseRatio > targetRatio)
            ' A ratio above the target selects the upward search; anything else, including a
            ' failed run's -1 or exactly 1.0, selects the downward search.
            Dim direction As String = If(needsIncrease, "increasing", "decreasing")
            Console.WriteLine($"Ratio analysis: {If(needsIncrease, "Under-predicting", "Over-predicting")} → {direction} PHI_SIDE values")

            ' Create test range based on direction
            Dim testValues As New List(Of Double)
            ' From a start of 1.0 the upward list is 1.1, 1.2 and so on toward 2.0, and the
            ' downward list 0.9, 0.8 and so on toward 0.3; with a Double step, rounding decides
            ' whether the endpoint itself is included. A current value of 2.0 or more (upward) or
            ' 0.3 or less (downward) leaves the list empty, and the baseline is returned
            ' unchanged.
            If needsIncrease Then
                ' Test higher values
                Dim startValue As Double = Math.Max(1.1, baseParams.PHI_SIDE(stageNum) + 0.1)
                For phiSide As Double = startValue To 2.0 Step 0.1
                    testValues.Add(phiSide)
                Next
            Else
                ' Test lower values
                Dim startValue As Double = Math.Min(0.9, baseParams.PHI_SIDE(stageNum) - 0.1)
                For phiSide As Double = startValue To 0.3 Step -0.1
                    testValues.Add(phiSide)
                Next
            End If

            For Each phiSide In testValues
                ' evalCount is the shared running total, so this limit also counts evaluations
                ' made in earlier stages.
                If evalCount >= maxEvals Then Exit For

                ' Test current PHI_SIDE with baseline other parameters
                Dim testParams = baseParams.Clone()
                ' Every entry of the cloned PHI_SIDE array gets the same candidate, so all stages
                ' are tested with one shared side factor.
                For i As Integer = 0 To testParams.PHI_SIDE.Length - 1
                    testParams.PHI_SIDE(i) = phiSide
                Next

                ' testRatio starts at -1, so unless the evaluation writes a ratio the candidate
                ' fails the testRatio > 0 check below.
                Dim testRatio As Double = -1.0
                Dim testFitness = EvaluateSPTFitness(P3, testParams, PYsettlement, SP, DS, MyST, RES,
                                                    stageNum, MyCalc, MySoils, testRatio, IsPlungingFailure)
                evalCount += 1

                Console.WriteLine($"  PHI_SIDE={phiSide:F1} → Ratio={testRatio:F3}, Distance={Math.Abs(testRatio - targetRatio):F3}")

                ' Update best result if this is improvement
                If testRatio > 0 AndAlso Math.Abs(testRatio - targetRatio) < Math.Abs(results.BestRatio - targetRatio) Then
                    ' A candidate wins only with a positive ratio strictly closer to the target,
                    ' and a tie keeps the earlier candidate; with a best of 1.10, a ratio of 0.95
                    ' (distance 0.05) replaces it.
                    results.BestPHI = phiSide
                    results.BestRatio = testRatio
                    results.BestFitness = testFitness

                    Console.WriteLine($"    ★ New best PHI_SIDE solution!")

                    ' Check for convergence
                    If Math.Abs(testRatio - targetRatio) <= tolerance Then
                        ' Within tolerance the remaining values are skipped; for example a ratio
                        ' of 1.015 stops the loop here.
                        Console.WriteLine($"    🎯 Convergence achieved!")
                        Exit For
                    End If
                End If

                ' Early termination if ratio is getting significantly worse
                If Math.Abs(testRatio - targetRatio) > Math.Abs(results.BestRatio - targetRatio) * 1.5 Then
                    ' This check runs after the update, so a new best never triggers it; with a
                    ' best distance of 0.10, a ratio of 1.16 (distance 0.16, above 0.15) ends the
                    ' search, and a failed -1 (distance 2.0) ends it unless the best distance is
                    ' at least about 1.33.
                    Console.WriteLine($"    📉 Ratio getting worse, stopping PHI_SIDE search")
                    Exit For
                End If
            Next

            ' Finalize results
            results.EvaluationCount = evalCount
            ' Improvement is baseline distance minus best distance and is never negative, because
            ' BestRatio only moves to a closer value; a baseline of 1.30 and a best of 1.05 give
            ' 0.30 - 0.05 = 0.25.
            results.RatioImprovement = Math.Abs(baseRatio - targetRatio) - Math.Abs(results.BestRatio - targetRatio)

            Console.WriteLine($"PHI_SIDE optimization complete: {results.BestPHI:F3} → Ratio={results.BestRatio:F3}")

            Return results
        End Function

        ''' <summary>
        ''' Runs the same bounded line search as OptimizeSPTPHISide on mTipBaseResistance alone,
        ''' with PHI_SIDE and the elastic factor held at the values in baseParams, so it refines the
        ''' Stage 1 result rather than replacing it.
        ''' </summary>
        Private Function OptimizeSPTTipBase(ByRef baseParams As SPTOptimizationParameters,
                                   ByVal targetRatio As Double,
                                   ByVal tolerance As Double,
                                   ByVal maxEvals As Integer,
                                   ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                   ByVal PYsettlement As PYresponse,
                                   ByVal SP As MOD_Helical.Helical_Pile,
                                   ByRef DS As MOD_DesignSection.DesignSection,
                                   ByVal MyST As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                   ByVal RES As HelicalPileResults,
                                   ByVal stageNum As Integer,
                                   ByRef MyCalc As MOD_PileSettlementAnalysis.PileAnalysisCalculator,
                                   ByVal MySoils As List(Of MODsoils.Soil),
                                   ByRef evalCount As Integer,
                                    ByRef IsPlungingFailure As Boolean) As SPTOptimizationResults

            Dim results As New SPTOptimizationResults()

            ' Initialize results with current parameters
            results.BestPHI = baseParams.PHI_SIDE(stageNum)
            results.BestTipBase = baseParams.mTipBaseResistance
            results.BestTipElastic = baseParams.mTipElasticResponse
            results.EvaluationCount = evalCount

            ' Evaluate baseline
            Dim baseRatio As Double = -1.0
            ' Rescored without counting, so this stage picks its direction from the ratio with the
            ' Stage 1 winner already applied.
            Dim baseFitness = EvaluateSPTFitness(P3, baseParams, PYsettlement, SP, DS, MyST, RES,
                                                stageNum, MyCalc, MySoils, baseRatio, IsPlungingFailure)
            results.InitialRatio = baseRatio
            results.BestRatio = baseRatio

            Console.WriteLine($"Starting mTipBaseResistance optimization from {baseParams.mTipBaseResistance:F1} (ratio: {baseRatio:F3})")

            ' Determine search direction based on initial ratio
            Dim needsIncrease As Boolean = (baseRatio > targetRatio)
            Dim direction As String = If(needsIncrease, "increasing", "decreasing")
            Console.WriteLine($"Ratio analysis: {If(needsIncrease, "Under-predicting", "Over-predicting")} → {direction} tip base resistance values")

            ' Create test range based on direction (tip base resistance enhancement factor)
            Dim testValues As New List(Of Double)
            ' Ranges and their empty cases match the side search: upward from the larger of 1.1
            ' and current + 0.1 toward 2.0, downward from the smaller of 0.9 and current - 0.1
            ' toward 0.3.
            If needsIncrease Then
                ' Test higher values
                Dim startValue As Double = Math.Max(1.1, baseParams.mTipBaseResistance + 0.1)
                For tipBase As Double = startValue To 2.0 Step 0.1
                    testValues.Add(tipBase)
                Next
            Else
                ' Test lower values
                Dim startValue As Double = Math.Min(0.9, baseParams.mTipBaseResistance - 0.1)
                For tipBase As Double = startValue To 0.3 Step -0.1
                    testValues.Add(tipBase)
                Next
            End If

            For Each tipBase In testValues
                ' maxEvals arrives already reduced by the caller but is compared with the running
                ' total, so the allowance left for this stage is maxEvals minus the evaluations
                ' already used.
                If evalCount >= maxEvals Then Exit For

                ' Test current mTipBaseResistance with baseline other parameters
                Dim testParams = baseParams.Clone()
                ' Only the tip base factor changes on the clone; the side factors stay as Stage 1
                ' left them.
                testParams.mTipBaseResistance = tipBase

                Dim testRatio As Double = -1.0
                Dim testFitness = EvaluateSPTFitness(P3, testParams, PYsettlement, SP, DS, MyST, RES,
                                                    stageNum, MyCalc, MySoils, testRatio, IsPlungingFailure)
                evalCount += 1

                Console.WriteLine($"  mTipBase={tipBase:F1} → Ratio={testRatio:F3}, Distance={Math.Abs(testRatio - targetRatio):F3}")

                ' Update best result if this is improvement
                If testRatio > 0 AndAlso Math.Abs(testRatio - targetRatio) < Math.Abs(results.BestRatio - targetRatio) Then
                    ' Same acceptance rule as the side search: the ratio must be positive and
                    ' strictly closer to the target.
                    results.BestTipBase = tipBase
                    results.BestRatio = testRatio
                    results.BestFitness = testFitness

                    Console.WriteLine($"    ★ New best mTipBase solution!")

                    ' Check for convergence
                    If Math.Abs(testRatio - targetRatio) <= tolerance Then
                        Console.WriteLine($"    🎯 Convergence achieved!")
                        Exit For
                    End If
                End If

                ' Early termination if ratio is getting significantly worse
                If Math.Abs(testRatio - targetRatio) > Math.Abs(results.BestRatio - targetRatio) * 1.5 Then
                    ' The best distance includes the baseline, so a first candidate more than 1.5
                    ' times farther off ends the stage after one evaluation; from a baseline of
                    ' 1.10, a first ratio of 1.20 stops it.
                    Console.WriteLine($"    📉 Ratio getting worse, stopping mTipBase search")
                    Exit For
                End If
            Next

            ' Finalize results
            results.EvaluationCount = evalCount
            ' InitialRatio holds the baseline ratio, so this is the same distance difference as in
            ' the side search.
            results.RatioImprovement = Math.Abs(results.InitialRatio - targetRatio) - Math.Abs(results.BestRatio - targetRatio)

            Console.WriteLine($"mTipBaseResistance optimization complete: {results.BestTipBase:F3} → Ratio={results.BestRatio:F3}")

            Return results
        End Function

        ''' <summary>
        ''' Third pass of the cascade: the same bounded line search applied to mTipElasticResponse,
        ''' with the side and tip base factors fixed at the winners carried in baseParams.
        ''' </summary>
        Private Function OptimizeSPTTipElastic(ByRef baseParams As SPTOptimizationParameters,
                                      ByVal targetRatio As Double,
                                      ByVal tolerance As Double,
                                      ByVal maxEvals As Integer,
                                      ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                      ByVal PYsettlement As PYresponse,
                                      ByVal SP As MOD_Helical.Helical_Pile,
                                      ByRef DS As MOD_DesignSection.DesignSection,
                                      ByVal MyST As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                      ByVal RES As HelicalPileResults,
                                      ByVal stageNum As Integer,
                                      ByRef MyCalc As MOD_PileSettlementAnalysis.PileAnalysisCalculator,
                                      ByVal MySoils As List(Of MODsoils.Soil),
                                      ByRef evalCount As Integer,
                                        ByRef IsPlungingFailure As Boolean) As SPTOptimizationResults

            Dim results As New SPTOptimizationResults()

            ' Initialize results with current parameters
            results.BestPHI = baseParams.PHI_SIDE(stageNum)
            results.BestTipBase = baseParams.mTipBaseResistance
            results.BestTipElastic = baseParams.mTipElasticResponse
            results.EvaluationCount = evalCount

            ' Evaluate baseline
            Dim baseRatio As Double = -1.0
            Dim baseFitness = EvaluateSPTFitness(P3, baseParams, PYsettlement, SP, DS, MyST, RES,
                                                stageNum, MyCalc, MySoils, baseRatio, IsPlungingFailure)
            results.InitialRatio = baseRatio
            results.BestRatio = baseRatio

            Console.WriteLine($"Starting mTipElasticResponse optimization from {baseParams.mTipElasticResponse:F1} (ratio: {baseRatio:F3})")

            ' Determine search direction based on initial ratio
            Dim needsIncrease As Boolean = (baseRatio > targetRatio)
            Dim direction As String = If(needsIncrease, "increasing", "decreasing")
            Console.WriteLine($"Ratio analysis: {If(needsIncrease, "Under-predicting", "Over-predicting")} → {direction} tip elastic response values")

            ' Create test range based on direction (tip elastic response enhancement factor)
            Dim testValues As New List(Of Double)
            ' From an unchanged 1.0 the downward list has up to seven values and the upward list
            ' up to ten, which caps the counted evaluations this stage can spend before the shared
            ' limit applies.
            If needsIncrease Then
                ' Test higher values
                Dim startValue As Double = Math.Max(1.1, baseParams.mTipElasticResponse + 0.1)
                For tipElastic As Double = startValue To 2.0 Step 0.1
                    testValues.Add(tipElastic)
                Next
            Else
                ' Test lower values
                Dim startValue As Double = Math.Min(0.9, baseParams.mTipElasticResponse - 0.1)
                For tipElastic As Double = startValue To 0.3 Step -0.1
                    testValues.Add(tipElastic)
                Next
            End If

            For Each tipElastic In testValues
                ' If the limit was already reached when this stage began, no candidate is scored
                ' and the uncounted baseline is returned as the best.
                If evalCount >= maxEvals Then Exit For

                ' Test current mTipElasticResponse with baseline other parameters
                Dim testParams = baseParams.Clone()
                ' Only the elastic factor varies; the side factors from Stage 1 and the tip base
                ' factor from Stage 2 come through the clone.
                testParams.mTipElasticResponse = tipElastic

                Dim testRatio As Double = -1.0
                Dim testFitness = EvaluateSPTFitness(P3, testParams, PYsettlement, SP, DS, MyST, RES,
                                                    stageNum, MyCalc, MySoils, testRatio, IsPlungingFailure)
                evalCount += 1

                Console.WriteLine($"  mTipElastic={tipElastic:F1} → Ratio={testRatio:F3}, Distance={Math.Abs(testRatio - targetRatio):F3}")

                ' Update best result if this is improvement
                If testRatio > 0 AndAlso Math.Abs(testRatio - targetRatio) < Math.Abs(results.BestRatio - targetRatio) Then
                    ' Ratios of zero or below are never accepted as best, whatever their distance
                    ' from the target.
                    results.BestTipElastic = tipElastic
                    results.BestRatio = testRatio
                    results.BestFitness = testFitness

                    Console.WriteLine($"    ★ New best mTipElastic solution!")

                    ' Check for convergence
                    If Math.Abs(testRatio - targetRatio) <= tolerance Then
                        Console.WriteLine($"    🎯 Convergence achieved!")
                        Exit For
                    End If
                End If

                ' Early termination if ratio is getting significantly worse
                If Math.Abs(testRatio - targetRatio) > Math.Abs(results.BestRatio - targetRatio) * 1.5 Then
                    ' As in the other stages, a candidate more than 1.5 times farther from the
                    ' target than the best so far ends the remaining steps in this direction.
                    Console.WriteLine($"    📉 Ratio getting worse, stopping mTipElastic search")
                    Exit For
                End If
            Next

            ' Finalize results
            results.EvaluationCount = evalCount
            ' A result of zero means no candidate improved on the baseline; the caller still
            ' applies BestTipElastic, which then equals the starting value.
            results.RatioImprovement = Math.Abs(results.InitialRatio - targetRatio) - Math.Abs(results.BestRatio - targetRatio)

            Console.WriteLine($"mTipElasticResponse optimization complete: {results.BestTipElastic:F3} → Ratio={results.BestRatio:F3}")

            Return results
        End Function

    End Class

End Module
