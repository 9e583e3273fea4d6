Partial Module MOD_FitSettlementAnalysis
    Partial Public Class LoadTestFittingCalculator

        Public Shared Function EvaluateInitialSolution_OLD(ByRef PY As MOD_HelicalPileResults.PYresponse,
                                                ByRef PYsettlement As MOD_HelicalPileResults.PYresponse,
                                                ByRef IsPlungingFailure As Boolean,
                                                ByRef UltimateGeotechPileResistance As Double,
                                                ByVal PlungingBuffer As Double,
                                                Optional ByVal matchingPoints As List(Of MODgraphs.Dpoint) = Nothing,
                                                Optional ByVal EngineeringLimits As List(Of Double) = Nothing) As InitialFitnessEvaluation
            'this will return KEY point along the curve and where we can determine if it needs to be stiffer or not
            'returned values are diagnositc
            'check zero-settlement buffer:
            Dim result As New InitialFitnessEvaluation
            Dim IndexMax As Integer
            IndexMax = PYsettlement.P.GetUpperBound(0)
            ' A trailing zero-settlement point is dropped, but never the only one. The caller's
            ' PYsettlement comes back with both arrays one shorter. An empty array gives an upper
            ' bound of -1, and reading y(-1) throws.
            If PYsettlement.y(IndexMax) = 0 And IndexMax > 0 Then
                IndexMax -= 1
                ReDim Preserve PYsettlement.P(IndexMax)
                ReDim Preserve PYsettlement.y(IndexMax)
            End If
            Dim NegativeFailed As Boolean = False
            ' A negative final settlement reverses the softer/stiffer direction in both settlement
            ' branches below.
            If PYsettlement.y(IndexMax) < 0 Then
                NegativeFailed = True
            End If
            'get scaling based on on capacities 
            result.CapacityRatio = ReturnInitialRatio(PY, PYsettlement)
            'get settlement error and efficiency ratio
            If IsPlungingFailure Then 'look at the total settlement experinced or the geotechnical limits...
                Dim Total1 As Double
                Total1 = PYsettlement.P.GetUpperBound(0)
                ' Under plunging failure the capacity-based ratio is replaced by the geotechnical
                ' resistance over the last applied load. Absolute values make the sign convention
                ' irrelevant: 500 / 400 = 1.25. A zero last load gives Infinity or NaN, and NaN
                ' then fails every comparison, so no flag is set.
                result.CapacityRatio = Math.Abs(UltimateGeotechPileResistance) / Math.Abs(PYsettlement.P(Total1))
            End If
            Dim CurrentCapacityRatio As Double = result.CapacityRatio

            Dim CurrentSettlementError As Double
            CurrentSettlementError = CalculateSettlementFitness(PY, PYsettlement, 0, CurrentCapacityRatio, IsPlungingFailure, UltimateGeotechPileResistance, PlungingBuffer, matchingPoints, EngineeringLimits, 0.03)
            ' Fitness 1.0 maps to 0 and 0.7 maps to -0.3. The plunging branch still tests the
            ' uncentred value against 0.95 and 1.05.
            result.SettlementError = CurrentSettlementError - 1 'center it around zero for a consistent scale

            ' DECISION LOGIC HIERARCHY:
            ' 1. FIRST: Fix capacity with stronger/weaker soils
            ' 2. THEN: Fix settlement with softer/stiffer E values

            ' PHASE 1: Capacity is the primary concern
            result.NeedsWeaker = result.CapacityRatio > 1.1  ' Too much capacity, NEED WEAKER soils
            ' Ratios from 0.9 to 1.1 set neither flag. A plunging ratio between 0.9 and 0.98, or
            ' between 1.02 and 1.1, gets no flag and no diagnosis.
            result.NeedsStronger = result.CapacityRatio < 0.9  ' Too little capacity, NEED STRONGER soils

            ' PHASE 2: Settlement is secondary - only adjust E when capacity is reasonably good
            If IsPlungingFailure Then
                ' Only do settlement adjustments if capacity is reasonably close
                If result.CapacityRatio >= 0.98 AndAlso result.CapacityRatio <= 1.02 Then
                    ' Capacity is good, NOW we can fine-tune settlement using E values
                    If Not NegativeFailed Then
                        ' Settlement is tuned here only when the ratio is within 0.98 to 1.02, a
                        ' tighter band than the strength flags use.
                        If CurrentSettlementError < 0.95 Then
                            result.NeedsSofter = True ' Only then ask for softer, if too stiff
                            Console.WriteLine("  DIAGNOSIS: Capacity OK, settlement too stiff → DECREASE E")
                        ElseIf CurrentSettlementError > 1.05 Then
                            result.NeedsStiffer = True ' Only then ask for stiffer if too soft
                            Console.WriteLine("  DIAGNOSIS: Capacity OK, settlement too soft → INCREASE E")
                        Else
                            Console.WriteLine("  DIAGNOSIS: Both capacity and settlement are good!")
                        End If
                    Else
                        If CurrentSettlementError < 0.95 Then
                            result.NeedsStiffer = True
                            Console.WriteLine("  DIAGNOSIS: Capacity OK, settlement too stiff → DECREASE E")
                        ElseIf CurrentSettlementError > 1.05 Then
                            result.NeedsSofter = True
                            Console.WriteLine("  DIAGNOSIS: Capacity OK, settlement too soft → INCREASE E")
                        Else
                            Console.WriteLine("  DIAGNOSIS: Both capacity and settlement are good!")
                        End If
                    End If
                Else
                    ' Capacity is NOT good - IGNORE SETTLEMENT, FOCUS ON CAPACITY
                    If result.NeedsStronger Then
                        Console.WriteLine("  DIAGNOSIS: Need STRONGER soils (increase c, φ, Su)")
                    ElseIf result.NeedsWeaker Then
                        Console.WriteLine("  DIAGNOSIS: Need WEAKER soils (decrease c, φ, Su)")
                    End If
                    ' DO NOT set NeedsSofter/NeedsStiffer - focus only on capacity!
                End If
            Else
                ' Settlement-controlled case
                If result.CapacityRatio > 0.85 AndAlso result.CapacityRatio < 1.15 Then
                    ' This branch acts only when the ratio is strictly between 0.85 and 1.15 and
                    ' the fitness lies outside 0.6 to 1.4.
                    If Math.Abs(result.SettlementError) > 0.4 Then
                        If Not NegativeFailed Then
                            If result.SettlementError < 0 Then
                                result.NeedsSofter = True ' Model too stiff → NEEDS SOFTER
                                Console.WriteLine("  DIAGNOSIS: Settlement error negative → TOO STIFF, decrease E")
                            Else
                                result.NeedsStiffer = True ' Model too soft → NEEDS STIFFER
                                Console.WriteLine("  DIAGNOSIS: Settlement error positive → TOO SOFT, increase E")
                            End If
                        Else
                            If result.SettlementError < 0 Then
                                result.NeedsStiffer = True ' Model too soft → NEEDS STIFFER
                                Console.WriteLine("  DIAGNOSIS: Settlement error negative → TOO SOFT, increase E")
                            Else
                                result.NeedsSofter = True ' Model too stiff → NEEDS SOFTER
                                Console.WriteLine("  DIAGNOSIS: Settlement error positive → TOO STIFF, decrease E")
                            End If
                        End If
                    End If
                End If
            End If
            Return result
        End Function
    End Class

End Module
