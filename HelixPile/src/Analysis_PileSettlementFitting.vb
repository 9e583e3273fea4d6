' Calibrates a helical pile's side-resistance parameters so that a computed settlement response
' matches a measured load-test curve. PerformFitForStageWithInSituTestlogic picks a CPT-based,
' SPT-based or general fit for a stage. The CPT route extracts a load–displacement curve, prepares
' copies of the settings, soils and boring, and runs a two-stage search: stage 1 brackets and then
' Newton-refines CPT_fs_PercentToUpper, and only if the ratio is still outside tolerance does
' stage 2 sample one PHI_SIDE value for every stage. All searches share one evaluation counter
' passed by reference and judge candidates by the ratio EvaluateCPTFitness reports through its
' ratio argument, aiming for 1.0. The module also holds a GA parameter container whose
' BestRatioFitted receives the final ratio, and a step-size controller driven by a rolling fitness
' history.
Imports DeepEx
Imports levelDeterminator
Imports MathNet.Numerics.LinearAlgebra
Imports System.Media
Imports Newtonsoft.Json
Imports DeepEx.xstress

Partial Module MOD_FitSettlementAnalysis


    ''' <summary>
    ''' Adapts a mutation step size from the recent fitness trend; stepSize persists between calls,
    ''' so each AdjustStepSize result compounds on the previous one.
    ''' </summary>
    Public Class MutationController
        Private stepSize As Double = 0.1 ' initial step size
        ''' <summary>
        ''' Rolling window of recent fitness values, oldest first; UpdateFitness keeps it at no more
        ''' than maxHistory entries.
        ''' </summary>
        Private fitnessHistory As New Queue(Of Double)
        Const maxHistory As Integer = 5

        Public Sub UpdateFitness(fitness As Double)
            fitnessHistory.Enqueue(fitness)
            ' Dropping the oldest value after the enqueue caps the window at five, so
            ' AdjustStepSize makes at most five comparisons.
            If fitnessHistory.Count > maxHistory Then fitnessHistory.Dequeue()
        End Sub

        ''' <summary>
        ''' Counts downward steps through the history, comparing the oldest entry with lastFitness
        ''' and each later entry with its predecessor. Three or more drops grow the step by 10%,
        ''' otherwise it shrinks by 10%; e.g. 0.1 becomes 0.11 or 0.09.
        ''' </summary>
        Public Function AdjustStepSize(lastFitness As Double) As Double
            Dim decreaseCount As Integer = 0
            Dim lastVal = lastFitness

            For Each f In fitnessHistory
                If f < lastVal Then decreaseCount += 1
                lastVal = f
            Next

            If decreaseCount >= 3 Then
                stepSize *= 1.1
            Else
                stepSize *= 0.9
            End If

            ' Clamping keeps the compounded value within 0.001 to 1.0; e.g. 0.95 × 1.1 = 1.045 is
            ' returned as 1.0.
            stepSize = Math.Max(0.001, Math.Min(1.0, stepSize))
            Return stepSize
        End Function
    End Class

    ''' <summary>
    ''' Tuning settings for a settlement fit, plus the achieved ratio: FitCPTParametersCascaded
    ''' writes its final ratio into BestRatioFitted, and -1 means no fit has stored one.
    ''' </summary>
    Public Class GeneticParametersSettlementAnalysis
        Public tempC As PileAnalysisCalculator

        Public Property PopulationSize As Integer
        Public Property NumGenerations As Integer
        Public Property MutationRate As Double ' mutation rate
        Public Property EliteCount As Integer
        Public Property CrossoverRate As Double
        ''' <summary>
        ''' Chooses the curve PerformCPTBasedFitting extracts from the load test: 0 the envelope
        ''' with maximum settlement, 1 the virgin curve, 2 aborts the CPT fit.
        ''' </summary>
        Public Property SETTLEMENT_CURVE_TYPE As Integer
        Public Property EnableResidualStrengths As Boolean

        Public BestRatioFitted As Double
        Public Sub New()

            PopulationSize = 30
            NumGenerations = 50
            MutationRate = 0.2
            EliteCount = 5
            CrossoverRate = 0.7
            SETTLEMENT_CURVE_TYPE = 0
            EnableResidualStrengths = False
            BestRatioFitted = -1

        End Sub

        ''' <summary>
        ''' Starts from the same defaults as the parameterless constructor, then overrides the five
        ''' supplied values; curve type, the residual-strength flag and BestRatioFitted keep their
        ''' defaults.
        ''' </summary>
        Public Sub New(ByVal populationSize As Integer, ByVal numGenerations As Integer, ByVal mutationRate As Double, ByVal eliteCount As Integer, ByVal crossoverRate As Double)


            ' Default values
            PopulationSize = 30
            NumGenerations = 50
            MutationRate = 0.2
            EliteCount = 5
            CrossoverRate = 0.7
            SETTLEMENT_CURVE_TYPE = 0
            EnableResidualStrengths = False
            BestRatioFitted = -1
            ' Custom values
            Me.PopulationSize = populationSize
            Me.NumGenerations = numGenerations
            Me.MutationRate = mutationRate
            Me.EliteCount = eliteCount
            Me.CrossoverRate = crossoverRate
            Me.SETTLEMENT_CURVE_TYPE = 0
            Me.EnableResidualStrengths = False

        End Sub
    End Class

Partial Public Class LoadTestFittingCalculator

    Private Shared ConservativeSlopeTolerance As Double = 0.05
    Private Shared NonConservativeSlopeTolerance As Double = 0.03
    Private Shared EndPointAccuracyTolerance As Double = 0.04
    Private Shared PlungingStiffnessThreshold As Double = 0.01
    Private Shared SlopeCalculationWindow As Double = 0.1

#Region "Cascaded CPT Optimization Methods"

    ' CORRECTED MAIN FUNCTION: Enhanced version with CPT-first optimization


    Public Function PerformFitForStageWithInSituTestlogic(ByRef DS As DesignSection, ByRef MyN As Integer,
                                                     ByRef P3 As Project3D_Deep, ByRef g As GeneticParametersSettlementAnalysis) As List(Of [Soil])

        ' Chooses the route for stage MyN. CPT takes precedence over SPT when both qualify, and
        ' the general fit runs when neither does; whatever the chosen routine returns, Nothing
        ' included, is passed straight back.
        Dim hasCPT As Boolean = False
        Dim hasSPT As Boolean = False


        ' The stage's stored load-test PHI_SIDE factor is set to 1 before any route runs, so it is
        ' 1 whichever route follows and whether or not that route succeeds.
        DS.Stages(MyN).HelicalSettings.PHI_SIDE_LOADTESTFIT = 1

        ' CPT qualifies only if a sounding is linked, a CPT side-friction method is selected, and
        ' the stage does not ask to ignore CPT soil strengths.
        If DS.CPTindex >= 0 Then
            If DS.Stages(MyN).HelicalSettings.CPT_fsSideMethod > 0 Then
                hasCPT = True

                If DS.Stages(MyN).HelicalSettings.IgnoreCPTsoilStrengths = True Then
                    hasCPT = False
                End If

            End If
        End If


        ' SPT qualifies when a sounding is linked and the stage enables SPT estimations; it is
        ' used only if CPT did not qualify.
        If DS.SPTindex >= 0 Then
            If DS.Stages(MyN).HelicalSettings.UsesSPTestimations Then
                hasSPT = True
            End If
        End If

        Dim sBestSoils As List(Of [Soil])


        If hasCPT = True Then

            sBestSoils = PerformCPTBasedFitting(DS, MyN, P3, g)

        ElseIf hasSPT = True Then

            sBestSoils = PerformSPTBasedFitting(DS, MyN, P3, g)

        Else


            sBestSoils = PerformFitForStage(DS, MyN, P3, g)

        End If


        Return sBestSoils

    End Function

    ' NEW CPT-BASED FITTING FUNCTION
    Private Function PerformCPTBasedFitting(ByRef DS As DesignSection, ByRef MyN As Integer,
                                            ByRef P3 As Project3D_Deep, ByRef g As GeneticParametersSettlementAnalysis) As List(Of [Soil])

        ' A missing record array or an out-of-range load-test index returns Nothing instead of
        ' raising an index error.
        If Project3D.LoadTestRecords Is Nothing Then Return Nothing
        If DS.Stages(MyN).LoadTestIndex < 0 Then Return Nothing
        If DS.Stages(MyN).LoadTestIndex > Project3D.LoadTestRecords.GetUpperBound(0) Then Return Nothing

        ' get average SPT of lower third of layer containing base...
        Dim pileBearingElevation As Double = DS.PileSupports(0).Z() - DS.PileSupports(0).Lfree() - DS.PileSupports(0).Lfix()
        Dim curIndex As Integer = DS.Stages(MyN).LoadTestIndex

        Dim PYsettlement As New PYresponse
        ' Curve type 2 leaves the CPT fit with Nothing before any analysis is set up.
        Select Case g.SETTLEMENT_CURVE_TYPE
            Case 0
                ' max conservatism...
                PYsettlement = Project3D.LoadTestRecords(curIndex).ExtractEnvelopeWithMaxSettlement(5)
            Case 1
                ' calibration against virgin curve
                PYsettlement = Project3D.LoadTestRecords(curIndex).ExtractVirginCurve
            Case 2
                Return Nothing
        End Select

        Dim myCalc As New PileAnalysisCalculator
        Dim Hst As New Helical_Analysis_Settings
        ' The search runs on Hst, which is filled from the stage settings, and the settlement
        ' flags below are set on Hst rather than on the stage.
        DS.Stages(MyN).HelicalSettings.CopyTo(Hst, P3.GeneralInfo)

        ' turn on settlement flag
        Hst.PerformSettlementAnalysis = True

        ' The settlement limit is the largest displacement on the extracted curve.
        Hst.Settlement_Ymax = Mod_Math.Array_FindMax(PYsettlement.y)
        Dim Res As New HelicalPileResults
        Dim mySoils As New List(Of [Soil])

        ' Candidate evaluations work from this separate list, filled from the project soils.
        [Soil].CopyArray(P3.Soils, mySoils, True, True)


        Dim B As New Boring(False, False)
        ' The boring at DS.BoringIndex is copied into B, which the cascaded fit receives by value.
        P3.Borings(DS.BoringIndex).CopyTo(B, False, False)

        ' Use cascaded CPT/PHI_SIDE parameter optimization instead of DEEP calibration
        Try
            ' Any exception from the search is written to the console and becomes a Nothing
            ' result, the same result used for missing data.
            Return FitCPTParametersCascaded(pileBearingElevation, PYsettlement, myCalc, P3, B, DS, DS.PileSupports(0).MyPile, Hst, mySoils, Res, MyN, g)
        Catch ex As Exception
            System.Console.WriteLine("CPT fitting failed: " & ex.Message)
            Return Nothing
        End Try

    End Function

    ' Cascaded CPT Parameter Fitting: Simple and Efficient Implementation
    ' Replaces complex DEEP calibration with direct parameter optimization
    ' Stage 1: Optimize CPT_fs_PercentToUpper (primary)
    ' Stage 2: Optimize PHI_SIDE (secondary, if CPT alone insufficient)
    Private Function FitCPTParametersCascaded(ByVal pileBaseElevation As Double, ByVal PYsettlement As PYresponse,
                               ByRef MyCalc As PileAnalysisCalculator, ByRef P3 As Project3D_Deep, ByVal MyB As Boring, ByVal DS As DesignSection, ByVal SP As Helical_Pile,
                               ByVal MyST As Helical_Analysis_Settings, ByVal MySoilsInit As List(Of [Soil]), ByVal RES As HelicalPileResults, ByVal stageNum As Integer, geneticParams As GeneticParametersSettlementAnalysis) As List(Of [Soil])

        Console.WriteLine("Cascaded CPT Parameter Optimization: Direct Search Method")
        Console.WriteLine("======================================================")
        Console.WriteLine("Stage 1: CPT_fs_PercentToUpper optimization (primary)")
        Console.WriteLine("Stage 2: PHI_SIDE optimization (secondary, if needed)")

        ' Success means a ratio of 1.0 within ±0.02, so anything from 0.98 to 1.02 passes; the
        ' 50-evaluation budget is shared by both stages.
        Dim targetRatio As Double = 1.0
        Dim tolerance As Double = 0.02 ' ±2% tolerance
        Dim maxTotalEvals As Integer = 50 ' Reasonable budget for both stages

        ' Initialize optimization parameters from baseline (50% CPT, PHI_SIDE = 1)
        Dim nstages As Integer = DS.GetNumberOfStages()
        Dim cptParams As New CPTOptimizationParameters(nstages)
        cptParams.CPT_fs_PercentToUpper = 50

        ' The loop runs to nstages inclusive, so PHI_SIDE entries 0 through nstages all start at
        ' 1; stage 2 later writes its result over the same inclusive range.
        For a As Integer = 0 To nstages Step 1
            cptParams.PHI_SIDE(a) = 1
        Next

        ' Detect plunging past failure condition for all fitting stages
        Dim PLR As New PileLoadTestCalibration
        ' The measured curve becomes load/displacement points so plunging is detected once, and
        ' that flag is passed to every evaluation.
        Dim lds As New List(Of LoadTestPoint)
        For a = 0 To PYsettlement.P.GetUpperBound(0)
            lds.Add(New LoadTestPoint With {.Load = PYsettlement.P(a), .Displacement = PYsettlement.y(a)})
        Next
        PLR.PlungingThreshold = 0.5
        ' The plunging threshold is 0.5 by default, or 0.015 scaled by ConvLD when UnitSystem is
        ' above 1.
        If DS.ProjectInfo.UnitSystem > 1 Then PLR.PlungingThreshold = 0.015 * DS.ProjectInfo.ConvLD
        Dim ISplunging As Boolean = PLR.IsPlungingFailure(lds)

        ' Evaluate initial baseline performance with current CPT parameters
        Dim initialRatio As Double = -1
        ' Counts as evaluation 1 of the budget. Its ratio is only reported here, because stage 1
        ' evaluates the same baseline again for itself.
        Dim initialFitness As Double = EvaluateCPTFitness(P3, cptParams, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoilsInit, initialRatio, ISplunging)
        Console.WriteLine("Initial baseline: CPT=" & "50" & "%, PHI_SIDE=" & "1.0" & ", Ratio=" & initialRatio.ToString("0.000"))

        ' Track best overall solution across both stages
        Dim overallBestRatio As Double = initialRatio
        Dim overallBestFitness As Double = initialFitness
        Dim evalCount As Integer = 1

        ' STAGE 1: Optimize CPT_fs_PercentToUpper (primary parameter)
        Console.WriteLine("")
        Console.WriteLine("=== STAGE 1: CPT_fs_PercentToUpper Optimization ===")
        ' evalCount is passed by reference, and the returned results also carry the final count,
        ' which is copied back below.
        Dim cptStageResults As CPTOptimizationResults = OptimizeCPTPercentage(
        cptParams, targetRatio, tolerance, maxTotalEvals, P3, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoilsInit, evalCount, ISplunging)

        ' Apply best CPT percentage found
        cptParams.CPT_fs_PercentToUpper = cptStageResults.BestCPT
        overallBestRatio = cptStageResults.BestRatio
        overallBestFitness = cptStageResults.BestFitness
        evalCount = cptStageResults.EvaluationCount

        Console.WriteLine("Stage 1 complete: Best CPT=" & cptParams.CPT_fs_PercentToUpper.ToString("0.0") & "%, Ratio=" & overallBestRatio.ToString("0.000") & ", Improvement=" & cptStageResults.RatioImprovement.ToString("0.000"))

        ' Check if Stage 1 achieved the target
        If Math.Abs(overallBestRatio - targetRatio) <= tolerance Then
            ' SUCCESS: Stage 1 achieved target ratio
            Console.WriteLine("🎉 SUCCESS: Target ratio achieved in Stage 1!")
            Console.WriteLine("Final CPT_fs_PercentToUpper: " & cptParams.CPT_fs_PercentToUpper.ToString("0.0") & "%")
            Console.WriteLine("Final PHI_SIDE: " & cptParams.PHI_SIDE(stageNum).ToString("0.000") & " (unchanged)")
            Console.WriteLine("Final ratio: " & overallBestRatio.ToString("0.000"))
            Console.WriteLine("Total evaluations: " & evalCount)

            ' BestRatioFitted is set on both exit paths, so the caller can read the achieved ratio
            ' from g after the soils are returned.
            geneticParams.BestRatioFitted = overallBestRatio
            ' Apply final parameters to soils and return optimized soil set
            Return ApplyCPTParameters(cptParams, MySoilsInit, DS, stageNum)
        Else
            ' STAGE 2: Stage 1 insufficient - optimize PHI_SIDE for global scale adjustment
            Console.WriteLine("")
            Console.WriteLine("=== STAGE 2: PHI_SIDE Optimization ===")
            Console.WriteLine("Stage 1 didn't achieve target. Current ratio: " & overallBestRatio.ToString("0.000") & " (target: " & targetRatio.ToString("0.000") & ")")

            ' Stage 2 receives maxTotalEvals minus the evaluations already counted as its limit;
            ' e.g. 12 used leaves 38.
            Dim phiStageResults As CPTOptimizationResults = OptimizePHISide(
                cptParams, targetRatio, tolerance, maxTotalEvals - evalCount, P3, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoilsInit, evalCount, ISplunging)

            ' Apply best PHI_SIDE found (apply to all stages for consistency)
            For i = 0 To nstages Step 1
                ' The single best PHI_SIDE replaces every stage's entry, matching how
                ' OptimizePHISide evaluated its candidates.
                cptParams.PHI_SIDE(i) = phiStageResults.BestPHI
            Next

            ' The final ratio is stage 2's best, which is never farther from 1.0 than stage 2's
            ' own baseline evaluated with the stage-1 CPT value.
            overallBestRatio = phiStageResults.BestRatio
            overallBestFitness = phiStageResults.BestFitness
            evalCount = phiStageResults.EvaluationCount

            Console.WriteLine("Stage 2 complete: Best PHI_SIDE=" & cptParams.PHI_SIDE(stageNum).ToString("0.000") & ", Ratio=" & overallBestRatio.ToString("0.000") & ", Improvement=" & phiStageResults.RatioImprovement.ToString("0.000"))

            ' Final assessment
            Console.WriteLine("")
            Console.WriteLine("=== CASCADED OPTIMIZATION COMPLETE ===")
            If Math.Abs(overallBestRatio - targetRatio) <= tolerance Then
                Console.WriteLine("🎉 SUCCESS: Target ratio achieved!")
            Else
                Console.WriteLine("⚠️ Target not fully achieved, but best possible result found")
            End If

            Console.WriteLine("Final CPT_fs_PercentToUpper: " & cptParams.CPT_fs_PercentToUpper.ToString("0.0") & "%")
            Console.WriteLine("Final PHI_SIDE: " & cptParams.PHI_SIDE(stageNum).ToString("0.000"))
            Console.WriteLine("Final ratio: " & overallBestRatio.ToString("0.000") & " (target: " & targetRatio.ToString("0.000") & ")")
            Console.WriteLine("Total evaluations: " & evalCount & " (vs ~1500 for GA)")
            ' The / operator divides the integers as Double, and evalCount is at least 1 here.
            Console.WriteLine("Efficiency gain: " & (1500 / evalCount).ToString("0.0") & "x faster")

            geneticParams.BestRatioFitted = overallBestRatio

            ' Apply final parameters to soils and return optimized soil set
            Return ApplyCPTParameters(cptParams, MySoilsInit, DS, stageNum)
        End If

    End Function

    ' STAGE 1: CPT PERCENTAGE OPTIMIZATION
    ' Optimizes CPT_fs_PercentToUpper parameter first (0-100%)
    Private Function OptimizeCPTPercentage(
        ByRef baseParams As CPTOptimizationParameters,
        ByVal targetRatio As Double, ByVal tolerance As Double, ByVal maxEvals As Integer,
        ByRef P3 As Project3D_Deep, ByVal PYsettlement As PYresponse, ByVal SP As Helical_Pile,
        ByRef DS As DesignSection, ByVal MyST As Helical_Analysis_Settings, ByVal RES As HelicalPileResults,
        ByVal stageNum As Integer, ByRef MyCalc As PileAnalysisCalculator, ByVal MySoils As List(Of [Soil]),
        ByRef evalCount As Integer, ByRef IsPlungingFailure As Boolean
    ) As CPTOptimizationResults

        ' Seeds the results with the incoming CPT and stage PHI_SIDE, so if no candidate beats the
        ' baseline the caller gets the starting values back.
        Dim results As New CPTOptimizationResults()
        results.BestCPT = baseParams.CPT_fs_PercentToUpper
        results.BestPHI = baseParams.PHI_SIDE(stageNum)
        results.EvaluationCount = evalCount

        ' Establish initial performance and direction
        Dim initialRatio As Double = -1
        ' This baseline evaluation is not added to evalCount; its distance from the target is what
        ' every candidate must beat.
        EvaluateCPTFitness(P3, baseParams, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoils, initialRatio, IsPlungingFailure)
        results.InitialRatio = initialRatio
        results.BestRatio = initialRatio

        Console.WriteLine("Starting CPT optimization from " & baseParams.CPT_fs_PercentToUpper.ToString("0.0") &
                         "% (ratio: " & initialRatio.ToString("0.000") & ")")

        ' Determine search direction based on ratio analysis
        Dim needsIncrease = (initialRatio > targetRatio) ' If ratio > 1.0, we're under-predicting, need higher CPT%
        Dim direction = If(needsIncrease, "increasing", "decreasing")
        Console.WriteLine("Ratio analysis: " & If(needsIncrease, "Under-predicting", "Over-predicting") & " → " & direction & " CPT values")

        ' Strategy 1: Directional bracket search with larger steps
        Dim cptTestValues As New List(Of Double)

        ' Bracket points use steps of 10: from a baseline of 50, increasing tests 60, 70, 80, 90
        ' and decreasing tests 40, 30, 20, 10. A baseline above 80 starts the upward range past 90
        ' and yields no points.
        If needsIncrease Then
            ' Search upward for higher CPT values
            For cpt = Math.Max(60, baseParams.CPT_fs_PercentToUpper + 10) To 90 Step 10
                cptTestValues.Add(cpt)
            Next
        Else
            ' Search downward for lower CPT values  
            For cpt = Math.Min(40, baseParams.CPT_fs_PercentToUpper - 10) To 10 Step -10
                cptTestValues.Add(cpt)
            Next
        End If

        ' Evaluate initial test points
        For Each testCPT In cptTestValues
            ' The budget check runs before each evaluation, so this loop never pushes the shared
            ' count past maxEvals.
            If evalCount >= maxEvals Then Exit For

            ' Each candidate is cloned from the base parameters with only the CPT percentage
            ' changed.
            Dim testParams = baseParams.Clone()
            testParams.CPT_fs_PercentToUpper = testCPT

            Dim testRatio = -1.0
            Dim testFitness = EvaluateCPTFitness(P3, testParams, PYsettlement, SP, DS,
                                                MyST, RES, stageNum, MyCalc, MySoils, testRatio, IsPlungingFailure)
            evalCount += 1

            Console.WriteLine("  CPT=" & testCPT.ToString("0.0") & "% → Ratio=" & testRatio.ToString("0.000") &
                    ", Distance=" & Math.Abs(testRatio - targetRatio).ToString("0.000"))

            ' Check if this is better than current best
            If testRatio > 0 AndAlso Math.Abs(testRatio - targetRatio) < Math.Abs(results.BestRatio - targetRatio) Then
                ' A candidate counts only with a positive ratio and a strictly smaller distance to
                ' the target; ties keep the earlier value.
                results.BestCPT = testCPT
                results.BestRatio = testRatio
                results.BestFitness = testFitness
                Console.WriteLine("    ★ New best CPT solution!")

                ' Early termination if we achieve target
                If Math.Abs(testRatio - targetRatio) <= tolerance Then
                    Console.WriteLine("    🎯 Convergence achieved!")
                    Exit For
                End If
            End If

            ' Early termination if we're clearly moving in wrong direction
            If Math.Abs(testRatio - targetRatio) > Math.Abs(results.BestRatio - targetRatio) * 1.5 Then
                ' The search stops when a candidate's distance exceeds 1.5 times the best
                ' distance; e.g. best 0.10 and candidate 0.16 ends it. A candidate that just
                ' became best has equal distance, so it never triggers this.
                Console.WriteLine("    📉 Ratio getting worse, stopping CPT search")
                Exit For
            End If
        Next

        ' Strategy 2: Newton-Raphson refinement (if needed)
        If evalCount < maxEvals - 5 And Math.Abs(results.BestRatio - targetRatio) > tolerance Then
            ' Refinement runs only with at least six evaluations left and the best ratio still
            ' outside tolerance; e.g. with 50 allowed, evalCount must be 44 or less.
            Console.WriteLine("Attempting Newton-Raphson refinement...")
            results = RefineWithNewtonRaphson(results, baseParams, targetRatio, tolerance, P3, PYsettlement,
                        SP, DS, MyST, RES, stageNum, MyCalc, MySoils, evalCount, maxEvals, IsPlungingFailure)
        End If

        results.EvaluationCount = evalCount
        ' Improvement is the reduction in distance from the target; e.g. initial 1.30 and best
        ' 1.05 give 0.30 − 0.05 = 0.25, and zero means no candidate helped.
        results.RatioImprovement = Math.Abs(initialRatio - targetRatio) - Math.Abs(results.BestRatio - targetRatio)

        Console.WriteLine("CPT optimization complete: " & results.BestCPT.ToString("0.0") &
                         "% → Ratio=" & results.BestRatio.ToString("0.000"))
        Return results

    End Function

    ' STAGE 2: PHI_SIDE OPTIMIZATION  
    ' Optimizes PHI_SIDE parameter (0.3-2.0) if CPT-only approach fails
    Private Function OptimizePHISide(
        ByRef baseParams As CPTOptimizationParameters,
        ByVal targetRatio As Double, ByVal tolerance As Double, ByVal maxEvals As Integer,
        ByRef P3 As Project3D_Deep, ByVal PYsettlement As PYresponse, ByVal SP As Helical_Pile,
        ByRef DS As DesignSection, ByVal MyST As Helical_Analysis_Settings, ByVal RES As HelicalPileResults,
        ByVal stageNum As Integer, ByRef MyCalc As PileAnalysisCalculator, ByVal MySoils As List(Of [Soil]),
        ByRef evalCount As Integer, ByRef IsPlungingFailure As Boolean
    ) As CPTOptimizationResults

        ' Mirrors the CPT stage, but searches one PHI_SIDE value written into every stage entry,
        ' keeps CPT at the incoming value, and has no refinement step.
        Dim results As New CPTOptimizationResults()
        results.BestCPT = baseParams.CPT_fs_PercentToUpper
        results.BestPHI = baseParams.PHI_SIDE(stageNum)
        results.EvaluationCount = evalCount

        ' Establish baseline with current parameters
        Dim initialRatio As Double = -1
        ' As in the CPT stage, this baseline is not counted but sets the distance candidates must
        ' beat.
        EvaluateCPTFitness(P3, baseParams, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoils, initialRatio, IsPlungingFailure)
        results.InitialRatio = initialRatio
        results.BestRatio = initialRatio

        Console.WriteLine("Starting PHI_SIDE optimization from " & baseParams.PHI_SIDE(stageNum).ToString("0.0") &
                         " (ratio: " & initialRatio.ToString("0.000") & ")")

        ' Determine search direction
        Dim needsIncrease = (initialRatio > targetRatio) ' If ratio > 1.0, need higher PHI_SIDE
        Dim direction = If(needsIncrease, "increasing", "decreasing")
        Console.WriteLine("Ratio analysis: " & If(needsIncrease, "Under-predicting", "Over-predicting") & " → " & direction & " PHI_SIDE values")

        ' Strategy: Systematic sampling in promising direction
        Dim phiTestValues As New List(Of Double)

        ' Samples in 0.1 steps, starting at 1.1 or 0.9 or one step beyond the baseline, whichever
        ' is farther out; from 1.0, increasing tests 1.1 up to 2.0 and decreasing tests 0.9 down
        ' to 0.3.
        If needsIncrease Then
            ' Need higher PHI_SIDE - sample upward  
            For phi = Math.Max(1.1, baseParams.PHI_SIDE(stageNum) + 0.1) To 2.0 Step 0.1
                phiTestValues.Add(phi)
            Next
        Else
            ' Need lower PHI_SIDE - sample downward
            For phi = Math.Min(0.9, baseParams.PHI_SIDE(stageNum) - 0.1) To 0.3 Step -0.1
                phiTestValues.Add(phi)
            Next
        End If

        ' Evaluate PHI_SIDE test points
        For Each testPHI In phiTestValues
            If evalCount >= maxEvals Then Exit For

            Dim testParams = baseParams.Clone()
            ' Apply PHI_SIDE to all stages for consistency
            For i As Integer = 0 To testParams.PHI_SIDE.Length - 1
                testParams.PHI_SIDE(i) = testPHI
            Next

            Dim testRatio = -1.0
            Dim testFitness = EvaluateCPTFitness(P3, testParams, PYsettlement, SP, DS,
                                                MyST, RES, stageNum, MyCalc, MySoils, testRatio, IsPlungingFailure)
            evalCount += 1

            Console.WriteLine("  PHI_SIDE=" & testPHI.ToString("0.0") & " → Ratio=" & testRatio.ToString("0.000") &
                         ", Distance=" & Math.Abs(testRatio - targetRatio).ToString("0.000"))

            ' Check if this is better than current best
            If testRatio > 0 AndAlso Math.Abs(testRatio - targetRatio) < Math.Abs(results.BestRatio - targetRatio) Then
                ' Same acceptance rule as the CPT stage: positive ratio and strictly smaller
                ' distance to the target.
                results.BestPHI = testPHI
                results.BestRatio = testRatio
                results.BestFitness = testFitness
                Console.WriteLine("    ★ New best PHI_SIDE solution!")

                ' Early termination if we achieve target
                If Math.Abs(testRatio - targetRatio) <= tolerance Then
                    Console.WriteLine("    🎯 Convergence achieved!")
                    Exit For
                End If
            End If

            ' Early termination if moving in wrong direction
            If Math.Abs(testRatio - targetRatio) > Math.Abs(results.BestRatio - targetRatio) * 1.5 Then
                ' Same 1.5× distance cutoff as the CPT stage ends the sampling.
                Console.WriteLine("    📉 Ratio getting worse, stopping PHI_SIDE search")
                Exit For
            End If
        Next

        results.EvaluationCount = evalCount
        ' Measured against this stage's own re-evaluated baseline, not the stage-1 starting ratio.
        results.RatioImprovement = Math.Abs(results.InitialRatio - targetRatio) - Math.Abs(results.BestRatio - targetRatio)

        Console.WriteLine("PHI_SIDE optimization complete: " & results.BestPHI.ToString("0.000") &
                         " → Ratio=" & results.BestRatio.ToString("0.000"))
        Return results

    End Function

    ' NEWTON-RAPHSON REFINEMENT
    ' Applies gradient-based optimization for final precision
    Private Function RefineWithNewtonRaphson(
        ByVal currentBest As CPTOptimizationResults,
        ByRef baseParams As CPTOptimizationParameters,
        ByVal targetRatio As Double, ByVal tolerance As Double,
        ByRef P3 As Project3D_Deep, ByVal PYsettlement As PYresponse, ByVal SP As Helical_Pile,
        ByRef DS As DesignSection, ByVal MyST As Helical_Analysis_Settings, ByVal RES As HelicalPileResults,
        ByVal stageNum As Integer, ByRef MyCalc As PileAnalysisCalculator, ByVal MySoils As List(Of [Soil]),
        ByRef evalCount As Integer, ByVal maxEvals As Integer, ByRef IsPlungingFailure As Boolean
    ) As CPTOptimizationResults

        ' Works on the best-so-far record and returns it; a Newton step replaces it only when it
        ' beats it.
        Dim results = currentBest
        Dim currentCPT = currentBest.BestCPT
        ' The step stays 5 percentage points in every iteration; it sets the spacing of the
        ' difference points, not the size of the move.
        Dim stepSize As Double = 5.0 ' Initial step size in percentage points

        Console.WriteLine("Newton-Raphson refinement starting from CPT=" & currentCPT.ToString("0.0") & "%")

        ' Newton-Raphson with numerical gradient estimation
        For iteration = 1 To 3 ' Limited iterations to preserve evaluation budget
            ' Each iteration spends three evaluations and starts only while at least three remain;
            ' at most three iterations run.
            If evalCount >= maxEvals - 2 Then Exit For

            ' Estimate gradient using central difference
            Dim paramsPlus = baseParams.Clone()
            Dim paramsMinus = baseParams.Clone()

            ' paramsPlus holds the lower CPT, clamped at 5, and paramsMinus the higher, clamped at
            ' 95. The gradient below puts higher minus lower in both numerator and denominator, so
            ' it is the slope of ratio against rising CPT.
            paramsPlus.CPT_fs_PercentToUpper = Math.Max(5, currentCPT - stepSize)
            paramsMinus.CPT_fs_PercentToUpper = Math.Min(95, currentCPT + stepSize)

            Dim ratioPlus = -1.0
            Dim ratioMinus = -1.0
            EvaluateCPTFitness(P3, paramsPlus, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoils, ratioPlus, IsPlungingFailure)
            EvaluateCPTFitness(P3, paramsMinus, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoils, ratioMinus, IsPlungingFailure)
            evalCount += 2

            ' A non-positive ratio at either point ends refinement without moving.
            If ratioPlus <= 0 Or ratioMinus <= 0 Then
                Console.WriteLine("  N-R: Invalid ratios, stopping")
                Exit For
            End If

            ' Calculate gradient (dRatio/dCPT)
            Dim gradient = (ratioMinus - ratioPlus) / (paramsMinus.CPT_fs_PercentToUpper - paramsPlus.CPT_fs_PercentToUpper)

            ' Worked example: at CPT 60, ratios 1.20 at 55 and 1.10 at 65 give (1.10 − 1.20)/(65 −
            ' 55) = −0.01. A slope flatter than 0.001 per point stops refinement rather than
            ' dividing by it.
            If Math.Abs(gradient) < 0.001 Then
                Console.WriteLine("  N-R: Gradient too small, stopping")
                Exit For
            End If

            ' Newton-Raphson step: CPT_new = CPT_old - (Ratio - Target)/Gradient
            Dim currentRatio = results.BestRatio
            ' Continuing the example: a best ratio of 1.15 gives an error of 0.15 and a step of
            ' −0.15/−0.01 = 15, so the new CPT is 75.
            Dim ratioError = currentRatio - targetRatio
            Dim cptStep = -ratioError / gradient

            ' Bound the step size
            cptStep = Math.Max(-20, Math.Min(20, cptStep))
            ' The step is capped at ±20 points and the result kept within 5 to 95; e.g. a raw step
            ' of 35 from 60 becomes 20, giving 80.
            Dim newCPT = Math.Max(5, Math.Min(95, currentCPT + cptStep))

            Console.WriteLine("  N-R iteration " & iteration & ": Gradient=" & gradient.ToString("0.0000") &
                            ", Step=" & cptStep.ToString("0.0") & ", NewCPT=" & newCPT.ToString("0.0") & "%")

            ' Test Newton-Raphson updated parameters
            Dim testParams = baseParams.Clone()
            testParams.CPT_fs_PercentToUpper = newCPT
            Dim testRatio = -1.0
            Dim testFitness = EvaluateCPTFitness(P3, testParams, PYsettlement, SP, DS, MyST, RES, stageNum, MyCalc, MySoils, testRatio, IsPlungingFailure)
            evalCount += 1

            ' Accept if improvement
            If testRatio > 0 AndAlso Math.Abs(testRatio - targetRatio) < Math.Abs(results.BestRatio - targetRatio) Then
                ' Accepted steps move currentCPT, so the next iteration's difference points centre
                ' on the new value.
                results.BestCPT = newCPT
                results.BestRatio = testRatio
                results.BestFitness = testFitness
                currentCPT = newCPT

                Console.WriteLine("    ✓ N-R improved: Ratio=" & testRatio.ToString("0.000") &
                                ", Distance=" & Math.Abs(testRatio - targetRatio).ToString("0.000"))

                ' Check for convergence
                If Math.Abs(testRatio - targetRatio) <= tolerance Then
                    Console.WriteLine("    🎯 N-R achieved convergence!")
                    Exit For
                End If
            Else
                ' A step that does not improve ends refinement, and the previous best is returned.
                Console.WriteLine("    ✗ N-R didn't improve, stopping")
                Exit For
            End If
        Next

        Return results
    End Function

#End Region

End Class

End Module
