' Scores how closely a predicted pile load–settlement curve follows a measured load test when the
' pile does not plunge, and supplies the interpolation, stiffness and correlation helpers that
' scoring relies on. Curves are lists of Dpoint with load in X and settlement in Y.
' CalculateNonPlungingFitness reads both curves at fractions of the largest test load through
' InterpolateSettlementAtLoad, compares secant stiffness in the 80–90% load band from
' CalculateStiffnessAt85Percent, and blends the two into a signed fitness centred on 1.0. The two
' CalculateR2ForFailureZone overloads resample both curves over the upper half of the load range
' and return the squared Pearson correlation, or -1 when it cannot be formed. The members keep no
' state between calls, and the fitness routine writes a trace of each step to the console.
Imports Newtonsoft.Json
Imports MathNet.Numerics
Imports MathNet.Numerics.Distributions
Imports MathNet.Numerics.LinearAlgebra

Partial Friend Module MOD_FitSettlementAnalysis
    Public Partial Class LoadTestFittingCalculator


        ' =========================================
        ' PRIVATE HELPER: Calculate fitness for non-plunging piles
        ' =========================================


        ''' <summary>
        ''' Calculate fitness for non-plunging piles (directional ratio)
        ''' - Compares actual and predicted settlement at the match points
        ''' - Combines the settlement component with the stiffness (slope) component at the 85% zone
        ''' </summary>
        Private Shared Function CalculateNonPlungingFitness(
        ByVal actualData As List(Of Dpoint),
        ByVal predictedData As List(Of Dpoint),
        ByVal matchingPoints As List(Of Dpoint),
        Optional ByVal SlopeImportance As Double = 0.5,
        Optional ByVal NormalizeByMaxSettlement As Boolean = True) As FitnessResult

            ' The result is always flagged non-plunging. Its match-point list starts empty, and
            ' the loop below adds one entry per match point, including points whose error is
            ' skipped.
            Dim result As New FitnessResult() With {.IsPlunging = False, .MatchPoints = New List(Of MatchPoint)}

            Console.WriteLine("")
            Console.WriteLine("CALCULATING NON-PLUNGING FITNESS (DIRECTIONAL RATIO):")
            Console.WriteLine($"SlopeImportance: {SlopeImportance:F2} (Settlement: {1.0 - SlopeImportance:F2}, Slope: {SlopeImportance:F2})")
            Console.WriteLine($"NormalizeByMaxSettlement: {NormalizeByMaxSettlement}")

            ' Get maximum test load and settlement from test data
            Dim eq As Double = actualData.Max(Function(p) p.X)  ' Max load
            ' Loads are taken as recorded, but settlement is compared in absolute value
            ' throughout, so curves that store settlement as negative numbers score the same as
            ' positive ones. es becomes the normalizer when NormalizeByMaxSettlement is on.
            Dim es As Double = actualData.Max(Function(p) Math.Abs(p.Y))  ' Max absolute settlement

            Console.WriteLine($"Maximum test load: {eq:F1}")
            Console.WriteLine($"Maximum test settlement: {es:F3}")

            ' Get match points - use provided points or defaults
            Dim matchingPoints_local As List(Of Dpoint)

            ' Use default match points if matchingPoints is Nothing OR Count = 0
            If matchingPoints Is Nothing OrElse matchingPoints.Count = 0 Then
                ' Default match points with weights
                matchingPoints_local = New List(Of Dpoint) From {
                New Dpoint With {.X = 0.5, .Y = 0.333},   ' 50% load, weight 33.3%
                New Dpoint With {.X = 0.75, .Y = 0.333},  ' 75% load, weight 33.3%
                New Dpoint With {.X = 1.0, .Y = 0.334}    ' 100% load, weight 33.4%
            }
                Console.WriteLine("Using default match points: 50%, 75%, 100% of max load")
            Else
                ' Each custom Dpoint reuses X as a fraction of the maximum test load and Y as its
                ' weight. Weights are not rescaled, so they must sum to 1 to keep the settlement
                ' component on the same scale as the defaults.
                matchingPoints_local = matchingPoints
                Console.WriteLine($"Using {matchingPoints.Count} custom match points")
            End If

            ' Accumulates weight times directional error over the match points; with weights that
            ' sum to 1 it is a weighted mean.
            Dim ActualError As Double = 0.0
            Console.WriteLine("")
            Console.WriteLine("Matching point errors (directional):")

            ' Track individual errors for better fitness calculation
            Dim individualErrors As New List(Of Double)()

            For Each matchingPoint As Dpoint In matchingPoints_local
                ' Example: with a maximum test load of 400, the 0.75 match point probes a load of
                ' 300 on both curves.
                Dim actualLoad As Double = eq * matchingPoint.X
                Dim weight As Double = matchingPoint.Y

                ' Interpolate actual settlement at required load
                Dim actualSettlement As Double = InterpolateSettlementAtLoad(actualData, actualLoad)

                ' Interpolate predicted settlement at the same load
                Dim predictedSettlement As Double = InterpolateSettlementAtLoad(predictedData, actualLoad)

                ' Create match point
                Dim matchPoint As New MatchPoint With {
                .Settlement = actualSettlement,
                .ActualLoad = actualLoad,
                .PredictedLoad = actualLoad,
                .Weight = weight,
                .Description = $"{matchingPoint.X * 100:F0}% of max load"
            }

                ' Calculate directional error: (actual - predicted) / normalizer
                ' Normalizer chosen by user: either max settlement or actual settlement
                If Math.Abs(actualSettlement) > 0.0001 Then
                    ' Points whose measured settlement is within 0.0001 of zero skip this block.
                    ' They stay in MatchPoints without MyError and add nothing to ActualError or
                    ' individualErrors.
                    Dim normalizer As Double
                    If NormalizeByMaxSettlement Then
                        normalizer = es  ' Divide by max settlement from test data
                    Else
                        ' Normalizing per point turns each error into a relative error at that
                        ' load, which weights small early settlements more heavily than dividing
                        ' by es does.
                        normalizer = Math.Abs(actualSettlement)  ' Divide by actual settlement at this load
                    End If

                    ' Positive when measured settlement exceeds predicted, meaning the model is
                    ' stiffer at that load. Example: actual 10, predicted 8 and normalizer es = 20
                    ' give (10 − 8)/20 = 0.1, which adds 0.333 × 0.1 ≈ 0.0333 to ActualError.
                    Dim error_local As Double = (Math.Abs(actualSettlement) - Math.Abs(predictedSettlement)) / normalizer
                    matchPoint.MyError = error_local
                    ActualError += weight * error_local

                    Console.WriteLine($"  {matchPoint.Description} ({actualLoad:F1}):")
                    Console.WriteLine($"    Actual settlement: {actualSettlement:F3}")
                    Console.WriteLine($"    Predicted settlement: {predictedSettlement:F3}")
                    Console.WriteLine($"    Normalizer: {normalizer:F3}")
                    Console.WriteLine($"    Directional error: {error_local:F4} (weight: {weight:P1})")
                    Console.WriteLine($"    Weighted contribution: {weight * error_local:F4}")

                    ' Store individual error for later use
                    individualErrors.Add(error_local)
                End If

                ' Add to result collection
                result.MatchPoints.Add(matchPoint)
            Next

            Console.WriteLine("")
            Console.WriteLine($"Total settlement component: {ActualError:F4}")

            ' Set individual errors for backward compatibility
            If individualErrors.Count >= 3 Then
                ' individualErrors holds only the points that produced an error, in match-point
                ' order. The first three recorded errors therefore fill these fields by position,
                ' whatever fractions they came from. With one or two errors, only Error_100 is
                ' set, from the last one.
                result.Error_50 = individualErrors(0)    ' 50% load
                result.Error_75 = individualErrors(1)    ' 75% load
                result.Error_100 = individualErrors(2)   ' 100% load
            ElseIf individualErrors.Count > 0 Then
                result.Error_100 = individualErrors(individualErrors.Count - 1)  ' Use last available
            End If

            ' Calculate stiffness ratio at 85% zone
            Dim actualStiffness As Double = CalculateStiffnessAt85Percent(actualData, eq)
            ' Both curves use the measured maximum load eq, so the band from 0.8·eq to 0.9·eq
            ' covers the same loads for the test and for the model.
            Dim predictedStiffness As Double = CalculateStiffnessAt85Percent(predictedData, eq)

            Dim Error_slope As Double = 0.0

            result.StiffnessRatio = 0.0

            ' A stiffness of 0 from CalculateStiffnessAt85Percent means no usable slope, so a zero
            ' on either curve drops the slope term.
            If Math.Abs(actualStiffness) > 0.0001 AndAlso Math.Abs(predictedStiffness) > 0.0001 Then
                result.StiffnessRatio = Math.Abs(predictedStiffness) / Math.Abs(actualStiffness)
                ' Example: predicted 1200 and measured 1000 give a ratio of 1.2 and a slope
                ' component of (1200 − 1000)/1000 = 0.2. A stiffer model gives a positive value
                ' here, the same sign as the settlement component.
                Error_slope = (Math.Abs(predictedStiffness) - Math.Abs(actualStiffness)) /
                             Math.Abs(actualStiffness)

                Console.WriteLine("")
                Console.WriteLine("Stiffness at 85% zone (directional):")
                Console.WriteLine($"  Actual stiffness: {actualStiffness:F1}")
                Console.WriteLine($"  Predicted stiffness: {predictedStiffness:F1}")
                Console.WriteLine($"  Stiffness ratio: {result.StiffnessRatio:F3}")
                Console.WriteLine($"  Directional slope component: {Error_slope:F4}")
            Else
                Console.WriteLine("")
                Console.WriteLine("Could not calculate stiffness (insufficient data in 85% zone)")
                Console.WriteLine("Using settlement component only")
                ' Setting the parameter to zero moves all the weight onto the settlement
                ' component. The formula below then reduces to 1.0 + ActualError, and the printed
                ' breakdown shows a 1.00 multiplier.
                SlopeImportance = 0.0
            End If

            ' Final fitness: Deviation from perfect match (1.0)
            ' Component = (1.0 - SlopeImportance) * ActualError + SlopeImportance * Error_slope
            ' Component < 0 → predicted stronger than actual → decrease layer strengths
            ' Component > 0 → predicted weaker than actual → increase layer strengths
            ' Component = 0 → perfect match

            ' Formula components
            Dim SettlementComponent_final As Double = (1.0 - SlopeImportance) * ActualError
            ' Example: SlopeImportance 0.5, ActualError 0.06 and Error_slope −0.1 give 1.0 + 0.03
            ' − 0.05 = 0.98.
            Dim slopeComponent_final As Double = SlopeImportance * Error_slope

            ' Final fitness = 1.0 + component (deviation from perfect match)
            result.Fitness = 1.0 + SettlementComponent_final + slopeComponent_final

            ' Detailed output
            Console.WriteLine("")
            Console.WriteLine("─────────────────────────────────────────────────────────")
            Console.WriteLine("DIRECTIONAL FITNESS CALCULATION:")
            Console.WriteLine($"  Settlement component: {ActualError:F4} × {(1.0 - SlopeImportance):F2} = {SettlementComponent_final:F4}")
            Console.WriteLine($"  Slope component:      {Error_slope:F4} × {SlopeImportance:F2} = {slopeComponent_final:F4}")
            Console.WriteLine($"  FITNESS = 1.0 + {SettlementComponent_final:F4} + {slopeComponent_final:F4} = {result.Fitness:F4}")
            Console.WriteLine("")

            ' Additional diagnostic based on fitness
            If Math.Abs(result.Fitness - 1.0) < 0.02 Then
                ' The bands read the fitness value alone. Within ±0.02 of 1 counts as excellent,
                ' above 1.1 or below 0.9 is a clear over- or underprediction, and the gaps between
                ' count as slight. Example: 1.05 prints "Slightly overpredicting by 5.0%".
                Console.WriteLine("  → Excellent match (within 2% of perfect)")
            ElseIf result.Fitness > 1.1 Then
                Console.WriteLine($"  → Overpredicting strength by {(result.Fitness - 1.0) * 100:F1}% - need weaker soils")
            ElseIf result.Fitness < 0.9 Then
                Console.WriteLine($"  → Underpredicting strength by {(1.0 - result.Fitness) * 100:F1}% - conservative (safer)")
            Else
                If result.Fitness > 1.0 Then
                    Console.WriteLine($"  → Slightly overpredicting by {(result.Fitness - 1.0) * 100:F1}%")
                Else
                    Console.WriteLine($"  → Slightly underpredicting by {(1.0 - result.Fitness) * 100:F1}% (safer)")
                End If
            End If

            ' Check end point constraint (±4%)
            result.PassedEndPointConstraint = Math.Abs(result.Error_100) < 0.04

            ' The pass flag set just above compares |Error_100| with 0.04. It therefore tests
            ' whichever error was stored in Error_100 by the position rules earlier.
            Console.WriteLine("")
            Console.WriteLine($"End point error: {result.Error_100:P2}")
            Console.WriteLine($"End point constraint (±4%): {If(result.PassedEndPointConstraint, "PASSED", "FAILED")}")
            Console.WriteLine("─────────────────────────────────────────────────────────")

            ' Set diagnostic message for optimizer
            result.DiagnosticMessage = $"Non-plunging fitness: {result.Fitness:F4}, " &
                                      $"settlement: {ActualError:F3}, " &
                                      $"slope: {Error_slope:F3}, " &
                                      $"stiffness ratio: {result.StiffnessRatio:F3}"

            ' The result carries the blended Fitness, the StiffnessRatio (0 when no slope could be
            ' formed), the per-point MatchPoints and a one-line DiagnosticMessage with the
            ' unweighted settlement and slope components.
            Return result

        End Function

        ' Helper functions
        Private Shared Function InterpolateLoadAtSettlement(response As MOD_HelicalPileResults.PYresponse, targetSettlement As Double) As Double


            ' Use P-y response interpolation
            If response.P Is Nothing OrElse response.y Is Nothing Then
                ' A response missing either array yields a load of 0 rather than an exception.
                Return 0.0
            End If

            ' Create data points from P-y response
            Dim data As New List(Of Dpoint)
            For i As Integer = 0 To response.P.Length - 1
                ' Pairs P(i) with y(i) by index over the length of P.
                data.Add(New Dpoint With {.X = response.P(i), .Y = response.y(i)})
            Next

            ' Use the data list interpolation
            Return InterpolateLoadAtSettlement(data, targetSettlement)

        End Function
        ''' <summary>
        ''' Works as the inverse of InterpolateSettlementAtLoad. It sorts by settlement, clamps
        ''' targets outside the settlement range to the first or last load, and interpolates
        ''' linearly inside. Example: points (100, 2) and (200, 6) with a target settlement of 4
        ''' give ratio 0.5 and load 150.
        ''' </summary>
        Private Shared Function InterpolateLoadAtSettlement(data As List(Of Dpoint), targetSettlement As Double) As Double


            ' Similar to InterpolateSettlementAtLoad but reversed
            If data Is Nothing OrElse data.Count = 0 Then
                Return 0.0
            End If

            Dim sortedData = data.OrderBy(Function(p) p.Y).ToList()

            If targetSettlement <= sortedData(0).Y Then
                Return sortedData(0).X
            End If

            If targetSettlement >= sortedData(sortedData.Count - 1).Y Then
                Return sortedData(sortedData.Count - 1).X
            End If

            For i As Integer = 0 To sortedData.Count - 2
                Dim p1 = sortedData(i)
                Dim p2 = sortedData(i + 1)

                If targetSettlement >= p1.Y AndAlso targetSettlement <= p2.Y Then
                    ' A span whose two settlements lie within 0.0001 of each other returns its
                    ' lower load instead of dividing by nearly zero.
                    If Math.Abs(p2.Y - p1.Y) < 0.0001 Then
                        Return p1.X
                    End If

                    Dim ratio = (targetSettlement - p1.Y) / (p2.Y - p1.Y)
                    Return p1.X + ratio * (p2.X - p1.X)
                End If
            Next

            ' Reached only when no span brackets the target, for example when the target is NaN,
            ' because every comparison above is then false.
            Return sortedData(sortedData.Count - 1).X

        End Function
        ''' <summary>
        ''' Sorts a copy by load, so input order does not matter. Outside the load range it returns
        ''' the nearest end settlement rather than extrapolating, so the 100% match point reads the
        ''' last measured settlement. Example: with (100, 2) and (200, 6), load 150 gives 4 and load
        ''' 250 gives 6.
        ''' </summary>
        Private Shared Function InterpolateSettlementAtLoad(data As List(Of Dpoint), targetLoad As Double) As Double


            If data Is Nothing OrElse data.Count = 0 Then
                Return 0.0
            End If

            Dim sortedData = data.OrderBy(Function(p) p.X).ToList()
            Dim result As Double

            If targetLoad <= sortedData(0).X Then
                result = sortedData(0).Y
            ElseIf targetLoad >= sortedData(sortedData.Count - 1).X Then
                result = sortedData(sortedData.Count - 1).Y
            Else
                ' Find surrounding points and interpolate
                Dim foundInterval As Boolean = False

                For i As Integer = 0 To sortedData.Count - 2
                    Dim p1 = sortedData(i)
                    Dim p2 = sortedData(i + 1)

                    If targetLoad >= p1.X AndAlso targetLoad <= p2.X Then
                        foundInterval = True
                        ' Repeated load steps, with loads within 0.0001 of each other, return the
                        ' first point's settlement.
                        If Math.Abs(p2.X - p1.X) < 0.0001 Then
                            result = p1.Y
                        Else
                            Dim ratio = (targetLoad - p1.X) / (p2.X - p1.X)
                            result = p1.Y + ratio * (p2.Y - p1.Y)
                        End If
                        Exit For
                    End If
                Next

                If Not foundInterval Then
                    ' Fallback when no span matched, such as a NaN target load.
                    result = sortedData(sortedData.Count - 1).Y
                End If
            End If

            Return result
        End Function
        ''' <summary>
        ''' Calculate stiffness at 85% zone of maximum load
        ''' If insufficient points in zone, interpolate at the zone bounds or use the last 2 points
        ''' </summary>
        Private Shared Function CalculateStiffnessAt85Percent(data As List(Of Dpoint), maxLoad As Double) As Double

            ' Define 85% zone: 80% to 90% of max load
            Dim loadCenter As Double = 0.85
            ' Example: maxLoad 1000 gives a band from 800 to 900. Points (800, 10) and (900, 14)
            ' then give a stiffness of 100/4 = 25, in load per unit of settlement.
            Dim loadHalfRange As Double = 0.05  ' ±5% around 85%
            Dim loadMin = maxLoad * (loadCenter - loadHalfRange)  ' 80%
            Dim loadMax = maxLoad * (loadCenter + loadHalfRange)  ' 90%

            ' Find points in the zone
            Dim pointsInZone As New List(Of Dpoint)
            ' Points are filtered by load only, inclusive at both bounds. Their order is kept here
            ' and sorted later.
            For Each point As Dpoint In data
                If point.X >= loadMin AndAlso point.X <= loadMax Then
                    pointsInZone.Add(point)
                End If
            Next

            ' If insufficient points in zone, interpolate at the zone bounds or use the last 2 points
            If pointsInZone.Count < 2 Then
                If data.Count > 1 Then
                    Dim aa, bb As Double
                    ' With fewer than two points in the band, Find_VALatX is called at each band
                    ' bound, with i reset to 0 before each call. When both calls report success,
                    ' the stiffness is the band width divided by the difference of the two values
                    ' they return.
                    Dim i As Int32 = 0
                    If Find_VALatX(data, loadMin, aa, i) Then
                        i = 0
                        If Find_VALatX(data, loadMax, bb, i) Then
                            Return (loadMax - loadMin) / (bb - aa)
                        End If
                    End If
                    Dim last_index = data.Count - 1
                    ' Otherwise the last two points give the slope, but only when maxLoad does not
                    ' exceed the last recorded load. Index last_index − 1 exists because data
                    ' holds at least two points here.
                    If maxLoad <= data(last_index).X Then
                        Return (data(last_index).X - data(last_index - 1).X) / (data(last_index).Y - data(last_index - 1).Y)
                    End If
                End If

                ' Zero tells callers that no stiffness is available, and
                ' CalculateNonPlungingFitness then drops the slope term.
                Return 0.0  'we surely have a plunging here
            End If

            ' Sort by load and calculate stiffness from the first and last points in the zone
            pointsInZone = pointsInZone.OrderBy(Function(p) p.X).ToList()

            ' Using only the first and last points in the band gives a secant slope that ignores
            ' the points between them.
            Dim firstPoint = pointsInZone.First()
            Dim lastPoint = pointsInZone.Last()

            Dim deltaX As Double = lastPoint.X - firstPoint.X
            Dim deltaY As Double = lastPoint.Y - firstPoint.Y

            ' A settlement change under 0.0001 returns 0, the same "no stiffness" signal as a band
            ' with too few points.
            If Math.Abs(deltaY) < 0.0001 Then
                Return 0.0  ' Cannot calculate stiffness from near-zero settlement
            End If

            ' Stiffness is load over settlement, so its sign follows the sign convention of Y. The
            ' fitness routine compares absolute values.
            Dim stiffness As Double = deltaX / deltaY

            Return stiffness
        End Function
        ''' <summary>
        ''' Ratios from 0.95 to 1.05 carry no penalty. Outside that band the penalty grows linearly
        ''' from the nearer bound, by 0.1 per unit above and 0.15 per unit below. Example: 1.25
        ''' gives 0.02 and 0.75 gives 0.03.
        ''' </summary>
        Private Shared Function CalculateStiffnessPenalty(stiffnessRatio As Double) As Double

            ' Stiffness ratio = Predicted/Actual
            ' Penalty increases as ratio deviates from 1.0

            If stiffnessRatio >= 0.95 AndAlso stiffnessRatio <= 1.05 Then
                ' Within 5%, no penalty
                Return 0.0
            ElseIf stiffnessRatio > 1.05 Then
                ' Predicted stiffer than actual (overpredicting)
                ' Penalty increases with ratio
                Return (stiffnessRatio - 1.05) * 0.1
            Else
                ' Predicted weaker than actual (underpredicting)
                ' Penalty increases faster below 1.0
                Return (0.95 - stiffnessRatio) * 0.15
            End If
        End Function

        ''' <summary>
        ''' Calculate R² between model and target settlements in the failure zone
        ''' (from 50% of max load up to max load, or up to the plateau start for plunging piles)
        ''' Returns -1 if it cannot be calculated
        ''' </summary>
        Public Shared Function CalculateR2ForFailureZone(modelResponse As MOD_HelicalPileResults.PYresponse,
                                                         targetResponse As MOD_HelicalPileResults.PYresponse,
                                                         isPlunging As Boolean,
                                                         Optional plateauStartLoad As Double = 0.0,
                                                         Optional numInterpolationPoints As Integer = 20) As Double
            Try
                ' Both responses need a load array with at least three entries before a zone can
                ' be sampled.
                If modelResponse.P Is Nothing OrElse targetResponse.P Is Nothing Then
                    Return -1.0
                End If

                If modelResponse.P.Length < 3 OrElse targetResponse.P.Length < 3 Then
                    Return -1.0
                End If

                ' Define failure zone
                Dim maxLoad As Double = Math.Abs(targetResponse.P(targetResponse.P.Length - 1))
                ' The final P entry sets the maximum, not the largest entry, so the target is
                ' expected to end at its peak load. The zone starts at half of that load.
                Dim startLoad As Double = maxLoad * 0.5
                Dim endLoad As Double
                ' The plateau load trims the zone only for plunging piles, and only when it lies
                ' strictly between 0 and maxLoad.
                If isPlunging AndAlso plateauStartLoad > 0.0 AndAlso plateauStartLoad < maxLoad Then
                    endLoad = plateauStartLoad
                Else
                    endLoad = maxLoad
                End If

                ' Rejects zones narrower than 5% of startLoad. Example: maxLoad 400 gives a start
                ' of 200, so a plateau at 205 is at or below 210 and returns -1.
                If endLoad <= startLoad * 1.05 Then
                    Return -1.0
                End If

                ' Create data points from P-y responses
                Dim targetData As New List(Of Dpoint)
                Dim modelData As New List(Of Dpoint)
                For i As Integer = 0 To targetResponse.P.Length - 1
                    ' Pairs each load with the settlement at the same index.
                    targetData.Add(New Dpoint With {.X = targetResponse.P(i), .Y = targetResponse.y(i)})
                Next
                For i As Integer = 0 To modelResponse.P.Length - 1
                    modelData.Add(New Dpoint With {.X = modelResponse.P(i), .Y = modelResponse.y(i)})
                Next

                ' Interpolate settlements at evenly spaced loads
                Dim loadStep As Double = (endLoad - startLoad) / (numInterpolationPoints - 1)
                Dim targetSettlements As New List(Of Double)
                Dim modelSettlements As New List(Of Double)
                ' Samples numInterpolationPoints loads including both ends. Example: start 200,
                ' end 400 and 20 points give a step of 200/19 ≈ 10.53.
                For i As Integer = 0 To numInterpolationPoints - 1
                    Dim load As Double = startLoad + i * loadStep
                    Dim targetSettlement As Double = InterpolateSettlementAtLoad(targetData, load)
                    Dim modelSettlement As Double = InterpolateSettlementAtLoad(modelData, load)
                    ' NaN pairs are dropped together so the two lists stay aligned index for
                    ' index, and both store absolute settlement.
                    If Not Double.IsNaN(targetSettlement) AndAlso Not Double.IsNaN(modelSettlement) Then
                        targetSettlements.Add(Math.Abs(targetSettlement))
                        modelSettlements.Add(Math.Abs(modelSettlement))
                    End If
                Next

                ' Correlation needs at least three paired samples.
                If targetSettlements.Count < 3 Then
                    Return -1.0
                End If

                ' Pearson correlation squared
                Dim targetMean As Double = targetSettlements.Average()
                Dim modelMean As Double = modelSettlements.Average()
                Dim sumXY As Double = 0.0
                Dim sumXX As Double = 0.0
                Dim sumYY As Double = 0.0
                For i As Integer = 0 To targetSettlements.Count - 1
                    Dim dx As Double = targetSettlements(i) - targetMean
                    Dim dy As Double = modelSettlements(i) - modelMean
                    sumXY += dx * dy
                    sumXX += dx * dx
                    sumYY += dy * dy
                Next

                ' If either sampled curve is nearly flat, the correlation is undefined and -1 is
                ' returned.
                If sumXX < 0.000001 OrElse sumYY < 0.000001 Then
                    Return -1.0
                End If

                ' Squared Pearson r measures how linearly the two settlement series move together,
                ' not whether they agree. A model whose settlements are exactly double the
                ' target's still scores 1.
                Dim r As Double = sumXY / Math.Sqrt(sumXX * sumYY)
                Return r * r

            Catch ex As Exception
                ' Any exception, such as a y array shorter than P, is logged and returned as -1,
                ' the same value as too little data.
                Console.WriteLine("Error in CalculateR2ForFailureZone: " & ex.Message)
                Return -1.0
            End Try
        End Function

        ''' <summary>
        ''' Calculate R² between model and target settlements in the failure zone (data list version)
        ''' Returns -1 if it cannot be calculated
        ''' </summary>
        Public Shared Function CalculateR2ForFailureZone(modelResponse As List(Of Dpoint),
                                                         targetResponse As List(Of Dpoint),
                                                         isPlunging As Boolean,
                                                         Optional plateauStartLoad As Double = 0.0,
                                                         Optional numInterpolationPoints As Integer = 20) As Double
            ' Same algorithm over Dpoint lists, with the load of the final target entry setting
            ' the maximum.
            Try
                If modelResponse Is Nothing OrElse targetResponse Is Nothing Then
                    Return -1.0
                End If

                If modelResponse.Count < 3 OrElse targetResponse.Count < 3 Then
                    Return -1.0
                End If

                ' Define failure zone
                Dim maxLoad As Double = Math.Abs(targetResponse(targetResponse.Count - 1).X)
                Dim startLoad As Double = maxLoad * 0.5
                Dim endLoad As Double
                If isPlunging AndAlso plateauStartLoad > 0.0 AndAlso plateauStartLoad < maxLoad Then
                    endLoad = plateauStartLoad
                Else
                    endLoad = maxLoad
                End If

                If endLoad <= startLoad * 1.05 Then
                    Return -1.0
                End If

                ' Copy data points
                Dim targetData As New List(Of Dpoint)
                Dim modelData As New List(Of Dpoint)
                For i As Integer = 0 To targetResponse.Count - 1
                    ' Builds fresh Dpoint lists holding the X and Y of each input point, so later
                    ' steps work on separate objects from the caller's.
                    targetData.Add(New Dpoint With {.X = targetResponse(i).X, .Y = targetResponse(i).Y})
                Next
                For i As Integer = 0 To modelResponse.Count - 1
                    modelData.Add(New Dpoint With {.X = modelResponse(i).X, .Y = modelResponse(i).Y})
                Next

                ' Interpolate settlements at evenly spaced loads
                Dim loadStep As Double = (endLoad - startLoad) / (numInterpolationPoints - 1)
                Dim targetSettlements As New List(Of Double)
                Dim modelSettlements As New List(Of Double)
                ' Same evenly spaced sampling as the response overload, pairing target and model
                ' settlements at each load.
                For i As Integer = 0 To numInterpolationPoints - 1
                    Dim load As Double = startLoad + i * loadStep
                    Dim targetSettlement As Double = InterpolateSettlementAtLoad(targetData, load)
                    Dim modelSettlement As Double = InterpolateSettlementAtLoad(modelData, load)
                    If Not Double.IsNaN(targetSettlement) AndAlso Not Double.IsNaN(modelSettlement) Then
                        targetSettlements.Add(Math.Abs(targetSettlement))
                        modelSettlements.Add(Math.Abs(modelSettlement))
                    End If
                Next

                If targetSettlements.Count < 3 Then
                    Return -1.0
                End If

                ' Pearson correlation squared
                Dim targetMean As Double = targetSettlements.Average()
                Dim modelMean As Double = modelSettlements.Average()
                Dim sumXY As Double = 0.0
                Dim sumXX As Double = 0.0
                Dim sumYY As Double = 0.0
                For i As Integer = 0 To targetSettlements.Count - 1
                    Dim dx As Double = targetSettlements(i) - targetMean
                    Dim dy As Double = modelSettlements(i) - modelMean
                    sumXY += dx * dy
                    sumXX += dx * dx
                    sumYY += dy * dy
                Next

                ' A nearly flat sampled curve again leaves the correlation undefined, so -1 is
                ' returned.
                If sumXX < 0.000001 OrElse sumYY < 0.000001 Then
                    Return -1.0
                End If

                ' Squared Pearson r as above: 1 means a perfectly linear relation, not equal
                ' settlements.
                Dim r As Double = sumXY / Math.Sqrt(sumXX * sumYY)
                Return r * r

            Catch ex As Exception
                Console.WriteLine("Error in CalculateR2ForFailureZone: " & ex.Message)
                Return -1.0
            End Try
        End Function

    End Class
End Module
