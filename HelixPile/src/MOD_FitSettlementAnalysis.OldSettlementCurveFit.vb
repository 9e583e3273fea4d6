Imports DeepEx2
Imports HelixPile.MODsoils
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.OpenSeesOperator
Imports HelixPile.MOD_3D_Project

Partial Module MOD_FitSettlementAnalysis

    Partial Public Class LoadTestFittingCalculator

        ''' <summary>
        ''' Fits soil parameters to match a target settlement curve using a genetic algorithm.
        ''' </summary>
        ''' <param name="pileBaseElevation">Elevation at the base of the pile. This is the elevation that the load is applied.</param>
        ''' <param name="PYsettlement">The target settlement curve to match. Contains load-settlement pairs.</param>
        ''' <param name="MyCalc">PileAnalysisCalculator object containing analysis settings and results.</param>
        ''' <param name="P3">A Project3D_Deep object containing the project data.</param>
        ''' <param name="MyB">A Boring object containing soil stratigraphy data.</param>
        ''' <param name="DS">A DesignSection object containing the design section data.</param>
        ''' <param name="SP">A Helical_Pile object containing the pile data.</param>
        ''' <param name="MyST">A Helical_Analysis_Settings object containing the analysis settings.</param>
        ''' <param name="RES">A HelicalPileResults object containing the analysis results.</param>
        ''' <param name="MySoilsInit">Initial values for soil parameters.</param>
        ''' <param name="geneticParams">Optional parameters to control the genetic algorithm process.</param>
        ''' <returns>Adjusted soil parameters that match the target displacement.</returns>
        Public Function FitSoilsToSettlementCurve_OLD(pileBaseElevation As Double, PYsettlement As PYresponse, ByRef MyCalc As MOD_PileSettlementAnalysis.PileAnalysisCalculator, ByRef P3 As Project3D_Deep,
                                                  MyB As Boring, DS As DesignSection, SP As Helical_Pile, MyST As Helical_Analysis_Settings,
                                                  MySoilsInit As List(Of Soil), RES As HelicalPileResults,
                                                  Optional stageNum As Integer = 0, Optional enableResidualStrength As Boolean = False, Optional OptIncludeExternalRC As Boolean = True,
                                                  Optional geneticParams As GeneticParametersSettlementAnalysis = Nothing) As List(Of Soil)

            ' Default genetic parameters
            Dim geneticPopulationSize As Integer = 30
            Dim geneticNumGenerations As Integer = 50
            Dim geneticMutationRate As Double = 0.3
            Dim geneticEliteCount As Integer = 3
            Dim geneticCrossoverRate As Double = 0.9

            ' Override defaults with provided parameters if available
            If geneticParams IsNot Nothing Then
                geneticPopulationSize = geneticParams.PopulationSize
                geneticNumGenerations = geneticParams.NumGenerations
                geneticMutationRate = geneticParams.MutationRate
                geneticEliteCount = geneticParams.EliteCount
                geneticCrossoverRate = geneticParams.CrossoverRate
            End If

            Console.WriteLine("FitSoilsToSettlementCurve: Genetic Algorithm Optimization")
            Console.WriteLine("------------------------------------------------------")
            Console.WriteLine("Parameters: Population=" & geneticPopulationSize &
                              ", Generations=" & geneticNumGenerations &
                              ", Mutation Rate=" & geneticMutationRate.ToString("0.0") &
                              ", Elite Count=" & geneticEliteCount &
                              ", Crossover Rate=" & geneticCrossoverRate.ToString("0.0"))

            ' Deep copy the soils now to initialize
            Dim MySoils As New List(Of Soil)
            ' Work on a deep copy so MySoilsInit is left as passed. Restarts overwrite this copy
            ' with the best solutions.
            Soil.CopyArray(MySoilsInit, MySoils, True, True)

            ' Get the target settlement curve
            Dim targetSettlement As New PileLoadTestCalibration
            Dim LoadTestPoints As New List(Of LoadTestPoint)
            For i = 0 To PYsettlement.P.GetUpperBound(0)
                LoadTestPoints.Add(New LoadTestPoint With {.Load = PYsettlement.P(i), .Displacement = PYsettlement.y(i)})
            Next
            targetSettlement.PlungingThreshold = 0.5
            ' For unit systems above 1, the threshold is 0.015 scaled by ConvLD instead of the
            ' fixed 0.5.
            If DS.ProjectInfo.UnitSystem > 1 Then
                targetSettlement.PlungingThreshold = 0.015 * DS.ProjectInfo.ConvLD
            End If

            ' Decided once from the measured points and passed unchanged to every fitness and R²
            ' evaluation.
            Dim plungingFailure As Boolean = targetSettlement.IsPlungingFailure(LoadTestPoints)
            Dim bestFitness As Double = Double.MaxValue
            Dim bestRatio As Double = -1
            Dim random As New Random()
            Dim bestSolutions As List(Of Soil) = Nothing

            ' Add restart counter
            Dim maxRestarts As Integer = 4
            Dim currentRestart As Integer = 0
            Dim useMajorRestarts As Boolean = True

            ' Begin major iteration loop with restarts
            Do
                ' GENETIC ALGORITHM APPROACH
                Dim population As New List(Of List(Of Soil))
                Dim mutationController As New MutationController()

                ' Set flag to suppress lateral analysis messages before running genetic algorithm
                OpenSeesOperator.SkipLateralAnalysisMessages = True

                ' NEW: Calculate initial response ratio to guide mutation rates
                Dim initialRatio As Double = ReturnInitialRatio(DS, PYsettlement, stageNum)

                ' NEW: Adjust mutation rate based on initial response
                If initialRatio > 0 Then
                    ' This change persists across restarts because it overwrites the shared rate.
                    ' Ratios between 0.75 and 0.9, or between 1.1 and 1.25, keep whatever rate was
                    ' in effect before.
                    If initialRatio < 0.75 Or initialRatio > 1.25 Then
                        ' Far from target, increase exploration
                        geneticMutationRate = 0.5
                        Console.WriteLine("Adjusting mutation rate to " & geneticMutationRate & " due to large initial discrepancy")
                    ElseIf initialRatio > 0.9 And initialRatio < 1.1 Then
                        ' Close to target, fine-tune with smaller mutations
                        geneticMutationRate = 0.15
                        Console.WriteLine("Adjusting mutation rate to " & geneticMutationRate & " for fine-tuning")
                    End If
                End If

                ' Create initial population
                For i As Integer = 1 To geneticPopulationSize
                    population.Add(CreateIndividual(MySoils, MyB, DS, stageNum, pileBaseElevation, random, enableResidualStrength, initialRatio))
                Next

                ' For tracking best solutions across generations
                Dim fitness(geneticPopulationSize - 1) As Double
                Dim ratios(geneticPopulationSize - 1) As Double
                Dim rSquares(geneticPopulationSize - 1) As Double

                ' These fixed limits decide the final result. They are separate from the adaptive
                ' acceptance range used during the generations.
                Dim upperRatioLimit As Double = 1.01
                Dim lowerRatioLimit As Double = 0.99

                ' Track progress metrics
                Dim previousBestRatio As Double = -1
                Dim ratioProgressHistory As New List(Of Double)
                Dim stagnationCount As Integer = 0
                Dim populationDiversityRatio As Double = 0
                Dim populationDiversityFitness As Double = 0

                ' Track acceptable solutions
                Dim acceptableIndices As New List(Of Integer)
                Dim earlyTerminationGenerations As Integer = 0
                Const requiredEarlyGenerations As Integer = 5

                ' NEW: Adaptive tolerance parameters
                Dim initialRatioTolerance As Double = 0.25
                Dim minRatioTolerance As Double = 0.01
                Dim currentRatioTolerance As Double = initialRatioTolerance

                ' Tolerance adjustment controls
                Dim successfulGenerations As Integer = 0
                Dim generationsWithoutAcceptable As Integer = 0
                Dim lastSuccessfulGeneration As Integer = 0
                Dim bestFitnessOverall As Double = Double.MaxValue

                ' Evolve population
                For generation As Integer = 1 To geneticNumGenerations
                    Console.WriteLine("Generation " & generation & " of " & geneticNumGenerations)

                    ' Calculate current acceptance range based on adaptive tolerance
                    Dim currentUpperLimit As Double = 1.0F + currentRatioTolerance
                    Dim currentLowerLimit As Double = 1.0F - currentRatioTolerance

                    ' Display the current acceptable ratio range
                    Console.WriteLine("  Current acceptable ratio range: " & currentLowerLimit.ToString("0.000") &
                                   " to " & currentUpperLimit.ToString("0.000"))

                    ' Reset acceptable indices for this generation
                    acceptableIndices.Clear()
                    Dim anyAcceptableInGeneration As Boolean = False

                    ' Track best fitness in this generation for diagnostic purposes
                    Dim bestOverallFitness As Double = Double.MaxValue

                    ' FIRST: Evaluate fitness for all individuals in a serial manner
                    For i As Integer = 0 To geneticPopulationSize - 1
                        ' Wrap each individual's evaluation in a try-catch so one failure does not stop the generation
                        Try
                            ' Update mutation controller with latest fitness before evaluating
                            mutationController.AdjustStepSize(fitness(i))

                            ' Evaluate fitness for the individual
                            fitness(i) = CDbl(EvaluateFitness(P3, population(i), PYsettlement, SP, DS, MyST, RES,
                                                           stageNum, OptIncludeExternalRC, MyCalc, ratios(i), plungingFailure, Nothing, Nothing))

                            ' Calculate R² to track quality
                            rSquares(i) = CalculateR2ForFailureZone(RES.PYresponse(stageNum), PYsettlement, plungingFailure, 0, 20)

                            ' Track best overall fitness for this generation (for diagnostics)
                            Dim ratioDeviation As Double = Math.Abs(ratios(i) - 1.0F)
                            ' This holds the smallest |ratio − 1| in the generation, not a fitness
                            ' value.
                            If ratioDeviation < bestOverallFitness Then
                                bestOverallFitness = ratioDeviation
                            End If

                            ' Check if this solution is within the current acceptance range
                            If ratios(i) > 0.0F AndAlso ratios(i) >= currentLowerLimit AndAlso ratios(i) <= currentUpperLimit Then
                                ' This is an acceptable solution
                                acceptableIndices.Add(i)
                                anyAcceptableInGeneration = True

                                ' Update the controller with successful step
                                mutationController.UpdateFitness(fitness(i))

                                ' bestFitness, bestRatio and bestSolutions live outside the
                                ' restart loop. A later restart only replaces them with a lower
                                ' fitness, and that solution must fall inside the range in force
                                ' at that time.
                                If fitness(i) < bestFitness Then
                                    bestFitness = fitness(i)
                                    bestRatio = ratios(i)
                                    ' Clone a snapshot, because the population list is replaced
                                    ' and its members are mutated in later generations.
                                    bestSolutions = population(i).Select(Function(s) s.Clone(False, False)).ToList
                                    Console.WriteLine("  New best acceptable solution at generation " & generation &
                                                       ": Fitness = " & bestFitness.ToString("0.000") &
                                                       ", Ratio = " & bestRatio.ToString("0.000") &
                                                       ", R²=" & rSquares(i).ToString("0.000"))
                                End If
                            End If

                            ' Diagnostic info for each individual's ratio
                            Console.WriteLine("  Individual " & i & ": Fitness = " & fitness(i).ToString("0.000") &
                                          ", Ratio = " & ratios(i).ToString("0.000") &
                                          ", R²=" & rSquares(i).ToString("0.000") &
                                          " [" & If(acceptableIndices.Contains(i), "Acceptable", "Out of range") & "]")
                        Catch ex As Exception
                            ' Continue with next individual, marking this one as the worst so it is not selected
                            fitness(i) = Double.MaxValue
                            ratios(i) = -1
                            rSquares(i) = -1
                        End Try
                    Next

                    ' A failure anywhere in this block skips the replacement below. The next
                    ' generation then re-evaluates the same population with the counters as they
                    ' were.
                    Try
                        ' Track the best ratio difference for this generation
                        If bestOverallFitness < bestFitnessOverall Then
                            ' This tracks the smallest ratio deviation reached in this run of the
                            ' generation loop.
                            bestFitnessOverall = bestOverallFitness
                            Dim improvement As Double = (bestFitnessOverall - bestOverallFitness) / bestFitnessOverall
                        End If

                        ' Track succesful and unsuccesful generations
                        If anyAcceptableInGeneration Then
                            successfulGenerations += 1
                            generationsWithoutAcceptable = 0
                            lastSuccessfulGeneration = generation

                            ' If we've had many successful generations, we can be more aggressive with range tightening
                            If successfulGenerations >= 3 And currentRatioTolerance > minRatioTolerance Then
                                ' Tighten the range more aggressively when consistently successful
                                Dim tighteningFactor As Double = 0.85 ' Small 15% tightening

                                ' Apply tightening directly
                                currentRatioTolerance = Math.Max(minRatioTolerance, currentRatioTolerance * tighteningFactor)
                                Console.WriteLine("  Tightening range to " & currentRatioTolerance.ToString("0.000") &
                                                     " after " & successfulGenerations & " successful generations")

                                ' Reset counter after tightening
                                successfulGenerations = 0
                            End If
                        Else
                            successfulGenerations = 0
                            generationsWithoutAcceptable += 1

                            ' If we've had many generations without acceptable solutions, we MUST widen the range
                            If generationsWithoutAcceptable >= 5 And currentRatioTolerance < initialRatioTolerance Then
                                ' Forcefully widen the range
                                Dim wideningFactor As Double = 1.5 ' 50% wider

                                ' Apply widening directly
                                currentRatioTolerance = Math.Min(initialRatioTolerance, currentRatioTolerance * wideningFactor)
                                Console.WriteLine("  Relaxing range to " & currentRatioTolerance.ToString("0.000") &
                                                     " after " & generationsWithoutAcceptable & " generations with no acceptable solutions")

                                ' Reset counter after widening
                                generationsWithoutAcceptable = 0
                            End If

                            ' CRITICAL CHECK: If we've gone too long without any acceptable solutions, restart completely with a larger initial population
                            If generationsWithoutAcceptable > 8 Then
                                Console.WriteLine("  WARNING: 8+ generations without acceptable solutions - forcing major iteration restart")
                                ' Small hack to force loop exit and restart - this prevents excessive computation when stuck in a bad region
                                generationsWithoutAcceptable = 0
                                Exit For
                            End If
                        End If

                        ' Force tolerance widening if we've been stuck for too long

                        If generation - lastSuccessfulGeneration > 10 And currentRatioTolerance < 0.1 Then
                            ' We've been stuck too long - aggressively widen the range
                            currentRatioTolerance = Math.Min(0.1, currentRatioTolerance * 2.0)
                            Console.WriteLine("  Force relaxing range to " & currentRatioTolerance.ToString("0.000") &
                                           " due to prolonged stagnation")
                        End If
                        ' Calculate population diversity (standard deviation of values)
                        populationDiversityRatio = CalculateStdDev(ratios)
                        populationDiversityFitness = CalculateStdDev(fitness)
                        Console.WriteLine("  Population diversity - Ratio StdDev: " & populationDiversityRatio.ToString("0.000") &
                                       ", Fitness StdDev: " & populationDiversityFitness.ToString("0.000"))

                        ' Track ratio progress towards target
                        If previousBestRatio > 0 Then
                            Dim ratioProgress As Double = Math.Abs(bestRatio - previousBestRatio)
                            ratioProgressHistory.Add(ratioProgress)
                            Console.WriteLine("  Ratio progress: " & ratioProgress.ToString("0.000"))

                            ' Check for stagnation in ratio convergence
                            Dim stagnationThreshold As Double = currentRatioTolerance * 0.1
                            If ratioProgress < stagnationThreshold Then
                                stagnationCount += 1
                                Console.WriteLine("  Stagnation count: " & stagnationCount)
                            Else
                                stagnationCount = 0
                            End If
                        End If
                        previousBestRatio = bestRatio

                        ' Handle lack of diversity - now checking ratio differences rather than fitness
                        Dim actualMutationRate As Double = geneticMutationRate
                        If stagnationCount >= 5 Then
                            ' For example, a base rate of 0.3 with a stagnation count of 5 gives
                            ' 0.3 × 2.5 = 0.75. Each offspring rate is capped at 0.8 further down.
                            actualMutationRate = geneticMutationRate * (1.5 + stagnationCount * 0.2)
                            Console.WriteLine("  Increasing mutation rate to " & actualMutationRate.ToString("0.000") &
                                           " due to stagnation")
                        End If

                        ' Low diversity means the ratio standard deviation is under 5% of the
                        ' tolerance, for example 0.0125 at a tolerance of 0.25. This at least
                        ' doubles the base rate.
                        If populationDiversityRatio < currentRatioTolerance * 0.05 Then
                            actualMutationRate = Math.Max(actualMutationRate, geneticMutationRate * 2)
                            Console.WriteLine("  Increasing mutation rate to " & actualMutationRate.ToString("0.000") &
                                           " due to low diversity")
                        End If

                        ' Check for early termination - if we have found acceptable solutions
                        If currentRatioTolerance <= minRatioTolerance * 1.1 And acceptableIndices.Count >= geneticEliteCount Then
                            ' Increment early termination counter
                            earlyTerminationGenerations += 1
                            Console.WriteLine("  Acceptable individuals at final tolerance: " &
                                           acceptableIndices.Count & " (Generation " & earlyTerminationGenerations &
                                           " of " & requiredEarlyGenerations & ")")

                            ' Only terminate if we've maintained acceptable solutions for the required number of generations
                            If earlyTerminationGenerations >= requiredEarlyGenerations Then
                                Console.WriteLine("Terminating early: Found acceptable solutions for " &
                                              requiredEarlyGenerations & " consecutive generations")
                                Exit For
                            End If
                        Else
                            ' Reset counter if we don't meet criteria
                            earlyTerminationGenerations = 0
                        End If

                        ' Create new offspring for this generation
                        Dim newPopulation As New List(Of List(Of Soil))

                        ' Elitism: keep the best solutions
                        If acceptableIndices.Count > 0 Then
                            ' Sort acceptable individuals by fitness
                            Dim eliteCount As Integer = Math.Min(geneticEliteCount, acceptableIndices.Count)
                            ' Sort by ascending fitness so the lowest-fitness acceptable
                            ' individuals become elites first.
                            acceptableIndices.Sort(Function(idxA, idxB)
                                                       Return fitness(idxA).CompareTo(fitness(idxB))
                                                   End Function)

                            ' Add top individuals to new population
                            For i As Integer = 0 To eliteCount - 1
                                newPopulation.Add(population(acceptableIndices(i)).Select(Function(s) s.Clone(False, False)).ToList)
                            Next

                            ' Add other non-acceptable elites if needed
                            If eliteCount < geneticEliteCount Then
                                ' Fill the remaining elite slots with the best individuals that are not already acceptable
                                Dim remaining As Integer = geneticEliteCount - eliteCount

                                ' The best-fitness list can include individuals already added from
                                ' the acceptable set. Those are skipped, so this can add fewer
                                ' than the remaining count.
                                Dim eliteIndices = GetEliteIndices(fitness, geneticEliteCount)
                                Dim added As Integer = 0
                                For Each idx In eliteIndices
                                    If Not acceptableIndices.Contains(idx) Then
                                        newPopulation.Add(population(idx).Select(Function(s) s.Clone(False, False)).ToList)
                                        added += 1
                                        If added >= remaining Then Exit For
                                    End If
                                Next
                            End If
                        Else
                            ' No acceptable individuals, use best fitness for elitism
                            Dim eliteIndices = GetEliteIndices(fitness, geneticEliteCount)

                            ' With no acceptable individual, the elites are chosen by fitness
                            ' alone, whatever their ratio.
                            For Each i In eliteIndices
                                newPopulation.Add(population(i).Select(Function(s) s.Clone(False, False)).ToList)
                            Next
                        End If

                        ' Fill rest of population with offspring
                        Do While newPopulation.Count < geneticPopulationSize
                            ' Tournament selection for parents - create fresh random selections for each offspring
                            Dim parent1 As Integer = PriorityTournamentSelection(fitness, acceptableIndices, 3, random, rSquares, 0.02)
                            Dim parent2 As Integer = PriorityTournamentSelection(fitness, acceptableIndices, 3, random, rSquares, 0.02)
                            ' NOTE: Tournament size of 3 provides efficient selection process (26.0.5.5 - 2025 -08 -21)

                            ' Crossover
                            Dim offspring As List(Of Soil)
                            If random.NextDouble() < geneticCrossoverRate Then
                                offspring = Crossover(population(parent1), population(parent2), random)
                            Else
                                offspring = population(parent1).Select(Function(s) s.Clone(False, False)).ToList
                            End If

                            ' Adaptive mutation rate based on ratio difference from target
                            Dim offspringMutationRate As Double = actualMutationRate

                            ' Increase mutation rate for individuals far from target ratio
                            Dim parentRatio As Double = If(parent1 < ratios.Length, ratios(parent1), -1)
                            If parentRatio > 0 Then
                                ' The deviation is capped at 1, so the multiplier is at most 3.
                                ' For example, a parent ratio of 1.2 turns a rate of 0.3 into 0.3
                                ' × 1.4 = 0.42.
                                Dim ratioDeviation As Double = Math.Min(Math.Abs(parentRatio - 1.0F), 1.0F)
                                offspringMutationRate *= (1.0F + ratioDeviation * 2.0F)
                            End If

                            ' Ensure mutation rate stays reasonable
                            offspringMutationRate = Math.Min(offspringMutationRate, 0.8)
                            Console.WriteLine("  Adaptive mutation rate for offspring: " & offspringMutationRate.ToString("0.000"))

                            ' Get adaptive step size from controller
                            Dim stepSizeMultiplier As Double = mutationController.AdjustStepSize(fitness(parent1))

                            ' Mutation - correctly pass mutation rate
                            Mutate(offspring, MyB, DS, stageNum, pileBaseElevation, random, offspringMutationRate,
                                 parentRatio, stepSizeMultiplier, 0.01, Nothing)

                            newPopulation.Add(offspring)
                        Loop

                        ' Replace only after all offspring are built, because the parent indices
                        ' above refer to the old population and its fitness array.
                        population = newPopulation
                    Catch ex As Exception
                        ' Continue with next generation
                    End Try

                    Console.WriteLine("  Generation " & generation & " complete, best fitness: " &
                                     bestFitness.ToString("0.000") & ", best ratio: " & bestRatio.ToString("0.000"))
                Next

                ' Check if we found an acceptable solution
                If bestRatio >= lowerRatioLimit AndAlso bestRatio <= upperRatioLimit Then
                    ' Found acceptable solution-exit the restart loop
                    Console.WriteLine("Genetic optimization complete. Best solution with acceptable ratio found!")
                    Console.WriteLine("Final best fitness: " & bestFitness.ToString("0.000") &
                                    ", Final ratio: " & bestRatio.ToString("0.000"))
                    If geneticParams IsNot Nothing Then
                        geneticParams.BestRatioFitted = bestRatio
                    End If
                    Exit Do
                Else
                    ' No acceptable solution found-prepare for restart or exit
                    Console.WriteLine("Genetic optimization complete. WARNING: No acceptable ratio solution found.")
                    Console.WriteLine("Final best fitness: " & bestFitness.ToString("0.000") &
                                    ", Final ratio: " & bestRatio.ToString("0.000"))
                    Console.WriteLine("Target ratio range: " & lowerRatioLimit.ToString("0.00") &
                                    " to " & upperRatioLimit.ToString("0.00"))

                    ' Check if we should restart
                    If useMajorRestarts AndAlso currentRestart < maxRestarts Then
                        ' maxRestarts of 4 allows at most five full runs of the generation loop.
                        currentRestart += 1
                        ' Seed the next population from the best solutions found so far
                        Soil.CopyArray(bestSolutions, MySoils, True, True)
                    Else
                        Exit Do
                    End If
                End If
            Loop

            ' Returns Nothing when no individual was ever inside the acceptance range, which is at
            ' most 0.75 to 1.25. Otherwise it returns the lowest-fitness acceptable solution found
            ' over all restarts, even if its ratio is outside 0.99 to 1.01.
            Return bestSolutions
        End Function

        ''' <summary>
        ''' Helper function to calculate standard deviation of an array of values
        ''' </summary>
        ''' <param name="values">Array of values to calculate standard deviation for</param>
        ''' <returns>Standard deviation value</returns>
        Private Function CalculateStdDev(values As Double()) As Double
            ' Zero or one value gives 0 rather than dividing by a count too small to mean
            ' anything.
            If values.Length <= 1 Then Return 0

            Dim avg As Double = values.Average()
            ' This is the population form, dividing by n, not n − 1. For example, {1, 3} has mean
            ' 2, variance 1 and standard deviation 1.
            Dim sumSquaredDiffs As Double = values.Select(Function(val) (val - avg) * (val - avg)).Average()
            Return Math.Sqrt(sumSquaredDiffs)
        End Function

        ''' <summary>
        ''' Tournament selection function that favours acceptable solutions
        ''' </summary>
        Private Function PriorityTournamentSelection(fitness As Double(), acceptableIndices As List(Of Integer),
                                               tournamentSize As Integer, random As Random, Optional rSquared As Double() = Nothing,
                                               Optional fitnessTolerance As Double = 0.02) As Integer
            ' Create tournament entrants
            Dim tournament As New List(Of Integer)

            ' Fill tournament with either random individuals or some biased toward acceptable ones
            For i As Integer = 1 To tournamentSize
                ' The same index can be drawn more than once. Without acceptable individuals, all
                ' entrants are drawn uniformly from the whole population.
                If acceptableIndices.Count > 0 AndAlso random.NextDouble() < 0.7 Then ' 70% chance to pick from acceptable
                    tournament.Add(acceptableIndices(random.Next(0, acceptableIndices.Count)))
                Else
                    tournament.Add(random.Next(0, fitness.Length))
                End If
            Next

            ' Find best in tournament, with preferences favoring better R² for acceptable solutions
            Dim bestIdx As Integer = tournament(0)
            Dim bestFitness As Double = fitness(bestIdx)

            ' Pick the one with best R² among ones with similar fitness
            For i As Integer = 1 To tournament.Count - 1
                Dim idx As Integer = tournament(i)
                Dim f As Double = fitness(idx)

                ' If fitness is close enough, prefer better R²
                If Math.Abs(f - bestFitness) <= fitnessTolerance Then
                    If rSquared IsNot Nothing Then
                        Dim rSq As Double = If(idx < rSquared.Length, rSquared(idx), -1)
                        Dim bestRSq As Double = If(bestIdx < rSquared.Length, rSquared(bestIdx), -1)
                        If rSq > bestRSq Then
                            bestIdx = idx
                            ' The winner's fitness moves with each R² swap, so a chain of near
                            ' ties can end on an entry up to twice the tolerance worse than the
                            ' first.
                            bestFitness = f
                        End If
                    End If
                ElseIf f < bestFitness Then
                    bestIdx = idx
                    bestFitness = f
                End If
            Next

            Return bestIdx
        End Function

    End Class


End Module
