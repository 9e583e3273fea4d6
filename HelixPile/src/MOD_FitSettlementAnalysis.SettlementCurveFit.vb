Partial Module MOD_FitSettlementAnalysis

   Partial Public Class LoadTestFittingCalculator

#Region "Initial Parameter Variation"
      ''' <summary>
      ''' Calibrates the soils against the load test with a genetic search. Returns bestSoil when
      ''' the GA beats the starting soils, and otherwise MySoils, a copy of MySoilsInit. When
      ''' geneticParams is given, it receives BestRatioFitted on every return. The Do loop may run
      ''' several full passes.
      ''' </summary>
      Public Function FitSoilsToSettlementCurve(ByVal pileBaseElevation As Double, ByVal PYsettlement As PYresponse, ByRef MyCalc As PileAnalysisCalculator, ByRef P3 As Project3D_Deep, ByVal MyB As Boring, ByVal DS As DesignSection, ByVal SP As Helical_Pile, ByVal MyST As Helical_Analysis_Settings, ByVal MySoilsInit As List(Of Soil), ByVal RES As HelicalPileResults, Optional ByVal stageNum As Integer = 0, Optional ByVal enableResidualStrength As Boolean = False, Optional ByVal OptIncludeExternalRC As Boolean = True, Optional ByVal geneticParams As GeneticParametersSettlementAnalysis = Nothing) As List(Of Soil)

         ' ===== GENETIC ALGORITHM OPTIMIZATION =====
         ' Extract GA parameters from object or use defaults
         Dim populationSize As Integer = 30      ' Number of candidate solutions per generation
         Dim numGenerations As Integer = 50      ' Number of generations to evolve
         Dim mutationRate As Double = 0.3        ' Probability of mutation (0.0-1.0)
         Dim eliteCount As Integer = 3           ' Top N solutions that automatically survive
         Dim crossoverRate As Double = 0.9       ' Probability of crossover vs cloning

         ' These values are only starting points: the tier blocks below replace the population
         ' size and generation count, and raise the mutation rate or cap the elite count.
         If geneticParams IsNot Nothing Then
            populationSize = geneticParams.PopulationSize
            numGenerations = geneticParams.NumGenerations
            mutationRate = geneticParams.MutationRate
            eliteCount = geneticParams.EliteCount
            crossoverRate = geneticParams.CrossoverRate
         End If

         ' Base tolerances - these are starting points for graduated tolerance system
         Dim toleranceLevels As New List(Of Double)
         ' Unit system 1 uses fixed levels. Any other value scales by ConvDX; for example, a
         ' ConvDX of 10 gives 0.125 and 0.25.
         If DS.ProjectInfo.UnitSystem = 1 Then
            toleranceLevels.Add(0.5)   ' kip/in per step
            toleranceLevels.Add(1.0)   ' Option for smoother transitions
         Else
            Dim convD051 As Double = DS.ProjectInfo.ConvDX
            toleranceLevels.Add(convD051 * 0.0125)
            toleranceLevels.Add(convD051 * 0.025)
         End If

         ' Threshold for non-plunging vs plunging
         ' Non-plunging curve data is deemed too close to a catastrophic failure and hence not useful for optimization
         ' Also enables bias in optimization to favor over prediction
         Dim deltaF_limit As Double = 0.15
         ' Only unit systems above 1 rescale this limit. A unit system below 1 gets ConvDX
         ' tolerances above but keeps 0.15 here.
         If DS.ProjectInfo.UnitSystem > 1 Then deltaF_limit = 0.0035 * DS.ProjectInfo.ConvLD

         Console.WriteLine("FitSoilsToSettlementCurve: Genetic Algorithm Optimization")
         Console.WriteLine("------------------------------------------------------")
         Console.WriteLine("Parameters: Population=" & populationSize & ", Generations=" & numGenerations &
                          ", Mutation Rate=" & mutationRate.ToString("0.0") &
                          ", Elite Count=" & eliteCount & ", Crossover Rate=" & crossoverRate.ToString("0.0"))

         ' Copy initial soils for reference
         Dim MySoils As New List(Of Soil)
         ' MySoils is the list returned on every original-soils exit and the seed for each initial
         ' population. MySoilsInit itself is never returned.
         Soil.CopyArray(MySoilsInit, MySoils, True, True)

         ' Initialize random number generator
         Dim randomGenerator As New Random()

         ' Major iteration control
         Dim majorIterationCount As Integer = 0
         Dim maxMajorIterations As Integer = 4

         Dim contMajorIteration As Boolean = True
         Dim MaxStagnationCount As Integer = 8
         Dim InitialSoilFit As InitialFitnessEvaluation
         ' Main iterative loop for major optimization cycles
         Do While True

            Console.WriteLine("")
            Console.WriteLine("=" & New String("="c, 70))
            Console.WriteLine("INITIAL SOLUTION EVALUATION")
            Console.WriteLine("=" & New String("="c, 70))

            ' Create LoadTestPoint list for plunging detection
            Dim myCalibrator As New PileLoadTestCalibration()
            Dim testLoadPoints As New List(Of LoadTestPoint)
            ' y must have at least as many entries as P, because each load is paired with the
            ' displacement at the same index.
            For i As Integer = 0 To PYsettlement.P.GetUpperBound(0)
               testLoadPoints.Add(New LoadTestPoint() With {.Load = PYsettlement.P(i), .Displacement = PYsettlement.y(i)})
            Next
            ' Only unit systems above 1 scale the threshold by ConvLD; all others use 0.5.
            myCalibrator.PlungingThreshold = 0.5
            If DS.ProjectInfo.UnitSystem > 1 Then myCalibrator.PlungingThreshold = 0.015 * DS.ProjectInfo.ConvLD
            Dim WasNegativeVal As Boolean = False
            ' With more than three points, the second-to-last displacement is tested. With exactly
            ' two points, the last one is tested. With one or three points the flag stays False.
            ' The flag later sets the sign convention of the plunging "too stiff" test.
            If testLoadPoints.Count > 3 Then
               If testLoadPoints(testLoadPoints.Count - 2).Displacement < 0 Then
                  WasNegativeVal = True
               End If
            Else
               If testLoadPoints.Count = 2 Then
                  If testLoadPoints(testLoadPoints.Count - 1).Displacement < 0 Then
                     WasNegativeVal = True
                  End If
               End If
            End If

            Dim isPlunging As Boolean = myCalibrator.IsPlungingFailure(testLoadPoints)

            ' Evaluate initial solution using multiple metrics
            InitialSoilFit = EvaluateInitialSolution(DS.PileSupports(0).MyRes.PYresponse(stageNum), PYsettlement, isPlunging, DS.PileSupports(0).MyRes.PultGEO(stageNum), deltaF_limit, Nothing, toleranceLevels)

            ' Settlement-constrained analysis for initial solution
            Dim tempSettings As New Helical_Analysis_Settings
            ' tempSettings is a separate object, so the Settlement_Ymax set below is not written
            ' into the stage settings.
            DS.Stages(stageNum).HelicalSettings.CopyTo(tempSettings, DS.ProjectInfo)
            ' Caps the settlement at the last measured displacement, so y must hold at least one
            ' value.
            tempSettings.Settlement_Ymax = PYsettlement.y(PYsettlement.y.Count - 1)
            Dim NewFitPYinit As Double = CDbl(EvaluateFitness(P3, P3.Soils, PYsettlement, SP, DS, tempSettings, RES, stageNum, OptIncludeExternalRC, MyCalc, InitialSoilFit.CapacityRatio, isPlunging, Nothing, toleranceLevels))

            ' For plunging tests the initial evaluation is repeated after EvaluateFitness, which
            ' receives RES, and this time reads RES.PultGEO instead of the support's stored
            ' PultGEO. The early-exit and tier decisions use this second ratio. EvaluateFitness
            ' above was given the ratio from the first call.
            If isPlunging Then
               InitialSoilFit = EvaluateInitialSolution(DS.PileSupports(0).MyRes.PYresponse(stageNum), PYsettlement, isPlunging, RES.PultGEO(stageNum), deltaF_limit, Nothing, toleranceLevels)
            End If

            ' Evaluate R² ONLY for failure zone (50-100% of load)
            Dim initialR2 As Double = CalculateR2ForFailureZone(DS.PileSupports(0).MyRes.PYresponse(stageNum), PYsettlement, isPlunging, 0, 20)

            ' Print initial analysis
            Console.WriteLine("")
            Console.WriteLine("Initial Metrics:")
            Console.WriteLine("  Capacity Ratio: " & InitialSoilFit.CapacityRatio.ToString("0.000") & " (Target: 1.000)")
            Console.WriteLine("  Settlement Fitness: " & NewFitPYinit.ToString("0.000") & " (Target: 1.000)")
            Console.WriteLine("  Settlement Error: " & InitialSoilFit.SettlementError.ToString("0.000"))
            Console.WriteLine("  Slope Error: " & InitialSoilFit.SlopeError.ToString("0.000"))
            Console.WriteLine("  Curve Shape R²: " & initialR2.ToString("0.000") & " (failure zone 50-100% load)")
            Console.WriteLine("")
            Console.WriteLine("Diagnosis:")
            Console.WriteLine("  Needs Stronger: " & InitialSoilFit.NeedsStronger & " (Increase c, φ, Su)")
            Console.WriteLine("  Needs Weaker: " & InitialSoilFit.NeedsWeaker & " (Decrease c, φ, Su)")
            Console.WriteLine("  Needs Softer: " & InitialSoilFit.NeedsSofter & " (Decrease E)")
            Console.WriteLine("  Needs Stiffer: " & InitialSoilFit.NeedsStiffer & " (Increase E)")
            Console.WriteLine("=" & New String("="c, 70))
            Console.WriteLine("")

            ' *** Early termination check for excellent initial solutions ***
            Dim initialCapErr As Double = Math.Abs(InitialSoilFit.CapacityRatio - 1.0)
            Dim initialFitErr As Double = Math.Abs(NewFitPYinit - 1.0)

            ' For non-plunging, bias toward under-prediction by using actual slope error (can be negative)
            Dim initialSlopeErr As Double = InitialSoilFit.SlopeError
            ' Only the non-plunging loop updates bestR2. For plunging tests the final report
            ' repeats the initial R².
            Dim bestR2 As Double = initialR2

            ' Both capacity and fitness must be independently close to target
            ' For non-plunging: accept under-prediction of slope (negative errors) - more conservative
            ' For plunging: an excellent curve shape is enough
            Dim excellentSolution As Boolean = (initialCapErr <= 0.025 AndAlso initialFitErr <= 0.025)
            ' Non-plunging: any slope error of 0.05 or less passes, including every negative
            ' (under-predicting) error. Plunging: an R² above 0.97 alone is enough, even when the
            ' capacity and fitness errors exceed 0.025.
            If Not isPlunging Then
               excellentSolution = excellentSolution AndAlso (initialSlopeErr <= 0.05 OrElse initialSlopeErr < 0)
            ElseIf initialR2 > 0.97 Then
               excellentSolution = True
            End If

            If excellentSolution Then
               Console.WriteLine("Initial solution is EXCELLENT:")
               Console.WriteLine(String.Format("  Capacity error: {0:F4} (≤2%)", initialCapErr))
               Console.WriteLine(String.Format("  Fitness error: {0:F4} (≤2%)", initialFitErr))
               If Not isPlunging Then
                  Console.WriteLine(String.Format("  Slope error: {0:F4}", initialSlopeErr))
               End If
               Console.WriteLine("Skipping GA optimization - returning original soils.")
               Console.WriteLine("=" & New String("="c, 70))

               ' Update best ratio and return
               If geneticParams IsNot Nothing Then geneticParams.BestRatioFitted = InitialSoilFit.CapacityRatio
               ' Every return resets this flag, which is set True just before the population is
               ' built, so any new exit path needs the same line. On the first pass it has not yet
               ' been set.
               OpenSeesOperator.SkipLateralAnalysisMessages = False
               Return MySoils
            End If

            ' Check for "good enough" initial solution (5% threshold)
            ' Both capacity and fitness must individually be ≤5%
            Dim goodEnough As Boolean = (initialCapErr <= 0.05 AndAlso initialFitErr <= 0.05)

            ' Also check slope based on surface type
            If Not isPlunging Then
               goodEnough = goodEnough AndAlso (initialSlopeErr <= 0.1 OrElse initialSlopeErr < 0)
            End If

            ' *** APPROACH: Focus on areas where initial solution needs the most work ***
            Dim initialMaxError As Double = Math.Max(initialCapErr, initialFitErr)
            If Not isPlunging Then
               initialMaxError = Math.Max(initialMaxError, Math.Abs(initialSlopeErr))
            End If

            ' Tiers use initialMaxError. eliteCount is capped only in the good and close tiers;
            ' the other two keep the current value.
            If goodEnough Then
               ' GOOD initial solution - lightweight GA for marginal improvement
               populationSize = 12
               numGenerations = 15
               mutationRate = Math.Max(mutationRate, 0.1)
               eliteCount = Math.Min(eliteCount, 2)
               Console.WriteLine("Initial solution is GOOD - using lightweight GA for fine-tuning:")
               Console.WriteLine(String.Format("  Population={0}, Generations={1}, Mutation={2:F2}",
                                        populationSize, numGenerations, mutationRate))
            ElseIf initialMaxError < 0.15 Then
               ' CLOSE initial solution - moderate GA for targeted improvement
               populationSize = If(isPlunging, 20, 25)
               numGenerations = If(isPlunging, 25, 35)
               mutationRate = Math.Max(mutationRate, 0.2)
               eliteCount = Math.Min(eliteCount, 3)
               Console.WriteLine("Initial solution is CLOSE - using moderate GA:")
               Console.WriteLine(String.Format("  Population={0}, Generations={1}, Mutation={2:F2}",
                                        populationSize, numGenerations, mutationRate))
            ElseIf initialMaxError < 0.3 Then
               ' MODERATE improvement needed
               populationSize = If(isPlunging, 30, 40)
               numGenerations = If(isPlunging, 50, 60)
               mutationRate = Math.Max(mutationRate, 0.3)
               Console.WriteLine("Initial solution needs MODERATE improvement - using standard GA:")
               Console.WriteLine(String.Format("  Population={0}, Generations={1}, Mutation={2:F2}",
                                        populationSize, numGenerations, mutationRate))
            Else
               ' FAR OFF - use full exploration
               populationSize = If(isPlunging, 30, 50)
               numGenerations = If(isPlunging, 50, 75)
               mutationRate = Math.Max(mutationRate, 0.35)
               Console.WriteLine("Initial solution is FAR OFF - using full exploration GA:")
               Console.WriteLine(String.Format("  Population={0}, Generations={1}, Mutation={2:F2}",
                                        populationSize, numGenerations, mutationRate))
            End If

            ' *** Initialize best solution with initial evaluation ***
            Dim bestFitness As Double = NewFitPYinit
            Dim bestCapacityRatio As Double = InitialSoilFit.CapacityRatio
            Dim bestCapacityError As Double = initialCapErr
            Dim bestFitnessError As Double = initialFitErr
            Dim bestSlopeError As Double = initialSlopeErr
            ' The best starts as clones of the starting soils, so the best errors change only when
            ' an individual passes the acceptance rules against them.
            Dim bestSoil As List(Of Soil) = MySoils.Select(Function(s) s.Clone(False, False)).ToList()

            Console.WriteLine("Initialized best solution to initial evaluation:")
            Console.WriteLine(String.Format("  Best Fitness: {0:F4} (error: {1:F4})", bestFitness, bestFitnessError))
            Console.WriteLine(String.Format("  Best Capacity Ratio: {0:F4} (error: {1:F4})", bestCapacityRatio, bestCapacityError))
            Console.WriteLine(String.Format("  Best Slope Error: {0:F4}", bestSlopeError))
            Console.WriteLine("")

            ' *** OPTIMIZATION MODE ***
            If isPlunging Then
               Console.WriteLine("2D OPTIMIZATION MODE (Plunging):")
               Console.WriteLine("  Metrics: Capacity, Settlement Fitness")
            Else
               Console.WriteLine("3D OPTIMIZATION MODE (Non-Plunging):")
               Console.WriteLine("  Metrics: Capacity, Settlement Fitness, Slope")
               Console.WriteLine("  Conservative bias: Underpredicting stiffness more acceptable")
            End If
            Console.WriteLine(String.Format("  Same tolerance: {0:F3}", 0.01))
            ' This is logged before the tier value below is assigned, so the first pass prints 8
            ' and later passes print the previous pass's value.
            Console.WriteLine(String.Format("  Max stagnation: {0} (adaptive)", MaxStagnationCount))
            Console.WriteLine("")

            ' ========== VARIABLE DEFINITIONS AND SOIL INITIALIZATION ==========

            ' Set fine-tuned mutation rate based on actual performance
            Dim initialCapacityRatio As Double = InitialSoilFit.CapacityRatio
            ' A ratio of 0 or less skips this block. The rates set below replace the tier rate
            ' whenever the ratio is below 0.75, above 1.25, or strictly between 0.9 and 1.1. Only
            ' ratios from 0.75 to 0.9 or from 1.1 to 1.25 keep the tier's rate.
            If initialCapacityRatio > 0 Then
               ' Set mutation rate based on capacity ratio deviation from 1.0
               If initialCapacityRatio < 0.75 OrElse initialCapacityRatio > 1.25 Then
                  ' Capacity ratio very far off - aggressive mutations needed
                  mutationRate = 0.5 ' 50% mutation rate for large adjustments
                  Console.WriteLine("Setting mutation rate to " & mutationRate.ToString("0.00") & " due to large capacity discrepancy")
               ElseIf initialCapacityRatio > 0.95 AndAlso initialCapacityRatio < 1.05 Then
                  ' Capacity ratio very close to 1.0 - strategy based on fitness error
                  If initialFitErr > 0.4 Then
                     ' Fitness error is significant - capacity is at local optimum
                     ' Use moderate mutations - need to escape current strength region to fix settlement
                     mutationRate = 0.15  ' 15% - accept temporary capacity degradation
                     Console.WriteLine("Setting mutation rate to " & mutationRate.ToString("0.00") & " - capacity close but settlement needs work")
                  Else
                     ' Both metrics close - fine-tuning mode
                     mutationRate = 0.03  ' 3% mutation rate for fine adjustments
                     Console.WriteLine("Setting mutation rate to " & mutationRate.ToString("0.00") & " for fine-tuning")
                  End If
               ElseIf initialCapacityRatio > 0.9 AndAlso initialCapacityRatio < 1.1 Then
                  ' Capacity ratio moderately close - strategy based on fitness error
                  If initialFitErr > 0.4 Then
                     mutationRate = 0.3  ' Higher mutation to fix settlement
                     Console.WriteLine("Setting mutation rate to " & mutationRate.ToString("0.00") & " - capacity close but settlement needs work")
                  Else
                     mutationRate = 0.15 ' 15% mutation rate for fine adjustments
                     Console.WriteLine("Setting mutation rate to " & mutationRate.ToString("0.00") & " for fine-tuning")
                  End If
               Else
                  ' Capacity ratio needs significant adjustment - keep current rate
                  Console.WriteLine("Using mutation rate: " & mutationRate.ToString("0.00"))
               End If
            End If

            ' Soil layer at the pile base
            Dim pileBound As Double = SP.Z - SP.GetLength * Math.Sin(RAD(SP.Angle))
            Dim IdxCrit As Integer = MyB.LayerIndexAtEL(pileBound)
            Dim idxMecCr As Integer = MyB.MyLayers(IdxCrit).LayerIndx

            ' Always evolve from the original input soil parameters
            ' Store basePopulation as a list of lists of Soil objects to maintain independence between population members
            Dim basePopulation As New List(Of List(Of Soil))

            ' Step size controller for mutations
            Dim muControler As New MutationController()

            ' Skip detailed messages from low level analysis.
            OpenSeesOperator.SkipLateralAnalysisMessages = True

            Console.WriteLine("")
            Console.WriteLine("Creating initial population of " & populationSize & " individuals...")

            ' Find soil indices down to pile tip elevation, not just critical layer
            Dim pileTipElevation As Double = SP.MyTipPlate.Z
            Dim maxLayerIndexToOptimize As Integer = ModBorings.LayerIndexAtEL(MyB, pileTipElevation)
            Dim soilIndices As New List(Of Integer)
            ' Starts at layer 1. Math.Max keeps layer 1 when the tip lookup returns 0 or less. A
            ' soil index shared by several layers is listed once.
            For SoilCounter As Integer = 1 To Math.Max(maxLayerIndexToOptimize, 1)
               If Not soilIndices.Contains(MyB.MyLayers(SoilCounter).LayerIndx) Then
                  soilIndices.Add(MyB.MyLayers(SoilCounter).LayerIndx)
               End If
            Next

            Console.WriteLine(String.Format("  Soil indices for optimization: {0}", String.Join(", ", soilIndices)))

            ' *** Diversity management: Smart population creation (always GUIDED) ***
            For i As Integer = 1 To populationSize
               ' Always use guided mutations for capacity control
               basePopulation.Add(CreateIndividualWithGuidance(MySoils, MyB, DS, stageNum, pileBaseElevation, randomGenerator, enableResidualStrength, initialCapacityRatio, InitialSoilFit, soilIndices))
            Next
            Console.WriteLine("Initial population created.")
            Console.WriteLine("")

            ' Track fitness, capacity ratios, curve shape and errors for each individual
            Dim popFitnesses(populationSize - 1) As Double         ' Settlement fitness
            ' The arrays are re-created on every pass at the tier population size, so their
            ' indices match basePopulation.
            Dim popCapacityRatios(populationSize - 1) As Double    ' Capacity ratio
            Dim popR2(populationSize - 1) As Double
            Dim popInitialSoilFit(populationSize - 1) As InitialFitnessEvaluation
            Dim popCapacityErrors(populationSize - 1) As Double
            Dim popFitnessErrors(populationSize - 1) As Double
            Dim popSlopeErrors(populationSize - 1) As Double

            Dim stagnationCount As Integer = 0

            ' *** ADAPTIVE STAGNATION: More iterations for harder problems ***
            If goodEnough Then
               ' Stagnation limits by tier: 6, 8, 12 and 16 stagnant generations.
               MaxStagnationCount = 6
            ElseIf initialMaxError < 0.15 Then
               MaxStagnationCount = 8
            ElseIf initialMaxError < 0.3 Then
               MaxStagnationCount = 12
            Else
               MaxStagnationCount = 16
            End If

            ' Individuals that improved (or kept) the best solution this generation
            Dim multiObjectiveImprovements As New List(Of Integer)
            Dim earlyTerminationCount As Integer = 0

            ' MAIN OPTIMIZATION LOOP (different for non-plunging vs plunging)
            ' ================================================================
            If Not isPlunging Then
               ' ================================================================
               ' NON-PLUNGING: 3D optimization (Capacity, Fitness, Slope)
               ' ================================================================

               For iteration As Integer = 1 To numGenerations
                  Console.WriteLine("")
                  Console.WriteLine(String.Format("Generation {0} of {1}", iteration, numGenerations))
                  Console.WriteLine(String.Format("  Current best - CapErr: {0:F4}, FitErr: {1:F4}, SlopeErr: {2:F4}",
                           bestCapacityError, bestFitnessError, bestSlopeError))

                  ' Clear multi-objective changes at start of each iteration
                  multiObjectiveImprovements.Clear()

                  Dim foundImprovement As Boolean = False

                  ' Evaluate all individuals in the current generation
                  For individualCounter As Integer = 0 To populationSize - 1
                     Try
                        ' Update step size to this current individual's base fitness
                        muControler.AdjustStepSize(popFitnesses(individualCounter))

                        ' The AdjustStepSize call just above reads the value left in this slot by
                        ' whichever individual held it in the previous generation; in generation 1
                        ' it reads 0. This evaluation uses MyST, so the Settlement_Ymax set on
                        ' tempSettings for the initial evaluation does not apply here.
                        popFitnesses(individualCounter) = CDbl(EvaluateFitness(P3, basePopulation(individualCounter), PYsettlement, SP, DS, MyST, RES, stageNum, OptIncludeExternalRC, MyCalc, popCapacityRatios(individualCounter), isPlunging, Nothing, toleranceLevels))

                        ' Also compare against the load test curve and calculate the R²
                        popInitialSoilFit(individualCounter) = EvaluateInitialSolution(RES.PYresponse(stageNum), PYsettlement, isPlunging, RES.PultGEO(stageNum), deltaF_limit, Nothing, toleranceLevels)
                        ' The curve comparison and R² read RES after EvaluateFitness has run for
                        ' this individual with RES passed in. Keep them after that call.
                        popR2(individualCounter) = CalculateR2ForFailureZone(RES.PYresponse(stageNum), PYsettlement, isPlunging, 0, 20)

                        ' Calculate independent error metrics for this evaluated individual
                        popCapacityErrors(individualCounter) = Math.Abs(popInitialSoilFit(individualCounter).CapacityRatio - 1.0)
                        popFitnessErrors(individualCounter) = Math.Abs(popFitnesses(individualCounter) - 1.0)
                        popSlopeErrors(individualCounter) = popInitialSoilFit(individualCounter).SlopeError

                        ' Check capacity improvement
                        Dim capacityImproved As Boolean = (popCapacityErrors(individualCounter) < bestCapacityError - 0.001)
                        ' "Same" allows the error to rise by up to 0.01. For example, a capacity
                        ' error of 0.058 against a best of 0.050 still counts as unchanged, so the
                        ' best can drift up by as much as 0.01 on one metric per accepted update,
                        ' as long as another metric improves.
                        Dim capacitySame As Boolean = (Math.Abs(popCapacityErrors(individualCounter) - bestCapacityError) <= 0.01)

                        ' Check settlement fitness improvement
                        Dim fitnessImproved As Boolean = (popFitnessErrors(individualCounter) < bestFitnessError - 0.001)
                        Dim fitnessSame As Boolean = (Math.Abs(popFitnessErrors(individualCounter) - bestFitnessError) <= 0.01)

                        ' Check slope: use actual error, favor UNDER-prediction (negative errors)
                        Dim slopeImproved As Boolean = False
                        Dim slopeOK As Boolean = False
                        ' A conservative slope (0 or less) always beats an unconservative one. For
                        ' example, an individual at -0.10 against a best of 0.01 counts as
                        ' improved even though it is further from zero. With both positive, a best
                        ' of 0.04 and an individual at 0.055 gives slopeOK (at most 0.06) but no
                        ' improvement.
                        If popSlopeErrors(individualCounter) <= 0 AndAlso bestSlopeError <= 0 Then
                           ' Both conservative - prefer less conservative (closer to zero)
                           slopeImproved = (Math.Abs(popSlopeErrors(individualCounter)) < Math.Abs(bestSlopeError) - 0.001)
                           slopeOK = True  ' Conservative slopes always acceptable
                        ElseIf popSlopeErrors(individualCounter) <= 0 AndAlso bestSlopeError > 0 Then
                           ' Individual is conservative, best is unconservative - always improvement
                           slopeImproved = True
                           slopeOK = True  ' Conservative always acceptable
                        ElseIf popSlopeErrors(individualCounter) > 0 AndAlso bestSlopeError <= 0 Then
                           ' Individual is unconservative, best is conservative - never improvement
                           slopeImproved = False
                           slopeOK = False  ' Unconservative never acceptable when best is conservative
                        Else
                           ' Both unconservative - prefer less unconservative (smaller error)
                           slopeImproved = (popSlopeErrors(individualCounter) < bestSlopeError - 0.001)
                           slopeOK = (popSlopeErrors(individualCounter) <= bestSlopeError + 0.02) ' Allow up to 2% worse
                        End If

                        ' Capacity and fitness must each improve or stay the same
                        Dim capacityOK As Boolean = capacityImproved OrElse capacitySame
                        Dim fitnessOK As Boolean = fitnessImproved OrElse fitnessSame

                        ' At least one metric must improve
                        Dim anyImproved As Boolean = capacityImproved OrElse fitnessImproved OrElse slopeImproved

                        ' Accepted only when no metric got worse and at least one improved by more
                        ' than 0.001.
                        Dim improvementPossible As Boolean = capacityOK AndAlso fitnessOK AndAlso slopeOK AndAlso anyImproved

                        Dim improvementReason As String = ""
                        Dim improvementList As New List(Of String)
                        If capacityImproved Then improvementList.Add("CAP")
                        If fitnessImproved Then improvementList.Add("FIT")
                        If slopeImproved Then improvementList.Add("SLOPE")

                        If improvementPossible Then
                           improvementReason = "IMPROVED: " & String.Join("+", improvementList)
                        ElseIf Not capacityOK Then
                           improvementReason = "REJECTED (capacity worse)"
                        ElseIf Not fitnessOK Then
                           improvementReason = "REJECTED (fitness worse)"
                        ElseIf Not slopeOK Then
                           improvementReason = "REJECTED (slope worse - unconservative)"
                        Else
                           improvementReason = "NO IMPROVEMENT"
                        End If

                        Console.WriteLine(String.Format("  Individual {0}: CapErr={1:F4}, FitErr={2:F4}, SlopeErr={3:F4} [{4}]",
                                 individualCounter, popCapacityErrors(individualCounter), popFitnessErrors(individualCounter), popSlopeErrors(individualCounter), improvementReason))

                        ' Track for priority selection - no metric got worse
                        If capacityOK AndAlso fitnessOK AndAlso slopeOK Then
                           multiObjectiveImprovements.Add(individualCounter)
                        End If

                        ' Best values are replaced inside the individual loop, not at the end of
                        ' the generation. Every later individual in this generation is therefore
                        ' judged against the new best, not against the best the generation started
                        ' with.
                        If improvementPossible Then
                           muControler.UpdateFitness(popFitnesses(individualCounter)) ' a good soil set is found. Reduce the importance of random soil variations.
                           bestFitness = popFitnesses(individualCounter)
                           bestCapacityRatio = popInitialSoilFit(individualCounter).CapacityRatio
                           bestCapacityError = popCapacityErrors(individualCounter)
                           bestFitnessError = popFitnessErrors(individualCounter)
                           bestSlopeError = popSlopeErrors(individualCounter)
                           bestSoil = basePopulation(individualCounter).Select(Function(s) s.Clone(False, False)).ToList()

                           foundImprovement = True

                           ' Keep the R² of the best solution
                           If popR2(individualCounter) >= 0 Then
                              bestR2 = popR2(individualCounter)
                           End If

                           Console.WriteLine("    *** NEW BEST SOLUTION (3D IMPROVED) ***")
                           Console.WriteLine(String.Format("        Capacity: {0:F4} (error: {1:F4})", bestCapacityRatio, bestCapacityError))
                           Console.WriteLine(String.Format("        Fitness: {0:F4} (error: {1:F4})", bestFitness, bestFitnessError))
                           Console.WriteLine(String.Format("        Slope: {0:F4} {1}", bestSlopeError,
                                    If(bestSlopeError <= 0, "(conservative)", "(unconservative)")))
                           Console.WriteLine(String.Format("        R²: {0:F4} (initial: {1:F4})", bestR2, initialR2))
                        End If

                     Catch ex As Exception
                        ' Set high values for failed analysis
                        Console.WriteLine(String.Format("  Individual {0}: Analysis FAILED - {1}", individualCounter, ex.Message))
                        ' Failed individuals get MaxValue errors, so they never pass the
                        ' improvement tests. popCapacityRatios and popR2 keep whatever this slot
                        ' held before.
                        popFitnesses(individualCounter) = Double.MaxValue
                        popCapacityErrors(individualCounter) = Double.MaxValue
                        popFitnessErrors(individualCounter) = Double.MaxValue
                        popSlopeErrors(individualCounter) = Double.MaxValue

                        popInitialSoilFit(individualCounter) = New InitialFitnessEvaluation With {.CapacityRatio = 0.0}  ' Mark as failed evaluation
                     End Try
                  Next

                  ' *** Priority-based evolutionary selection and reproduction ***
                  Try
                     ' Update stagnation tracking
                     If foundImprovement Then
                        stagnationCount = 0
                     Else
                        ' The check runs before replacement, so the generation that exits builds
                        ' no offspring. The test is strict: with MaxStagnationCount 8, the 9th
                        ' generation in a row without improvement ends the loop.
                        stagnationCount += 1
                        Console.WriteLine(String.Format("  Stagnation count: {0}", stagnationCount))

                        ' *** STAGNATION TERMINATION: Exit early if we're stuck ***
                        If stagnationCount > MaxStagnationCount Then
                           Console.WriteLine("  Max stagnation reached - exiting GA loop")
                           Exit For
                        End If
                     End If

                     ' *** ADAPTIVE MUTATION: Increase mutation rate when stagnating ***
                     Dim effectiveMutationRate As Double = mutationRate
                     If stagnationCount >= 3 Then
                        ' Example: a base rate of 0.3 at stagnation 3 gives 0.3 × 2.1 = 0.63. At
                        ' stagnation 2 the base rate is still used, so the rate jumps at the third
                        ' stagnant generation. The 0.8 cap is applied per offspring below.
                        effectiveMutationRate = mutationRate * (1.5 + stagnationCount * 0.2)
                        Console.WriteLine(String.Format("  Increasing mutation rate to {0:F3} due to stagnation", effectiveMutationRate))
                     End If

                     ' *** EARLY TERMINATION: Stop if excellent solution reached ***
                     If bestCapacityError <= 0.02 AndAlso bestFitnessError <= 0.02 AndAlso (bestSlopeError <= 0.05 OrElse bestSlopeError < 0) Then  ' Allow negative slope (under-prediction)
                        ' Needs five generations in a row that meet the 0.02, 0.02 and slope
                        ' limits. Any generation that misses them resets the count.
                        earlyTerminationCount += 1
                        Console.WriteLine(String.Format("  Excellent solution maintained for {0} generations", earlyTerminationCount))
                        If earlyTerminationCount >= 5 Then
                           Console.WriteLine("Terminating early: Excellent solution stable")
                           Exit For
                        End If
                     Else
                        earlyTerminationCount = 0  ' Reset counter if we lose the excellent solution
                     End If

                     ' Generate a REPLACEMENT population for the next generation
                     Dim newPopulation As New List(Of List(Of Soil))

                     ' *** PRIORITY-BASED REPLACEMENT STRATEGY ***
                     If multiObjectiveImprovements.Count > 0 Then
                        ' Keep the best improvers first
                        multiObjectiveImprovements.Sort(Function(idxA, idxB) (popCapacityErrors(idxA) + popFitnessErrors(idxA) + Math.Abs(popSlopeErrors(idxA))).CompareTo(popCapacityErrors(idxB) + popFitnessErrors(idxB) + Math.Abs(popSlopeErrors(idxB))))
                        ' The sort just above orders improvers by capacity error + fitness error +
                        ' |slope error|, for example 0.02 + 0.03 + |-0.01| = 0.06. The lowest sums
                        ' become the elites.
                        Dim numElitesToKeep As Integer = Math.Min(eliteCount, multiObjectiveImprovements.Count)

                        ' Strictly cap the number of elites and only keep the BEST elites
                        ' This prevents a large number of elites from killing diversity
                        For i As Integer = 0 To numElitesToKeep - 1
                           newPopulation.Add(basePopulation(multiObjectiveImprovements(i)).Select(Function(s) s.Clone(False, False)).ToList())
                        Next

                        ' If there are fewer improvers than elite slots, add elites that are not already kept
                        If numElitesToKeep < eliteCount Then
                           ' Tops up from GetEliteIndices on popFitnesses, skipping indices
                           ' already kept. Adding stops once the new population holds eliteCount
                           ' lists.
                           Dim eliteIndices As List(Of Integer) = GetEliteIndices(popFitnesses, eliteCount)

                           For Each eliteIdx In eliteIndices
                              ' Skip this elite if it's already in the improvers list (to avoid duplication)
                              If Not multiObjectiveImprovements.Take(numElitesToKeep).Contains(eliteIdx) Then
                                 newPopulation.Add(basePopulation(eliteIdx).Select(Function(s) s.Clone(False, False)).ToList())
                                 If newPopulation.Count >= eliteCount Then Exit For
                              End If
                           Next
                        End If

                     Else ' if we have no improvers, then start from the elites

                        Dim eliteIndices As List(Of Integer) = GetEliteIndices(popFitnesses, eliteCount)
                        For Each eliteIdx In eliteIndices
                           newPopulation.Add(basePopulation(eliteIdx).Select(Function(s) s.Clone(False, False)).ToList())
                        Next

                     End If

                     ' Generate remaining individuals through crossover and mutations
                     While newPopulation.Count < populationSize

                        ' *** PRIORITY TOURNAMENT SELECTION: Use priority lists for parent selection ***
                        Dim parent1Idx As Integer = PriorityTournamentSelection(popFitnesses, multiObjectiveImprovements, 3, randomGenerator, popR2, 0.02)
                        ' The two parents come from separate tournaments of three, so both draws
                        ' can return the same index.
                        Dim parent2Idx As Integer = PriorityTournamentSelection(popFitnesses, multiObjectiveImprovements, 3, randomGenerator, popR2, 0.02)

                        ' Create offspring with crossover
                        Dim offspring As List(Of Soil)
                        ' With probability crossoverRate the offspring comes from crossover;
                        ' otherwise it is a clone of parent1.
                        If randomGenerator.NextDouble() < crossoverRate Then
                           offspring = Crossover(basePopulation(parent1Idx), basePopulation(parent2Idx), randomGenerator)
                        Else
                           ' Clone better parent
                           offspring = basePopulation(parent1Idx).Select(Function(s) s.Clone(False, False)).ToList()
                        End If

                        ' *** CAPACITY-INFORMED MUTATION: Scale mutation by the parent's capacity distance from 1.0 ***
                        Dim mutationStrength As Double = effectiveMutationRate
                        ' Example: a base rate of 0.3 and a parent ratio of 1.4 give a distance of
                        ' 0.4 and a strength of 0.3 × 1.8 = 0.54. The distance is capped at 1, so
                        ' the strength grows at most threefold before the 0.8 cap. Ratios of 0 or
                        ' less, including the -1 fallback, leave the strength unscaled.
                        Dim parentCapacityRatio As Double = If(parent1Idx < popCapacityRatios.Length, popCapacityRatios(parent1Idx), -1.0)
                        Dim dynamicStepSize As Double
                        If parentCapacityRatio > 0 Then
                           Dim capacityDistance As Double = Math.Min(Math.Abs(parentCapacityRatio - 1.0), 1.0)
                           mutationStrength *= 1.0 + capacityDistance * 2.0
                        End If

                        ' Cap to prevent over-mutation that destroys a working solution
                        mutationStrength = Math.Min(mutationStrength, 0.8)

                        ' Get adaptive step size for current fitness landscape
                        dynamicStepSize = muControler.AdjustStepSize(popFitnesses(parent1Idx))

                        ' Apply mutation with capacity knowledge
                        Mutate(offspring, MyB, DS, stageNum, pileBaseElevation, randomGenerator, mutationStrength, parentCapacityRatio, dynamicStepSize, 0.01, soilIndices)

                        ' Add offspring to new population
                        newPopulation.Add(offspring)
                     End While

                     ' *** COMPLETE REPLACEMENT: Replace entire population ***
                     basePopulation = newPopulation

                  Catch ex As Exception
                     ' If building the next population throws, basePopulation stays as it was and
                     ' the next generation scores the same lists again.
                     Console.WriteLine(String.Format("  Generation processing error: {0}", ex.Message))
                     ' Continue with current population if replacement fails
                  End Try

                  Console.WriteLine(String.Format("  Generation {0} complete. Best: CapErr={1:F4}, FitErr={2:F4}, SlopeErr={3:F4}",
                           iteration, bestCapacityError, bestFitnessError, bestSlopeError))

               Next iteration

            Else
               ' ================================================================
               ' PLUNGING: 2D Optimization (Capacity, Fitness)
               ' ================================================================
               ' APPROACH: Prioritize shear strength to fit load point
               '           Then settlement/stiffness to fit settlement curve

               Console.WriteLine("")
               Console.WriteLine("PLUNGING OPTIMIZATION - PHASED APPROACH")
               Console.WriteLine(String.Format("  Phase 1 threshold: >{0:F0}% capacity error → focus on capacity only", 15.0))
               Console.WriteLine(String.Format("  Phase 2: ≤{0:F0}% capacity error → 2D optimization (capacity + fitness)", 15.0))
               Console.WriteLine("")

               ' Initialize settlement error tracking from initial evaluation
               Dim bestSettlementError As Double = InitialSoilFit.SettlementError
               ' This sets which sign of settlement error counts as too stiff, both for scored
               ' individuals and for offspring.
               Dim fitnessScalerPositiveSlope As Boolean = WasNegativeVal

               ' *** ADAPTIVE GENERATIONS: based on how far capacity ratio is from 1.0 ***
               If InitialSoilFit.CapacityRatio < 0.5 Or InitialSoilFit.CapacityRatio > 1.5 Then
                  ' Very far off - need many generations for expanded search space
                  numGenerations = Math.Min(numGenerations * 2, 150)
                  Console.WriteLine(String.Format("  Capacity ratio very far off ({0:F3}) - increasing generations to {1}", InitialSoilFit.CapacityRatio, numGenerations))
               ElseIf InitialSoilFit.CapacityRatio < 0.7 Or InitialSoilFit.CapacityRatio > 1.3 Then
                  ' Moderately far off - increase generations by 50%
                  numGenerations = CInt(Math.Min(numGenerations * 1.5, 100))
                  Console.WriteLine(String.Format("  Capacity ratio moderately far ({0:F3}) - increasing generations to {1}", InitialSoilFit.CapacityRatio, numGenerations))
               End If

               ' numGenerations already includes the scaling above. For example, 50 becomes 100
               ' for a ratio of 0.4 and 75 for a ratio of 1.35, and 25 becomes 38 because CInt
               ' rounds 37.5 to the even value. A ratio of 0 or less falls in the doubling band.
               For generationCount As Integer = 1 To numGenerations

                  Console.WriteLine("")
                  Console.WriteLine(String.Format("Generation {0} of {1}", generationCount, numGenerations))
                  Console.WriteLine(String.Format("  Current best - CapErr: {0:F4}, FitErr: {1:F4}, SettleErr: {2:F4}",
                           bestCapacityError, bestFitnessError, bestSettlementError))

                  ' *** Two-Phase Optimization Strategy ***
                  ' Phase 1: When capacity error > 15%, optimize ONLY for capacity (faster convergence)
                  ' Phase 2: When capacity error <= 15%, optimize for BOTH capacity and fitness
                  Const capacityErrorThreshold As Double = 0.15  ' 15% capacity error threshold
                  ' The phase is fixed for the whole generation from the best error at its start.
                  ' An improvement that brings the error under 0.15 switches phase only from the
                  ' next generation.
                  Dim optimizeCapacityOnly As Boolean = (bestCapacityError > capacityErrorThreshold)
                  Dim aggressiveCapacityMode As Boolean = (bestCapacityError > 0.25)  ' 25% = very far off

                  If optimizeCapacityOnly Then
                     If aggressiveCapacityMode Then
                        Console.WriteLine(String.Format("  MODE: PHASE 1 - AGGRESSIVE (capacity very far off, {0:F1}% error)", bestCapacityError * 100))
                     Else
                        Console.WriteLine(String.Format("  MODE: PHASE 1 - CAPACITY FOCUS ({0:F1}% error)", bestCapacityError * 100))
                     End If
                  Else
                     Console.WriteLine(String.Format("  MODE: PHASE 2 - 2D OPTIMIZATION (capacity close, {0:F1}% error)", bestCapacityError * 100))
                  End If

                  ' Clear priority list for this generation
                  multiObjectiveImprovements.Clear()

                  Dim foundImprovementThisGen As Boolean = False

                  ' Copies of the individuals as they are scored, kept apart from the in-place mutations below.
                  ' Each generation makes new copies, so the elites go into the next population as they are.
                  Dim scoredPopulation As List(Of List(Of Soil)) = basePopulation.Select(Function(ind) ind.Select(Function(s) s.Clone(False, False)).ToList()).ToList()

                  ' --- Evaluate all individuals in the current generation ---
                  For individualCounter As Integer = 0 To populationSize - 1
                     Try
                        ' Update step-size fitness base to current individual
                        muControler.AdjustStepSize(popFitnesses(individualCounter))

                        ' Evaluate individual's capacity ratio and settlement error
                        popFitnesses(individualCounter) = CDbl(EvaluateFitness(P3, basePopulation(individualCounter), PYsettlement, SP, DS, MyST, RES, stageNum, OptIncludeExternalRC, MyCalc, popCapacityRatios(individualCounter), isPlunging, Nothing, toleranceLevels))

                        ' Also compare against the load test curve and calculate the R2
                        popInitialSoilFit(individualCounter) = EvaluateInitialSolution(RES.PYresponse(stageNum), PYsettlement, isPlunging, RES.PultGEO(stageNum), deltaF_limit, Nothing, toleranceLevels)
                        popR2(individualCounter) = CalculateR2ForFailureZone(RES.PYresponse(stageNum), PYsettlement, isPlunging, 0, 20)

                        ' Calculate independent error metrics for this evaluated individual
                        popCapacityErrors(individualCounter) = Math.Abs(popInitialSoilFit(individualCounter).CapacityRatio - 1.0)
                        popFitnessErrors(individualCounter) = Math.Abs(popFitnesses(individualCounter) - 1.0)

                        ' *** PHASED OPTIMIZATION IMPROVEMENT CHECK ***
                        Dim capacityImproved As Boolean = (popCapacityErrors(individualCounter) < bestCapacityError - 0.001)
                        Dim fitnessImproved As Boolean = (popFitnessErrors(individualCounter) < bestFitnessError - 0.001)
                        Dim capacitySame As Boolean = (Math.Abs(popCapacityErrors(individualCounter) - bestCapacityError) <= 0.01)
                        Dim fitnessSame As Boolean = (Math.Abs(popFitnessErrors(individualCounter) - bestFitnessError) <= 0.01)
                        ' NotWorse allows only a rise of up to 0.01, while Same allows 0.01 either
                        ' way. In Phase 1, a fitness gain at the same capacity can raise the best
                        ' capacity error by up to 0.01.
                        Dim capacityNotWorse As Boolean = (popCapacityErrors(individualCounter) <= bestCapacityError + 0.01)
                        Dim fitnessNotWorse As Boolean = (popFitnessErrors(individualCounter) <= bestFitnessError + 0.01)

                        Dim improvementPossible As Boolean = False
                        Dim improvementReason As String = ""

                        If optimizeCapacityOnly Then
                           ' PHASE 1: Accept capacity improvements, or fitness improvements at the same capacity
                           If capacityImproved Then
                              improvementPossible = True
                              improvementReason = "PHASE1: CAP IMPROVED"
                           ElseIf capacitySame AndAlso fitnessImproved Then
                              improvementPossible = True
                              improvementReason = "PHASE1: CAP SAME, FIT IMPROVED"
                           ElseIf popCapacityErrors(individualCounter) > bestCapacityError + 0.01 Then
                              improvementReason = "PHASE1: REJECTED (capacity worse)"
                           Else
                              improvementReason = "PHASE1: NO IMPROVEMENT"
                           End If
                        Else
                           ' PHASE 2: Accept multi-objective improvements
                           If capacityImproved AndAlso fitnessImproved Then
                              improvementPossible = True
                              improvementReason = "PHASE2: BOTH IMPROVED"
                           ElseIf capacityImproved AndAlso fitnessSame Then
                              improvementPossible = True
                              improvementReason = "PHASE2: CAP IMPROVED, FIT SAME"
                           ElseIf fitnessImproved AndAlso capacitySame Then
                              improvementPossible = True
                              improvementReason = "PHASE2: FIT IMPROVED, CAP SAME"
                           ElseIf Not capacityNotWorse Then
                              improvementReason = "PHASE2: REJECTED (capacity worse)"
                           ElseIf Not fitnessNotWorse Then
                              improvementReason = "PHASE2: REJECTED (fitness worse)"
                           Else
                              improvementReason = "PHASE2: NO IMPROVEMENT"
                           End If
                        End If

                        Console.WriteLine(String.Format("  Individual {0}: CapRatio={1:F3}, CapErr={2:F4}, FitErr={3:F4}, SettleErr={4:F4} [{5}]",
                                           individualCounter, popInitialSoilFit(individualCounter).CapacityRatio, popCapacityErrors(individualCounter), popFitnessErrors(individualCounter),
                                           popInitialSoilFit(individualCounter).SettlementError, improvementReason))

                        ' Track improvements based on phase
                        ' Phase 1: capacity must not get worse
                        ' Phase 2: neither capacity nor fitness may get worse
                        If capacityNotWorse Then
                           ' In Phase 1 an individual is listed when capacity is not worse. In
                           ' Phase 2, fitness must also be not worse.
                           If optimizeCapacityOnly OrElse fitnessNotWorse Then
                              multiObjectiveImprovements.Add(individualCounter)
                           End If
                        End If

                        ' As in the non-plunging loop, the best is replaced at once, so later
                        ' individuals in this generation are compared against it. bestSoil is
                        ' cloned here, before the in-place mutations below change this
                        ' individual's list.
                        If improvementPossible Then
                           ' Update step-size fitness base to current individual
                           muControler.UpdateFitness(popFitnesses(individualCounter))

                           bestFitness = popFitnesses(individualCounter)
                           bestCapacityRatio = popInitialSoilFit(individualCounter).CapacityRatio
                           bestCapacityError = popCapacityErrors(individualCounter)
                           bestFitnessError = popFitnessErrors(individualCounter)
                           bestSettlementError = popInitialSoilFit(individualCounter).SettlementError
                           bestSoil = basePopulation(individualCounter).Select(Function(s) s.Clone(False, False)).ToList()

                           foundImprovementThisGen = True

                           Console.WriteLine("    *** NEW BEST SOLUTION ***")
                           Console.WriteLine(String.Format("        Capacity: {0:F4} (error: {1:F4})", bestCapacityRatio, bestCapacityError))
                           Console.WriteLine(String.Format("        Fitness: {0:F4} (error: {1:F4})", bestFitness, bestFitnessError))
                           Console.WriteLine(String.Format("        Settlement Error: {0:F4}", bestSettlementError))

                           If optimizeCapacityOnly AndAlso bestCapacityError <= capacityErrorThreshold Then
                              Console.WriteLine("    >>> TRANSITIONING TO PHASE 2 (capacity now close enough) <<<")
                           End If
                        End If

                        ' *** TRACK SETTLEMENT BIAS FOR COMPLEMENTARY MUTATIONS ***
                        Dim PYnewSettleError As Double = popInitialSoilFit(individualCounter).SettlementError
                        Dim currentFitnessError As Double = Math.Abs(popFitnesses(individualCounter) - 1.0)

                        Dim settlementTooStiff As Boolean
                        ' When fitnessScalerPositiveSlope is False, a negative settlement error
                        ' counts as too stiff; when it is True, a positive one does. For example,
                        ' an error of -0.2 counts as too stiff only when WasNegativeVal was False.
                        If fitnessScalerPositiveSlope Then
                           settlementTooStiff = (PYnewSettleError > 0)
                        Else
                           settlementTooStiff = (PYnewSettleError < 0)
                        End If

                        ' From here on, mutations change basePopulation(individualCounter) in
                        ' place, after it has been scored. The elites copied into the next
                        ' generation come from scoredPopulation, so they match their recorded
                        ' errors.
                        If optimizeCapacityOnly Then
                           ' Phase 1: strength mutation, larger when capacity is very far off
                           Dim MutationMultiplier As Double = If(aggressiveCapacityMode, 2.0, 1.5)

                           ' Pushes strength toward a ratio of 1.0. The multiplier is 2.0× the
                           ' base rate when the best capacity error is above 0.25 and 1.5×
                           ' otherwise. A ratio of exactly 1.0 gets the weaker mutation.
                           If popInitialSoilFit(individualCounter).CapacityRatio < 1.0 Then
                              ' Needs to be stronger.
                              Console.WriteLine(String.Format("    → Phase 1 mutation: STRONGER (×{0:F1})", MutationMultiplier))
                              MutateStrengthOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate * MutationMultiplier, True, soilIndices, popCapacityErrors(individualCounter))
                           Else
                              ' Else needs to be weaker
                              Console.WriteLine(String.Format("    → Phase 1 mutation: WEAKER (×{0:F1})", MutationMultiplier))
                              MutateStrengthOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate * MutationMultiplier, False, soilIndices, popCapacityErrors(individualCounter))
                           End If

                           ' Complementary stiffness mutation based on settlement bias
                           If Math.Abs(PYnewSettleError) > 0.3 Then
                              ' In Phase 1, stiffness is touched only when |settlement error| is
                              ' above 0.3; the Phase 2 branch below uses 0.15.
                              If settlementTooStiff Then
                                 Console.WriteLine(String.Format("    → Phase 1 also: STIFFER (settlement error {0:F3})", PYnewSettleError))

                                 MutateStiffnessOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                     mutationRate * 0.5, True, currentFitnessError, soilIndices)     ' Make stiffer with small mutation rate
                              Else
                                 Console.WriteLine(String.Format("    → Phase 1 also: SOFTER (settlement error {0:F3})", PYnewSettleError))

                                 MutateStiffnessOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                     mutationRate * 0.5, False, currentFitnessError, soilIndices)
                              End If
                           End If
                        ElseIf Not capacityNotWorse Then
                           ' Phase 2: capacity got worse - balance out the strengths, then the stiffnesses
                           If popInitialSoilFit(individualCounter).CapacityRatio < 1.0 Then
                              ' Needs to be stronger.
                              Console.WriteLine("    → Phase 2 mutation: STRONGER (capacity worse)")
                              MutateStrengthOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate, True, soilIndices, popCapacityErrors(individualCounter))
                           Else
                              ' Else needs to be weaker
                              Console.WriteLine("    → Phase 2 mutation: WEAKER (capacity worse)")
                              MutateStrengthOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate, False, soilIndices, popCapacityErrors(individualCounter))
                           End If

                           ' Complementary stiffness mutation based on settlement bias
                           If Math.Abs(PYnewSettleError) > 0.15 Then
                              If settlementTooStiff Then
                                 Console.WriteLine(String.Format("    → Phase 2 also: STIFFER (settlement error {0:F3})", PYnewSettleError))

                                 MutateStiffnessOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                     mutationRate * 0.5, True, currentFitnessError, soilIndices)     ' Make stiffer with small mutation rate
                              Else
                                 Console.WriteLine(String.Format("    → Phase 2 also: SOFTER (settlement error {0:F3})", PYnewSettleError))

                                 MutateStiffnessOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                     mutationRate * 0.5, False, currentFitnessError, soilIndices)
                              End If
                           End If
                        ElseIf Not fitnessNotWorse Then
                           ' Phase 2: fitness got worse - adjust stiffness only
                           Console.WriteLine(String.Format("    → Phase 2 mutation: STIFFNESS (fitness worse, settlement error {0:F3})", PYnewSettleError))
                           If settlementTooStiff Then
                              MutateStiffnessOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate, True, currentFitnessError, soilIndices)
                           Else
                              MutateStiffnessOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate, False, currentFitnessError, soilIndices)
                           End If
                        ElseIf Not capacityImproved AndAlso Not fitnessImproved Then
                           ' Phase 2: no improvement - small strength and stiffness mutations
                           Console.WriteLine("    → Phase 2 mutation: BOTH (no improvement)")
                           ' Reached only in Phase 2 when neither error got worse and neither
                           ' improved. Individuals with one improved metric and nothing worse are
                           ' left unmutated.
                           If popInitialSoilFit(individualCounter).CapacityRatio < 1.0 Then
                              MutateStrengthOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate * 0.5, True, soilIndices, popCapacityErrors(individualCounter))
                           Else
                              MutateStrengthOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate * 0.5, False, soilIndices, popCapacityErrors(individualCounter))
                           End If
                           If settlementTooStiff Then
                              MutateStiffnessOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate * 0.5, True, currentFitnessError, soilIndices)
                           Else
                              MutateStiffnessOnly(basePopulation(individualCounter), MyB, DS, stageNum, randomGenerator,
                                                  mutationRate * 0.5, False, currentFitnessError, soilIndices)
                           End If
                        End If

                     Catch ex As Exception
                        Console.WriteLine(String.Format("  Individual {0}: Analysis FAILED - {1}", individualCounter, ex.Message))
                        ' Failed individuals skip the in-place mutation. popInitialSoilFit keeps
                        ' this slot's previous values, and the reproduction step still reads them
                        ' for the parent's settlement error and capacity ratio.
                        popFitnesses(individualCounter) = Double.MaxValue
                        popCapacityErrors(individualCounter) = Double.MaxValue
                        popFitnessErrors(individualCounter) = Double.MaxValue
                     End Try
                  Next

                  ' --- Stagnation Tracking and Check (before new population creation) ---
                  If foundImprovementThisGen Then
                     stagnationCount = 0
                  Else
                     stagnationCount += 1
                     Console.WriteLine(String.Format("  Stagnation count: {0}", stagnationCount))

                     ' Phase 1 allows extra generations before stopping
                     Dim CheckStagnation As Integer = If(optimizeCapacityOnly, MaxStagnationCount + 3, MaxStagnationCount)

                     ' Phase 1 gets three extra generations. With MaxStagnationCount 12, Phase 1
                     ' stops on the 16th stagnant generation and Phase 2 on the 13th. The count is
                     ' not reset when the phase changes.
                     If stagnationCount > CheckStagnation Then
                        Console.WriteLine("  Max stagnation reached for current phase - exiting GA loop")
                        Exit For
                     End If
                  End If

                  ' Report on the generation progress
                  Console.WriteLine(String.Format("  Generation {0} complete. Best: CapErr={1:F4}, FitErr={2:F4}",
                           generationCount, bestCapacityError, bestFitnessError))

                  ' Check for early termination if excellent solution is found
                  If Not optimizeCapacityOnly AndAlso bestCapacityError <= 0.02 AndAlso bestFitnessError <= 0.02 Then
                     ' The plunging loop needs only three excellent generations in a row, counted
                     ' only in Phase 2 and with no slope test.
                     earlyTerminationCount += 1
                     Console.WriteLine(String.Format("  Excellent solution maintained for {0} generations", earlyTerminationCount))
                     If earlyTerminationCount >= 3 Then
                        Console.WriteLine("  Terminating early: Excellent solution stable")
                        Exit For
                     End If
                  Else
                     earlyTerminationCount = 0
                  End If

                  Try

                     ' Generate a REPLACEMENT population for plunging optimization
                     Dim newPopulation As New List(Of List(Of Soil))
                     Dim effectiveMutationRate As Double

                     If multiObjectiveImprovements.Count > 0 Then
                        ' Phase 1 keeps the best capacity first, Phase 2 the best overall
                        If optimizeCapacityOnly Then
                           multiObjectiveImprovements.Sort(Function(idxA, idxB) popCapacityErrors(idxA).CompareTo(popCapacityErrors(idxB)))
                        Else
                           multiObjectiveImprovements.Sort(Function(idxA, idxB) (popCapacityErrors(idxA) + popFitnessErrors(idxA)).CompareTo(popCapacityErrors(idxB) + popFitnessErrors(idxB)))
                        End If

                        Dim numElitesToKeep As Integer = Math.Min(eliteCount, multiObjectiveImprovements.Count)

                        ' Strictly cap the number of elites and only keep the BEST elites
                        ' This prevents a large number of elites from killing diversity
                        For i As Integer = 0 To numElitesToKeep - 1
                           newPopulation.Add(scoredPopulation(multiObjectiveImprovements(i)))
                        Next

                        ' If there are fewer improvers than elite slots, add elites that are not already kept
                        If numElitesToKeep < eliteCount Then
                           Dim eliteIndices As List(Of Integer) = GetEliteIndices(popFitnesses, eliteCount)

                           For Each eliteIdx In eliteIndices
                              ' Skip this elite if it's already in the improvers list (to avoid duplication)
                              If Not multiObjectiveImprovements.Take(numElitesToKeep).Contains(eliteIdx) Then
                                 newPopulation.Add(scoredPopulation(eliteIdx))
                                 If newPopulation.Count >= eliteCount Then Exit For
                              End If
                           Next
                        End If
                     Else ' if we have no improvers, then start from the elites
                        Dim eliteIndices As List(Of Integer) = GetEliteIndices(popFitnesses, eliteCount)
                        For Each eliteIdx In eliteIndices
                           newPopulation.Add(scoredPopulation(eliteIdx))
                        Next

                     End If

                     ' *** Higher mutation rate in Phase 1 for faster convergence ***
                     effectiveMutationRate = mutationRate
                     ' Example: a base rate of 0.3 in aggressive Phase 1 gives 0.54. At stagnation
                     ' 4 it becomes 0.54 × 1.6 = 0.864, which is capped to 0.85.
                     If optimizeCapacityOnly Then
                        effectiveMutationRate = mutationRate * If(aggressiveCapacityMode, 1.8, 1.4)
                     End If

                     ' Even higher mutation if still stagnating
                     If stagnationCount >= 3 Then
                        effectiveMutationRate *= 1.0 + stagnationCount * 0.15
                     End If

                     ' Cap the mutation rate to prevent chaos after convergence
                     effectiveMutationRate = Math.Min(effectiveMutationRate, 0.85)

                     ' Generate remaining individuals with crossover and mutation
                     While newPopulation.Count < populationSize

                        ' *** PRIORITY TOURNAMENT SELECTION: Use priority lists for parent selection ***
                        Dim parent1Idx As Integer = PriorityTournamentSelection(popFitnesses, multiObjectiveImprovements, 3, randomGenerator, popR2, 0.02)
                        Dim parent2Idx As Integer = PriorityTournamentSelection(popFitnesses, multiObjectiveImprovements, 3, randomGenerator, popR2, 0.02)

                        ' Create offspring with crossover
                        Dim offspring As List(Of Soil)
                        If randomGenerator.NextDouble() < crossoverRate Then
                           offspring = Crossover(basePopulation(parent1Idx), basePopulation(parent2Idx), randomGenerator)
                        Else
                           ' Clone better parent
                           offspring = basePopulation(parent1Idx).Select(Function(s) s.Clone(False, False)).ToList()
                        End If

                        ' Mutation strength scaled by the parent's capacity error
                        Dim mutationStrength As Double = effectiveMutationRate
                        ' Example: an effective rate of 0.4 and a parent capacity error of 0.3
                        ' give 0.52. A failed parent has a MaxValue error, so its strength goes
                        ' straight to the 0.9 cap.
                        Dim parentCapacityError As Double = If(parent1Idx < popCapacityErrors.Length, popCapacityErrors(parent1Idx), 1.0)
                        mutationStrength *= 1.0 + parentCapacityError
                        mutationStrength = Math.Min(mutationStrength, 0.9)

                        ' Get adaptive step size based on the parent's settlement fitness
                        Dim dynamicStepSize As Double = muControler.AdjustStepSize(popFitnesses(parent1Idx))

                        Dim parentSettleError As Double = 0.0
                        If parent1Idx < popInitialSoilFit.Length Then
                           parentSettleError = popInitialSoilFit(parent1Idx).SettlementError
                        End If
                        Dim parentFitnessError As Double = If(parent1Idx < popFitnessErrors.Length, popFitnessErrors(parent1Idx), 0.15)

                        Dim offspringTooStiff As Boolean
                        If fitnessScalerPositiveSlope Then
                           offspringTooStiff = (parentSettleError > 0)
                        Else
                           offspringTooStiff = (parentSettleError < 0)
                        End If

                        ' In Phase 1, 70% of offspring get a strength mutation. The rest get a
                        ' stiffness mutation at 0.7 strength when |parent settlement error| is
                        ' above 0.2, and otherwise the general Mutate.
                        If optimizeCapacityOnly Then
                           ' Phase 1: mostly strength mutations toward a capacity ratio of 1.0
                           If randomGenerator.NextDouble() < 0.7 Then
                              ' Falls back to the running best ratio when the parent's recorded
                              ' ratio is 0 or less.
                              Dim parentCapRatio As Double = If(parent1Idx < popInitialSoilFit.Length AndAlso popInitialSoilFit(parent1Idx).CapacityRatio > 0, popInitialSoilFit(parent1Idx).CapacityRatio, bestCapacityRatio)
                              If parentCapRatio < 1.0 Then
                                 ' Needs to be stronger.
                                 MutateStrengthOnly(offspring, MyB, DS, stageNum, randomGenerator, mutationStrength, True, soilIndices, Math.Abs(parentCapRatio - 1.0))
                              Else
                                 ' Else needs to be weaker
                                 MutateStrengthOnly(offspring, MyB, DS, stageNum, randomGenerator, mutationStrength, False, soilIndices, Math.Abs(parentCapRatio - 1.0))
                              End If
                           ElseIf Math.Abs(parentSettleError) > 0.2 Then
                              If offspringTooStiff Then
                                 MutateStiffnessOnly(offspring, MyB, DS, stageNum, randomGenerator, mutationStrength * 0.7, True, parentFitnessError, soilIndices)
                              Else
                                 MutateStiffnessOnly(offspring, MyB, DS, stageNum, randomGenerator, mutationStrength * 0.7, False, parentFitnessError, soilIndices)
                              End If
                           Else
                              Dim parentCapacityRatio As Double = If(parent1Idx < popCapacityRatios.Length, popCapacityRatios(parent1Idx), -1.0)
                              Mutate(offspring, MyB, DS, stageNum, pileBaseElevation, randomGenerator, mutationStrength,
                                     parentCapacityRatio, dynamicStepSize, 0.01, soilIndices)
                           End If
                        ElseIf randomGenerator.NextDouble() < 0.5 Then
                           ' Phase 2: smaller strength mutation
                           Dim parentCapRatio As Double = If(parent1Idx < popInitialSoilFit.Length AndAlso popInitialSoilFit(parent1Idx).CapacityRatio > 0, popInitialSoilFit(parent1Idx).CapacityRatio, bestCapacityRatio)
                           ' In Phase 2, half of the offspring get a strength mutation and half a
                           ' stiffness mutation, both at 0.7 of the strength.
                           If parentCapRatio < 1.0 Then
                              MutateStrengthOnly(offspring, MyB, DS, stageNum, randomGenerator, mutationStrength * 0.7, True, soilIndices, Math.Abs(parentCapRatio - 1.0))
                           Else
                              MutateStrengthOnly(offspring, MyB, DS, stageNum, randomGenerator, mutationStrength * 0.7, False, soilIndices, Math.Abs(parentCapRatio - 1.0))
                           End If
                        ElseIf offspringTooStiff Then
                           ' Phase 2: smaller stiffness mutation
                           MutateStiffnessOnly(offspring, MyB, DS, stageNum, randomGenerator, mutationStrength * 0.7, True, parentFitnessError, soilIndices)
                        Else
                           MutateStiffnessOnly(offspring, MyB, DS, stageNum, randomGenerator, mutationStrength * 0.7, False, parentFitnessError, soilIndices)
                        End If

                        ' Add offspring to new population
                        newPopulation.Add(offspring)
                     End While

                     ' *** COMPLETE REPLACEMENT: Replace entire population ***
                     basePopulation = newPopulation

                  Catch ex As Exception
                     ' As in the non-plunging loop, basePopulation is kept, but here those lists
                     ' have already been changed by the in-place mutations made during scoring.
                     Console.WriteLine(String.Format("  Generation processing error: {0}", ex.Message))
                     ' Continue with current population if replacement fails
                  End Try

               Next generationCount

            End If  ' End of plunging vs non-plunging branching


            ' *** FINAL DECISION LOGIC ***
            Console.WriteLine("")
            Console.WriteLine("=" & New String("="c, 70))
            If isPlunging Then
               Console.WriteLine("FINAL OPTIMIZATION RESULTS (2D - PLUNGING)")
            Else
               Console.WriteLine("FINAL OPTIMIZATION RESULTS (3D - NON-PLUNGING)")
            End If
            Console.WriteLine("=" & New String("="c, 70))
            Console.WriteLine("")
            Console.WriteLine("Initial solution:")
            Console.WriteLine(String.Format("  Capacity ratio: {0:F4} (error: {1:F4})", InitialSoilFit.CapacityRatio, initialCapErr))
            Console.WriteLine(String.Format("  Fitness: {0:F4} (error: {1:F4})", NewFitPYinit, initialFitErr))
            If Not isPlunging Then
               Console.WriteLine(String.Format("  Slope error: {0:F4}", initialSlopeErr))
            End If
            Console.WriteLine(String.Format("  Curve shape R²: {0:F4}", initialR2))
            Console.WriteLine("")
            Console.WriteLine("Best GA solution:")
            Console.WriteLine(String.Format("  Capacity ratio: {0:F4} (error: {1:F4})", bestCapacityRatio, bestCapacityError))
            Console.WriteLine(String.Format("  Fitness: {0:F4} (error: {1:F4})", bestFitness, bestFitnessError))
            If Not isPlunging Then
               Console.WriteLine(String.Format("  Slope error: {0:F4}", bestSlopeError))
            End If
            Console.WriteLine(String.Format("  Curve shape R²: {0:F4}", bestR2))
            Console.WriteLine("")

            ' *** DECISION RULE: Did the GA improve the RATIO or FITNESS respectively? ***
            ' Use independent convergence logic instead of blended errors
            Dim gaIsImproved As Boolean = False

            ' The acceptance rules are repeated here against the initial errors rather than the
            ' running best. Each accepted update may raise one error by up to 0.01, so after
            ' several updates the final best can be worse than the starting soils on that metric.
            If isPlunging Then
               ' For plunging: capacity and settlement fitness, slope is ignored
               Dim gaGivesRatioImprovement As Boolean = (bestCapacityError < initialCapErr - 0.001)
               Dim gaGivesFitImprovement As Boolean = (bestFitnessError < initialFitErr - 0.001)
               Dim ratioSame As Boolean = (Math.Abs(bestCapacityError - initialCapErr) <= 0.01)
               Dim fitSame As Boolean = (Math.Abs(bestFitnessError - initialFitErr) <= 0.01)
               gaIsImproved = (gaGivesRatioImprovement AndAlso gaGivesFitImprovement) OrElse
                              (gaGivesRatioImprovement AndAlso fitSame) OrElse
                              (gaGivesFitImprovement AndAlso ratioSame)
            Else
               ' For non-plunging: all three metrics matter with independent convergence
               Dim gaGivesRatioImprovement As Boolean = (bestCapacityError < initialCapErr - 0.001)
               Dim gaGivesFitImprovement As Boolean = (bestFitnessError < initialFitErr - 0.001)
               Dim ratioSame As Boolean = (Math.Abs(bestCapacityError - initialCapErr) <= 0.01)
               Dim fitSame As Boolean = (Math.Abs(bestFitnessError - initialFitErr) <= 0.01)
               Dim gaGivesSlopeImprovement As Boolean = False
               Dim slopeOK As Boolean = False
               ' Slope logic: favor UNDER-prediction (negative errors are acceptable)
               If bestSlopeError <= 0 AndAlso initialSlopeErr <= 0 Then
                  gaGivesSlopeImprovement = (Math.Abs(bestSlopeError) < Math.Abs(initialSlopeErr) - 0.001)
                  slopeOK = True
               ElseIf bestSlopeError <= 0 AndAlso initialSlopeErr > 0 Then
                  gaGivesSlopeImprovement = True   ' Conservative always acceptable vs. unconservative
                  slopeOK = True
               ElseIf bestSlopeError > 0 AndAlso initialSlopeErr <= 0 Then
                  slopeOK = False  ' Unconservative never acceptable vs. conservative
               Else
                  gaGivesSlopeImprovement = (bestSlopeError < initialSlopeErr - 0.001)
                  slopeOK = (bestSlopeError <= initialSlopeErr + 0.02)
               End If

               Dim capacityOK As Boolean = gaGivesRatioImprovement OrElse ratioSame
               Dim fitnessOK As Boolean = gaGivesFitImprovement OrElse fitSame
               Dim anyImproved As Boolean = gaGivesRatioImprovement OrElse gaGivesFitImprovement OrElse gaGivesSlopeImprovement
               gaIsImproved = capacityOK AndAlso fitnessOK AndAlso slopeOK AndAlso anyImproved
            End If

            If gaIsImproved Then
               Console.WriteLine("GA IMPROVED over initial solution")
               Console.WriteLine("Returning GA-optimized soils.")
               Console.WriteLine("=" & New String("="c, 70))

               ' Update best ratio fitted
               If geneticParams IsNot Nothing Then geneticParams.BestRatioFitted = bestCapacityRatio
               OpenSeesOperator.SkipLateralAnalysisMessages = False
               Return bestSoil
            Else
               Console.WriteLine("GA DID NOT IMPROVE over initial solution")
               Console.WriteLine("")

               ' *** ACCEPTABLE SOLUTION CHECK: Return original soils if initial solution is good enough ***
               Dim ratioAcceptable As Boolean = (initialCapErr <= 0.05 AndAlso initialFitErr <= 0.1)
               ' Allow negative slope error (under-prediction) more easily
               If Not isPlunging Then
                  ' As in the search, any negative slope error passes.
                  ratioAcceptable = ratioAcceptable AndAlso (initialSlopeErr <= 0.1 OrElse initialSlopeErr < 0)
               End If
               ' The original soils are still returned when the capacity error is 0.05 or less and
               ' the fitness error 0.1 or less (and, for non-plunging tests, the slope passes),
               ' even though the GA did not improve on them.
               If ratioAcceptable Then
                  Console.WriteLine("Initial solution is acceptable.")
                  Console.WriteLine("Returning ORIGINAL soils.")
                  Console.WriteLine("=" & New String("="c, 70))

                  ' Update best ratio fitted
                  If geneticParams IsNot Nothing Then geneticParams.BestRatioFitted = InitialSoilFit.CapacityRatio
                  OpenSeesOperator.SkipLateralAnalysisMessages = False
                  Return MySoils
               Else
                  Console.WriteLine("Initial solution needs improvement.")

                  ' *** Limit major iterations based on the initial solution quality ***
                  Dim adjustedMaxMajorIterations As Integer = maxMajorIterations
                  ' Extra passes by tier: none for a good start, 1 for close, 2 for moderate, and
                  ' maxMajorIterations (4) for far off.
                  If goodEnough Then
                     adjustedMaxMajorIterations = 0
                     Console.WriteLine("Initial solution was good - skipping major iterations.")
                  ElseIf initialMaxError < 0.15 Then
                     adjustedMaxMajorIterations = Math.Min(maxMajorIterations, 1)
                     Console.WriteLine(String.Format("Initial solution was close - limiting to {0} major iteration(s).", adjustedMaxMajorIterations))
                  ElseIf initialMaxError < 0.3 Then
                     adjustedMaxMajorIterations = Math.Min(maxMajorIterations, 2)
                  End If

                  ' *** MAJOR ITERATION CONTINUATION LOGIC ***
                  If contMajorIteration AndAlso majorIterationCount < adjustedMaxMajorIterations Then
                     ' A new pass starts again from MySoils and repeats the initial evaluation,
                     ' and this pass's best is dropped. Only the random sequence, mutationRate and
                     ' eliteCount carry over, so the Math.Max and Math.Min adjustments in the tier
                     ' blocks act on the previous pass's values. With a far-off start, up to four
                     ' passes follow the first, five GA runs in all.
                     majorIterationCount += 1
                     Console.WriteLine(String.Format("Starting major iteration {0} of {1}...", majorIterationCount, adjustedMaxMajorIterations))
                     Console.WriteLine("=" & New String("="c, 70))

                     ' *** MAJOR OPTIMIZATION ITERATION: Full re-optimization ***
                     Continue Do
                  Else
                     ' Max major iterations reached - leave the loop
                     Exit Do
                  End If
               End If
            End If
         Loop

         ' If we reach here, no improvement was found after the major iterations
         Console.WriteLine("Max major iterations reached. Returning original soils.")
         Console.WriteLine("=" & New String("="c, 70))
         If geneticParams IsNot Nothing Then geneticParams.BestRatioFitted = InitialSoilFit.CapacityRatio
         ' Reached only through Exit Do. Like every return, it resets the message flag and reports
         ' the initial capacity ratio.
         OpenSeesOperator.SkipLateralAnalysisMessages = False
         Return MySoils

      End Function

#End Region


   End Class

End Module
