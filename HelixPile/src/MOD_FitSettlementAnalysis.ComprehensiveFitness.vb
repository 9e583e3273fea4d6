Partial Module MOD_FitSettlementAnalysis

    Partial Public Class LoadTestFittingCalculator

        ' Tight tolerance for endpoint convergence - ensures accurate final solution
        ' Exceeding this tolerance adds a penalty to the fitness

        ' SLOPE/STIFFNESS ANALYSIS: Stiffness threshold for detecting very flat (plunging) regions
        ' When secant stiffness between the 80% and 100% points falls below this threshold, indicates plunging failure

        ''' <summary>
        ''' Returns 1 plus a weighted sum of squared relative errors plus any endpoint and stiffness
        ''' penalties, so lower is better. Returns Double.MaxValue, without the offset, when either
        ''' curve has fewer than three points or an actual value at a target is not positive.
        ''' matchingPoints must not be Nothing; its X is a load fraction and its Y a weight.
        ''' </summary>
        Private Shared Function CalculateComprehensiveFitness(ByVal actualData As List(Of Dpoint),
                                                        ByVal predictedData As List(Of Dpoint),
                                                        ByVal matchingPoints As List(Of Dpoint),
                                                        Optional ByVal engineeringSettlementLimits As List(Of Double) = Nothing) As FitnessResult

            Dim result As New FitnessResult
            ' Check for insufficient data points
            If actualData Is Nothing OrElse actualData.Count < 3 Then
                result.Fitness = Double.MaxValue
                result.DiagnosticMessage = "Insufficient actual data points"
                result.PassedEndPointConstraint = False
                Return result
            End If

            If predictedData Is Nothing OrElse predictedData.Count < 3 Then
                result.Fitness = Double.MaxValue
                result.DiagnosticMessage = "Insufficient predicted data points"
                result.PassedEndPointConstraint = False
                Return result
            End If

            ' Calculate settlement-based endpoint (friction/plunging check)
            Dim actualMaxLoad As Double = actualData.Max(Function(p) p.X)

            ' PLUNGING FAILURE CHECK (using settlement-based data)
            result.IsPlunging = IsPlungingFailure(actualData, actualMaxLoad)
            ' ADJUST MATCHING POINT WEIGHTS BASED ON STIFFNESS
            Dim adjustedMatchingPoints As List(Of Dpoint) = AdjustMatchPointWeights(matchingPoints, result.IsPlunging)

            ' Calculate load-based fitness (residual in y-direction/load direction)
            Dim loadResiduals As New List(Of Double)
            Dim loadWeights As New List(Of Double)
            ' Plunging curves are compared in the load direction at fixed settlements, where a
            ' nearly flat curve still gives one load per settlement. Other curves are compared in
            ' the settlement direction at fractions of the largest test load.
            If result.IsPlunging Then
                ' For plunging piles: use adaptive loads within engineering limits + max load
                Dim actualMaxSettlement As Double = actualData.Max(Function(p) p.Y)
                ' Build adaptive settlement-based matching points using industry-standard limits
                Dim adaptiveMatchingPoints As New List(Of Double)

                ' Assigning a default here only replaces the local reference; the caller's
                ' argument is untouched.
                If engineeringSettlementLimits Is Nothing Then
                    'if no settlement limits are given (from UI), use default settlement limits
                    engineeringSettlementLimits = New List(Of Double) From {0.5, 1.0} ' 0.5", 1.0"
                End If


                'Loop through the levels
                For Each level In engineeringSettlementLimits
                    ' Levels must fall strictly below 95% of the largest test settlement. With a
                    ' largest settlement of 0.8 the cutoff is 0.76, so 0.5 stays and 1.0 is
                    ' dropped. The targets become {0.5, 0.8}, each weighted 0.5.
                    If level < actualMaxSettlement * 0.95 Then ' Only include settlements within the dataset range up to 95% of ultimate in case ultimate is quite small
                        adaptiveMatchingPoints.Add(level)
                    End If
                Next

                adaptiveMatchingPoints.Add(actualMaxSettlement) ' Add max settlement as the last adaptive point

                ' Ensure we have at least two settlement points to compare
                If adaptiveMatchingPoints.Count = 1 Then 'case that engineeringSettlementLimits was quite low
                    ' Reached when no level survives the cutoff. A largest settlement of 0.4 drops
                    ' both defaults and yields targets {0.2, 0.4}.
                    adaptiveMatchingPoints.Insert(0, actualMaxSettlement * 0.5) ' Add 50% of max settlement if only one level is defined
                End If


                'Get the weight of each settlement entry 
                Dim eachweight = 1.0 / (adaptiveMatchingPoints.Count)
                ' INTERPOLATE IN SETTLEMENT DOMAIN (y-direction for plunging)
                For i As Integer = 0 To adaptiveMatchingPoints.Count - 1
                    Dim targetSettlement As Double = adaptiveMatchingPoints(i)

                    ' Find corresponding loads for both actual and predicted curves
                    Dim actualLoad As Double = InterpolateLoad(actualData, targetSettlement)
                    ' InterpolateLoad clamps rather than extrapolates. A target beyond the
                    ' predicted curve's largest settlement takes that curve's load at its last
                    ' settlement.
                    Dim predictedLoad As Double = InterpolateLoad(predictedData, targetSettlement)

                    ' A target at or below the smallest settlement returns the first point's load,
                    ' so a curve starting at zero load rejects any target that low.
                    If actualLoad <= 0 Then
                        result.Fitness = Double.MaxValue
                        result.DiagnosticMessage = $"Invalid actual load at {targetSettlement:F2} settlement"
                        result.PassedEndPointConstraint = False
                        Return result
                    End If

                    ' Calculate error in LOAD direction (relative difference)
                    Dim loadError As Double = (predictedLoad - actualLoad) / actualLoad

                    loadResiduals.Add(loadError)
                    ' Assign weight
                    loadWeights.Add(eachweight)

                    ' Store specific errors for diagnostics
                    If Math.Abs(targetSettlement - adaptiveMatchingPoints(0)) < 0.01 Then
                        ' Error_50 holds the error at the first adaptive target, whatever
                        ' settlement that is. The 0.01 tolerance is in settlement units.
                        result.Error_50 = loadError ' First adaptive level
                    End If
                    ' With only two targets the second is the largest settlement, so Error_75 is
                    ' left unset.
                    If adaptiveMatchingPoints.Count > 2 AndAlso Math.Abs(targetSettlement - adaptiveMatchingPoints(1)) < 0.01 Then
                        result.Error_75 = loadError ' Second adaptive level  
                    End If
                    If Math.Abs(targetSettlement - actualMaxSettlement) < 0.01 Then
                        result.Error_100 = loadError ' Max settlement
                    End If

                Next
            Else
                ' For non-plunging piles: use engineering percentages (uses load range, not plunging)
                ' INTERPOLATE IN LOAD DOMAIN (x-direction for non-plunging)
                For Each matchPoint In adjustedMatchingPoints
                    ' In this function the adjusted list is read only here, in the non-plunging
                    ' branch, so every weight is 0.333. X is a fraction of the largest test load:
                    ' 0.75 of 200 targets 150.
                    Dim targetLoad As Double = actualMaxLoad * matchPoint.X

                    ' Find corresponding settlements for both actual and predicted curves
                    Dim actualSettlement As Double = InterpolateSettlement(actualData, targetLoad)
                    Dim predictedSettlement As Double = InterpolateSettlement(predictedData, targetLoad)

                    ' A target at or below the first test load returns the first settlement, so a
                    ' curve passing through the origin rejects such a target.
                    If actualSettlement <= 0 Then
                        result.Fitness = Double.MaxValue
                        result.DiagnosticMessage = $"Invalid actual settlement at {matchPoint.X:P0} load"
                        result.PassedEndPointConstraint = False
                        Return result
                    End If

                    ' Calculate error in SETTLEMENT direction (relative difference)
                    Dim settlementError As Double = (predictedSettlement - actualSettlement) / actualSettlement

                    loadResiduals.Add(settlementError)
                    ' These weights are not normalised; three points sum to 0.999.
                    loadWeights.Add(matchPoint.Y) ' original weight

                    ' Store specific errors for diagnostics
                    If Math.Abs(matchPoint.X - 0.5) < 0.01 Then
                        result.Error_50 = settlementError
                    End If
                    If Math.Abs(matchPoint.X - 0.75) < 0.01 Then
                        result.Error_75 = settlementError
                    End If
                    ' Error_100 is written only when a matching point sits at 1.0 within 0.01, yet
                    ' the endpoint check below reads it either way.
                    If Math.Abs(matchPoint.X - 1.0) < 0.01 Then
                        result.Error_100 = settlementError
                    End If
                Next
            End If

            ' Calculate load-based fitness using same ratio approach
            Dim loadFitness As Double = 0
            For i As Integer = 0 To loadResiduals.Count - 1
                ' Squaring drops the sign. Residuals +0.1 and -0.2 at weight 0.5 each give 0.005 +
                ' 0.02 = 0.025.
                loadFitness += loadWeights(i) * (loadResiduals(i) * loadResiduals(i)) 'sum of squared error
            Next

            result.Fitness = loadFitness
            ' Set here so a curve passes unless the endpoint check below clears it.
            result.PassedEndPointConstraint = True

            ' UNIFIED ENDPOINT CONSTRAINTS AFTER BASE FITNESS CALCULATION

            If Not result.IsPlunging Then

                ' 1. ENDPOINT VALIDATION FOR NON-PLUNGING CURVES
                If Math.Abs(result.Error_100) > EndPointAccuracyTolerance Then
                    Dim endpointViolation As Double = Math.Abs(result.Error_100) - EndPointAccuracyTolerance
                    ' The penalty is quadratic in the excess over the tolerance. With a tolerance
                    ' of 0.05 and an endpoint error of 0.15, the penalty is 10 × 0.1² = 0.1.
                    Dim endpointPenalty As Double = 10 * endpointViolation * endpointViolation
                    result.Fitness += endpointPenalty
                    result.PassedEndPointConstraint = False
                    ' This replaces any earlier message; the stiffness text below is appended to
                    ' it.
                    result.DiagnosticMessage = $"Endpoint constraint penalty: {result.Error_100:P1} error (target: {EndPointAccuracyTolerance:P1})"
                Else
                    result.PassedEndPointConstraint = True
                End If

                ' 2. STIFFNESS RATIO CALCULATION
                Dim actualStiffness As Double = CalculateStiffnessAt85Percent(actualData, actualMaxLoad)
                ' Both stiffnesses use the band from the actual largest load, so they are measured
                ' over the same loads.
                Dim predictedStiffness As Double = CalculateStiffnessAt85Percent(predictedData, actualMaxLoad)


                ' When the actual stiffness is zero, no ratio or penalty is applied and
                ' StiffnessRatio keeps its prior value.
                If actualStiffness > 0 Then
                    result.StiffnessRatio = predictedStiffness / actualStiffness

                    ' Add soft penalty for significant stiffness deviation
                    Dim stiffnessPenalty As Double = CalculateStiffnessPenalty(result.StiffnessRatio)
                    result.Fitness += stiffnessPenalty
                    result.DiagnosticMessage += $", Stiffness ratio = {result.StiffnessRatio:F3}"
                End If

            Else
                ' Plunging piles - stiffness ratio is undefined, set to 0 for statistics
                result.StiffnessRatio = 0.0
                result.DiagnosticMessage = "Plunging failure detected"
            End If

            ' The offset is added after all penalties; the Double.MaxValue results returned
            ' earlier skip it.
            result.Fitness = 1 + result.Fitness

            Return result

        End Function


        ''' <summary>
        ''' Creates adjusted matching points based on plunging status.
        ''' </summary>
        ''' <remarks>
        ''' For plunging piles, the 50% and 100% load points get weight 0.4 and the 75% load point gets weight 0.2;
        ''' other points keep their own weight.
        ''' For non-plunging piles, uses equal weights (0.333) for all matching points.
        ''' </remarks>
        Private Shared Function AdjustMatchPointWeights(ByVal matchPoints As List(Of Dpoint), ByVal isPlunging As Boolean) As List(Of Dpoint)

            ' Builds a new list and leaves the input unchanged. matchPoints must not be Nothing. A
            ' load fraction within 0.01 counts, so 0.495 to 0.505 is treated as 50%.
            Dim adjustedPoints As New List(Of Dpoint)

            If isPlunging Then
                ' PLUNGE MODE: Adjust points based on their location in plunging vs ultimate regions
                For Each point In matchPoints
                    If Math.Abs(point.X - 0.5) < 0.01 Then
                        ' Point at 50% load - plunging region
                        adjustedPoints.Add(New Dpoint With {.X = point.X, .Y = 0.4}) ' More weight in plunging region
                    ElseIf Math.Abs(point.X - 0.75) < 0.01 Then
                        ' Point at 75% load - plunging region  
                        adjustedPoints.Add(New Dpoint With {.X = point.X, .Y = 0.2}) ' Medium weight in plunging region
                    ElseIf Math.Abs(point.X - 1.0) < 0.01 Then
                        ' Point at 100% load - ultimate region
                        adjustedPoints.Add(New Dpoint With {.X = point.X, .Y = 0.4})
                    Else
                        'case non specified weight
                        adjustedPoints.Add(point)
                    End If
                Next
            Else
                ' NON-PLUNGE MODE: Use equal weights
                For Each point In matchPoints
                    ' With three points these weights sum to 0.999; more points give a larger
                    ' total.
                    adjustedPoints.Add(New Dpoint With {.X = point.X, .Y = 0.333})
                Next
            End If

            Return adjustedPoints
        End Function

        ' STANDALONE PLUNGING FAILURE DETECTION FUNCTION
        Private Shared Function IsPlungingFailure(ByVal data As List(Of Dpoint),
                                          ByVal maxLoad As Double) As Boolean

            ' Sort data by load (X value)
            Dim orderedData = data.OrderBy(Function(p) p.X).ToList
            Dim totalPoints As Integer = orderedData.Count

            ' Need at least 3 points to calculate meaningful stiffness
            If totalPoints <= 2 Then
                Return False ' Too few points to determine plunging
            End If

            ' Define point indices for 80% and 100% stiffness calculation
            Dim index80 As Integer = Math.Max(0, Math.Min(totalPoints - 2, CInt(totalPoints * 0.8))) ' 80% index, always before index100
            Dim index100 As Integer = totalPoints - 1 ' Last point (100% load)

            ' Get the 80% and 100% points
            Dim point80 As Dpoint = orderedData(index80) ' At 80% of data points
            ' index80 is a position in the load-sorted list, so point80 sits at 80% of the point
            ' count, not at 80% of the load.
            Dim pointMax As Dpoint = orderedData(index100) ' At 100% of data points (ultimate)

            ' Calculate secant stiffness between 80% and 100% points
            Dim deltaLoad As Double = pointMax.X - point80.X
            ' Either trigger below suffices: a secant under PlungingStiffnessThreshold, or a load
            ' rise across the span under 2% of the top load. A rise from 98 to 100 gives exactly
            ' 0.02 and does not trigger.
            Dim deltaSettlement As Double = pointMax.Y - point80.Y

            ' Avoid division by zero
            If deltaSettlement <= 0 Then
                Return False ' Cannot determine plunging, assume not plunging
            End If

            ' Secant stiffness (load per unit settlement)
            Dim inverseStiffness As Double = deltaLoad / deltaSettlement

            ' Calculate deltaLoad/maxLoad ratio to catch cases where ultimate is barely reached
            Dim loadRatioToMaxLoad As Double = deltaLoad / pointMax.X

            ' SECONDARY trigger: load barely increases over the last points
            Dim plungingTriggeredByLoadRatio As Boolean = (loadRatioToMaxLoad < 0.02)

            ' Determine if plunging failure using combined logic
            ' Trigger plunging if EITHER the stiffness is below the threshold OR
            ' the load barely increases over the last points
            Return (inverseStiffness < PlungingStiffnessThreshold) OrElse plungingTriggeredByLoadRatio

        End Function


        ''' <summary>
        ''' Interpolate settlement (Y) for a given load (X) in a dataset
        ''' </summary>
        Private Shared Function InterpolateSettlement(ByVal data As List(Of Dpoint), ByVal targetLoad As Double) As Double
            ' Sort by load
            Dim sortedData As List(Of Dpoint) = data.OrderBy(Function(p) p.X).ToList()

            ' Handle edge cases
            If targetLoad <= sortedData(0).X Then
                ' Targets outside the load range clamp to the end settlements instead of
                ' extrapolating. data must hold at least one point.
                Return sortedData(0).Y
            End If

            If targetLoad >= sortedData(sortedData.Count - 1).X Then
                Return sortedData(sortedData.Count - 1).Y
            End If

            ' Find bracketing points and interpolate
            For i As Integer = 0 To sortedData.Count - 2
                Dim p1 As Dpoint = sortedData(i)
                Dim p2 As Dpoint = sortedData(i + 1)

                If targetLoad >= p1.X AndAlso targetLoad <= p2.X Then
                    ' Linear interpolation
                    If Math.Abs(p2.X - p1.X) < 0.0001 Then Return p1.Y
                    ' Near-equal loads return the lower point's settlement rather than dividing by
                    ' almost zero. Between (100, 0.2) and (200, 0.6), a load of 150 gives fraction
                    ' 0.5 and settlement 0.4.
                    Dim fraction As Double = (targetLoad - p1.X) / (p2.X - p1.X)
                    Return p1.Y + fraction * (p2.Y - p1.Y)
                End If
            Next

            ' Reached only when no pair brackets the target, such as a NaN target.
            Return sortedData(sortedData.Count - 1).Y
        End Function

        ''' <summary>
        ''' Interpolate load (X) for a given settlement (Y) in a dataset
        ''' </summary>
        Private Shared Function InterpolateLoad(ByVal data As List(Of Dpoint), ByVal targetSettlement As Double) As Double

            ' Sort by displacement
            Dim sortedData As List(Of Dpoint) = data.OrderBy(Function(p) p.Y).ToList()

            ' Handle edge cases
            If targetSettlement <= sortedData(0).Y Then
                ' Sorting by settlement reorders the points if load falls back after a peak, so
                ' interpolation follows settlement order, not test order.
                Return sortedData(0).X
            End If

            If targetSettlement >= sortedData(sortedData.Count - 1).Y Then
                Return sortedData(sortedData.Count - 1).X
            End If

            ' Find bracketing points and interpolate
            For i As Integer = 0 To sortedData.Count - 2
                Dim p1 As Dpoint = sortedData(i)
                Dim p2 As Dpoint = sortedData(i + 1)

                If targetSettlement >= p1.Y AndAlso targetSettlement <= p2.Y Then
                    ' Linear interpolation
                    If Math.Abs(p2.Y - p1.Y) < 0.0001 Then Return p1.X
                    Dim fraction As Double = (targetSettlement - p1.Y) / (p2.Y - p1.Y)
                    Return p1.X + fraction * (p2.X - p1.X)
                End If
            Next

            ' If no bracketing points found, return last load
            Return sortedData(sortedData.Count - 1).X
        End Function

        Private Shared Function RAD(ByVal degrees As Double) As Double
            Return degrees * Math.PI / 180
        End Function

        ''' <summary>
        ''' Layer 0 is never matched, since the search starts at index 1, and the first later layer
        ''' with the same soil name wins. With no match the top stays 0 and the bottom -1000. The
        ''' last layer's bottom is also -1000.
        ''' </summary>
        Private Function SoilInteractsWithPile(ByRef s As Soil, MyB As Boring, ByVal DS As DesignSection, ByVal pileBaseElevation As Double, ByRef MySoils As List(Of Soil)) As Boolean
            ' Default values
            Dim soilTickElevation As Double = 0 ' The tick elevation of the soil's top layer
            Dim minElevation As Double = -1000 ' The elevation of the next layer's top
            Dim maxElevation As Double = -1000

            ' Find the boring layer and get the next layer's elevation as the minimum elevation
            For i As Integer = 1 To MyB.MyLayers.Count - 1
                If MySoils(MyB.MyLayers(i).LayerIndx).Name = s.Name Then
                    soilTickElevation = MyB.MyLayers(i).EL
                    ' If it's the last layer there is no next layer, so the default minimum elevation is kept
                    If i < MyB.MyLayers.Count - 1 Then
                        minElevation = MyB.MyLayers(i + 1).EL
                    Else
                        minElevation = maxElevation
                    End If

                    Exit For
                End If
            Next

            ' DS.PileSupports must hold at least one entry.
            Dim pileTopElevation As Double = DS.PileSupports(0).Z ' Assuming the first support defines the total pile height

            ' The pile must be within the soils range to consider interaction
            If soilTickElevation >= pileBaseElevation AndAlso minElevation <= pileTopElevation Then
                ' True when the layer overlaps the pile, with its top at or above the pile base
                ' and its bottom at or below the pile top. A layer from -5 to -12 overlaps a pile
                ' from -2 to -20.
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' STEP 1: Evaluates initial solution plausibility and diagnoses plunging conditions.
        ''' Called to decide whether to refine or explore based on initial solution quality.
        ''' </summary>
        ''' <remarks>
        ''' Initial solution flags (NeedsStronger, NeedsWeaker, NeedsStiffer, NeedsSofter) indicate if the starting solution 
        ''' already has good potential to achieve the user's FOS goal (DesignLoad).
        ''' These flags are used to guide refinement step.
        ''' 
        ''' The logic diagnoses based on capacity and settlement characteristics:
        ''' 
        ''' LOW CAPACITY (<90% of DesignLoad):
        ''' → Need stronger soils (increase c, φ, Su)
        ''' 
        ''' HIGH CAPACITY (>110% of DesignLoad):
        ''' → Need weaker soils (decrease c, φ, Su)
        ''' 
        ''' NORMAL CAPACITY (98-102% when plunging, 85-115% otherwise) with settlement ratio below 0.95:
        ''' → Need stiffer soils (increase E) - model is too compressible
        ''' 
        ''' NORMAL CAPACITY (98-102% when plunging, 85-115% otherwise) with settlement ratio above 1.05:
        ''' → Need softer soils (decrease E) - model is too rigid
        ''' 
        ''' For non-plunging piles the slope error at 85% load is also used when the settlement ratio is good.
        ''' This evaluation sets flags that intelligently steer the adaptive refinement process.
        ''' </remarks>
        Public Shared Function EvaluateInitialSolution(ByRef PY As MOD_HelicalPileResults.PYresponse,
                                                       ByRef PYsettlement As MOD_HelicalPileResults.PYresponse,
                                                       ByRef IsPlungingFailure As Boolean,
                                                       ByRef UltimateGeotechPileResistance As Double,
                                                       ByVal PlungingBuffer As Double,
                                                       Optional ByVal matchingPoints As List(Of Dpoint) = Nothing,
                                                       Optional ByVal EngineeringLimits As List(Of Double) = Nothing) As InitialFitnessEvaluation
            ' Inside this method the name IsPlungingFailure is the Boolean parameter, which hides
            ' the detector function of the same name.
            Dim eval As New InitialFitnessEvaluation

            Dim PYcount As Integer = PYsettlement.P.GetUpperBound(0)
            ' Drops one trailing point whose settlement is exactly zero, trimming P and y together
            ' so their indices stay paired. The caller's PYsettlement sees the shortened arrays.
            ' Only one such point is removed.
            If PYsettlement.y(PYcount) = 0 And PYcount > 0 Then PYcount -= 1 : ReDim Preserve PYsettlement.P(PYcount) : ReDim Preserve PYsettlement.y(PYcount)
            Dim isTensionCase As Boolean = False
            ' Tension is inferred from the sign of the last remaining settlement, so this depends
            ' on the trim above.
            If PYsettlement.y(PYcount) < 0 Then isTensionCase = True

            eval.CapacityRatio = ReturnInitialRatio(PY, PYsettlement)

            If IsPlungingFailure Then
                Dim PUcnt = PYsettlement.P.GetUpperBound(0)
                ' When plunging, the ratio becomes |UltimateGeotechPileResistance| over the
                ' magnitude of the last test load. For example, 85 against 100 gives 0.85, which
                ' sets NeedsStronger.
                eval.CapacityRatio = Math.Abs(UltimateGeotechPileResistance) / Math.Abs(PYsettlement.P(PUcnt)) 'denominator is Qmin
            End If

            ' Calculate settlement fitness using CalculateSettlementFitness function
            Dim degfx = eval.CapacityRatio
            Dim settlementRatio = CalculateSettlementFitness(PY, PYsettlement, 0, degfx, IsPlungingFailure, UltimateGeotechPileResistance, PlungingBuffer, matchingPoints, EngineeringLimits, 0.03)
            ' SettlementError is zero when the settlement ratio is exactly 1.
            eval.SettlementError = settlementRatio - 1

            ' Calculate slope error at target capacity for stiffness guidance
            eval.SlopeError = 0.0
            If Not IsPlungingFailure Then ' Only calculate for non-plunging cases
                ' The band is taken from the magnitude of the last test load, not the largest one,
                ' and the same band is used for both curves.
                Dim actualMaxLoad As Double = Math.Abs(PYsettlement.P(PYsettlement.P.GetUpperBound(0)))

                ' Calculate stiffness at 85% using both actual and predicted PY curves
                ' CalculateStiffnessAt85PercentWithTension requires List(Of Dpoint), so convert arrays
                Dim actualData As New List(Of Dpoint)
                For i = 0 To PYsettlement.P.GetUpperBound(0)
                    actualData.Add(New Dpoint With {.X = PYsettlement.P(i), .Y = PYsettlement.y(i)})
                Next
                Dim predictedData As New List(Of Dpoint)
                For i = 0 To PY.P.GetUpperBound(0)
                    predictedData.Add(New Dpoint With {.X = PY.P(i), .Y = PY.y(i)})
                Next

                Dim actualStiffness As Double = CalculateStiffnessAt85PercentWithTension(actualData, actualMaxLoad, isTensionCase)
                Dim predictedStiffness As Double = CalculateStiffnessAt85PercentWithTension(predictedData, actualMaxLoad, isTensionCase)

                ' If either stiffness is near zero, SlopeError stays 0 and only the settlement
                ' ratio can steer the stiffness flags. For example, predicted 120 against actual
                ' 100 gives +0.2.
                If Math.Abs(actualStiffness) > 0.0001 AndAlso Math.Abs(predictedStiffness) > 0.0001 Then
                    ' Simple error: predicted stiffness vs actual stiffness
                    ' Positive = overpredicting stiffness (less conservative, boring log bearing too high), Negative = underpredicting stiffness (more conservative, boring log bearing too low or plunging predicted, or too many bottom plates on a really long pile)
                    eval.SlopeError = (Math.Abs(predictedStiffness) - Math.Abs(actualStiffness)) / Math.Abs(actualStiffness)

                    Console.WriteLine($"")
                    Console.WriteLine($"SLOPE/STIFFNESS ANALYSIS (85% zone):")
                    Console.WriteLine($"  Actual stiffness: {actualStiffness:F2}")
                    Console.WriteLine($"  Predicted stiffness: {predictedStiffness:F2}")
                    Console.WriteLine($"  Slope error: {eval.SlopeError:F4}")
                    If eval.SlopeError > 0 Then
                        Console.WriteLine($"  → Overpredicting stiffness (less conservative)")
                    ElseIf eval.SlopeError < 0 Then
                        Console.WriteLine($"  → Underpredicting stiffness (more conservative)")
                    Else
                        Console.WriteLine($"  → Perfect stiffness match")
                    End If
                Else
                    Console.WriteLine($"  Could not calculate stiffness (insufficient data in 85% zone)")
                End If

            End If

            Console.WriteLine($"")
            Console.WriteLine($"INITIAL SOLUTION EVALUATION:")
            Console.WriteLine($"  Capacity ratio: {eval.CapacityRatio:F4}")
            Console.WriteLine($"  Settlement fitness ratio: {settlementRatio:F4}")
            Console.WriteLine($"  Settlement error: {eval.SettlementError:F4}")
            Console.WriteLine($"  Slope error: {eval.SlopeError:F4}")
            Console.WriteLine($"  Is plunging: {IsPlungingFailure}")
            Console.WriteLine($"  Is tension: {isTensionCase}")

            ' Determine base direction flags from the capacity ratio
            ' CapacityRatio > 1.1 = too strong, < 0.9 = too weak
            eval.NeedsWeaker = eval.CapacityRatio > 1.1
            ' These flags come from capacity alone and are never cleared later. A non-plunging
            ' ratio between 0.85 and 0.9, or between 1.1 and 1.15, can therefore carry a strength
            ' flag and a stiffness flag together.
            eval.NeedsStronger = eval.CapacityRatio < 0.9

            ' Diagnose stiff vs soft settlement when capacity is good
            If IsPlungingFailure Then
                ' Plunging case: use settlement ratio for diagnosis
                If eval.CapacityRatio >= 0.98 AndAlso eval.CapacityRatio <= 1.02 Then ' only fine tune stiffness if pretty close
                    ' Reached only for a plunging ratio of 0.98 to 1.02. A plunging ratio between
                    ' 0.9 and 0.98, or between 1.02 and 1.1, gets no flag at all.
                    If settlementRatio < 0.95 Then
                        eval.NeedsStiffer = True
                        Console.WriteLine($"  DIAGNOSIS: Capacity OK, underpredicting (too soft) → INCREASE E")
                    ElseIf settlementRatio > 1.05 Then
                        eval.NeedsSofter = True
                        Console.WriteLine($"  DIAGNOSIS: Capacity OK, overpredicting (too stiff) → DECREASE E")
                    Else
                        Console.WriteLine($"  DIAGNOSIS: Both capacity and settlement are good!")
                    End If
                Else
                    If eval.NeedsStronger Then
                        Console.WriteLine($"  DIAGNOSIS: Need STRONGER soils (increase c, φ, Su)")
                    ElseIf eval.NeedsWeaker Then
                        Console.WriteLine($"  DIAGNOSIS: Need WEAKER soils (decrease c, φ, Su)")
                    End If
                End If

            Else
                ' Non-plunging case: use settlement ratio AND slope error for diagnosis
                ' If capacity is within 85% - 115% (+-15% range), use settlement and slope error to fine-tune stiffness
                If eval.CapacityRatio > 0.85 AndAlso eval.CapacityRatio < 1.15 Then
                    ' First check settlement ratio (overall stiffness)
                    If settlementRatio < 0.95 Then
                        ' The settlement ratio is checked first. The slope error at 85% load only
                        ' decides when that ratio is within 0.95 to 1.05 inclusive, and then only
                        ' beyond ±0.1.
                        eval.NeedsStiffer = True
                        Console.WriteLine($"  DIAGNOSIS: Underpredicting settlement (too soft) → INCREASE E")
                    ElseIf settlementRatio > 1.05 Then
                        eval.NeedsSofter = True
                        Console.WriteLine($"  DIAGNOSIS: Overpredicting settlement (too stiff) → DECREASE E")
                    ElseIf eval.SlopeError > 0.1 Then
                        ' If settlement ratio is good but slope shows overprediction, decrease stiffness
                        eval.NeedsSofter = True
                        Console.WriteLine($"  DIAGNOSIS: Slope overpredicting (too stiff at 85%) → DECREASE E")
                    ElseIf eval.SlopeError < -0.1 Then
                        ' If settlement ratio is good but slope shows underprediction, increase stiffness
                        eval.NeedsStiffer = True
                        Console.WriteLine($"  DIAGNOSIS: Slope underpredicting (too soft at 85%) → INCREASE E")
                    Else
                        Console.WriteLine($"  DIAGNOSIS: Settlement and slope within acceptable range")
                    End If
                Else
                    If eval.NeedsStronger Then
                        Console.WriteLine($"  DIAGNOSIS: Need STRONGER soils (increase c, φ, Su)")
                    ElseIf eval.NeedsWeaker Then
                        Console.WriteLine($"  DIAGNOSIS: Need WEAKER soils (decrease c, φ, Su)")
                    End If
                End If

            End If

            Console.WriteLine($"")
            Console.WriteLine($"  SUMMARY FLAGS:")
            Console.WriteLine($"    NeedsStronger: {eval.NeedsStronger}")
            Console.WriteLine($"    NeedsWeaker:   {eval.NeedsWeaker}")
            Console.WriteLine($"    NeedsStiffer:  {eval.NeedsStiffer}")
            Console.WriteLine($"    NeedsSofter:   {eval.NeedsSofter}")
            Console.WriteLine($"")

            Return eval
        End Function

        ' Calculate stiffness at 85% load with standardized ±5% zone
        Private Shared Function CalculateStiffnessAt85PercentWithTension(ByVal data As List(Of Dpoint),
                                                            ByVal maxLoad As Double, ByVal isTension As Boolean) As Double

            ' Standardized zone: 85%±5% (80%-90%) for all fitting methods
            Dim targetPercent As Double = 0.85
            ' The band is on |load|, so maxLoad must be positive; 200 gives 160 to 180. Returns 0
            ' when no stiffness can be found, and callers treat values near zero as unavailable.
            Dim zonePercent As Double = 0.05
            Dim lowerLoad As Double = maxLoad * (targetPercent - zonePercent)  ' 80%
            Dim upperLoad As Double = maxLoad * (targetPercent + zonePercent)  ' 90%

            Dim pointsInZone As New List(Of Dpoint)
            For Each p In data
                Dim absX = Math.Abs(p.X)
                If absX >= lowerLoad AndAlso absX <= upperLoad Then
                    pointsInZone.Add(p)
                End If
            Next

            ' Need at least 2 points for stiffness calculation
            If pointsInZone.Count < 2 Then
                ' If no points in zone, interpolate at the zone bounds
                If data.Count > 1 Then
                    ' load80 and load90 receive interpolated settlements at the band bounds.
                    Dim load80 As Double = 0.0
                    Dim load90 As Double = 0.0

                    ' Interpolate settlement at 80% and 90% load using absolute values
                    If Find_VALatX_Abs(data, lowerLoad, load80) AndAlso Find_VALatX_Abs(data, upperLoad, load90) Then
                        Dim dValueDelta As Double = upperLoad - lowerLoad ' Positive (90% - 80%)
                        Dim delL As Double = Math.Abs(load90) - Math.Abs(load80) ' Change in settlement magnitude

                        If Math.Abs(delL) > 0.0001 Then
                            Return dValueDelta / delL  ' Load difference / settlement difference
                        End If
                    End If

                    ' Fallback: use the last two points
                    Dim lastIndex As Integer = data.Count - 1
                    ' The fallback takes the last two points in list order, not sorted order, so
                    ' it can be negative if the final |load| is below the one before.
                    Dim fallbackDelVal As Double = Math.Abs(data(lastIndex).X) - Math.Abs(data(lastIndex - 1).X)
                    Dim fallbackDelL As Double = Math.Abs(data(lastIndex).Y) - Math.Abs(data(lastIndex - 1).Y)

                    If Math.Abs(fallbackDelL) > 0.0001 Then
                        Return fallbackDelVal / fallbackDelL
                    End If
                End If
                Return 0.0
            End If

            ' Sort by absolute load for stiffness calculation
            pointsInZone = pointsInZone.OrderBy(Function(p) Math.Abs(p.X)).ToList()

            ' Calculate secant stiffness across the zone: (Δload/Δsettlement)
            ' Use absolute values to ensure positive stiffness regardless of compression/tension sign convention
            Dim firstPoint = pointsInZone.First()
            ' Only the end points of the band enter the secant; points inside it are ignored.
            Dim lastPoint = pointsInZone.Last()

            Dim dValueDeltaCalc As Double = Math.Abs(lastPoint.X) - Math.Abs(firstPoint.X) ' Load change across the zone
            Dim deltaLCalc As Double = Math.Abs(lastPoint.Y) - Math.Abs(firstPoint.Y) ' Settlement change across the zone

            If Math.Abs(deltaLCalc) < 0.0001 Then
                Return 0.0  ' No meaningful settlement change, cannot calculate stiffness
            End If

            ' STIFFNESS CALCULATION: load change per unit settlement change
            Dim stiffnessAt85 As Double = dValueDeltaCalc / deltaLCalc

            Return stiffnessAt85
        End Function

        ' Find value at target abs(X) using linear interpolation on abs(X) values
        ' Works for both increasing and decreasing absolute X data
        ' Returns True if found, False if outside bounds
        Private Shared Function Find_VALatX_Abs(ByVal data As List(Of Dpoint), ByVal targetAbsX As Double, ByRef resultY As Double) As Boolean
            ' Unlike InterpolateSettlement this does not clamp. A target outside the |X| range
            ' returns False and leaves resultY unchanged.
            If data Is Nothing OrElse data.Count < 2 Then Return False

            ' Sort by absolute X value to ensure proper interpolation
            Dim sortedData = data.OrderBy(Function(p) Math.Abs(p.X)).ToList()

            ' Find the two points bracketing the target absolute X
            For i = 0 To sortedData.Count - 2
                Dim absX1 = Math.Abs(sortedData(i).X)
                Dim absX2 = Math.Abs(sortedData(i + 1).X)

                If targetAbsX >= absX1 AndAlso targetAbsX <= absX2 Then
                    ' Linear interpolation on absolute values
                    If Math.Abs(absX2 - absX1) < 0.0001 Then
                        ' Values are essentially equal, return first point's Y
                        resultY = sortedData(i).Y
                        Return True
                    Else
                        ' Linear interpolation of Y based on X value
                        Dim fraction As Double = (targetAbsX - absX1) / (absX2 - absX1)
                        ' Y keeps its sign; only X is taken as absolute.
                        resultY = sortedData(i).Y + fraction * (sortedData(i + 1).Y - sortedData(i).Y)
                        Return True
                    End If
                End If
            Next

            ' No bracketing pair found
            Return False
        End Function

    End Class

End Module
