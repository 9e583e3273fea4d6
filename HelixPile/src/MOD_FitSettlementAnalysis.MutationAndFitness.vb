' Tunes the soil parameters of a pile model so that its computed load–settlement curve matches a
' measured load test, and scores each candidate. CalculateSettlementFitness calls
' FindUltimatePlateauStart to find a load plateau at the end of the test curve, which tells
' plunging behaviour apart from hardening behaviour. It then reads a predicted/measured capacity
' ratio, writes that ratio back through a ByRef argument and returns a fitness value in which
' lower is better. Mutate reads a ratio in the same sense: above 1 means the model is too strong,
' below 1 means too weak. It randomly scales and shifts strength, stiffness, friction and
' strain-softening values of the chosen soils, and it only lets them fall when the ratio is high
' and only rise when the ratio is low. ReturnInitialRatio gives a starting ratio by interpolating
' both curves at a shared displacement, using FindNearestIndex and InterpolateValue.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.Utils.Serializing
Imports HelixPile.LinearSubgradeReactionSoils_HDSD08
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_LinearSubgradeSoilsMove
Imports HelixPile.MOD_PY_Analysis
Imports HelixPile.MODgraphs
Imports HelixPile.ModMain
Imports HelixPile.MODsoils
Imports HelixPile.MODstructure
Imports HelixPile.Mod_Math
Imports Microsoft.Office.Interop
Imports Newtonsoft.Json
Imports System.Runtime.ConstrainedExecution
Imports System.Text.Json
Imports ZedGraph


Partial Module MOD_FitSettlementAnalysis

    Partial Public Class LoadTestFittingCalculator
        ''' <summary>
        '''  Mutation operator with plunging awareness
        ''' </summary>
        Private Sub Mutate(soils As List(Of Soil), MyB As Boring, DS As DesignSection, stageNum As Integer, pileBaseElevation As Double, random As Random, mutationRate As Double, adaptiveStep As Double, Optional currentRatio As Double = -1, Optional acceptableRange As Double = 0.01, Optional soilIndexes As List(Of Integer) = Nothing)
            ' Determine mutation direction based on current performance
            Dim isOverPredicting As Boolean = False
            ' Both flags stay False when no ratio is given or when the ratio lies inside the
            ' acceptable band. In that case the scaled factors below mutate in either direction.
            Dim isUnderPredicting As Boolean = False
            ' Only the over-predicting branch of getScaledFactor reads this value. There it acts
            ' as a floor on how far one mutation may shrink a property.
            Dim mutationFactor As Double = 1.0

            ' The default currentRatio of -1 switches direction control off. With acceptableRange
            ' 0.01, a ratio of 1.25 is over-predicting and gives mutationFactor Max(0.5, 0.8) =
            ' 0.8. A ratio of 3 is clamped to 0.5. A ratio of 0.7 is under-predicting.
            If currentRatio > 0 Then
                If currentRatio > (1.0 + acceptableRange) Then
                    isOverPredicting = True
                    ' Target model needs to be weaker (reduce strength)
                    mutationFactor = Math.Max(0.5, 1.0 / currentRatio)
                ElseIf currentRatio < (1.0 - acceptableRange) Then
                    isUnderPredicting = True
                    ' Target model needs to be stronger (increase strength)
                    mutationFactor = Math.Min(2.0, currentRatio)
                End If
            End If

            ' Collect soils at TUNING LOCATIONS, not just pile base
            Dim tuningSoilIndexes As New Dictionary(Of Integer, Integer)
            ' Both the key and the value are the soil index, so an index listed twice collapses
            ' into one entry and that soil is mutated once per call.
            If soilIndexes IsNot Nothing Then

                ' Use provided soil indexes
                For Each layerIndx As Integer In soilIndexes
                    ' Indexes outside the soil list are skipped without any error.
                    If layerIndx >= 0 AndAlso layerIndx < soils.Count Then
                        ' Only soils flagged UseInVariation may change. Every other layer keeps
                        ' its values even when it is listed.
                        If soils(layerIndx).UseInVariation Then
                            tuningSoilIndexes(layerIndx) = layerIndx
                        End If
                    End If
                Next
            Else
                ' Scan elevations up to above the pile base using LayerAt_XYZ_Simple
                Dim dElevationTuning As Double = pileBaseElevation + If(GeneralInfo.UnitSystem = 1, 10, 3)
                ' The scan runs from elevation 0 to 10 units past the pile base when the unit
                ' system is 1, and 3 units past it otherwise, in 0.5 steps. For example, a base of
                ' 20 with unit system 1 samples z = 0, 0.5, …, 30, which is 61 probes.
                Dim dElevationTuningStart As Double = 0.5

                For z As Double = 0 To dElevationTuning Step dElevationTuningStart
                    Dim layerIndx As Integer = LayerAt_XYZ_Simple(0, 0, z, MyB, Nothing)

                    ' Only positive layer indexes returned by LayerAt_XYZ_Simple are used, so a
                    ' result of 0 or less adds nothing.
                    If layerIndx > 0 Then
                        ' The boring layer is mapped to its entry in the soils list through
                        ' LayerIndx, and range and UseInVariation are checked on that soil index.
                        Dim actualLayerIndx As Integer = MyB.MyLayers(layerIndx).LayerIndx

                        If actualLayerIndx >= 0 AndAlso actualLayerIndx < soils.Count Then
                            If soils(actualLayerIndx).UseInVariation Then
                                ' Keying by soil index means a soil that appears in several boring
                                ' layers is mutated only once. The value keeps the last boring
                                ' layer index where that soil was found.
                                tuningSoilIndexes(actualLayerIndx) = layerIndx
                            End If
                        End If
                    End If
                Next
            End If

            ' MUTATION LOOP: Apply mutations to soils at ALL tuning locations
            For Each kvp As KeyValuePair(Of Integer, Integer) In tuningSoilIndexes
                Dim layerIndx As Integer = kvp.Key
                Dim layerIndxLocation As Integer = kvp.Value
                Dim p As Soil = soils(layerIndx)


                ' Mutation bounds
                Dim undrainedAnalysis As Integer = DS.Stages(stageNum).UndrainedAnalysis
                ' These floors and ranges are in base unit system 1. They are rebuilt for every
                ' soil because the rock branch below overrides some of them.
                Dim Su_Min As Double = 5.0
                Dim E_Min As Double = 60
                Dim E_MinRock As Double = 60
                Dim c_min As Double = 0
                Dim FR_min As Double = 6
                Dim FR_max As Double = 48
                Dim m_min As Double = 0.2
                Dim m_max As Double = 1.0
                Dim BondMin As Double = 5
                Dim QuMin As Double = 1.0

                ' For rock, the E floor becomes 500, the c floor 100 and the friction floor 20.
                ' E_MinRock is also the E floor used for the drained cohesive, sand, silt, gravel
                ' and default cases, where it stays at 60 unless the soil is rock.
                If p.SoilType = SoilType.Rock Then
                    E_MinRock = 500
                    c_min = 100
                    FR_min = 20
                End If

                ' Unit system adjustments
                If DS.ProjectInfo.UnitSystem > 1 Then
                    ' The floors that carry units are converted from system 1 to the project
                    ' system. FR_min, FR_max, m_min, m_max and c_min are not touched by this
                    ' block.
                    Dim UC As UnitConversion = DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
                    Su_Min *= UC.c
                    E_Min *= UC.S
                    E_MinRock *= UC.S
                    BondMin *= UC.PR
                    QuMin *= UC.S
                End If

                ' The lambda draws a uniform factor around 1 and, when directional and a ratio
                ' exists, bends it toward the needed direction. When over-predicting, it is
                ' clamped to [mutationFactor, 1]. For example, ratio 1.1 gives mutationFactor
                ' 0.909, so with maxChange 0.15 a draw of 0.87 becomes 0.909 and a draw of 1.10
                ' becomes 1.0. When under-predicting, any draw below 1 is raised to 1, so the
                ' property never drops.
                Dim getScaledFactor As Func(Of Random, Double, Boolean, Double) =
                    Function(rnd As Random, maxChange As Double, directional As Boolean) As Double
                        Dim factor As Double = GetMutationFactor(rnd, maxChange)
                        If directional AndAlso currentRatio > 0 Then
                            If isOverPredicting Then
                                factor = Math.Max(mutationFactor, Math.Min(factor, 1.0))
                            ElseIf isUnderPredicting Then
                                factor = Math.Max(factor, 1.0)
                            End If
                        End If
                        ' If no direction applies, the raw factor from GetMutationFactor is
                        ' returned unchanged and may go either way by up to maxChange.
                        Return factor
                    End Function

                ' Mutate soil at THIS LAYER LOCATION
                Select Case p.SoilType
                    ' Cohesive soil mutates different property sets depending on whether this
                    ' stage treats it as undrained. Each property gets its own independent roll
                    ' against mutationRate.
                    Case SoilType.Cohesive
                        ' In the undrained state only Su and E change, each by up to ±15% and each
                        ' bounded below by its converted floor.
                        If p.IsUndrainedState(undrainedAnalysis) Then
                            If random.NextDouble() < mutationRate Then
                                ' TUNING MUTATION: Stronger adjustment
                                p.Su = Math.Max(Su_Min, p.Su * getScaledFactor(random, 0.15, True))
                            End If
                            If random.NextDouble() < mutationRate Then
                                ' TUNING MUTATION: Stronger adjustment
                                p.E = Math.Max(E_Min, p.E * getScaledFactor(random, 0.15, True))
                            End If
                        Else
                            ' In the drained state c, FR and E may change. A multiplicative step
                            ' cannot move a zero c, so a zero c is handled by its own 10% roll
                            ' that only fires when under-predicting.
                            If random.NextDouble() < mutationRate Then
                                ' TUNING MUTATION: Strong adjustment
                                If p.c = 0 Then
                                    ' Zero cohesion: introduce if under-predicting
                                    p.c = If(random.NextDouble() < 0.1 AndAlso isUnderPredicting, c_min * 10, 0)
                                Else
                                    ' A nonzero c moves by up to ±20% with direction bias and is
                                    ' bounded below by c_min.
                                    p.c = Math.Max(c_min, p.c * getScaledFactor(random, 0.2, True))
                                End If
                            End If
                            ' Friction angle moves additively, not multiplicatively. It drops by
                            ' up to 3 when over-predicting, rises by up to 3 when
                            ' under-predicting, or moves ±3 otherwise, and is clamped to [FR_min,
                            ' FR_max]. For example, FR 30, over-predicting, with a draw of 0.5
                            ' gives 28.5.
                            If random.NextDouble() < mutationRate Then
                                ' TUNING MUTATION: Strong adjustment based on strain level
                                If isOverPredicting Then
                                    p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR - 3 * random.NextDouble()))
                                ElseIf isUnderPredicting Then
                                    p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + 3 * random.NextDouble()))
                                Else
                                    p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + (random.NextDouble() - 0.5) * 6))
                                End If
                            End If
                            ' The drained cohesive E uses E_MinRock as its floor, which for a
                            ' non-rock soil is the same 60 (converted) as E_Min.
                            If random.NextDouble() < mutationRate Then
                                ' TUNING MUTATION: Stronger adjustment
                                p.E = Math.Max(E_MinRock, p.E * getScaledFactor(random, 0.15, True))
                            End If
                        End If
                        ' The exponent m applies in both states and is scaled by an undirected
                        ' ±10% factor, then clamped to [0.2, 1.0]. For example, 0.95 × 1.08 =
                        ' 1.026, which is clamped to 1.0.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Larger exponent adjustment
                            p.m = Math.Max(m_min, Math.Min(m_max, p.m * GetMutationFactor(random, 0.1)))
                        End If

                    ' Rock mutates bond, E, c, friction and RockQu, all with direction bias except
                    ' where noted. Its friction steps are smaller, at most 2 per mutation.
                    Case SoilType.Rock
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.Bond = Math.Max(BondMin, p.Bond * getScaledFactor(random, 0.15, True))
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.E = Math.Max(E_MinRock, p.E * getScaledFactor(random, 0.15, True))
                        End If
                        ' The rock cohesion floor is c_min, which the rock override set to 100.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.c = Math.Max(c_min, p.c * getScaledFactor(random, 0.15, True))
                        End If
                        ' Rock friction stays within [20, 48]. For example, FR 21,
                        ' over-predicting, with a draw of 0.9 gives 19.2, which is clamped to 20.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Strain level based adjustment
                            If isOverPredicting Then
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR - 2 * random.NextDouble()))
                            ElseIf isUnderPredicting Then
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + 2 * random.NextDouble()))
                            Else
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + (random.NextDouble() - 0.5) * 4))
                            End If
                        End If
                        ' RockQu is bounded below by QuMin, converted with the same factor used
                        ' for stiffness.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.RockQu = Math.Max(QuMin, p.RockQu * getScaledFactor(random, 0.15, True))
                        End If

                    ' Sand follows the default pattern, but its friction floor is the literal 28
                    ' instead of FR_min.
                    Case SoilType.Sand
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Strong adjustment
                            If p.c = 0 Then
                                p.c = If(random.NextDouble() < 0.1 AndAlso isUnderPredicting, c_min * 5, 0)
                            Else
                                p.c = Math.Max(c_min, p.c * getScaledFactor(random, 0.2, True))
                            End If
                        End If
                        ' For example, FR 29, over-predicting, with a draw of 0.9 gives 26.3,
                        ' which is raised to the sand floor of 28.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Strong adjustment based on prediction
                            If isOverPredicting Then
                                p.FR = Math.Max(28, Math.Min(FR_max, p.FR - 3 * random.NextDouble()))
                            ElseIf isUnderPredicting Then
                                p.FR = Math.Max(28, Math.Min(FR_max, p.FR + 3 * random.NextDouble()))
                            Else
                                p.FR = Math.Max(28, Math.Min(FR_max, p.FR + (random.NextDouble() - 0.5) * 6))
                            End If
                        End If
                        ' The sand E floor is E_MinRock, which is 60 (converted) for a non-rock
                        ' soil.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.E = Math.Max(E_MinRock, p.E * getScaledFactor(random, 0.15, True))
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Larger exponent adjustment
                            p.m = Math.Max(m_min, Math.Min(m_max, p.m * GetMutationFactor(random, 0.1)))
                        End If

                    ' Loose silt scales c directly with no zero special case, so a zero c stays
                    ' zero here.
                    Case SoilType.SiltLoose
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.c = Math.Max(c_min, p.c * getScaledFactor(random, 0.15, True))
                        End If
                        ' Silt friction follows the same ±3 rules and [FR_min, FR_max] clamp as
                        ' the default case.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Strain-dependent adjustment
                            If isOverPredicting Then
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR - 3 * random.NextDouble()))
                            ElseIf isUnderPredicting Then
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + 3 * random.NextDouble()))
                            Else
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + (random.NextDouble() - 0.5) * 6))
                            End If
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.E = Math.Max(E_MinRock, p.E * getScaledFactor(random, 0.15, True))
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Larger exponent adjustment
                            p.m = Math.Max(m_min, Math.Min(m_max, p.m * GetMutationFactor(random, 0.1)))
                        End If

                    ' Gravel matches sand except that its friction floor is 30.
                    Case SoilType.Gravel
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Strong adjustment
                            If p.c = 0 Then
                                p.c = If(random.NextDouble() < 0.1 AndAlso isUnderPredicting, c_min * 5, 0)
                            Else
                                p.c = Math.Max(c_min, p.c * getScaledFactor(random, 0.2, True))
                            End If
                        End If
                        ' For example, FR 31, over-predicting, with a draw of 0.6 gives 29.2,
                        ' which is raised to 30.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Strong adjustment based on prediction
                            If isOverPredicting Then
                                p.FR = Math.Max(30, Math.Min(FR_max, p.FR - 3 * random.NextDouble()))
                            ElseIf isUnderPredicting Then
                                p.FR = Math.Max(30, Math.Min(FR_max, p.FR + 3 * random.NextDouble()))
                            Else
                                p.FR = Math.Max(30, Math.Min(FR_max, p.FR + (random.NextDouble() - 0.5) * 6))
                            End If
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.E = Math.Max(E_MinRock, p.E * getScaledFactor(random, 0.15, True))
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Larger exponent adjustment
                            p.m = Math.Max(m_min, Math.Min(m_max, p.m * GetMutationFactor(random, 0.1)))
                        End If

                    ' Stiff saprolite uses the literal floors 5 for c and 1000 for E. These values
                    ' do not go through the unit conversion above, unlike the named floors.
                    Case SoilType.SaprolitStiff
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.c = Math.Max(5, p.c * getScaledFactor(random, 0.15, True))
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Strain-dependent adjustment
                            If isOverPredicting Then
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR - 3 * random.NextDouble()))
                            ElseIf isUnderPredicting Then
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + 3 * random.NextDouble()))
                            Else
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + (random.NextDouble() - 0.5) * 6))
                            End If
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.E = Math.Max(1000, p.E * getScaledFactor(random, 0.15, True))
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Larger exponent adjustment
                            p.m = Math.Max(m_min, Math.Min(m_max, p.m * GetMutationFactor(random, 0.1)))
                        End If
                        ' Saprolite also mutates RockQu, with the same QuMin floor as rock.
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.RockQu = Math.Max(QuMin, p.RockQu * getScaledFactor(random, 0.15, True))
                        End If

                    ' Any other soil type follows the sand pattern, but with the general friction
                    ' floor FR_min.
                    Case Else
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Default strong adjustment
                            If p.c = 0 Then
                                p.c = If(random.NextDouble() < 0.1 AndAlso isUnderPredicting, c_min * 5, 0)
                            Else
                                p.c = Math.Max(c_min, p.c * getScaledFactor(random, 0.2, True))
                            End If
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Strain-based adjustment
                            If isOverPredicting Then
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR - 3 * random.NextDouble()))
                            ElseIf isUnderPredicting Then
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + 3 * random.NextDouble()))
                            Else
                                p.FR = Math.Max(FR_min, Math.Min(FR_max, p.FR + (random.NextDouble() - 0.5) * 6))
                            End If
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Stronger adjustment
                            p.E = Math.Max(E_MinRock, p.E * getScaledFactor(random, 0.15, True))
                        End If
                        If random.NextDouble() < mutationRate Then
                            ' TUNING MUTATION: Larger exponent adjustment
                            p.m = Math.Max(m_min, Math.Min(m_max, p.m * GetMutationFactor(random, 0.1)))
                        End If
                End Select

                ' Strain softening mutations
                If p.UseStrainSoftening Then
                    ' Strain-softening values are mutated for any soil type with this flag, always
                    ' without direction bias. ePeak is updated before eResidual so that the
                    ' residual floor uses the new peak. For example, ePeak 2.0 forces eResidual to
                    ' at least 3.0.
                    If random.NextDouble() < mutationRate Then
                        ' TUNING MUTATION: Larger adjustment
                        p.ePeak = Math.Max(0.5, p.ePeak * GetMutationFactor(random, 0.1))
                    End If
                    If random.NextDouble() < mutationRate Then
                        ' TUNING MUTATION: Larger adjustment
                        p.eResidual = Math.Max(p.ePeak + 1.0, p.eResidual * GetMutationFactor(random, 0.1))
                    End If
                    ' RatioResidualReduce is scaled by up to ±10% and kept within [0.1, 0.9].
                    If random.NextDouble() < mutationRate Then
                        ' TUNING MUTATION: Larger adjustment
                        p.RatioResidualReduce = Math.Max(0.1, Math.Min(0.9, p.RatioResidualReduce * GetMutationFactor(random, 0.1)))
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' NextDouble lies in [0, 1), so the factor is uniform in [1 − maxChange, 1 + maxChange).
        ''' For example, maxChange 0.15 and a draw of 0.75 give 1.075.
        ''' </summary>
        Private Function GetMutationFactor(random As Random, maxChange As Double) As Double
            Return 1.0 + (2.0 * random.NextDouble() - 1.0) * maxChange
        End Function

        ''' <summary>
        ''' This is the Box–Muller transform using the sine branch. Subtracting from 1 turns the [0,
        ''' 1) draws into (0, 1], so Math.Log never receives zero.
        ''' </summary>
        Private Function RandomGaussian(random As Random, mean As Double, stdDev As Double) As Double
            Dim u1 As Double = 1.0 - random.NextDouble()
            Dim u2 As Double = 1.0 - random.NextDouble()
            Dim z As Double = Math.Sqrt(-2.0 * Math.Log(u1)) * Math.Sin(2.0 * Math.PI * u2)
            Return mean + stdDev * z
        End Function


        ''' <summary>
        ''' The nearest sample picks the bracketing segment, and InterpolateValue then interpolates
        ''' linearly, or extrapolates along an end segment when the target lies outside the curve.
        ''' </summary>
        Private Shared Function FindLoadAtDisplacement(y() As Double, P() As Double, targetY As Double) As Double
            Dim nearestIndex As Integer = FindNearestIndex(y, targetY)
            Return InterpolateValue(y, P, targetY, nearestIndex)
        End Function
        ''' <summary>
        ''' Internal calculator for initial settlement ratio based on plateau detection
        ''' </summary>
        Private Shared Function ReturnInitialRatio(ByRef PY As PYresponse, PYsettlement As PYresponse) As Double
            ' The value -1 is the "no usable ratio" result, and the caller in this file returns it
            ' too.
            Dim initialRatio As Double = -1
            Dim plateauSettlementStartOfPile As Double
            Dim ultimateLoadTestStage As Integer
            ' The last entry of the test curve is its final stage, and its settlement serves as
            ' the test's end displacement.
            ultimateLoadTestStage = PYsettlement.P.GetUpperBound(0)
            Dim ultimateLoadTestPlusly As Double = PYsettlement.P(ultimateLoadTestStage)
            plateauSettlementStartOfPile = PYsettlement.y(ultimateLoadTestStage)
            ' plateauLoadPile holds the model's largest displacement, not a load. For a test that
            ' ends at a negative settlement, the most negative displacement is used instead.
            Dim plateauLoadPile As Double = Array_FindMax(PY.y)
            Dim ultimateLoadPile As Double = Array_FindMax(PY.P)
            If PYsettlement.y(ultimateLoadTestStage) < 0 Then
                plateauLoadPile = Array_FindMin(PY.y)
            End If

            ' Determine which comparison makes most sense based on available data
            Dim initialLoadLoadTestOfPileDisplacement As Double
            Dim initialLoadPileOfLoadTestDisplacement As Double

            ' The smaller of the two end displacements is chosen, so that both curves are read
            ' inside or near their range. For example, a model maximum of 0.8 against a test end
            ' of 1.2 reads both loads at 0.8.
            If Math.Abs(plateauLoadPile) <= Math.Abs(plateauSettlementStartOfPile) Then
                ' Use pile plateau settlement - interpolate test load at that settlement
                Dim indexNearestPlunging As Integer = FindNearestIndex(PYsettlement.y, plateauLoadPile)
                ' This reads the test load at the model's end displacement, and the model load at
                ' that same displacement.
                initialLoadLoadTestOfPileDisplacement = InterpolateValue(PYsettlement.y, PYsettlement.P, plateauLoadPile, indexNearestPlunging)
                initialLoadPileOfLoadTestDisplacement = FindLoadAtDisplacement(PY.y, PY.P, plateauLoadPile)
            Else
                ' Use test plateau settlement - interpolate pile load at that settlement  
                Dim indexNearestPlunging As Integer = FindNearestIndex(PY.y, plateauSettlementStartOfPile)
                ' This reads the model load at the test's end displacement, and the test load at
                ' that same displacement.
                initialLoadPileOfLoadTestDisplacement = InterpolateValue(PY.y, PY.P, plateauSettlementStartOfPile, indexNearestPlunging)
                initialLoadLoadTestOfPileDisplacement = FindLoadAtDisplacement(PYsettlement.y, PYsettlement.P, plateauSettlementStartOfPile)
            End If

            ' Calculate initial ratio
            If initialLoadPileOfLoadTestDisplacement > 0 And initialLoadLoadTestOfPileDisplacement > 0 Then
                ' The quotient is the model load over the test load at the shared displacement,
                ' whatever the printed label says. For example, 450 / 500 gives 0.9. A load that
                ' is zero or negative on either side leaves -1.
                initialRatio = initialLoadPileOfLoadTestDisplacement / initialLoadLoadTestOfPileDisplacement
            Else
                initialRatio = -1
            End If

            Console.WriteLine("Initial capacity ratio (measured/calculated): " & initialRatio.ToString("0.000"))

            Return initialRatio
        End Function
        ''' <summary>
        ''' Calculates the initial ratio of measured displacement to calculated displacement for a specific load
        ''' using the digitized pile-head load vs. settlement curve from the project data
        ''' </summary>
        ''' <param name="DS">Design Section</param>
        ''' <param name="PYsettlement">The measured load vs. settlement curve from load test</param>
        ''' <param name="StageNum">Load stage number</param>
        ''' <returns>Initial capacity ratio (measured/calculated)</returns>
        Public Shared Function ReturnInitialRatio(ByRef DS As DesignSection, ByRef PYsettlement As PYresponse, ByRef StageNum As Integer) As Double
            ' An uncalculated section yields -1 without touching the results. Otherwise the first
            ' pile support's response for the given stage is compared with the test.
            If DS.IsCalculated = False Then Return -1
            Return ReturnInitialRatio(DS.PileSupports(0).MyRes.PYresponse(StageNum), PYsettlement)

        End Function


        ''' <summary>
        ''' This is a linear scan. The strict less-than keeps the earliest index on ties, and an
        ''' empty array returns 0.
        ''' </summary>
        Private Shared Function FindNearestIndex(arr() As Double, target As Double) As Integer
            Dim minDist As Double = Double.MaxValue
            Dim nearestIndex As Integer = 0

            For i As Integer = 0 To arr.Length - 1
                Dim dist As Double = Math.Abs(arr(i) - target)
                If dist < minDist Then
                    minDist = dist
                    nearestIndex = i
                End If
            Next

            Return nearestIndex
        End Function

        ''' <summary>
        ''' The interpolating segment is chosen next to the nearest sample. The curve's direction is
        ''' judged only from its first and last values, and the arrays need at least two points.
        ''' </summary>
        Private Shared Function InterpolateValue(xArr() As Double, yArr() As Double, x As Double, nearestIndex As Integer) As Double
            ' Determine sorting direction
            Dim isAscending As Boolean = xArr(xArr.Length - 1) > xArr(0)

            ' Find the bracketing indices for interpolation
            Dim idx1, idx2 As Integer

            ' When the nearest sample is the first one, the first segment is used, which
            ' extrapolates if x lies before it.
            If nearestIndex = 0 Then
                ' Target is before first point
                idx1 = 0
                idx2 = 1
            ElseIf nearestIndex = xArr.Length - 1 Then
                ' Target is after last point
                idx1 = xArr.Length - 2
                ' When the nearest sample is the last one, the final segment is used, but an exact
                ' hit on the last x returns its y directly.
                idx2 = xArr.Length - 1

                ' If target exactly equals last point, return last y value
                If x = xArr(xArr.Length - 1) Then
                    Return yArr(yArr.Length - 1)
                End If
            Else
                ' Target is between points
                If isAscending Then
                    ' For ascending data, an x left of the nearest sample uses the segment on its
                    ' left, otherwise the segment on its right. The descending branch mirrors this
                    ' test.
                    If x < xArr(nearestIndex) Then
                        idx1 = nearestIndex - 1
                        idx2 = nearestIndex
                    Else
                        idx1 = nearestIndex
                        idx2 = nearestIndex + 1
                    End If
                Else
                    ' For descending arrays, the comparison is reversed
                    If x > xArr(nearestIndex) Then
                        idx1 = nearestIndex - 1
                        idx2 = nearestIndex
                    Else
                        idx1 = nearestIndex
                        idx2 = nearestIndex + 1
                    End If
                End If
            End If

            ' Linear interpolation (works with descending/negative values)
            If xArr(idx2) - xArr(idx1) = 0 Then
                ' Prevent division by zero
                Return yArr(idx1)
            End If

            ' Equal x values were caught just above to avoid dividing by zero. For example, (0.5,
            ' 100) and (1.0, 180) give a slope of 160, so x = 0.8 yields 100 + 160 × 0.3 = 148.
            Dim slope As Double = (yArr(idx2) - yArr(idx1)) / (xArr(idx2) - xArr(idx1))
            Return yArr(idx1) + slope * (x - xArr(idx1))
        End Function

        ''' <summary>
        ''' Calculate settlement fitness value using plateau-based failure detection
        ''' Failure point = FIRST point where load plateaus OR (test for hardening, pile for plunging)
        ''' </summary>
        ''' <param name="modelResponse">Calculated load-displacement curve from the model</param>
        ''' <param name="targetResponse">Target load-displacement curve</param>
        ''' <param name="stageNum">Load stage number to analyze (used for detecting bond failure)</param>
        ''' <param name="currentRatio">Variable to store the ratio (pile/test) - output parameter</param>
        ''' <param name="IsPlungingFailure">Indicates whether the test shows plunging failure - output parameter</param>
        ''' <param name="UltimatePileResistanceGEO">Ultimate pile resistance from geotechnical analysis</param>
        ''' <param name="plungingBufferSettlement">Buffer settlement added to plateau start for plunging failure</param>
        ''' <param name="matchingPoints">Optional: Collection of matching points for residual reduction (will be populated)</param>
        ''' <param name="engineeringSettlementLimits">Optional: List of settlement values [sls_serviceability, uls_structural] for passing point calculations</param>
        ''' <param name="loadVariationTolerance">Optional: Tolerance for plateau detection (default 3% = 0.03)</param>
        ''' <returns>Fitness value (lower is better)</returns>
        Public Shared Function CalculateSettlementFitness(
                    ByVal modelResponse As PYresponse,
                    ByVal targetResponse As PYresponse,
                    ByVal stageNum As Integer,
                    ByRef currentRatio As Double,
                    ByRef IsPlungingFailure As Boolean,
                    ByRef UltimatePileResistanceGEO As Double,
                    ByVal plungingBufferSettlement As Double,
                    Optional matchingPoints As List(Of Dpoint) = Nothing,
                    Optional engineeringSettlementLimits As List(Of Double) = Nothing,
                    Optional ByVal loadVariationTolerance As Double = 0.03) As Double

            ' Any exception ends in the same worst-case result as the explicit error paths: a
            ' ratio of -1 and a fitness of Double.MaxValue.
            Try
                Console.WriteLine("")
                Console.WriteLine("=================================================================")
                Console.WriteLine("SETTLEMENT FITNESS CALCULATION - PLATEAU-BASED METHOD")
                Console.WriteLine("=================================================================")

                ' ========================================
                ' STEP 1: DETERMINE TEST FAILURE MODE
                ' ========================================
                Dim plateauInfo As PlateauInfo = FindUltimatePlateauStart(targetResponse, loadVariationTolerance)

                ' FindUltimatePlateauStart leaves PlateauStartIndex at -1 and IsPlunging False
                ' only when the input was rejected. Double.MaxValue marks that candidate as the
                ' worst, because lower fitness is better.
                If Not plateauInfo.IsPlunging AndAlso plateauInfo.PlateauStartIndex < 0 Then
                    Console.WriteLine("ERROR: Could not analyze test data")
                    currentRatio = -1
                    Return Double.MaxValue
                End If

                ' The failure mode is written back before the later error exits, so the caller
                ' sees it even if the ratio turns out invalid.
                IsPlungingFailure = plateauInfo.IsPlunging

                Dim ultimateLoadTest As Double
                Dim ultimateLoadPile As Double
                Dim maxSettlementTest As Double
                Dim IsTension As Boolean = False
                ' A test curve that ends at a negative settlement is treated as tension. The model
                ' settlement is then negated when it is read.
                If targetResponse.y(targetResponse.y.GetUpperBound(0)) < 0 Then
                    IsTension = True 'For Tension change the sign of the stats here everything else the same
                End If
                ' ========================================
                ' STEP 2: CALCULATE ULTIMATE LOADS
                ' ========================================
                If IsPlungingFailure Then
                    ' PLUNGING FAILURE: Read load from pile curve at test settlement
                    ultimateLoadTest = plateauInfo.UltimateLoad

                    ' Find settlement: first point in plateau + buffer
                    maxSettlementTest = Math.Min(plateauInfo.PlateauStartSettlement + plungingBufferSettlement, plateauInfo.PlateauEndSettlement)

                    Console.WriteLine("")
                    Console.WriteLine(">>> PLUNGING FAILURE DETECTED IN TEST <<<")
                    Console.WriteLine(String.Format("Measured ultimate capacity: {0:F1} (at plateau)", ultimateLoadTest))
                    Console.WriteLine(String.Format("Plateau starts at settlement: {0:F3}", plateauInfo.PlateauStartSettlement))
                    Console.WriteLine(String.Format("Plateau settlement range: {0:F3}", plateauInfo.PlateauSettlementRange))
                    Console.WriteLine(String.Format("Target comparison settlement: {0:F3}", maxSettlementTest))
                    Console.WriteLine(String.Format("  (Plateau start + {0:F3} buffer)", plungingBufferSettlement))
                    If Not IsTension Then
                        ' The comparison settlement is the plateau start plus the buffer, capped
                        ' at the test's last settlement. For example, start 1.0, buffer 0.25 and
                        ' end 1.1 give 1.1, and the model load read there becomes
                        ' ultimateLoadPile.
                        ultimateLoadPile = InterpolateLoadAtSettlement(modelResponse, maxSettlementTest)
                    Else
                        ultimateLoadPile = InterpolateLoadAtSettlement(modelResponse, -maxSettlementTest)
                    End If


                    Console.WriteLine(String.Format("Calculated geotechnical capacity: {0:F1}", UltimatePileResistanceGEO))
                    Console.WriteLine(String.Format("Predicted load at target settlement: {0:F1}", ultimateLoadPile))
                Else
                    ' NON-PLUNGING: Read loads at test maximum settlement
                    ultimateLoadTest = targetResponse.P(targetResponse.P.Length - 1)
                    ' When there is no plunging, the final loads of both curves are compared
                    ' directly, without first matching them to a common settlement.
                    ultimateLoadPile = modelResponse.P(modelResponse.P.Length - 1)
                    ' PlateauEndSettlement is the settlement of the last test point.
                    maxSettlementTest = plateauInfo.PlateauEndSettlement

                    Console.WriteLine("")
                    Console.WriteLine(">>> NON-PLUNGING (HARDENING CURVE) <<<")
                    Console.WriteLine(String.Format("Measured capacity at max settlement: {0:F1}", ultimateLoadTest))
                    Console.WriteLine(String.Format("Predicted capacity at max settlement: {0:F1}", ultimateLoadPile))
                    Console.WriteLine(String.Format("Maximum test settlement: {0:F3}", maxSettlementTest))
                End If

                ' ========================================
                ' STEP 3: CALCULATE CAPACITY RATIO
                ' ========================================
                If ultimateLoadTest > 0 Then
                    ' The ratio is predicted over measured, the sense Mutate expects. The bands
                    ' printed below are only for logging: within 2% is excellent, below 0.9 is
                    ' under-predicting, above 1.1 is over-predicting, and anything else counts as
                    ' acceptable. For example, 0.95 is acceptable.
                    currentRatio = ultimateLoadPile / ultimateLoadTest
                    Console.WriteLine(String.Format("Capacity ratio (predicted/measured): {0:F4}", currentRatio))

                    ' Diagnostic: Is the ratio reasonable?
                    If Math.Abs(currentRatio - 1.0) < 0.02 Then
                        Console.WriteLine("  → Excellent match (within 2%)")
                    ElseIf currentRatio < 0.9 Then
                        Console.WriteLine(String.Format("  → Under-predicting by {0:F1}% - need stronger soils", (1.0 - currentRatio) * 100.0))
                    ElseIf currentRatio > 1.1 Then
                        Console.WriteLine(String.Format("  → Over-predicting by {0:F1}% - need weaker soils", (currentRatio - 1.0) * 100.0))
                    Else
                        Console.WriteLine("  → Acceptable match (within 10%)")
                    End If
                Else
                    ' The guard above makes a zero or negative measured load fail here instead of
                    ' dividing by it.
                    Console.WriteLine("ERROR: Measured ultimate is zero or negative")
                    currentRatio = -1
                    Return Double.MaxValue
                End If

                ' ========================================
                ' STEP 4: PREPARE DATA FOR FITNESS CALCULATION
                ' ========================================
                Dim testCurve As New List(Of Dpoint)
                ' Both curves are stored with load on X and settlement on Y. The loops assume that
                ' P and y have the same length in each response.
                Dim pileCurve As New List(Of Dpoint)

                For i As Integer = 0 To targetResponse.P.Length - 1
                    testCurve.Add(New Dpoint With {.X = targetResponse.P(i), .Y = targetResponse.y(i)})
                Next

                For i As Integer = 0 To modelResponse.P.Length - 1
                    pileCurve.Add(New Dpoint With {.X = modelResponse.P(i), .Y = modelResponse.y(i)})
                Next

                ' ========================================
                ' STEP 5: CALCULATE FITNESS USING APPROPRIATE METHOD
                ' ========================================
                Dim fitnessResult As FitnessResult
                Dim r2InFailureZone As Double

                ' Plunging tests are scored by the compression variant, or by the tension variant
                ' with a negated comparison settlement. Both receive the plateau data, the buffer
                ' and the settlement limits.
                If IsPlungingFailure Then
                    If Not IsTension Then
                        ' PLUNGING MODE: Use plateau-based plunging fitness
                        fitnessResult = CalculatePlungingFitnessWithPlateau(
                            testCurve,              ' Measured curve
                            pileCurve,              ' Calculated curve
                            plateauInfo,            ' Plateau information
                            maxSettlementTest,      ' Plateau start + buffer
                            plungingBufferSettlement, ' The desired buffer settlement
                            engineeringSettlementLimits, ' Settlement criteria to graph passing points
                            0.2,                    ' variation bound to detect plateau
                            True)                   ' Enforce end point constraint (safety critical)
                    Else
                        ' PLUNGING MODE: Use plateau-based plunging fitness
                        fitnessResult = CalculatePlungingFitnessWithPlateauTension(
                            testCurve,              ' Measured curve
                            pileCurve,              ' Calculated curve
                            plateauInfo,            ' Plateau information
                            -maxSettlementTest,      ' Plateau start + buffer
                            plungingBufferSettlement, ' The desired buffer settlement
                            engineeringSettlementLimits, ' Settlement criteria to graph passing points
                            0.2,                    ' variation bound to detect plateau
                            True)                   ' Enforce end point constraint (safety critical)
                    End If

                Else
                    ' NON-PLUNGING MODE: Use existing hardening fitness
                    fitnessResult = CalculateNonPlungingFitness(
                        testCurve,
                        pileCurve,
                        matchingPoints,
                        0.5,  ' constraintWeight
                        True) ' enforceEndPointConstraint (default, doesn't matter for non-plunging)

                End If

                ' ========================================
                ' STEP 6: CALCULATE R2 IN FAILURE ZONE
                ' ========================================
                r2InFailureZone = CalculateR2ForFailureZone(pileCurve, testCurve, IsPlungingFailure, 0, 20)

                ' A very high failure-zone R² can replace the fitness with a value at the same
                ' distance from 1 as R², kept on the same side of 1. This happens only when R² is
                ' closer to 1 than the fitness is. For example, fitness 1.08 with R² 0.97 becomes
                ' 1.03, and fitness 0.90 with R² 0.98 becomes 0.98.
                If r2InFailureZone > 0.95 AndAlso Math.Abs(1.0 - r2InFailureZone) < Math.Abs(fitnessResult.Fitness - 1.0) Then
                    ' If R2 is very high, slightly favor an R2-like adjustment to fitness
                    If fitnessResult.Fitness > 1.0 Then
                        fitnessResult.Fitness = 1.0 + Math.Abs(1.0 - r2InFailureZone)
                    Else
                        fitnessResult.Fitness = 1.0 - Math.Abs(1.0 - r2InFailureZone)
                    End If
                End If

                ' ========================================
                ' STEP 7: LOG FINAL RESULTS
                ' ========================================
                Console.WriteLine("")
                Console.WriteLine("─────────────────────────────────────────────────────────")
                Console.WriteLine(String.Format("FINAL FITNESS: {0:F6}", fitnessResult.Fitness))
                Console.WriteLine(String.Format("Diagnostic: {0}", fitnessResult.DiagnosticMessage))
                Console.WriteLine(String.Format("End point constraint passed: {0}", fitnessResult.PassedEndPointConstraint))
                Console.WriteLine("=================================================================")
                Console.WriteLine("")

                ' The returned fitness is the method's result, whether or not the R² step adjusted
                ' it. The ratio and the failure mode travel back through the ByRef arguments.
                Return fitnessResult.Fitness

            Catch ex As Exception
                Console.WriteLine("ERROR in CalculateSettlementFitnessError: " & ex.Message)
                Console.WriteLine(ex.StackTrace)
                currentRatio = -1
                Return Double.MaxValue
            End Try
        End Function

        ''' <summary>
        ''' Find the ultimate capacity plateau by working backward from the END of the curve
        ''' The plateau is defined as consecutive points where load variation stays within tolerance
        ''' </summary>
        Public Shared Function FindUltimatePlateauStart(ByVal loadTestData As PYresponse,
                                                        Optional ByVal loadVariationTolerance As Double = 0.03) As PlateauInfo

            ' This default result is what every rejected input returns. Its PlateauStartIndex of
            ' -1 together with IsPlunging False is the combination the fitness caller treats as
            ' unusable data.
            Dim result As New PlateauInfo With {
                .PlateauStartIndex = -1,
                .PlateauStartSettlement = 0,
                .PlateauEndSettlement = 0,
                .UltimateLoad = 0,
                .PlateauSettlementRange = 0,
                .IsPlunging = False,
                .NumberOfPointsInPlateau = 0
            }

            ' ========================================
            ' VALIDATE INPUT
            ' ========================================
            If loadTestData.P Is Nothing OrElse loadTestData.y Is Nothing Then
                Console.WriteLine("WARNING: Invalid load test data (null)")
                Return result
            End If

            ' Points are indexed from 0, so lastIndex is one less than the point count.
            Dim lastIndex As Integer = loadTestData.P.Length - 1

            ' A curve needs at least four points. With fewer, the default, unusable result is
            ' returned.
            If lastIndex < 3 Then
                Console.WriteLine(String.Format("WARNING: Insufficient data points ({0}) for plateau analysis", lastIndex + 1))
                Return result
            End If

            ' ========================================
            ' WORK BACKWARD: Find start of plateau from end
            ' ========================================
            Dim ultimateLoad As Double = loadTestData.P(lastIndex)

            ' A last load that is not positive is rejected, which also keeps the divisor in the
            ' variation formula below nonzero.
            If ultimateLoad <= 0 Then
                Console.WriteLine("WARNING: Ultimate load is zero or negative")
                Return result
            End If

            ' Start from the END and work backward
            Dim plateauStartIndex As Integer = lastIndex
            ' The last point counts as the first plateau member, and the backward scan adds to it.
            Dim pointsInPlateau As Integer = 1

            Console.WriteLine("")
            Console.WriteLine("PLATEAU DETECTION ANALYSIS:")
            Console.WriteLine(String.Format("Total data points: {0}", lastIndex + 1))
            Console.WriteLine(String.Format("Ultimate load (last point): {0:F1}", ultimateLoad))
            Console.WriteLine(String.Format("Load variation tolerance: {0:F1}%", loadVariationTolerance * 100.0))
            Console.WriteLine("")
            Console.WriteLine("Working backward from end:")

            ' Each earlier point is compared with the last load, not with its neighbour, and the
            ' scan stops at the first point outside the tolerance. For example, with a last load
            ' of 500 and 3% tolerance, the loads 440, 490, 505, 500 put 505 (1%) and 490 (2%)
            ' inside and stop at 440 (12%). This gives 3 points, starting at 490.
            For i As Integer = lastIndex - 1 To 0 Step -1
                Dim currentLoad As Double = loadTestData.P(i)
                Dim loadDifference As Double = Math.Abs(currentLoad - ultimateLoad)
                Dim loadVariation As Double = loadDifference / ultimateLoad

                Console.WriteLine(String.Format("  Point {0}: Load={1:F1}, ", i, currentLoad) &
                                String.Format("Settlement={0:F3}, ", loadTestData.y(i)) &
                                String.Format("Variation={0:F2}%", loadVariation * 100.0))

                If loadVariation <= loadVariationTolerance Then
                    ' Still in plateau
                    plateauStartIndex = i
                    pointsInPlateau += 1
                    Console.WriteLine("    → In plateau")
                Else
                    ' Left the plateau
                    Console.WriteLine(String.Format("    → Left plateau (variation exceeds {0:F1}%)",
                                                   loadVariationTolerance * 100.0))
                    Exit For
                End If
            Next

            ' ========================================
            ' BUILD RESULT
            ' ========================================
            result.PlateauStartIndex = plateauStartIndex
            ' The start and end settlements come from the same test curve. Their difference is the
            ' settlement span over which the load stayed within tolerance.
            result.PlateauStartSettlement = loadTestData.y(plateauStartIndex)
            result.PlateauEndSettlement = loadTestData.y(lastIndex)
            result.UltimateLoad = ultimateLoad
            result.PlateauSettlementRange = result.PlateauEndSettlement - result.PlateauStartSettlement
            ' Two or more plateau points, meaning the second-to-last load lies within tolerance of
            ' the last, classify the test as plunging. Otherwise it is a hardening curve.
            result.NumberOfPointsInPlateau = pointsInPlateau

            ' ========================================
            ' Plunging detection
            ' ========================================
            ' A plateau with 2+ points indicates plateauing behavior
            ' Now we just need to identify WHERE it plateaus
            result.IsPlunging = (pointsInPlateau >= 2)

            Console.WriteLine("")
            Console.WriteLine("PLATEAU DETECTION RESULTS:")
            Console.WriteLine(String.Format("  Plateau start index: {0} of {1}", plateauStartIndex, lastIndex))
            Console.WriteLine(String.Format("  Plateau start settlement: {0:F3}", result.PlateauStartSettlement))
            Console.WriteLine(String.Format("  Plateau end settlement: {0:F3}", result.PlateauEndSettlement))
            Console.WriteLine(String.Format("  Plateau settlement range: {0:F3}", result.PlateauSettlementRange))
            Console.WriteLine(String.Format("  Number of points in plateau: {0}", pointsInPlateau))
            ' UltimateLoad is the last test load, not an average, despite the wording of this log
            ' line.
            Console.WriteLine(String.Format("  Ultimate load (average of plateau): {0:F1}", result.UltimateLoad))
            Console.WriteLine(String.Format("  Classification: {0}",
                                           If(result.IsPlunging, "PLUNGING FAILURE", "HARDENING CURVE")))

            ' For a hardening curve, the start index stays at lastIndex and not -1, so the
            ' caller's error check passes and its non-plunging path runs.
            Return result
        End Function


    End Class
End Module
