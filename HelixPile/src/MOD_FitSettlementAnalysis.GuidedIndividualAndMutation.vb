Option Strict Off

Partial Module MOD_FitSettlementAnalysis

    Partial Public Class LoadTestFittingCalculator

        ''' <summary>
        ''' Builds one candidate profile by cloning all base soils. Strength and stiffness are then
        ''' varied only for soils flagged UseInVariation that are either listed in soilIndexes or
        ''' found along the pile. All other soils keep their cloned values.
        ''' </summary>
        Private Function CreateIndividualWithGuidance(baseSoils As List(Of Soil), MyB As Boring, DS As DesignSection,
                                                     stageNum As Integer, pileBaseElevation As Double,
                                                     random As Random, enableResidualStrength As Boolean, ratINIT As Double,
                                                     initialEval As InitialFitnessEvaluation, Optional soilIndexes As List(Of Integer) = Nothing) As List(Of Soil)
            Dim individual As New List(Of Soil)

            ' Clone base soils first
            For Each baseSoil In baseSoils
                individual.Add(baseSoil.Clone(False, False))  ' Don't clone stages
            Next

            Dim unitsWithKN As Boolean = False
            If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Then unitsWithKN = True


            ' Get layer indexes to vary
            Dim SoilLayerIndxToMutate As New Dictionary(Of Integer, Integer)

            If soilIndexes IsNot Nothing Then
                ' ADAPTIVE MODE: Use specified soils
                Dim layerIndxMap As New Dictionary(Of Integer, Integer)
                ' The first boring row for each soil index wins. A listed soil with no row in the
                ' boring is dropped from mutation.
                For i = 0 To MyB.MyLayers.Count - 1
                    Dim fromer As Integer = MyB.MyLayers(i).LayerIndx
                    If Not layerIndxMap.ContainsKey(fromer) Then
                        layerIndxMap(fromer) = i
                    End If
                Next

                For Each soilIdx In soilIndexes
                    ' Indexes outside the list, or not flagged UseInVariation, are ignored without
                    ' notice.
                    If soilIdx >= 0 AndAlso soilIdx < individual.Count AndAlso individual(soilIdx).UseInVariation Then
                        If layerIndxMap.ContainsKey(soilIdx) Then
                            SoilLayerIndxToMutate(soilIdx) = layerIndxMap(soilIdx)
                        End If
                    End If
                Next
            Else
                ' ORIGINAL MODE: Scan elevation range 
                Dim endZ As Double = pileBaseElevation - If(unitsWithKN, 10, 3)
                Dim deltaZ As Double = 0.5
                ' The scan starts 0.01 below the support, so the first sample lies in the layer
                ' beneath it, and it steps 0.5 down to endZ. endZ is 10 units below the pile base
                ' with unitsWithKN, else 3. Because the dictionary is keyed by soil index, a soil
                ' met in several rows keeps the deepest row.
                For z = DS.PileSupports(0).Z - 0.01 To endZ Step -deltaZ
                    Dim layersIndx = LayerAt_XYZ_Simple(stageNum, 0, z, MyB, DS)
                    If layersIndx > 0 Then
                        Dim soilIdx As Integer = MyB.MyLayers(layersIndx).LayerIndx
                        If soilIdx >= 0 AndAlso soilIdx < individual.Count AndAlso individual(soilIdx).UseInVariation Then
                            SoilLayerIndxToMutate(soilIdx) = layersIndx
                        End If
                    End If
                Next
            End If


            ' Use LGM ratio for initial variation 
            Dim scalingFactor As Double = 1.0 ' Keep as baseline
            Dim extraVariation As Double = 0
            Dim stiffnessReduction As Double = 1.0
            ' A ratINIT of zero or less leaves scalingFactor at 1 and extraVariation at 0, so only
            ' the 0.15 base spread applies.
            If ratINIT > 0 Then
                ' The bands below use strict >, so a deviation of exactly 0.5 falls into the 0.3
                ' band. E.g. ratINIT 0.6 gives deviation 0.4 and extraVariation 0.3.
                Dim deviation = Math.Abs(ratINIT - 1)
                ' scalingFactor scales strengths and stiffness against the initial ratio
                If ratINIT < 1 Then
                    ' A ratio below 1 scales values up; e.g. ratINIT = 0.6 gives 1 + 0.4 * 0.8 =
                    ' 1.32.
                    scalingFactor = 1.0 + ((1 - ratINIT) * 0.8)
                Else
                    ' A ratio above 1 scales values down; e.g. ratINIT = 2.0 gives 1 / 1.8 =
                    ' 0.556.
                    scalingFactor = 1.0 / (1.0 + ((ratINIT - 1) * 0.8))
                End If
                ' Add extra variation for the initial population
                If deviation > 0.5 Then
                    extraVariation = 0.4
                ElseIf deviation > 0.3 Then
                    extraVariation = 0.3
                ElseIf deviation > 0.15 Then
                    extraVariation = 0.2
                ElseIf deviation > 0.05 Then
                    extraVariation = 0.12
                Else
                    extraVariation = 0.05
                End If
                ' For ratINIT > 0 the raw factor stays below 1.8, so only the 0.5 floor can bind.
                ' That happens only for ratINIT above 2.25; e.g. ratINIT = 3 gives 1 / 2.6 =
                ' 0.385, which is raised to 0.5.
                scalingFactor = Math.Max(0.5, Math.Min(scalingFactor, 2.0))
                Console.WriteLine($"  Initial population: ratINIT={ratINIT:F3}, scalingFactor={scalingFactor:F3}, extraVariation={extraVariation:F3}")
            End If


            ' ADDITIONAL STIFFNESS UNCERTAINTY FOR INITIAL POPULATION
            If initialEval.NeedsSofter Then
                ' Drawn once per individual, so every mutated soil shares the same factor, in
                ' [0.3, 0.7). NeedsSofter is tested first and wins when both flags are set. Each
                ' draw advances the shared Random, so reordering these calls changes every later
                ' draw of a seeded generator.
                stiffnessReduction = 0.3 + (random.NextDouble() * 0.4)
                Console.WriteLine("  Applying stiffness reduction factor: " & stiffnessReduction.ToString("0.00"))
            ElseIf initialEval.NeedsStiffer Then
                ' The range is [1.2, 1.7); unlike the softer branch, nothing is logged here.
                stiffnessReduction = 1.2 + (random.NextDouble() * 0.5)
            End If


            ' Apply variations to critical soils
            For Each kvp In SoilLayerIndxToMutate
                Dim soilIdx As Integer = kvp.Key
                Dim layerIdx As Integer = kvp.Value

                Dim curSoil As Soil = individual(soilIdx)
                ' OCR is reset from the boring layer on every individual, replacing whatever OCR
                ' the cloned soil carried.
                curSoil.OCR = MyB.MyLayers(layerIdx).OCR
                Dim undrainedAnalysis As Integer = DS.Stages(stageNum).UndrainedAnalysis

                ' Lower bounds of the varied parameters
                Dim min_Su_SI As Double = 5
                Dim min_Su_Tonf As Double = 80
                Dim min_E_Profile As Double = 200
                Dim min_E_Rock As Double = 80
                Dim min_cNonLinear_SI As Double = 0
                Dim min_cNonLinear_Tonf As Double = 6
                Dim MIN_FAI As Double = 50
                Dim minM As Double = 0.2
                Dim maxM As Double = 1
                Dim minBondRock As Double = 2
                Dim minQuRock As Double = 1

                ' Rock minima are raised before the unit conversion below, so the raised values
                ' are converted too. Moving this after the conversion would leave them in unit
                ' system 1.
                If curSoil.SoilType = 5 Then ' Rock profile
                    min_E_Rock = 5000
                    min_cNonLinear_SI = 10
                    min_cNonLinear_Tonf = 25
                End If

                ' The minima are written in unit system 1 and are converted only for other
                ' systems. min_cNonLinear_Tonf, MIN_FAI, minM and maxM are never converted because
                ' they bound FR and m.
                If DS.ProjectInfo.UnitSystem > 1 Then
                    Dim unitConvertor = DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
                    min_Su_SI *= unitConvertor.c
                    min_Su_Tonf *= unitConvertor.E
                    min_E_Rock *= unitConvertor.E
                    min_E_Profile *= unitConvertor.E
                    min_cNonLinear_SI *= unitConvertor.c
                    minBondRock *= unitConvertor.PR
                    minQuRock *= unitConvertor.S
                End If

                ' E.g. extraVariation 0.3 gives 0.45; FR and m always use half of this spread.
                Dim baseVariation As Double = 0.15 + extraVariation

                ' STRENGTH PARAMETERS with GGA-like logic (scalingFactor approach)
                Select Case curSoil.SoilType
                    Case 1  ' Soft soil
                        If curSoil.IsUndrainedState(undrainedAnalysis) Then
                            ' Fallback values apply only when the current value is not positive,
                            ' and they are not multiplied by scalingFactor or stiffnessReduction.
                            curSoil.Su = Math.Max(min_Su_SI, If(curSoil.Su > 0, curSoil.Su * scalingFactor * GetMutationFactor(random, baseVariation), 50))
                            curSoil.E = Math.Max(min_Su_Tonf, If(curSoil.E > 0, curSoil.E * stiffnessReduction * scalingFactor * GetMutationFactor(random, baseVariation), min_E_Profile))
                        Else
                            ' The test is >= 0, so c = 0 stays 0 until the floor is applied, and
                            ' the fallback 5 is used only for negative c.
                            curSoil.c = Math.Max(min_cNonLinear_SI, If(curSoil.c >= 0, curSoil.c * scalingFactor * GetMutationFactor(random, baseVariation), 5))
                            ' FR ends within [min_cNonLinear_Tonf, MIN_FAI]. The upper clamp runs
                            ' first, so the floor wins if the two bounds ever cross.
                            curSoil.FR = Math.Max(min_cNonLinear_Tonf, Math.Min(MIN_FAI, If(curSoil.FR > 0, curSoil.FR * GetMutationFactor(random, baseVariation / 2), 28)))
                            curSoil.E = Math.Max(min_E_Rock, If(curSoil.E > 0, curSoil.E * stiffnessReduction * scalingFactor * GetMutationFactor(random, baseVariation), min_E_Profile))
                        End If
                        ' m always ends within 0.2 to 1; 0.5 is used when m is not positive.
                        curSoil.m = Math.Max(0.2, Math.Min(1, If(curSoil.m > 0, curSoil.m * GetMutationFactor(random, baseVariation / 2), 0.5)))
                    Case 5 'rock - Mutate Bond and rock quality (Qu,rock) as well as c/E
                        ' Bond is the key strength parameter, scale with scalingFactor
                        curSoil.Bond = Math.Max(minBondRock, If(curSoil.Bond > 0, curSoil.Bond * scalingFactor * GetMutationFactor(random, baseVariation), 30))
                        ' Keeps the wall and nail bonds equal to Bond after every mutation.
                        curSoil.BondConcreteWalls = curSoil.Bond
                        curSoil.BondNails = curSoil.Bond
                        curSoil.E = Math.Max(min_E_Rock, If(curSoil.E > 0, curSoil.E * stiffnessReduction * scalingFactor * GetMutationFactor(random, baseVariation), min_E_Profile))
                        curSoil.FR = Math.Max(min_cNonLinear_Tonf, Math.Min(MIN_FAI, If(curSoil.FR > 0, curSoil.FR * GetMutationFactor(random, baseVariation / 2), 35)))
                        curSoil.c = Math.Max(min_cNonLinear_SI, If(curSoil.c > 0, curSoil.c * scalingFactor * GetMutationFactor(random, baseVariation), 100))
                        ' Generic Qu mutation scales with scalingFactor
                        curSoil.RockQu = Math.Max(minQuRock, If(curSoil.RockQu > 0, curSoil.RockQu * scalingFactor * GetMutationFactor(random, baseVariation), minQuRock))
                    Case 0 ' Sensitive soft soil
                        curSoil.c = Math.Max(min_cNonLinear_SI, If(curSoil.c >= 0, curSoil.c * scalingFactor * GetMutationFactor(random, baseVariation), 0))
                        curSoil.FR = Math.Max(28, Math.Min(MIN_FAI, If(curSoil.FR > 0, curSoil.FR * GetMutationFactor(random, baseVariation / 2), 34)))
                        curSoil.E = Math.Max(min_E_Rock, If(curSoil.E > 0, curSoil.E * stiffnessReduction * scalingFactor * GetMutationFactor(random, baseVariation), 1.5 * min_E_Profile))
                        curSoil.m = Math.Max(0.2, Math.Min(1, If(curSoil.m > 0, curSoil.m * GetMutationFactor(random, baseVariation / 2), 0.4)))
                    Case 2  ' Silt/clay
                        curSoil.c = Math.Max(min_cNonLinear_SI, If(curSoil.c >= 0, curSoil.c * scalingFactor * GetMutationFactor(random, baseVariation), 3))
                        curSoil.FR = Math.Max(min_cNonLinear_Tonf, Math.Min(MIN_FAI, If(curSoil.FR > 0, curSoil.FR * GetMutationFactor(random, baseVariation / 2), 30)))
                        curSoil.E = Math.Max(min_E_Rock, If(curSoil.E > 0, curSoil.E * stiffnessReduction * scalingFactor * GetMutationFactor(random, baseVariation), 8000))
                        curSoil.m = Math.Max(0.2, Math.Min(1, If(curSoil.m > 0, curSoil.m * GetMutationFactor(random, baseVariation / 2), 0.5)))
                    Case 3  ' Silty soil
                        curSoil.c = Math.Max(min_cNonLinear_SI, If(curSoil.c >= 0, curSoil.c * scalingFactor * GetMutationFactor(random, baseVariation), 0))
                        curSoil.FR = Math.Max(30, Math.Min(MIN_FAI, If(curSoil.FR > 0, curSoil.FR * GetMutationFactor(random, baseVariation / 2), 38)))
                        curSoil.E = Math.Max(min_E_Rock, If(curSoil.E > 0, curSoil.E * stiffnessReduction * scalingFactor * GetMutationFactor(random, baseVariation), 20000))
                        curSoil.m = Math.Max(0.2, Math.Min(1, If(curSoil.m > 0, curSoil.m * GetMutationFactor(random, baseVariation / 2), 0.35)))
                    Case 4  ' Sand/Silty Sand
                        ' The c floor of 5 and the E floor of 1000 in this case are fixed numbers
                        ' and are not unit-converted like the min_ values.
                        curSoil.c = Math.Max(5, If(curSoil.c > 0, curSoil.c * scalingFactor * GetMutationFactor(random, baseVariation), 50))
                        curSoil.FR = Math.Max(min_cNonLinear_Tonf, Math.Min(MIN_FAI, If(curSoil.FR > 0, curSoil.FR * GetMutationFactor(random, baseVariation / 2), 32)))
                        curSoil.E = Math.Max(1000, If(curSoil.E > 0, curSoil.E * stiffnessReduction * scalingFactor * GetMutationFactor(random, baseVariation), 15000))
                        curSoil.m = Math.Max(0.2, Math.Min(1, If(curSoil.m > 0, curSoil.m * GetMutationFactor(random, baseVariation / 2), 0.45)))
                        curSoil.Bond = Math.Max(minBondRock, If(curSoil.Bond > 0, curSoil.Bond * scalingFactor * GetMutationFactor(random, baseVariation), 30))
                        ' Keeps the wall and nail bonds equal to Bond after every mutation.
                        curSoil.BondConcreteWalls = curSoil.Bond
                        curSoil.BondNails = curSoil.Bond
                        ' A missing RockQu falls back to its own floor, so it lands exactly on
                        ' minQuRock.
                        curSoil.RockQu = Math.Max(minQuRock, If(curSoil.RockQu > 0, curSoil.RockQu * scalingFactor * GetMutationFactor(random, baseVariation), minQuRock))
                    Case Else
                        curSoil.c = Math.Max(min_cNonLinear_SI, If(curSoil.c >= 0, curSoil.c * scalingFactor * GetMutationFactor(random, baseVariation), 3))
                        curSoil.FR = Math.Max(min_cNonLinear_Tonf, Math.Min((MIN_FAI), If(curSoil.FR > 0, curSoil.FR * GetMutationFactor(random, baseVariation / 2), 32)))
                        curSoil.E = Math.Max(min_E_Rock, If(curSoil.E > 0, curSoil.E * stiffnessReduction * scalingFactor * GetMutationFactor(random, baseVariation), 12000))
                        curSoil.m = Math.Max(minM, Math.Min(maxM, If(curSoil.m > 0, curSoil.m * GetMutationFactor(random, baseVariation / 2), 0.4)))
                End Select
                ' Simplified E + m stiffness model + FR for strength
                ' NO mutation of: K0, sigma_g, G0, K_relax, NSPT, NSPT_top, mSPT, rSPT, ReducRatio
                If enableResidualStrength Then
                    curSoil.UseStrainSoftening = True
                    ' Positive values already set are kept; only missing ones receive defaults.
                    If curSoil.ePeak <= 0 Then curSoil.ePeak = 2.0
                    If curSoil.eResidual <= 0 Then curSoil.eResidual = 10.0
                    If curSoil.RatioResidualReduce <= 0 Then curSoil.RatioResidualReduce = 0.6
                End If
            Next

            Return individual
        End Function

        ''' <summary>
        ''' Strength-only mutation (Su, c, φ, Bond) - used for strength mutations when needed
        ''' Mutation step size is adaptive based on remaining capacity error (fitness improvements)
        ''' </summary>
        Private Sub MutateStrengthOnly(soils As List(Of Soil), MyB As Boring, DS As DesignSection,
                                    stageNum As Integer, random As Random,
                                    mutationRate As Double, increaseStrength As Boolean, Optional soilIndexes As List(Of Integer) = Nothing,
                                    Optional capacityError As Double = 0.1)
            ' ADAPTIVE STEP SIZING: Calculate min/max percent change based on remaining error
            Dim minPercentChange As Double
            Dim maxPercentChange As Double
            Dim minAbsChangePhi As Double
            Dim maxAbsChangePhi As Double

            ' The bands use strict >, so an error of exactly 0.5 uses the 20–40 % band. Percent
            ' bands scale Su, c and Bond by their current value, while phi bands are absolute
            ' degrees. E.g. capacityError 0.2 with Su 40 and increaseStrength gives Su 44 to 50.
            ' The default of 0.1 gives 5–15 %.
            If capacityError > 0.5 Then
                minPercentChange = 0.3 : maxPercentChange = 0.5
                minAbsChangePhi = 3 : maxAbsChangePhi = 6
            ElseIf capacityError > 0.3 Then
                minPercentChange = 0.2 : maxPercentChange = 0.4
                minAbsChangePhi = 2 : maxAbsChangePhi = 5
            ElseIf capacityError > 0.15 Then
                minPercentChange = 0.1 : maxPercentChange = 0.25
                minAbsChangePhi = 1.5 : maxAbsChangePhi = 3.5
            ElseIf capacityError > 0.08 Then
                minPercentChange = 0.05 : maxPercentChange = 0.15
                minAbsChangePhi = 1 : maxAbsChangePhi = 3
            Else
                minPercentChange = 0.03 : maxPercentChange = 0.1
                minAbsChangePhi = 0.5 : maxAbsChangePhi = 1.5
            End If
            ' The tip lies Lfree + Lfix below the support elevation.
            Dim Zpile As Double = DS.PileSupports(0).Z
            Dim pileLength As Double = DS.PileSupports(0).Lfree + DS.PileSupports(0).Lfix
            Dim bottomTipElevation As Double = Zpile - pileLength
            Dim unitsWithKN As Boolean = (DS.ProjectInfo.UnitSystem = 1)
            Console.WriteLine($"  Mutating strength ({If(increaseStrength, "INCREASE", "DECREASE")}) " &
                    $"capError={capacityError:F3} step={minPercentChange * 100:F0}-{maxPercentChange * 100:F0}%")
            Dim soilsMutated As New HashSet(Of Integer)()

            ' Identify all critical soils (under pile tip, above tip, at tip)
            Dim criticalSoilIndexes As New List(Of Integer)
            If soilIndexes IsNot Nothing Then
                criticalSoilIndexes.AddRange(soilIndexes)
            Else
                ' Under pile tip
                Dim soilIdx = LayerAt_XYZ_Simple(stageNum, 0, Zpile - 0.01, MyB, DS)
                If soilIdx >= 0 Then criticalSoilIndexes.Add(MyB.MyLayers(soilIdx).LayerIndx)
                ' At pile tip (bottom)
                soilIdx = LayerAt_XYZ_Simple(stageNum, 0, bottomTipElevation, MyB, DS)
                If soilIdx >= 0 AndAlso Not criticalSoilIndexes.Contains(MyB.MyLayers(soilIdx).LayerIndx) Then criticalSoilIndexes.Add(MyB.MyLayers(soilIdx).LayerIndx)
                ' Above pile tip
                For i = 1 To MyB.MyLayers.Count - 1
                    If MyB.MyLayers(i).EL >= bottomTipElevation And MyB.MyLayers(i).EL < Zpile Then
                        If Not criticalSoilIndexes.Contains(MyB.MyLayers(i).LayerIndx) Then
                            criticalSoilIndexes.Add(MyB.MyLayers(i).LayerIndx)
                        End If
                    End If
                Next
            End If

            ' Mutate strength (Su, c, Bond, phi/FR) - PROPORTIONAL to adaptive min/max range
            For Each soilIdx In criticalSoilIndexes
                ' A soil is skipped once mutated, so duplicate indexes do not apply a second step.
                ' A duplicate whose roll failed gets another roll.
                If soilIdx >= 0 AndAlso soilIdx < soils.Count AndAlso soils(soilIdx).UseInVariation AndAlso Not soilsMutated.Contains(soilIdx) Then
                    ' Assign default rEur if not set (standard 1D pile SSI model)
                    If soils(soilIdx).rEur = 0 Then soils(soilIdx).rEur = 3
                    Dim curSoil = soils(soilIdx)
                    Dim mutatedThisSoil As Boolean = False

                    ' DETERMINE DIRECTION: Increase or Decrease strength?
                    Dim strengthDirection As Double = If(increaseStrength, 1.0, -1.0)

                    ' PROPORTIONAL MUTATION: mutate based on mutation rate only
                    If random.NextDouble() <= mutationRate Then
                        ' One roll per soil decides whether all of its strength parameters change
                        ' together.
                        Select Case curSoil.SoilType
                            Case 1 ' Soft soil
                                ' A type 1 soil whose Su is not positive is left untouched and is
                                ' not counted.
                                If curSoil.Su > 0 Then
                                    Dim deltaSu As Double = strengthDirection * curSoil.Su * (minPercentChange + random.NextDouble() * (maxPercentChange - minPercentChange))
                                    Dim tmpValSu As Double = curSoil.Su + deltaSu
                                    ' The limits differ between unit systems by a factor of 20
                                    ' (50–10000 versus 2.5–500).
                                    Dim minSu As Double = If(unitsWithKN, 50, 2.5)
                                    Dim maxSu As Double = If(unitsWithKN, 10000, 500)
                                    curSoil.Su = Math.Max(minSu, Math.Min(maxSu, tmpValSu))
                                    mutatedThisSoil = True
                                    Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): Su {deltaSu:+0.0;-0.0} → {curSoil.Su:F1}")
                                End If

                            Case 0, 2, 3, 4 ' Clay, silt and sand soils
                                If curSoil.FR > 0 Then
                                    ' The phi step is absolute, not proportional, and the result
                                    ' is clamped to 26–45 degrees.
                                    Dim deltaVarFr As Double = strengthDirection * (minAbsChangePhi + random.NextDouble() * (maxAbsChangePhi - minAbsChangePhi))
                                    Dim tmpValud As Double = curSoil.FR + deltaVarFr
                                    Dim minOcr2 As Double = 26
                                    Dim maxOcr2 As Double = 45
                                    curSoil.FR = Math.Max(minOcr2, Math.Min(maxOcr2, tmpValud))
                                    mutatedThisSoil = True
                                    Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): φ {deltaVarFr:+0.0;-0.0}° → {curSoil.FR:F1}°")
                                End If
                                ' A zero c is grown only when increasing; a decrease leaves it at
                                ' zero.
                                If curSoil.c > 0 OrElse increaseStrength Then
                                    ' Initialize c from 0 if needed (can mutate from 0 upward)
                                    If curSoil.c = 0 Then
                                        If increaseStrength Then
                                            ' Initialize c from 0 to a small value when increasing
                                            Select Case curSoil.SoilType
                                                Case 0 ' Sensitive soft soil
                                                    curSoil.c = If(unitsWithKN, 50, 2.5)
                                                Case 2 ' Silt/clay
                                                    curSoil.c = If(unitsWithKN, 100, 5)
                                                Case 3 ' Silty soil
                                                    curSoil.c = If(unitsWithKN, 50, 2.5)
                                                Case 4 ' Sand soils
                                                    curSoil.c = If(unitsWithKN, 200, 10)
                                            End Select
                                            Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): c initialized to {curSoil.c:F1}")
                                        End If
                                    End If
                                    ' The percent step applies on top of a freshly initialized c
                                    ' in the same pass; e.g. c set to 100 and then raised 10–25 %
                                    ' gives 110 to 125.
                                    Dim deltaVarOther As Double = strengthDirection * curSoil.c * (minPercentChange + random.NextDouble() * (maxPercentChange - minPercentChange))
                                    Dim tmpValutd As Double = curSoil.c + deltaVarOther
                                    Dim min_cNonLinear_SI As Double = 0
                                    curSoil.c = Math.Max(min_cNonLinear_SI, Math.Min(If(unitsWithKN, 2000, 100), tmpValutd))
                                    mutatedThisSoil = True
                                    Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): c {deltaVarOther:+0.0;-0.0} → {curSoil.c:F1}")
                                End If

                            Case 5 ' Rock soils - Mutate Bond, c and phi
                                If curSoil.Bond > 0 Then
                                    ' CORE MUTATION: Bond (key rock strength parameter) - adaptive step size
                                    Dim deltaBond As Double = strengthDirection * curSoil.Bond * (minPercentChange + random.NextDouble() * (maxPercentChange - minPercentChange))
                                    Dim tmpValBond As Double = curSoil.Bond + deltaBond
                                    Dim minBond As Double = If(unitsWithKN, 100, 7)
                                    Dim maxBond As Double = If(unitsWithKN, 50000, 3500)
                                    curSoil.Bond = Math.Max(minBond, Math.Min(maxBond, tmpValBond))
                                    mutatedThisSoil = True
                                    Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): Bond {deltaBond:+0.0;-0.0} → {curSoil.Bond:F1}")
                                End If
                                ' Also mutate c
                                ' Use ADAPTIVE step size
                                If curSoil.c > 0 Then
                                    Dim deltaC As Double = strengthDirection * curSoil.c * (minPercentChange + random.NextDouble() * (maxPercentChange - minPercentChange))
                                    Dim tmpValC As Double = curSoil.c + deltaC
                                    Dim minC As Double = If(unitsWithKN, 500, 25)
                                    Dim maxC As Double = If(unitsWithKN, 100000, 5000)
                                    curSoil.c = Math.Max(minC, Math.Min(maxC, tmpValC))
                                    mutatedThisSoil = True
                                    Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): c {deltaC:+0.0;-0.0} → {curSoil.c:F1}")
                                End If


                                ' FR/phi mutation - CONSTRAINED to reasonable rock phi range: 25-45° - adaptive step size
                                If curSoil.FR > 0 Then
                                    ' Rock phi uses half of the band. E.g. capacityError 0.6 gives
                                    ' 1.5 + r * 1.5, so a step of 1.5 to 3 degrees.
                                    Dim deltaPhi As Double = strengthDirection * (minAbsChangePhi * 0.5 + random.NextDouble() * (maxAbsChangePhi - minAbsChangePhi) * 0.5)
                                    Dim tmpValPhi As Double = curSoil.FR + deltaPhi
                                    Dim minPhi As Double = 25
                                    Dim maxPhi As Double = 45
                                    curSoil.FR = Math.Max(minPhi, Math.Min(maxPhi, tmpValPhi))
                                    mutatedThisSoil = True
                                    Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): φ {deltaPhi:+0.0;-0.0}° → {curSoil.FR:F1}°")
                                End If
                        End Select
                        ' Only soils with at least one positive parameter changed count toward the
                        ' total.
                        If mutatedThisSoil Then
                            soilsMutated.Add(soilIdx)
                        End If
                    End If
                End If
            Next
            ' A zero count also results when every mutation roll fails, not only from
            ' UseInVariation flags.
            If soilsMutated.Count = 0 Then
                Console.WriteLine("    No soils mutated (check UseInVariation flags)")
            Else
                Console.WriteLine($"    Total soils mutated: {soilsMutated.Count}")
            End If
        End Sub

        ''' <summary>
        ''' Stiffness-only mutation (E modulus, m ratio)
        ''' Used for: tip elasticity (mTipElasticResponse) variation, curve yield point shifting
        ''' </summary>
        Private Sub MutateStiffnessOnly(soils As List(Of Soil), MyB As Boring, DS As DesignSection,
                                    stageNum As Integer, random As Random,
                                    mutationRate As Double,
                                    Optional soilIndexesFilter As List(Of Integer) = Nothing)
            ' A List(Of Integer) in the seventh position selects this overload, while a Boolean
            ' there selects the other.
            Dim Zpile As Double = DS.PileSupports(0).Z
            Dim pileLength As Double = DS.PileSupports(0).Lfree + DS.PileSupports(0).Lfix
            Dim bottomTipElevation As Double = Zpile - pileLength
            Dim unitsWithKN As Boolean = (DS.ProjectInfo.UnitSystem = 1)

            Console.WriteLine("  Mutating stiffness (E modulus)")
            Dim soilsMutated As New HashSet(Of Integer)()

            ' Get unit conversion factor for converting internal SI values to current UI units
            Dim uc1 As Double = DetermineUnitConvertorStress(1, DS.ProjectInfo.UnitSystem)
            Dim criticalSoilIndexes As New List(Of Integer)

            ' SIGNIFICANCE FILTERING: Only mutate soils that are significant for tip stiffness
            ' This reduces computational burden and focuses mutations on soils that actually affect the settlement curve
            If soilIndexesFilter IsNot Nothing Then
                criticalSoilIndexes.AddRange(soilIndexesFilter)
            Else
                Dim delta As Double = If(unitsWithKN, 1, 0.3)
                ' Samples from the pile top down to the tip every 1 unit with unitsWithKN, else
                ' every 0.3. If the tip lies above Zpile the loop does not run, and without a
                ' filter nothing is mutated. Duplicates are removed while collecting.
                For z = Zpile To bottomTipElevation Step -delta
                    Dim soilIdx = LayerAt_XYZ_Simple(stageNum, 0, z, MyB, DS)
                    If soilIdx > 0 Then
                        Dim layerIdx As Integer = MyB.MyLayers(soilIdx).LayerIndx
                        If layerIdx >= 0 AndAlso layerIdx < soils.Count AndAlso soils(layerIdx).UseInVariation AndAlso Not criticalSoilIndexes.Contains(layerIdx) Then
                            criticalSoilIndexes.Add(layerIdx)
                        End If
                    End If
                Next
            End If

            For Each soilIdx In criticalSoilIndexes
                If soilIdx >= 0 AndAlso soilIdx < soils.Count AndAlso soils(soilIdx).UseInVariation AndAlso Not soilsMutated.Contains(soilIdx) Then
                    Dim curSoil = soils(soilIdx)

                    If random.NextDouble() <= mutationRate Then
                        ' Mutate E modulus - PRIMARY parameter for mTipElasticResponse mutation
                        ' This directly affects tip elasticity and curve yield points
                        If curSoil.E > 0 Then
                            ' Stiffness mutations: larger percentage changes (10-25%) since elastic modulus varies widely
                            Dim changePercent As Double = 0.1 + random.NextDouble() * 0.15 ' 10-25%
                            ' The sign is drawn per soil, so E moves up or down by 10–25 %; e.g.
                            ' 10000 becomes 7500–9000 or 11000–12500 before clamping.
                            Dim delta As Double = curSoil.E * changePercent * If(random.NextDouble() < 0.5, -1, 1)
                            Dim tmpVal As Double = curSoil.E + delta
                            ' CRITICAL: Convert MIN/MAX from SI to current UI units
                            ' uc1 is the conversion factor: internal value (SI) → current unit (Tnf, psf, etc.)
                            Select Case curSoil.SoilType
                                Case 1                                            ' Soft soil: 50 SI, scaled to current units
                                    Dim min_E_Profile As Double = 50 * uc1
                                    Dim max_E_Profile As Double = 8000 * uc1        ' SI top, scaled
                                    curSoil.E = Math.Max(min_E_Profile, Math.Min(max_E_Profile, tmpVal))
                                Case 0, 2, 3                                      ' Clay/silt: 100 SI, 7000 SI top
                                    Dim min_E_Profile As Double = 100 * uc1
                                    Dim max_E_Profile As Double = 7000 * uc1
                                    curSoil.E = Math.Max(min_E_Profile, Math.Min(max_E_Profile, tmpVal))
                                Case 5                  ' Rock: 300 SI, 5,000,000 SI top
                                    Dim min_E_Profile As Double = 300 * uc1
                                    Dim max_E_Profile As Double = 5000000 * uc1
                                    curSoil.E = Math.Max(min_E_Profile, Math.Min(max_E_Profile, tmpVal))
                                Case Else
                                    Dim min_E_Profile As Double = 200 * uc1
                                    Dim max_E_Profile As Double = 100000 * uc1
                                    curSoil.E = Math.Max(min_E_Profile, Math.Min(max_E_Profile, tmpVal))
                            End Select
                            Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): E {delta:+0.0;-0.0} → {curSoil.E:F1}")
                            soilsMutated.Add(soilIdx)
                        End If

                        ' Optionally mutate m ratio (also stiffness-related parameter)
                        ' Small changes (±0.05) to preserve physical soil behavior
                        If curSoil.m > 0 AndAlso random.NextDouble() < (mutationRate * 0.3) Then ' Less frequent
                            ' This m roll is nested inside the first, so m changes with
                            ' probability mutationRate * mutationRate * 0.3, e.g. 0.075 at a rate
                            ' of 0.5. A change to m alone is not counted in soilsMutated.
                            Dim mutationStep As Double = (random.NextDouble() - 0.5) * 0.1 ' ±0.05
                            Dim tmpVal As Double = curSoil.m + mutationStep
                            curSoil.m = Math.Max(0.2, Math.Min(1, tmpVal))
                            Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): m {mutationStep:+0.00;-0.00} → {curSoil.m:F2}")
                        End If
                    End If

                End If
            Next

            ' A zero count also results when every mutation roll fails.
            If soilsMutated.Count = 0 Then
                Console.WriteLine("    No soils mutated (check UseInVariation flags)")
            Else
                Console.WriteLine($"    Total soils mutated: {soilsMutated.Count}")
            End If
        End Sub

        ''' <summary>
        ''' Stiffness-only mutation (E modulus, ratio parameter m)
        ''' Used for: base elasticity (tip resistance response), curve smoothing
        ''' Mutation step size is adaptive based on remaining fitness error
        ''' </summary>
        Private Sub MutateStiffnessOnly(soils As List(Of Soil), MyB As Boring, DS As DesignSection,
                                    stageNum As Integer, random As Random,
                                    mutationRate As Double, Optional increaseStiffness As Boolean? = Nothing, Optional fitnessError As Double = 0.15, Optional soilIndexes As List(Of Integer) = Nothing)
            ' ===== ADAPTIVE STEP SIZING: Calculate min/max percent change based on fitness error =====
            Dim minPercentChange As Double
            Dim maxPercentChange As Double

            ' Larger errors → larger jumps to escape local minima
            ' Fitness error > 0.5 → STRONG mutations (40-60%)
            ' Fitness error 0.3-0.5 → AGGRESSIVE mutations (30-50%)
            ' Fitness error 0.15-0.3 → CONSERVATIVE mutations (20-35%)
            ' Fitness error 0.08-0.15 → FINE-TUNING (10-25%)
            ' Fitness error < 0.08 → FINE-TUNING (5-15%)
            If fitnessError > 0.5 Then
                ' E.g. fitnessError 0.2 with E 10000 and an increase gives 12000 to 13500 before
                ' clamping. The default of 0.15 falls into the 10–25 % band because the test is
                ' strict.
                minPercentChange = 0.4 : maxPercentChange = 0.6
            ElseIf fitnessError > 0.3 Then
                minPercentChange = 0.3 : maxPercentChange = 0.5
            ElseIf fitnessError > 0.15 Then
                minPercentChange = 0.2 : maxPercentChange = 0.35
            ElseIf fitnessError > 0.08 Then
                minPercentChange = 0.1 : maxPercentChange = 0.25
            Else
                minPercentChange = 0.05 : maxPercentChange = 0.15
            End If

            Dim Zpile As Double = DS.PileSupports(0).Z
            Dim pileLength As Double = DS.PileSupports(0).Lfree + DS.PileSupports(0).Lfix
            Dim bottomTipElevation As Double = Zpile - pileLength
            Dim unitsWithKN As Boolean = (DS.ProjectInfo.UnitSystem = 1)

            Dim direction As String
            If increaseStiffness.HasValue Then
                direction = If(increaseStiffness.Value, "INCREASE", "DECREASE")
            Else
                direction = "RANDOM"
            End If
            Console.WriteLine($"  Mutating stiffness (E modulus) - {direction}")
            Console.WriteLine($"    Fitness error: {fitnessError:F3} → Step size: {minPercentChange*100:F0}-{maxPercentChange*100:F0}%")
            Dim soilsMutated As New HashSet(Of Integer)()

            ' Get unit conversion factor for converting internal SI values to current UI units
            Dim uc1 As Double = DetermineUnitConvertorStress(1, DS.ProjectInfo.UnitSystem)
            Dim criticalSoilIndexes As New List(Of Integer)

            ' SIGNIFICANCE FILTERING: Only mutate soils that are significant for tip stiffness
            If soilIndexes IsNot Nothing Then
                ' Adaptive mutation: focus on specific soils only
                criticalSoilIndexes.AddRange(soilIndexes)
            Else
                ' Original behavior: scan layers directly under the pile
                ' Directly under/at the pile (for base response)
                Dim soilIdx = LayerAt_XYZ_Simple(stageNum, 0, Zpile - 0.01, MyB, DS)
                If soilIdx >= 0 Then criticalSoilIndexes.Add(MyB.MyLayers(soilIdx).LayerIndx)

                ' Soil at the pile tip (bottom)
                soilIdx = LayerAt_XYZ_Simple(stageNum, 0, bottomTipElevation, MyB, DS)
                If soilIdx >= 0 AndAlso Not criticalSoilIndexes.Contains(MyB.MyLayers(soilIdx).LayerIndx) Then
                    criticalSoilIndexes.Add(MyB.MyLayers(soilIdx).LayerIndx)
                End If

                For i = 1 To MyB.MyLayers.Count - 1
                    If MyB.MyLayers(i).EL >= bottomTipElevation And MyB.MyLayers(i).EL < Zpile Then
                        If Not criticalSoilIndexes.Contains(MyB.MyLayers(i).LayerIndx) Then
                            criticalSoilIndexes.Add(MyB.MyLayers(i).LayerIndx)
                        End If
                    End If
                Next
            End If
            For Each soilIdx In criticalSoilIndexes
                If soilIdx >= 0 AndAlso soilIdx < soils.Count AndAlso soils(soilIdx).UseInVariation AndAlso Not soilsMutated.Contains(soilIdx) Then
                    ' Assign default rEur if not set (standard 1D pile SSI model)
                    If soils(soilIdx).rEur = 0 Then soils(soilIdx).rEur = 3
                    Dim curSoil = soils(soilIdx)
                    If random.NextDouble() <= mutationRate Then
                        ' Determine mutation direction for this soil
                        Dim strengthDirection As Double

                        ' One direction is drawn per soil and used for both E and m, so the two
                        ' always move the same way.
                        If increaseStiffness.HasValue Then
                            ' Forced direction (converge to beneficial direction found by best individual)
                            strengthDirection = If(increaseStiffness.Value, 1.0, -1.0)
                        Else
                            ' FALLBACK: Return random direction if no guidance available
                            strengthDirection = If(random.NextDouble() < 0.5, -1.0, 1.0)
                        End If

                        ' Mutate E modulus - Use ADAPTIVE step size
                        If curSoil.E > 0 Then
                            Dim changePercent As Double = minPercentChange + random.NextDouble() * (maxPercentChange - minPercentChange)
                            Dim elastDelta As Double = curSoil.E * changePercent * strengthDirection
                            ' CRITICAL: Convert MIN/MAX from SI to current UI units
                            Dim minVal As Double
                            Dim maxVal As Double
                            Select Case curSoil.SoilType
                                Case 1               ' Soft soil
                                    minVal = 50 * uc1
                                    maxVal = 8000 * uc1
                                Case 0, 2, 3  ' Clay, silt
                                    minVal = 100 * uc1
                                    maxVal = 7000 * uc1
                                Case 5 ' Rock
                                    minVal = 300 * uc1
                                    maxVal = 5000000 * uc1
                                Case Else ' Sand and other soils
                                    minVal = 200 * uc1
                                    maxVal = 100000 * uc1
                            End Select
                            ' originalE is positive here, so the percent change never divides by
                            ' zero. A clamp can make the logged change smaller than the drawn
                            ' step.
                            Dim originalE = curSoil.E

                            ' MUTATE E VALUE
                            curSoil.E = Math.Max(minVal, Math.Min(maxVal, curSoil.E + elastDelta))

                            ' CALCULATE PERCENT CHANGE
                            Dim percentChange As Double = ((curSoil.E - originalE) / originalE) * 100

                            ' CONSOLE LOGGING: Show percent change on E
                            Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): E {originalE:F0} → {curSoil.E:F0} ({percentChange:+0.0;-0.0}%)")

                            soilsMutated.Add(soilIdx)
                        End If

                        ' Mutate m ratio with LARGER step size for faster convergence
                        If curSoil.m > 0 AndAlso random.NextDouble() < (mutationRate * 0.3) Then
                            ' Scale m adjustment by error: larger errors allow larger m adjustments
                            Dim mErrorScale As Double = Math.Max(1.0, fitnessError * 3.0) ' 0.33→1.0x, 0.5→1.5x
                            ' mErrorScale stays 1 until fitnessError exceeds 0.333. At 0.6 it is
                            ' 1.8, giving steps of 0.036 to 0.09 before m is clamped to 0.2–1.
                            Dim mutationStep As Double = strengthDirection * (0.02 + random.NextDouble() * 0.03) * mErrorScale ' Base ±0.02-0.05, scaled
                            Dim tmpVal As Double = curSoil.m + mutationStep
                            curSoil.m = Math.Max(0.2, Math.Min(1, tmpVal))
                            Console.WriteLine($"    Soil {soilIdx} ({curSoil.Name}): m {mutationStep:+0.00;-0.00} → {curSoil.m:F2}")
                        End If
                    End If
                End If

            Next

            ' A zero count also results when every mutation roll fails.
            If soilsMutated.Count = 0 Then
                Console.WriteLine("    No soils mutated (check UseInVariation flags)")
            Else
                Console.WriteLine($"    Total soils mutated: {soilsMutated.Count}")
            End If
        End Sub

        ''' <summary>
        ''' CPT Optimization Parameters - Holds mutation/optimization parameters for CPT analysis
        ''' Mutation parameters: fs_PercentToUpper (sleeve friction), PHI_SIDE per stage
        ''' </summary>
        Public Class CPTOptimizationParameters
            ''' <summary>
            ''' fs friction Percents to the upper layer - CPT-FITTED PARAMETER
            ''' </summary>
            Public Property CPT_fs_PercentToUpper As Double = 50.0
            ''' <summary>
            ''' Side friction amplifier per stage - CPT-FITTED PARAMETER
            ''' </summary>
            Public PHI_SIDE() As Double

            ''' <summary>
            ''' Soil adjustments (e.g., Su, c, FR, E, m)
            ''' </summary>
            Public Property SoilAdjustments As List(Of Soil)

            Public Sub New(numStages As Integer)
                ' ReDim gives numStages + 1 entries (0 to numStages), each starting at 1.
                ReDim PHI_SIDE(numStages)
                For i = 0 To numStages
                    PHI_SIDE(i) = 1.0
                Next
                SoilAdjustments = New List(Of Soil)
            End Sub

            Public Function Clone() As CPTOptimizationParameters
                ' Passes Length - 1 so the clone's ReDim recreates an array of the same length.
                Dim cloned As New CPTOptimizationParameters(PHI_SIDE.Length - 1)
                cloned.CPT_fs_PercentToUpper = Me.CPT_fs_PercentToUpper
                ' Copy PHI_SIDE array
                For i = 0 To PHI_SIDE.Length - 1
                    cloned.PHI_SIDE(i) = Me.PHI_SIDE(i)
                Next
                For Each adj In Me.SoilAdjustments
                    cloned.SoilAdjustments.Add(adj.Clone(False, False))
                Next
                Return cloned
            End Function

        End Class

        ''' <summary>
        ''' SPT Optimization Parameters - Holds mutation/optimization parameters for SPT analysis
        ''' Mutation parameters: PHI_SIDE (factor controlling shaft friction), tip resistance and tip elasticity factors
        ''' SoilAdjustments: soil properties (Su, c, FR, E, m) that can be mutated
        ''' </summary>
        Partial Public Class SPTOptimizationParameters
            ''' <summary>
            ''' Side friction amplifier per stage for mutation/verification control
            ''' </summary>
            Public PHI_SIDE() As Double

            ''' <summary>
            ''' Base resistance mutation factor
            ''' </summary>
            Public Property mTipBaseResistance As Double
            ''' <summary>
            ''' Soil adjustments (e.g., Su, c, FR, E, m, OCR)
            ''' </summary>
            Public Property SoilAdjustments As List(Of Soil)

            ''' <summary>
            ''' Elasticity modulus mutation factor
            ''' Controls tip elastic response
            ''' </summary>
            Public Property mTipElasticResponse As Double
        End Class
    End Class

End Module
