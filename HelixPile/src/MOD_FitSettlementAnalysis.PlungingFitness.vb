' Scores how well a predicted load-settlement curve matches a measured plunging pile load test,
' with a compression scorer and a tension scorer that flips settlements to negative values. Each
' scorer builds weighted match points and reads the measured and predicted loads at each one
' through InterpolateLoadAtSettlement. The match points are the engineering limits below the
' plateau start, plus the plateau start and the target settlement, both pinned to the measured
' ultimate load. It then compares CalculateLocalStiffness slopes of the predicted curve at half
' the plateau start and at the target settlement, and penalizes a curve that does not soften
' enough. Both parts are blended into a FitnessResult whose Fitness is exactly 1.0 for zero load
' error and no penalty, with progress traced to the console throughout.
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms

Partial Module MOD_FitSettlementAnalysis
    Partial Public Class LoadTestFittingCalculator

        ' Calculates the fitness score for plunging curves with ratio-based verification
#Region "Directional Plunging - Compression value is negative"
#Region "Compression"

        ''' <summary>
        ''' Calculates directional plunging fitness with plateau information and ratio-based verification
        ''' Verifies that predicted curve actually plunges (stiffness drop) without arbitrary buffer settlements
        ''' Uses directional error: (predicted - actual) / normalizer (negative = underprediction of strength)
        ''' </summary>
        Private Shared Function CalculatePlungingFitnessWithPlateau(ByVal actualData As List(Of MODgraphs.Dpoint),
                                                               ByVal predictedData As List(Of MODgraphs.Dpoint),
                                                               ByVal plateauInfo As PlateauInfo,
                                                               ByVal targetSettlement As Double,
                                                               ByVal bufferSettlement As Double,
                                                               ByVal engineeringLimits As List(Of Double),
                                                               Optional ByVal PlungingVerificationWeight As Double = 0.2,
                                                               Optional ByVal NormalizeByUltimate As Boolean = True) As FitnessResult

            ' The result is flagged as plunging before any shape check runs; the outcome of the
            ' stiffness test lives in isActuallyPlunging and reaches the caller only through
            ' StiffnessRatio and DiagnosticMessage.
            Dim fitness As New FitnessResult
            fitness.IsPlunging = True
            ' The MatchPoint objects built below are added here as they are, so the caller sees
            ' the normalized weights, predicted loads and errors written onto them later.
            fitness.MatchPoints = New List(Of MatchPoint)

            ' Console output is a trace only; no returned value depends on it.
            Console.WriteLine("")
            Console.WriteLine("CALCULATING PLUNGING FITNESS (DIRECTIONAL RATIO):")
            Console.WriteLine($"PlungingVerificationWeight: {PlungingVerificationWeight:F2}")
            Console.WriteLine($"NormalizeByUltimate: {NormalizeByUltimate}")
            Console.WriteLine($"Target settlement for ultimate: {targetSettlement:F3}")
            Console.WriteLine($"Measured ultimate load: {plateauInfo.UltimateLoad:F1}")

            ' Build match points list (engineering limits + plateau start + target ultimate)
            ' NO BUFFER SETTLEMENTS - plunging is verified by curve shape, not arbitrary points

            Dim matchPoints As New List(Of MatchPoint)()
            Dim minSettlement As Integer = 1

            ' Add engineering limits (if defined and before plateau)
            If engineeringLimits IsNot Nothing AndAlso engineeringLimits.Count > 0 Then
                Console.WriteLine("")
                Console.WriteLine("Engineering settlement limits:")

                ' A limit is kept only when it lies strictly below the plateau start and the
                ' measured curve gives a positive load there; with a plateau start of 25, limits
                ' of 25 or 30 are skipped and 10 is kept if its load is above zero.
                For Each limit As Double In engineeringLimits
                    If limit < plateauInfo.PlateauStartSettlement Then
                        Dim actualLoadLim As Double = InterpolateLoadAtSettlement(actualData, limit)
                        ' A non-positive interpolated load drops the limit with no console line,
                        ' so fewer match points than limits can result.
                        If actualLoadLim > 0 Then
                            ' Engineering limits get a raw weight of 1.0, the lowest of the three
                            ' kinds, so the plateau start and target dominate after normalization.
                            matchPoints.Add(New MatchPoint() With {
                                                                .Settlement = limit,
                                                                .ActualLoad = actualLoadLim,
                                                                .Weight = 1.0,
                                                                .Description = $"Engineering limit {limit:F3}"
                                                            })
                            Console.WriteLine($"  Added match point at {limit:F3}: Load={actualLoadLim:F1}")
                            minSettlement += 1

                        End If
                    Else
                        Console.WriteLine($"  Skipped {limit:F3} (beyond plateau start at {plateauInfo.PlateauStartSettlement:F3})")
                    End If
                Next
            End If

            ' MANDATORY: Plateau start (4th critical point)
            matchPoints.Add(New MatchPoint() With {
                    .Settlement = plateauInfo.PlateauStartSettlement,
                    .ActualLoad = plateauInfo.UltimateLoad,
                    .Weight = 2.0,
                    .Description = "Plateau start (critical)"
                })
            ' The plateau start and target both use the measured ultimate load as their actual
            ' load, so the predicted curve is asked to reach that load by the plateau start and
            ' still hold it at the target settlement.
            Console.WriteLine($"  Added plateau start at {plateauInfo.PlateauStartSettlement:F3}: Load={plateauInfo.UltimateLoad:F1} (double weight)")

            ' MANDATORY: Target settlement (5th critical point for ultimate load)
            matchPoints.Add(New MatchPoint() With {
            .Settlement = targetSettlement,
            .ActualLoad = plateauInfo.UltimateLoad,
            .Weight = 2.5,
            .Description = "Target ultimate"
         })
            ' The target is appended last and the plateau start just before it; the diagnostic
            ' errors read further down depend on this order.
            Console.WriteLine($"  Added target settlement at {targetSettlement:F3}: Load={plateauInfo.UltimateLoad:F1} (highest weight)")

            ' Normalize weights to sum to 1.0
            Dim totalWeight As Double = matchPoints.Sum(Function(mp) mp.Weight)
            ' Raw weights are divided by their sum. Two kept limits give 1 + 1 + 2 + 2.5 = 6.5, so
            ' each limit weighs about 15.4%, the plateau start 30.8% and the target 38.5%. With no
            ' limits the split is 2/4.5 ≈ 44.4% and 2.5/4.5 ≈ 55.6%. The sum is never zero because
            ' the two mandatory points are always present.
            For Each mp As MatchPoint In matchPoints
                ' Weights are overwritten in place, so the raw 1.0, 2.0 and 2.5 values are gone
                ' after this loop.
                mp.Weight /= totalWeight
            Next

            Console.WriteLine("")
            Console.WriteLine("Normalized weights:")
            For Each mp As MatchPoint In matchPoints
                Console.WriteLine($"  {mp.Description} @ {mp.Settlement:F3}: Weight={mp.Weight:P1}")
            Next

            ' ====================================================================
            ' CALCULATE LOAD COMPONENT FROM MATCHING POINTS (DIRECTIONAL)
            ' ====================================================================

            Console.WriteLine("")
            Console.WriteLine("Matching point errors (directional):")

            ' Signed, weight-scaled sum of errors; overprediction at one point can cancel
            ' underprediction at another, so a zero here does not mean every point matched.
            Dim weightedSumLoad As Double = 0
            Dim maxAbsoluteError As Double = 0

            ' Only the predicted side is sampled here; each point's actual load was fixed when the
            ' point was built.
            For Each mp As MatchPoint In matchPoints
                ' Interpolate predicted load at this settlement
                mp.PredictedLoad = InterpolateLoadAtSettlement(predictedData, mp.Settlement)

                ' A point with a non-positive actual load, possible for the mandatory points when
                ' UltimateLoad is not positive, still gets its predicted load but no error. It
                ' adds nothing to the sum while keeping its share of the normalized weight.
                If mp.ActualLoad > 0 Then
                    ' Determine normalizer
                    Dim normalizer As Double
                    ' Normalizing by ultimate puts all points on one scale: with UltimateLoad 500,
                    ' a shortfall of 20 at an engineering limit counts −0.04; normalizing by the
                    ' point's own load makes the same shortfall at an actual load of 200 count
                    ' −0.10.
                    If NormalizeByUltimate Then
                        normalizer = plateauInfo.UltimateLoad
                    Else
                        normalizer = mp.ActualLoad
                    End If

                    ' DIRECTIONAL: (predicted - actual) / normalizer
                    mp.MyError = (mp.PredictedLoad - mp.ActualLoad) / normalizer

                    ' Signed contribution (no abs here)
                    weightedSumLoad += mp.Weight * mp.MyError

                    Console.WriteLine($"  {mp.Description}:")
                    Console.WriteLine($"    Settlement: {mp.Settlement:F3}")
                    Console.WriteLine($"    Actual load: {mp.ActualLoad:F1}")
                    Console.WriteLine($"    Predicted load: {mp.PredictedLoad:F1}")
                    Console.WriteLine($"    Normalizer: {normalizer:F1}")
                    Console.WriteLine($"    Directional error: {mp.MyError:F4} (weight: {mp.Weight:P1})")
                    Console.WriteLine($"    Weighted contribution: {(mp.Weight * mp.MyError):F4}")

                    ' Track for reporting only
                    maxAbsoluteError = Math.Max(maxAbsoluteError, Math.Abs(mp.MyError))
                End If

                ' Every point goes into the result, including those the positive-load check
                ' skipped.
                fitness.MatchPoints.Add(mp)
            Next

            Console.WriteLine("")
            Console.WriteLine($"Total load component: {weightedSumLoad:F4}")

            ' Set diagnostic error values (directional)
            fitness.Error_100 = If(matchPoints.Count > 0, matchPoints.Last().MyError, 0)
            ' Error_100 is the target point's error because it was added last; since the two
            ' mandatory points always exist, Error_75 is always the plateau-start error.
            fitness.Error_75 = If(matchPoints.Count > 1, matchPoints(matchPoints.Count - 2).MyError, 0)
            ' Count exceeds 2 only when at least one engineering limit was kept; index 0 is then
            ' the first kept limit in input order, otherwise Error_50 is 0.
            fitness.Error_50 = If(matchPoints.Count > 2, matchPoints(0).MyError, 0)

            ' ====================================================================
            ' CALCULATE PLUNGING VERIFICATION PENALTY
            ' ====================================================================

            Dim plungingPenalty As Double = 0
            ' Both start at the no-penalty, not-plunging values, which is what the
            ' skipped-verification branch leaves in place.
            Dim isActuallyPlunging As Boolean = False

            ' Calculate stiffness ratio: how much did stiffness drop from early to target?
            Dim earlyStiffness As Double = CalculateLocalStiffness(predictedData, targetSettlement)

            ' Use a point at ~50% of plateau start as early loading reference
            Dim earlySettlement As Double = plateauInfo.PlateauStartSettlement * 0.5
            ' earlyStiffness holds the predicted slope at the target settlement and
            ' referenceStiffness the slope at half the plateau start; a plateau start of 20
            ' samples the curve around 10.
            Dim referenceStiffness As Double = CalculateLocalStiffness(predictedData, earlySettlement)

            Console.WriteLine("")
            Console.WriteLine("Plunging verification:")
            Console.WriteLine($"  Predicted stiffness at 50% of plateau start: {referenceStiffness:F1}")
            Console.WriteLine($"  Predicted stiffness at target settlement: {earlyStiffness:F1}")

            ' A reference slope within 0.0001 of zero skips the check: no penalty, StiffnessRatio
            ' of 0, and isActuallyPlunging left False.
            If Math.Abs(referenceStiffness) > 0.0001 Then
                ' Stiffness ratio = ABS(target) / ABS(early)
                ' < 0.2 means stiffness dropped to < 20% of early value = plunging
                Dim stiffnessRatio As Double = Math.Abs(earlyStiffness) / Math.Abs(referenceStiffness)
                ' Absolute values make the ratio sign-free; a reference slope of 0.05 and a target
                ' slope of 0.02 give 0.4.
                fitness.StiffnessRatio = stiffnessRatio

                Console.WriteLine($"  Stiffness ratio (target/early): {stiffnessRatio:F3}")

                ' The cutoff is strict, so a ratio of exactly 0.2 takes the else branch, where the
                ' penalty works out to zero anyway.
                If stiffnessRatio < 0.2 Then
                    ' GOOD: Curve shows plunging
                    isActuallyPlunging = True
                    plungingPenalty = 0.0
                    Console.WriteLine($"  → Predicted curve IS plunging (stiffness dropped to {stiffnessRatio * 100:F1}%)")
                Else
                    ' BAD: Curve shows little/no plunging
                    ' Penalty goes from 0 (ratio=0.2) to -0.8 (ratio=1.0) and lower for higher ratios
                    isActuallyPlunging = False
                    ' The penalty has no lower bound: ratio 0.4 gives −0.2, and ratio 2.0 (steeper
                    ' slope at the target than early) gives −1.8.
                    plungingPenalty = -(stiffnessRatio - 0.2)
                    Console.WriteLine($"  → Predicted curve NOT plunging (still {stiffnessRatio * 100:F1}% of early stiffness)")
                    Console.WriteLine($"  → Plunging penalty: {plungingPenalty:F4}")
                End If
            Else
                ' Could not verify plunging - insufficient data
                Console.WriteLine($"  Could not verify plunging (insufficient early stiffness data)")
                ' A computed ratio is also exactly 0 when the target slope is 0, so StiffnessRatio
                ' alone cannot tell that case from a skipped check.
                fitness.StiffnessRatio = 0.0
            End If

            ' ====================================================================
            ' COMBINE: LOAD FORCE (PRIMARY) + PLUNGING PENALTY (SECONDARY)
            ' ====================================================================

            ' Weighted combination of load fitting and plunging verification
            ' Direction matters: positive error = more capacity, negative = less
            Dim loadComponent As Double = (1.0 - PlungingVerificationWeight) * weightedSumLoad
            ' With the default weight 0.2 the load sum is scaled by 0.8 and the penalty by 0.2; a
            ' weight of 0 ignores the shape check and 1 ignores the load errors.
            Dim plungingComponent As Double = PlungingVerificationWeight * plungingPenalty

            ' A weighted load sum of −0.03 and a penalty of −0.2 with weight 0.2 give 1 − 0.024 −
            ' 0.04 = 0.936. The penalty can only lower the score, while load errors move it either
            ' way.
            fitness.Fitness = 1.0 + loadComponent + plungingComponent

            Console.WriteLine("")
            Console.WriteLine("─────────────────────────────────────────────────────────")
            Console.WriteLine("DIRECTIONAL FITNESS CALCULATION:")
            Console.WriteLine($"  Load component:     {weightedSumLoad:F4} × {(1.0 - PlungingVerificationWeight):F2} = {loadComponent:F4}")
            Console.WriteLine($"  Plunging component: {plungingPenalty:F4} × {PlungingVerificationWeight:F2} = {plungingComponent:F4}")
            Console.WriteLine($"  FITNESS = 1.0 + {loadComponent:F4} + {plungingComponent:F4} = {fitness.Fitness:F4}")
            Console.WriteLine("")

            ' Interpretation
            If Math.Abs(fitness.Fitness - 1.0) < 0.02 Then
                ' Bands are tested in order: within 0.02 of 1 is excellent, above 1.1 over, below
                ' 0.9 under, and whatever remains is reported as slight; 0.936 from the example
                ' above prints slightly underpredicting by 6.4%.
                Console.WriteLine("  → Excellent match (within 2% of perfect)")
            ElseIf fitness.Fitness > 1.1 Then
                Console.WriteLine($"  → Overpredicting strength by {((fitness.Fitness - 1.0) * 100):F1}% - need weaker soils")
            ElseIf fitness.Fitness < 0.9 Then
                Console.WriteLine($"  → Underpredicting strength by {((1.0 - fitness.Fitness) * 100):F1}% - conservative (safer)")
            Else
                If fitness.Fitness > 1.0 Then
                    Console.WriteLine($"  → Slightly overpredicting by {((fitness.Fitness - 1.0) * 100):F1}%")
                Else
                    Console.WriteLine($"  → Slightly underpredicting by {((1.0 - fitness.Fitness) * 100):F1}% (safer)")
                End If
            End If

            ' This warning also prints when verification was skipped for lack of a reference
            ' slope, even though no penalty was applied.
            If Not isActuallyPlunging Then
                Console.WriteLine("  ⚠ WARNING: Predicted curve not showing plunging failure")
            End If

            ' Pass or fail depends only on the target point's own error, not on the blended
            ' fitness: a target prediction of 485 against 500, normalized by 500, gives −0.03 and
            ' passes however far off the other points are.
            fitness.PassedEndPointConstraint = (Math.Abs(fitness.Error_100) < 0.04)

            Console.WriteLine("")
            Console.WriteLine($"End point error: {fitness.Error_100:P2}")
            Console.WriteLine($"End point constraint (±4%): {If(fitness.PassedEndPointConstraint, "PASSED", "FAILED")}")
            Console.WriteLine($"Maximum absolute error: {maxAbsoluteError:P2}")
            Console.WriteLine("─────────────────────────────────────────────────────────")

            ' Summary string for the caller; it repeats the raw load sum, not the 0.8-scaled
            ' component.
            fitness.DiagnosticMessage = $"Plunging fitness: {fitness.Fitness:F4}, " &
                                       $"load: {weightedSumLoad:F3}, " &
                                       $"plunging: {If(isActuallyPlunging, "YES", "NO")}, " &
                                       $"{matchPoints.Count} match points"

            Return fitness

        End Function


#End Region

#Region "Tension"


        ''' <summary>
        ''' Calculates directional plunging fitness with plateau information and ratio-based verification
        ''' Verifies that predicted curve actually plunges (stiffness drop) without arbitrary buffer settlements
        ''' Uses directional error: (predicted - actual) / normalizer (negative = underprediction of strength)
        ''' </summary>
        Private Shared Function CalculatePlungingFitnessWithPlateauTension(ByVal actualData As List(Of MODgraphs.Dpoint),
                                                               ByVal predictedData As List(Of MODgraphs.Dpoint),
                                                               ByVal plateauInfo As PlateauInfo,
                                                               ByVal targetSettlement As Double,
                                                               ByVal bufferSettlement As Double,
                                                               ByVal engineeringLimits As List(Of Double),
                                                               Optional ByVal PlungingVerificationWeight As Double = 0.2,
                                                               Optional ByVal NormalizeByUltimate As Boolean = True) As FitnessResult

            ' The tension scorer repeats the compression steps with different signs. Engineering
            ' limits, the plateau start and the half-plateau reference settlement are negated
            ' before use. targetSettlement is used exactly as passed, so its sign is whatever the
            ' caller supplies.
            Dim fitness As New FitnessResult
            fitness.IsPlunging = True
            fitness.MatchPoints = New List(Of MatchPoint)

            Console.WriteLine("")
            Console.WriteLine("CALCULATING PLUNGING FITNESS - TENSION (DIRECTIONAL RATIO):")
            Console.WriteLine($"PlungingVerificationWeight: {PlungingVerificationWeight:F2}")
            Console.WriteLine($"NormalizeByUltimate: {NormalizeByUltimate}")
            Console.WriteLine($"Target settlement for ultimate: {targetSettlement:F3}")
            Console.WriteLine($"Measured ultimate load: {plateauInfo.UltimateLoad:F1}")

            ' Build match points list (engineering limits + plateau start + target ultimate)
            ' NO BUFFER SETTLEMENTS - plunging is verified by curve shape, not arbitrary points

            Dim matchPoints As New List(Of MatchPoint)()
            Dim minSettlement As Integer = 1

            ' Add engineering limits (if defined and before plateau)
            If engineeringLimits IsNot Nothing AndAlso engineeringLimits.Count > 0 Then
                Console.WriteLine("")
                Console.WriteLine("Engineering settlement limits:")

                For Each limit As Double In engineeringLimits
                    ' The test compares the limit and plateau start as passed, before negation:
                    ' with a plateau start of 25, a limit of 10 passes as 10 < 25 and is then
                    ' sampled at −10.
                    If limit < plateauInfo.PlateauStartSettlement Then
                        Dim actualLoadLim As Double = InterpolateLoadAtSettlement(actualData, -limit)
                        ' The measured load read at the negative settlement must still be positive
                        ' for the limit to be kept.
                        If actualLoadLim > 0 Then
                            ' Settlement is stored negated while Description keeps the unsigned
                            ' limit, so the two show opposite signs for the same point.
                            matchPoints.Add(New MatchPoint() With {
                                                                .Settlement = -limit,
                                                                .ActualLoad = actualLoadLim,
                                                                .Weight = 1.0,
                                                                .Description = $"Engineering limit {limit:F3}"
                                                            })
                            Console.WriteLine($"  Added match point at {-limit:F3}: Load={actualLoadLim:F1}")
                            minSettlement += 1

                        End If
                    Else
                        Console.WriteLine($"  Skipped {limit:F3} (beyond plateau start at {plateauInfo.PlateauStartSettlement:F3})")
                    End If
                Next
            End If

            ' MANDATORY: Plateau start (4th critical point)
            matchPoints.Add(New MatchPoint() With {
                        .Settlement = -plateauInfo.PlateauStartSettlement,
                        .ActualLoad = plateauInfo.UltimateLoad,
                        .Weight = 2.0,
                        .Description = "Plateau start (critical)"
                    })
            ' The plateau start settlement is negated, but its actual load stays the unsigned
            ' UltimateLoad.
            Console.WriteLine($"  Added plateau start at {-plateauInfo.PlateauStartSettlement:F3}: Load={plateauInfo.UltimateLoad:F1} (double weight)")

            ' MANDATORY: Target settlement (5th critical point for ultimate load)
            matchPoints.Add(New MatchPoint() With {
            .Settlement = targetSettlement,
            .ActualLoad = plateauInfo.UltimateLoad,
            .Weight = 2.5,
            .Description = "Target ultimate"
         })
            ' Unlike the other points, the target settlement goes in without negation.
            Console.WriteLine($"  Added target settlement at {targetSettlement:F3}: Load={plateauInfo.UltimateLoad:F1} (highest weight)")

            ' Normalize weights to sum to 1.0
            Dim totalWeight As Double = matchPoints.Sum(Function(mp) mp.Weight)
            ' Raw weights are the same as in compression, so the normalized shares match: 44.4%
            ' and 55.6% with no limits.
            For Each mp As MatchPoint In matchPoints
                mp.Weight /= totalWeight
            Next

            Console.WriteLine("")
            Console.WriteLine("Normalized weights:")
            For Each mp As MatchPoint In matchPoints
                Console.WriteLine($"  {mp.Description} @ {mp.Settlement:F3}: Weight={mp.Weight:P1}")
            Next

            ' ====================================================================
            ' CALCULATE LOAD COMPONENT FROM MATCHING POINTS (DIRECTIONAL)
            ' ====================================================================

            Console.WriteLine("")
            Console.WriteLine("Matching point errors (directional):")

            Dim weightedSumLoad As Double = 0
            Dim maxAbsoluteError As Double = 0

            ' Predicted loads are sampled at the signed settlements, so limits and plateau start
            ' are read on the negative side of the predicted curve.
            For Each mp As MatchPoint In matchPoints
                ' Interpolate predicted load at this settlement
                mp.PredictedLoad = InterpolateLoadAtSettlement(predictedData, mp.Settlement)

                ' As in compression, a non-positive actual load leaves the point without an error
                ' and outside the weighted sum.
                If mp.ActualLoad > 0 Then
                    ' Determine normalizer
                    Dim normalizer As Double
                    ' With ultimate normalization every error is measured against the single
                    ' unsigned UltimateLoad.
                    If NormalizeByUltimate Then
                        normalizer = plateauInfo.UltimateLoad
                    Else
                        normalizer = mp.ActualLoad
                    End If

                    ' DIRECTIONAL: (predicted - actual) / normalizer
                    mp.MyError = (mp.PredictedLoad - mp.ActualLoad) / normalizer

                    ' Signed contribution (no abs here)
                    weightedSumLoad += mp.Weight * mp.MyError

                    Console.WriteLine($"  {mp.Description}:")
                    Console.WriteLine($"    Settlement: {mp.Settlement:F3}")
                    Console.WriteLine($"    Actual load: {mp.ActualLoad:F1}")
                    Console.WriteLine($"    Predicted load: {mp.PredictedLoad:F1}")
                    Console.WriteLine($"    Normalizer: {normalizer:F1}")
                    Console.WriteLine($"    Directional error: {mp.MyError:F4} (weight: {mp.Weight:P1})")
                    Console.WriteLine($"    Weighted contribution: {(mp.Weight * mp.MyError):F4}")

                    ' Track for reporting only
                    maxAbsoluteError = Math.Max(maxAbsoluteError, Math.Abs(mp.MyError))
                End If

                ' Every point is returned, skipped or not.
                fitness.MatchPoints.Add(mp)
            Next

            Console.WriteLine("")
            Console.WriteLine($"Total load component: {weightedSumLoad:F4}")

            ' Set diagnostic error values (directional)
            fitness.Error_100 = If(matchPoints.Count > 0, matchPoints.Last().MyError, 0)
            ' The plateau-start point always sits second to last, so Error_75 is its error.
            fitness.Error_75 = If(matchPoints.Count > 1, matchPoints(matchPoints.Count - 2).MyError, 0)
            ' Error_50 is set only when at least one engineering limit survived.
            fitness.Error_50 = If(matchPoints.Count > 2, matchPoints(0).MyError, 0)

            ' ====================================================================
            ' CALCULATE PLUNGING VERIFICATION PENALTY
            ' ====================================================================

            Dim plungingPenalty As Double = 0
            Dim isActuallyPlunging As Boolean = False

            ' Calculate stiffness ratio: how much did stiffness drop from early to target?
            Dim earlyStiffness As Double = CalculateLocalStiffness(predictedData, targetSettlement)

            ' Use a point at ~50% of plateau start as early loading reference
            Dim earlySettlement As Double = -plateauInfo.PlateauStartSettlement * 0.5
            ' Plateau start 20 puts the reference slope at −10, while the target slope above was
            ' taken at targetSettlement exactly as passed.
            Dim referenceStiffness As Double = CalculateLocalStiffness(predictedData, earlySettlement)

            Console.WriteLine("")
            Console.WriteLine("Plunging verification:")
            Console.WriteLine($"  Predicted stiffness at 50% of plateau start: {referenceStiffness:F1}")
            Console.WriteLine($"  Predicted stiffness at target settlement: {earlyStiffness:F1}")

            ' Same 0.0001 guard: no reference slope means no penalty and a StiffnessRatio of 0.
            If Math.Abs(referenceStiffness) > 0.0001 Then
                ' Stiffness ratio = ABS(target) / ABS(early)
                ' < 0.2 means stiffness dropped to < 20% of early value = plunging
                Dim stiffnessRatio As Double = Math.Abs(earlyStiffness) / Math.Abs(referenceStiffness)
                ' Ratio uses absolute slopes, so the negative settlements do not flip its sign.
                fitness.StiffnessRatio = stiffnessRatio

                Console.WriteLine($"  Stiffness ratio (target/early): {stiffnessRatio:F3}")

                ' Same strict 0.2 cutoff as compression.
                If stiffnessRatio < 0.2 Then
                    ' GOOD: Curve shows plunging
                    isActuallyPlunging = True
                    plungingPenalty = 0.0
                    Console.WriteLine($"  → Predicted curve IS plunging (stiffness dropped to {stiffnessRatio * 100:F1}%)")
                Else
                    ' BAD: Curve shows little/no plunging
                    ' Penalty goes from 0 (ratio=0.2) to -0.8 (ratio=1.0) and lower for higher ratios
                    isActuallyPlunging = False
                    ' Ratio 0.6 gives a penalty of −0.4, or −0.08 after the default 0.2 weight.
                    plungingPenalty = -(stiffnessRatio - 0.2)
                    Console.WriteLine($"  → Predicted curve NOT plunging (still {stiffnessRatio * 100:F1}% of early stiffness)")
                    Console.WriteLine($"  → Plunging penalty: {plungingPenalty:F4}")
                End If
            Else
                ' Could not verify plunging - insufficient data
                Console.WriteLine($"  Could not verify plunging (insufficient early stiffness data)")
                ' As in compression, a zero slope at the target yields the same 0 ratio as this
                ' skipped case.
                fitness.StiffnessRatio = 0.0
            End If

            ' ====================================================================
            ' COMBINE: LOAD FORCE (PRIMARY) + PLUNGING PENALTY (SECONDARY)
            ' ====================================================================

            ' Weighted combination of load fitting and plunging verification
            ' Direction matters: positive error = more capacity, negative = less
            Dim loadComponent As Double = (1.0 - PlungingVerificationWeight) * weightedSumLoad
            ' Blending is identical to compression, so scores from both scorers sit on the same
            ' scale around 1.0.
            Dim plungingComponent As Double = PlungingVerificationWeight * plungingPenalty

            ' A fitness above 1 means the predicted loads overshoot the measured ones at the
            ' weighted points.
            fitness.Fitness = 1.0 + loadComponent + plungingComponent

            Console.WriteLine("")
            Console.WriteLine("─────────────────────────────────────────────────────────")
            Console.WriteLine("DIRECTIONAL FITNESS CALCULATION:")
            Console.WriteLine($"  Load component:     {weightedSumLoad:F4} × {(1.0 - PlungingVerificationWeight):F2} = {loadComponent:F4}")
            Console.WriteLine($"  Plunging component: {plungingPenalty:F4} × {PlungingVerificationWeight:F2} = {plungingComponent:F4}")
            Console.WriteLine($"  FITNESS = 1.0 + {loadComponent:F4} + {plungingComponent:F4} = {fitness.Fitness:F4}")
            Console.WriteLine("")

            ' Interpretation
            If Math.Abs(fitness.Fitness - 1.0) < 0.02 Then
                ' Same interpretation bands as compression: ±0.02 excellent, above 1.1 or below
                ' 0.9 large, the rest slight.
                Console.WriteLine("  → Excellent match (within 2% of perfect)")
            ElseIf fitness.Fitness > 1.1 Then
                Console.WriteLine($"  → Overpredicting strength by {((fitness.Fitness - 1.0) * 100):F1}% - need weaker soils")
            ElseIf fitness.Fitness < 0.9 Then
                Console.WriteLine($"  → Underpredicting strength by {((1.0 - fitness.Fitness) * 100):F1}% - conservative (safer)")
            Else
                If fitness.Fitness > 1.0 Then
                    Console.WriteLine($"  → Slightly overpredicting by {((fitness.Fitness - 1.0) * 100):F1}%")
                Else
                    Console.WriteLine($"  → Slightly underpredicting by {((1.0 - fitness.Fitness) * 100):F1}% (safer)")
                End If
            End If

            ' Printed both for a failed ratio test and for a skipped one.
            If Not isActuallyPlunging Then
                Console.WriteLine("  ⚠ WARNING: Predicted curve not showing plunging failure")
            End If

            ' The ±4% test again looks only at the target point's error.
            fitness.PassedEndPointConstraint = (Math.Abs(fitness.Error_100) < 0.04)

            Console.WriteLine("")
            Console.WriteLine($"End point error: {fitness.Error_100:P2}")
            Console.WriteLine($"End point constraint (±4%): {If(fitness.PassedEndPointConstraint, "PASSED", "FAILED")}")
            Console.WriteLine($"Maximum absolute error: {maxAbsoluteError:P2}")
            Console.WriteLine("─────────────────────────────────────────────────────────")

            ' The tension label in the message separates these results from compression runs in
            ' any shared log.
            fitness.DiagnosticMessage = $"Plunging fitness (tension): {fitness.Fitness:F4}, " &
                                       $"load: {weightedSumLoad:F3}, " &
                                       $"plunging: {If(isActuallyPlunging, "YES", "NO")}, " &
                                       $"{matchPoints.Count} match points"

            Return fitness

        End Function


#End Region

        ''' <summary>
        ''' Calculates local stiffness at a given settlement (or nearby point)
        ''' Stiffness = Δ(load) / Δ(settlement) in local region around target point
        ''' Used to verify if curve shows plunging
        ''' </summary>
        Private Shared Function CalculateLocalStiffness(ByVal data As List(Of MODgraphs.Dpoint),
                                                   ByVal targetSettlement As Double) As Double
            ' A missing or single-point curve returns 0, the same value as a flat segment; for the
            ' reference slope that skips the plunging check, and for the target slope it gives a
            ' ratio of 0, which counts as plunging.
            If data Is Nothing OrElse data.Count < 2 Then Return 0.0

            ' Sort data by settlement
            Dim sorted As List(Of MODgraphs.Dpoint) = data.OrderBy(Function(p) p.Y).ToList()

            ' Find the interval containing or near target settlement
            Dim idx1 As Integer = -1, idx2 As Integer = -1
            ' Points are ordered by ascending Y, and the target is compared with those Y values;
            ' the first adjacent pair that brackets it wins. With Y values 10, 20 and 30, a target
            ' of 20 takes the pair 10–20 because the bounds are inclusive.
            For i As Integer = 0 To sorted.Count - 2
                If targetSettlement >= sorted(i).Y AndAlso targetSettlement <= sorted(i + 1).Y Then
                    idx1 = i
                    idx2 = i + 1
                    Exit For
                ElseIf targetSettlement <= sorted(i).Y AndAlso targetSettlement >= sorted(i + 1).Y Then
                    idx1 = i
                    idx2 = i + 1
                    Exit For
                End If
            Next

            ' A target outside the data range falls back to the first segment when it lies at or
            ' below the first sorted value, and to the last segment otherwise.
            If idx1 < 0 Then
                ' Target outside range - use endpoints
                If targetSettlement <= sorted(0).Y Then
                    ' The first segment is used for a target at or below the smallest Y.
                    idx1 = 0
                    idx2 = 1
                Else
                    ' The last segment is used for a target above the largest Y, extrapolating its
                    ' slope.
                    idx1 = sorted.Count - 2
                    idx2 = sorted.Count - 1
                End If
            End If

            ' The segment ends are neighbours in Y order, not necessarily in the input order of
            ' the curve.
            Dim p1 As MODgraphs.Dpoint = sorted(idx1)
            Dim p2 As MODgraphs.Dpoint = sorted(idx2)

            ' Because of the ascending sort this difference is never negative, so the sign of the
            ' result follows the X change.
            Dim deltaLoad As Double = p2.Y - p1.Y
            Dim deltaSettlement As Double = p2.X - p1.X

            ' Near-equal Y values return 0 instead of dividing by a tiny number, which also covers
            ' repeated points.
            If Math.Abs(deltaLoad) < 0.0001 Then Return 0.0

            ' The result is the change in X per unit change in Y: points (2, 10) and (5, 20) with
            ' a target of 15 give 3 / 10 = 0.3.
            Return deltaSettlement / deltaLoad
        End Function

#End Region


    End Class


End Module
