' Generates, scores and recombines candidate sets of soil parameters to fit a pile's computed
' load-settlement curve to a load test, in the form of a genetic algorithm. CreateIndividual
' clones the base soils and randomly perturbs the variable layers found along the pile.
' EvaluateFitness runs the capacity and settlement analyses on one candidate and scores its curve
' against the test curve. TournamentSelection, GetEliteIndices and Crossover pick and mix
' candidates by that score. EvaluateFitness returns Double.MaxValue on failure and both selection
' methods prefer the smallest value, so lower scores rank better. The two shared ratio functions
' instead treat 1.0 as a perfect match.
Partial Module MOD_FitSettlementAnalysis

    Partial Public Class LoadTestFittingCalculator

#Region "Genetic Algorithm Implementation"

        ''' <summary>
        ''' Create initial individual
        ''' </summary>
        Private Function CreateIndividual(baseSoils As List(Of Soil), MyB As Boring,
                                            DS As DesignSection, stageNum As Integer,
                                            pileBaseElevation As Double,
                                            rng As Random,
                                            enableResidualStrength As Boolean, Optional ratINIT As Double = -1) As List(Of Soil)
            ' The candidate is a list of clones of baseSoils with the same index order. Later
            ' edits go through these clones, so index i of the result always corresponds to
            ' baseSoils(i), and Crossover depends on that alignment.
            Dim individual As New List(Of Soil)
            For Each S In baseSoils
                individual.Add(S.Clone(False, False))
            Next

            ' The unit system only sets how far below the pile base the layer scan reaches: 10
            ' below for SI and 3 below otherwise.
            Dim isSI As Boolean = False
            If MOD_3D_Project.GeneralInfo().UnitSystem = UnitSystemType.SI Then
                isSI = True
            End If

            Dim FinalElevation As Double = pileBaseElevation - If(isSI, 10, 3)
            Dim Increment As Double = 0.5
            Dim modelLayer As Integer
            Dim ModelLayerId_To_SoilIndex As New Dictionary(Of Integer, Integer)

            ' The scan walks downward in steps of 0.5 from just under the first pile support. For
            ' example, with the support at Z 0 and the pile base at -12 in SI, FinalElevation is
            ' -22 and the samples are -0.01, -0.51, and so on down to -21.51, which is the last
            ' one not below -22.
            For Z = DS.PileSupports(0).Z - 0.01 To FinalElevation Step -Increment

                ' A model layer of 0 or less is treated as no layer at this Z, and that sample is
                ' skipped.
                modelLayer = ModMain.LayerAt_XYZ_Simple(stageNum, 0.0, Z, MyB, DS)
                If modelLayer > 0 Then
                    Dim layerIndex As Integer = MyB.MyLayers(modelLayer).LayerIndx
                    ' The map is keyed by soil index, so when several model layers share one soil,
                    ' the deepest one sampled overwrites the earlier ones. Soils that are never
                    ' met by the scan, or whose UseInVariation is false, stay as unmodified
                    ' clones.
                    If layerIndex >= 0 AndAlso layerIndex < individual.Count AndAlso individual(layerIndex).UseInVariation Then
                        ModelLayerId_To_SoilIndex(layerIndex) = modelLayer
                    End If

                End If
            Next

            Dim multiplier As Double = 1
            Dim rangeWidth As Double = 0.0
            ' When ratINIT is 0 or less (the default is -1), there is no bias: multiplier 1 and
            ' range 0.15. Below 0.5, 1/ratINIT is always above 2, so the multiplier becomes 1.2
            ' (ratINIT 0.4 gives min(1.2, 2.5) = 1.2). Above 2, the multiplier is 1/ratINIT
            ' floored at 0.7, so ratINIT 3 gives 0.7. Between 0.5 and 2, only the range widens.
            If ratINIT > 0 Then
                If ratINIT < 0.5 Then
                    multiplier = Math.Min(1.2, (1 / ratINIT))
                    ' rangeWidth is added to 0.15 further down. A strong bias in either direction
                    ' therefore widens the spread to 0.55, and a ratINIT between 0.5 and 2 widens
                    ' it to 0.25.
                    rangeWidth = 0.4
                ElseIf ratINIT > 2 Then
                    multiplier = Math.Max(0.7, (1 / ratINIT))
                    rangeWidth = 0.4
                Else
                    rangeWidth = 0.1
                End If
            End If

            ' The multiplier is clamped to 0.6..1.5, so ratINIT 3 stays at 0.7. The only values
            ' reached are 1, 1.2 and 0.7.
            multiplier = Math.Max(0.6, Math.Min(multiplier, 1.5))

            ' SECOND RUN: SET OTHER DATA IN LAYER BASED ON THE MODEL OCR (RAW, NOT USED IN MODSOILS.PYEQUATIONS) 
            For Each kvp In ModelLayerId_To_SoilIndex
                ' Only soils reached by the scan get here. The soil's OCR is overwritten with that
                ' of the model layer mapped to it, before any parameter is varied.
                Dim layerIndex As Integer = kvp.Key
                Dim modelLayerId As Integer = kvp.Value
                Dim layerSoil As Soil = individual(layerIndex)
                layerSoil.OCR = MyB.MyLayers(modelLayerId).OCR

                Dim MyAnalysisMode As Integer = DS.Stages(stageNum).UndrainedAnalysis

                ' Get base soil for reference
                ' Add randomization based on soil type and profile
                ' Sample random values within reasonable ranges
                Dim minSU As Double = 5.0
                ' These floors and caps are set again for every layer, so the soft_rock override
                ' below cannot carry over to the next layer.
                Dim maxSU As Double = 1000.0
                Dim minE As Double = 200
                Dim maxE_UndrainedsoilTYPES As Double = 500.0
                Dim minC_DrainedSoils As Double = 0
                Dim minFR As Double = 6.0
                Dim maxFR As Double = 48.0
                Dim minM As Double = 0.2
                Dim maxM As Double = 0.8
                Dim minBond As Double = 2.0
                Dim minRockQu As Double = 1.0

                ' Only soft_rock raises the floor on E, c and FR. Every other type keeps the
                ' general floors, and weak_rock uses its own literal floors.
                If layerSoil.SoilType = SoilTypeEN.soft_rock Then
                    maxE_UndrainedsoilTYPES = 5000
                    minC_DrainedSoils = 10.0
                    minFR = 25.0

                Else
                    minBond = 2.0
                End If

                'apply range to the soil values
                Dim rangePercent As Double
                Dim UnitFactor As ModMain.UnitConversion
                ' Any unit system other than SI scales the stress-like floors by the UnitFactor
                ' fields. The FR and m limits, the literal fallbacks such as 50 or 30, and the
                ' literal floors inside the Select Case are used as written in every unit system.
                If DS.ProjectInfo.UnitSystem > UnitSystemType.SI Then
                    Dim UnitSystem As Integer = 1 'from SI to US
                    UnitFactor = ModMain.DetermineUnitConvertor(UnitSystem, DS.ProjectInfo.UnitSystem)

                    minSU *= UnitFactor.c
                    maxSU *= UnitFactor.E
                    maxE_UndrainedsoilTYPES *= UnitFactor.E
                    minE *= UnitFactor.E
                    minC_DrainedSoils *= UnitFactor.c
                    minBond *= UnitFactor.PR
                    minRockQu *= UnitFactor.S
                End If

                ' For example, the default ratINIT gives 0.15, and ratINIT 0.4 gives 0.55. FR and
                ' m are varied with half of this range and without the multiplier, while the other
                ' parameters get both.
                rangePercent = 0.15 + rangeWidth

                ' Each parameter follows the same pattern. A positive current value is scaled by
                ' the multiplier and by GetMutationFactor. A value that is not positive is
                ' replaced by the type's fallback. The result is then floored with Math.Max, and
                ' for FR and m also capped with Math.Min. For example, an FR that comes out at 50
                ' becomes 48, and one at 4 becomes 6.
                Select Case layerSoil.SoilType
                    Case SoilTypeEN.clay
                        ' The state is judged with the stage's UndrainedAnalysis mode, which
                        ' decides whether Su or the c and FR pair is varied. Crossover, by
                        ' contrast, uses IsUndrained without a mode.
                        If layerSoil.IsUndrainedState(MyAnalysisMode) Then
                            layerSoil.Su = Math.Max(minSU, If(layerSoil.Su > 0, layerSoil.Su * multiplier * GetMutationFactor(rng, rangePercent), 50))
                            layerSoil.E = Math.Max(maxSU, If(layerSoil.E > 0, layerSoil.E * multiplier * GetMutationFactor(rng, rangePercent), minE))
                        Else
                            ' c is tested with >= 0, so a c of exactly 0 stays 0 before the floor.
                            ' With the general floor of 0 it therefore remains 0 unless the unit
                            ' factor raises that floor.
                            layerSoil.c = Math.Max(minC_DrainedSoils, If(layerSoil.c >= 0, layerSoil.c * multiplier * GetMutationFactor(rng, rangePercent), 5))
                            layerSoil.FR = Math.Max(minFR, Math.Min(maxFR, If(layerSoil.FR > 0, layerSoil.FR * GetMutationFactor(rng, rangePercent / 2), 28)))
                            layerSoil.E = Math.Max(maxE_UndrainedsoilTYPES, If(layerSoil.E > 0, layerSoil.E * multiplier * GetMutationFactor(rng, rangePercent), minE))
                        End If

                        ' m is varied in both drained and undrained states. It always ends inside
                        ' minM..maxM, which is 0.2 to 0.8.
                        layerSoil.m = Math.Max(minM, Math.Min(maxM, If(layerSoil.m > 0, layerSoil.m * GetMutationFactor(rng, rangePercent / 2), 0.5)))
                        ' Bond is varied once and copied to BondConcreteWalls and BondNails, so
                        ' the three values leave this method equal.
                        layerSoil.Bond = Math.Max(minBond, If(layerSoil.Bond > 0, layerSoil.Bond * multiplier * GetMutationFactor(rng, rangePercent), 30))
                        layerSoil.BondConcreteWalls = layerSoil.Bond
                        layerSoil.BondNails = layerSoil.Bond
                    ' soft_rock varies no m. It tests c with > 0, so a c of 0 falls back to 100,
                    ' and it also varies RockQu.
                    Case SoilTypeEN.soft_rock
                        layerSoil.Bond = Math.Max(minBond, If(layerSoil.Bond > 0, layerSoil.Bond * multiplier * GetMutationFactor(rng, rangePercent), 30))
                        layerSoil.BondConcreteWalls = layerSoil.Bond
                        layerSoil.BondNails = layerSoil.Bond
                        layerSoil.E = Math.Max(maxE_UndrainedsoilTYPES, If(layerSoil.E > 0, layerSoil.E * multiplier * GetMutationFactor(rng, rangePercent), minE))
                        layerSoil.FR = Math.Max(minFR, Math.Min(maxFR, If(layerSoil.FR > 0, layerSoil.FR * GetMutationFactor(rng, rangePercent / 2), 35)))
                        layerSoil.c = Math.Max(minC_DrainedSoils, If(layerSoil.c > 0, layerSoil.c * multiplier * GetMutationFactor(rng, rangePercent), 100))
                        ' A RockQu that is not positive becomes minRockQu itself, and it is never
                        ' below that floor.
                        layerSoil.RockQu = Math.Max(minRockQu, If(layerSoil.RockQu > 0, layerSoil.RockQu * multiplier * GetMutationFactor(rng, rangePercent), minRockQu))
                    Case SoilTypeEN.SAND
                        'Sand - primarily mobilize through friction angle and stiffness
                        layerSoil.c = Math.Max(minC_DrainedSoils, If(layerSoil.c >= 0, layerSoil.c * multiplier * GetMutationFactor(rng, rangePercent), 0))
                        ' For SAND the FR floor is a literal 28 instead of minFR, so sand FR
                        ' always ends inside 28..48.
                        layerSoil.FR = Math.Max(28, Math.Min(maxFR, If(layerSoil.FR > 0, layerSoil.FR * GetMutationFactor(rng, rangePercent / 2), 34)))
                        layerSoil.E = Math.Max(maxE_UndrainedsoilTYPES, If(layerSoil.E > 0, layerSoil.E * multiplier * GetMutationFactor(rng, rangePercent), 1.5 * minE))
                        layerSoil.m = Math.Max(minM, Math.Min(maxM, If(layerSoil.m > 0, layerSoil.m * GetMutationFactor(rng, rangePercent / 2), 0.4)))
                        layerSoil.Bond = Math.Max(minBond, If(layerSoil.Bond > 0, layerSoil.Bond * multiplier * GetMutationFactor(rng, rangePercent), 30))
                        layerSoil.BondConcreteWalls = layerSoil.Bond
                        layerSoil.BondNails = layerSoil.Bond

                    Case SoilTypeEN.SILT
                        'Silt - weak behavior; friction angle drives response
                        layerSoil.c = Math.Max(minC_DrainedSoils, If(layerSoil.c >= 0, layerSoil.c * multiplier * GetMutationFactor(rng, rangePercent), 3))
                        layerSoil.FR = Math.Max(minFR, Math.Min(maxFR, If(layerSoil.FR > 0, layerSoil.FR * GetMutationFactor(rng, rangePercent / 2), 30)))
                        layerSoil.E = Math.Max(maxE_UndrainedsoilTYPES, If(layerSoil.E > 0, layerSoil.E * multiplier * GetMutationFactor(rng, rangePercent), 8000))
                        layerSoil.m = Math.Max(minM, Math.Min(maxM, If(layerSoil.m > 0, layerSoil.m * GetMutationFactor(rng, rangePercent / 2), 0.5)))    ' Silt: Medium m value
                        layerSoil.Bond = Math.Max(minBond, If(layerSoil.Bond > 0, layerSoil.Bond * multiplier * GetMutationFactor(rng, rangePercent), 30))
                        layerSoil.BondConcreteWalls = layerSoil.Bond
                        layerSoil.BondNails = layerSoil.Bond

                    Case SoilTypeEN.GRAVEL
                        'Gravel - high stiffness and strength, minimal settlement
                        layerSoil.c = Math.Max(minC_DrainedSoils, If(layerSoil.c >= 0, layerSoil.c * multiplier * GetMutationFactor(rng, rangePercent), 0))  ' Gravel: essentially cohesionless
                        ' For GRAVEL the FR floor is 30, so gravel FR always ends inside 30..48.
                        layerSoil.FR = Math.Max(30, Math.Min(maxFR, If(layerSoil.FR > 0, layerSoil.FR * GetMutationFactor(rng, rangePercent / 2), 38)))
                        layerSoil.E = Math.Max(maxE_UndrainedsoilTYPES, If(layerSoil.E > 0, layerSoil.E * multiplier * GetMutationFactor(rng, rangePercent), 20000))
                        layerSoil.m = Math.Max(minM, Math.Min(maxM, If(layerSoil.m > 0, layerSoil.m * GetMutationFactor(rng, rangePercent / 2), 0.35)))   ' Gravel: Low m value
                        layerSoil.Bond = Math.Max(minBond, If(layerSoil.Bond > 0, layerSoil.Bond * multiplier * GetMutationFactor(rng, rangePercent), 30))
                        layerSoil.BondConcreteWalls = layerSoil.Bond
                        layerSoil.BondNails = layerSoil.Bond

                    Case SoilTypeEN.weak_rock
                        'Weak/soft rock - high stiffness, strength from intact properties
                        layerSoil.c = Math.Max(5, If(layerSoil.c > 0, layerSoil.c * multiplier * GetMutationFactor(rng, rangePercent), 50))
                        layerSoil.FR = Math.Max(minFR, Math.Min(maxFR, If(layerSoil.FR > 0, layerSoil.FR * GetMutationFactor(rng, rangePercent / 2), 32)))
                        layerSoil.E = Math.Max(1000, If(layerSoil.E > 0, layerSoil.E * multiplier * GetMutationFactor(rng, rangePercent), 15000))
                        layerSoil.m = Math.Max(minM, Math.Min(maxM, If(layerSoil.m > 0, layerSoil.m * GetMutationFactor(rng, rangePercent / 2), 0.45)))
                        layerSoil.Bond = Math.Max(minBond, If(layerSoil.Bond > 0, layerSoil.Bond * multiplier * GetMutationFactor(rng, rangePercent), 30))
                        layerSoil.BondConcreteWalls = layerSoil.Bond
                        layerSoil.BondNails = layerSoil.Bond
                        layerSoil.RockQu = Math.Max(minRockQu, If(layerSoil.RockQu > 0, layerSoil.RockQu * multiplier * GetMutationFactor(rng, rangePercent), minRockQu))


                    ' Any soil type not listed above, including mixed types, takes this branch
                    ' with the general floors.
                    Case Else
                        'Unknown or mixed - use conservative general ranges
                        layerSoil.c = Math.Max(minC_DrainedSoils, If(layerSoil.c >= 0, layerSoil.c * multiplier * GetMutationFactor(rng, rangePercent), 3))
                        layerSoil.FR = Math.Max(minFR, Math.Min(maxFR, If(layerSoil.FR > 0, layerSoil.FR * GetMutationFactor(rng, rangePercent / 2), 32))) ' Conservative mid-range
                        layerSoil.E = Math.Max(maxE_UndrainedsoilTYPES, If(layerSoil.E > 0, layerSoil.E * multiplier * GetMutationFactor(rng, rangePercent), 12000))
                        layerSoil.m = Math.Max(minM, Math.Min(maxM, If(layerSoil.m > 0, layerSoil.m * GetMutationFactor(rng, rangePercent / 2), 0.4)))  ' Conservative mid-range
                        layerSoil.Bond = Math.Max(minBond, If(layerSoil.Bond > 0, layerSoil.Bond * multiplier * GetMutationFactor(rng, rangePercent), 30))
                        layerSoil.BondConcreteWalls = layerSoil.Bond
                        layerSoil.BondNails = layerSoil.Bond
                End Select

                ' Add residual strength parameters if enabled
                If enableResidualStrength Then
                    ' Strain softening is switched on for every varied layer. Each of the three
                    ' residual parameters is filled only when it is not already positive, so
                    ' values set by the user are kept.
                    layerSoil.UseStrainSoftening = True
                    If layerSoil.ePeak <= 0 Then layerSoil.ePeak = 2.0
                    If layerSoil.eResidual <= 0 Then layerSoil.eResidual = 10.0
                    If layerSoil.RatioResidualReduce <= 0 Then layerSoil.RatioResidualReduce = 0.6
                End If
            Next

            ' Soils that were not scanned come back as the unchanged clones made at the start.
            Return individual
        End Function

        ''' <summary>
        ''' Scores one candidate. It clones the soils, builds one settings object per stage, runs
        ''' the capacity and then the settlement analysis, trims plunging curves, and passes the
        ''' stage's computed curve to CalculateSettlementFitness. It changes DS.Soil_Equation and
        ''' the RES arrays as side effects. Any exception in the analysis returns Double.MaxValue
        ''' with currentRatio -1, which places the candidate last under the lowest-wins selection.
        ''' </summary>
        Private Function EvaluateFitness(ByRef P3 As Project3D_Deep, soils As List(Of Soil),
                                       PYsettlement As PYresponse,
                                       ByVal SP As Helical_Pile,
                                       DS As DesignSection,
                                       ByVal MyST As Helical_Analysis_Settings,
                                       ByVal RES As HelicalPileResults,
                                       ByVal stageNum As Integer, OptIncludeExternalRC As Boolean,
                                       ByRef myCalc As PileAnalysisCalculator,
                                       ByRef currentRatio As Double,
                                       ByRef IsPlungingFailure As Boolean,
                                       Optional matchingPoints As List(Of Dpoint) = Nothing,
                               Optional EngineeringSettlements As List(Of Double) = Nothing)
            ' INPUT:
            ' soils - new soil parameter 
            ' OUTPUT:
            ' Metric of how similar - SUM OF THE ERROR
            Dim ThreadSOIL As New List(Of Soil)
            ' The analysis works on fresh clones, so the soils list held by the population is
            ' passed on only through these copies.
            For Each S In soils
                ThreadSOIL.Add(S.Clone(False, False))
            Next


            ' PART 1: Run the pile
            Dim ThreadSTs As New List(Of Helical_Analysis_Settings)
            ThreadSTs.Add(MyST)
            Dim ThreadBoring As New Boring(False, False)
            Dim MyNStages As Integer = DS.GetNumberOfStages()

            Dim ThreadDSsettings As New List(Of Helical_Analysis_Settings)
            ' The stage 0 settings are copied into DS.Soil_Equation. The three estimate flags are
            ' only ever set to True here, so once an earlier call sets one, it stays set for later
            ' calls.
            If DS.Stages(0).HelicalSettings.SoilFrictionFromSPT > 0 Then
                DS.Soil_Equation.SoilFrictionSPT_Equation = DS.Stages(0).HelicalSettings.SoilFrictionFromSPT
            End If

            If DS.Stages(0).HelicalSettings.Soil_EstimateE_FromSPT Then
                DS.Soil_Equation.EstimateE_FromSPT = True
            End If

            If DS.Stages(0).HelicalSettings.Soil_EstimateSu_FromSPT Then
                DS.Soil_Equation.EstimateSu_FromSPT = True
            End If

            If DS.Stages(0).HelicalSettings.Soil_EstimateOCR_FromSPT Then
                DS.Soil_Equation.EstimateKoOCR_FromSPT = True
            End If

            'Extend y range for plunging failures

            Dim FinalYrange As Double = 5 'is should be for plunging failures
            If DS.ProjectInfo.UnitSystem > UnitSystemType.SI Then
                FinalYrange = 0.15 * DS.ProjectInfo.ConvLD 'is 0.15 m
            End If

            ' The loop is inclusive, so ThreadDSsettings gets MyNStages + 1 entries and reads
            ' DS.Stages(MyNStages). Each copy switches off the torque and depth analyses and
            ' clears the torque factor profile.
            For s1 = 0 To MyNStages
                Dim myST_1 As New Helical_Analysis_Settings(DS.ProjectInfo)
                DS.Stages(s1).HelicalSettings.CopyTo(myST_1, DS.ProjectInfo)
                myST_1.PerformTorqueAnalysis = False ' will calculate just these
                myST_1.TorqueFactorProfile = TorqueFactorProfile.NOT_DEFINED
                myST_1.PerformDepthAnalysis = False
                ' For a plunging failure, every stage's Settlement_Ymax is raised to at least
                ' FinalYrange.
                If IsPlungingFailure Then
                    myST_1.Settlement_Ymax = Math.Max(myST_1.Settlement_Ymax, FinalYrange)
                End If
                ThreadDSsettings.Add(myST_1)

            Next

            'for control coment to be saved in the file
            MyST.CopyTo(ThreadDSsettings(stageNum), DS.ProjectInfo)

            ' The target entry is reset only when the test curve has at least two points. With
            ' fewer points, targetSettlement stays 0 and the stage keeps the Settlement_Ymax
            ' copied from MyST.
            Dim TargetToRes As Integer = PYsettlement.y.Count - 1
            Dim targetSettlement As Double = 0 ' From the test data and it is plunging
            If TargetToRes >= 1 Then

                ' The analysis is run out to the test's final settlement magnitude. For example, a
                ' last y of -0.04 gives Settlement_Ymax 0.04 and a targetSettlement of -0.04,
                ' which later selects the tension trim.
                ThreadDSsettings(stageNum).Settlement_Ymax = Math.Abs(PYsettlement.y(TargetToRes))
                targetSettlement = PYsettlement.y(TargetToRes)


                'Also need to set Settlement_Ymax to be larger to capture
                If IsPlungingFailure Then
                    ThreadDSsettings(stageNum).Settlement_Ymax = Math.Max(ThreadDSsettings(stageNum).Settlement_Ymax, FinalYrange)
                End If

            End If

            ' The boring at DS.BoringIndex is copied into ThreadBoring, and only that copy is
            ' handed to the calculator.
            Dim ThreadBor = P3.Borings(DS.BoringIndex)
            ThreadBor.CopyTo(ThreadBoring, False, False)

            Dim GraphIndex As Integer = -1
            If SP.IsHelical Then
                ' GraphIndex is the upper bound of the plate array, plus one when there is an
                ' external pipe. For example, 3 plates with a pipe give 2 + 1 = 3. A pile that is
                ' not helical keeps -1.
                GraphIndex = P3.HelicalAnchors(SP.Index).MyPlates.GetUpperBound(0)

                If P3.HelicalAnchors(SP.Index).HasExternalPipe Then
                    GraphIndex += 1
                End If

            End If

            Try
                ' The results are initialized and the loads are recalculated before RES is
                ' re-dimensioned for MyNStages, using the GraphIndex found above.
                myCalc.InitializeResultsetc(SP, RES, DS)

                '   Check for loads (i.e. not implemented)
                DS.PileSupports(0).MyLoads.CalculateAllLoadsAllStages(DS, -1)

                RES.Redim_ResultsNstages(MyNStages, True, GraphIndex)
                ' Fx takes whichever of the compression and tension totals has the larger
                ' magnitude. For example, a compression of 100 and a tension of -150 give Fx =
                ' -150.
                If Math.Abs(DS.PileSupports(0).MyLoads.TotalLoadZcomp(stageNum)) >= Math.Abs(DS.PileSupports(0).MyLoads.TotalLoadZtension(stageNum)) Then
                    RES.Fx(stageNum) = DS.PileSupports(0).MyLoads.TotalLoadZcomp(stageNum)
                    RES.FxTension(stageNum) = DS.PileSupports(0).MyLoads.TotalLoadZtension(stageNum)
                Else
                    RES.Fx(stageNum) = DS.PileSupports(0).MyLoads.TotalLoadZtension(stageNum)
                    RES.FxTension(stageNum) = DS.PileSupports(0).MyLoads.TotalLoadZtension(stageNum)
                End If

                ' The capacities are computed first, and the settlement analysis then runs on the
                ' same ThreadSOIL, ThreadDSsettings and RES.
                myCalc.CalculateSupportCapacities(DS, SP, ThreadSOIL, RES.MyXML, RES, ThreadBoring, MyNStages, ThreadDSsettings, False, Nothing, Nothing, P3, OptIncludeExternalRC, False)

                myCalc.PerformSettlementAnalysis(ThreadSOIL, SP, DS, ThreadDSsettings, RES, OptIncludeExternalRC, P3)

            Catch ex As Exception
                ' Log exception if needed
                Console.WriteLine("Analysis failed: " & ex.Message)
                ' A ratio of -1 marks an analysis that did not finish.
                currentRatio = -1

                Return Double.MaxValue
            End Try

            ' The last P of the computed stage curve is taken as the capacity, and its absolute
            ' value is stored as PultGEO.
            Dim lastIndex As Integer = RES.PYresponse(stageNum).P.GetUpperBound(0)
            Dim targetCapacity As Double = RES.PYresponse(stageNum).P(lastIndex)
            Dim maxSettlementAtCapcity As Double = 0.15 ' For SI
            RES.PultGEO(stageNum) = Math.Abs(targetCapacity)

            If IsPlungingFailure Then

                Dim IsTension As Boolean = False
                ' The sign of the test's final settlement picks the trim. A negative value means
                ' tension, and the tension trim receives its positive magnitude.
                If targetSettlement < 0 Then
                    IsTension = True
                End If
                If Not IsTension Then
                    PileAnalysisCalculator.SettlementPYtrim(RES.PYresponse(stageNum), DS.ProjectInfo, targetSettlement)
                Else
                    PileAnalysisCalculator.SettlementPYtrimTension(RES.PYresponse(stageNum), DS.ProjectInfo, -targetSettlement)
                End If
            End If


            ' Outside SI, the settlement allowed at capacity becomes 0.0035 times ConvLD, in place
            ' of the SI value of 0.15.
            If DS.ProjectInfo.UnitSystem > UnitSystemType.SI Then
                maxSettlementAtCapcity = 0.0035 * DS.ProjectInfo.ConvLD
            End If

            'We need to cap the capacity, but not yet, for there is no equaivalence between SI and USC, and the force, in this method just unitless values.

            Dim fittingSearchRange As Double = 0.03
            ' The stage curve, which may have been trimmed, is compared with the test curve, and
            ' the returned error becomes this candidate's fitness.
            Return CalculateSettlementFitness(RES.PYresponse(stageNum), PYsettlement, stageNum, currentRatio, IsPlungingFailure, targetCapacity, maxSettlementAtCapcity,
                                                  matchingPoints, EngineeringSettlements, fittingSearchRange)


        End Function

        ''' <summary>
        ''' Scores the computed curve against the test curve mainly by the ratio of their final P
        ''' values, with a small weighted mean of pointwise P ratios mixed in. currentRatio receives
        ''' the raw final-capacity ratio before clamping, while the return value is clamped to
        ''' 0.1..10, or to 0 when it is not positive. With the defaults, a capacity ratio of 1.2 and
        ''' a mean ratio of 1.0 give 0.95 × 1.2 + 0.05 × 1.0 = 1.19.
        ''' </summary>
        Public Shared Function CalculateSettlementFitnessRatio(modelResponse As PYresponse, targetResponse As PYresponse, stageNum As Integer, ByRef currentRatio As Double,
                                                            Optional finalCapacityImportance As Double = 0.95, Optional useWeightedAverage As Boolean = True) As Double
            ' Calculate fitness based on capacity ratio instead of RMSE
            ' Returns a value between 0-10 where 1.0 is perfect match

            Try
                Dim modelY() As Double = modelResponse.P
                Dim modelZ() As Double = modelResponse.y
                Dim testY() As Double = targetResponse.P
                Dim testZ() As Double = targetResponse.y
                ' Points are paired by index only up to the shorter of the two curves. Their
                ' settlements are not matched.
                Dim numPoints As Integer = Math.Min(testY.Length, modelY.Length)
                If numPoints = 0 Then
                    currentRatio = -1
                    Return 0.0
                End If


                Dim totalRatio As Double = 0.0
                Dim totalWeight As Double = 0.0
                Dim validPointCount As Integer = 0

                ' Evaluate each point based on the ratio of P values
                For i As Integer = 0 To numPoints - 1

                    ' Test points whose P is zero or negative, such as tension values, are left
                    ' out of both totals.
                    If testY(i) > 0 Then ' Avoid division by zero
                        Dim pointRatio As Double = modelY(i) / testY(i)

                        ' Apply different weights based on the location
                        ' Give higher weight to points beyond initial slope
                        Dim pointWeight As Double = 1.0

                        ' Early points (initial slope) get moderate importance
                        Dim relativePosition As Double = CDbl(i) / CDbl(numPoints)

                        ' The position is i divided by numPoints. With 10 points, i = 0 and 1 get
                        ' weight 0.5, i = 2 to 8 get weight 1, because 0.8 is not greater than
                        ' 0.8, and only i = 9 gets weight 2.
                        If relativePosition < 0.2 Then ' Initial slope region
                            pointWeight *= 0.5
                        ElseIf relativePosition > 0.8 Then ' Curvature toward final capacity
                            pointWeight *= 2.0 ' Higher weight for final curvature
                        End If


                        totalRatio += pointWeight * pointRatio
                        totalWeight += pointWeight
                        validPointCount += 1
                    End If
                Next

                ' Calculate average ratio
                Dim averageRatio As Double = 1.0
                ' When no test point has a positive P, the mean ratio stays at 1.0.
                If totalWeight > 0 Then
                    averageRatio = totalRatio / totalWeight
                End If

                If testZ.Length > 0 AndAlso modelZ.Length > 0 Then
                    Dim testZFinal As Double = Math.Abs(testZ(testZ.Length - 1))
                    Dim modelZFinal As Double = Math.Abs(modelZ(modelZ.Length - 1))
                    If testZFinal > 0 Then
                        Dim finalSettlementRatio As Double = modelZFinal / testZFinal
                    End If
                End If

                Dim CapacityRatio As Double = 1.0
                If testY.Length > 0 AndAlso modelY.Length > 0 Then
                    Dim testFinalCapacity As Double = testY(testY.Length - 1)
                    Dim modelFinalCapacity As Double = modelY(modelY.Length - 1)

                    ' Calculate final capacity ratio (most important)
                    If testFinalCapacity > 0 Then
                        ' When the test's final P is not positive, CapacityRatio stays 1.0, and
                        ' currentRatio is then also reported as 1.0.
                        CapacityRatio = modelFinalCapacity / testFinalCapacity
                    End If
                End If

                ' currentRatio is set before the clamps, so a raw ratio of 15 reports 15 here
                ' while the method returns 10.
                currentRatio = CapacityRatio
                ' Combine average ratio with final capacity ratio
                ' Final capacity is more important
                Dim finalRatio As Double = CapacityRatio
                Dim weightedRatio As Double

                If useWeightedAverage Then
                    ' finalCapacityImportance weights the final-capacity ratio, and the rest of
                    ' the weight goes to the pointwise mean.
                    weightedRatio = finalCapacityImportance * CapacityRatio + (1.0 - finalCapacityImportance) * averageRatio
                Else
                    weightedRatio = finalRatio
                End If

                ' Make sure we don't get invalid values
                If weightedRatio <= 0 Then Return 0.0
                ' The clamps run in this order, so a result that is not positive returns 0. Only
                ' results between 0 and 0.1 are raised to 0.1.
                If weightedRatio > 10.0 Then Return 10.0
                If weightedRatio < 0.1 Then Return 0.1

                Return weightedRatio

            Catch ex As Exception
                Console.WriteLine("Error in CalculateSettlementFitnessRatio: " & ex.Message)
                currentRatio = -1
                Return 0.0 ' Return worst possible score on error
            End Try
        End Function


        ''' <summary>
        ''' Compares only the final P of the two curves. Unlike the weighted version, a test final P
        ''' that is not positive gives 0 with currentRatio -1, rather than a neutral 1.0.
        ''' </summary>
        Public Shared Function CalculateSettlementFitnessRatioSimple(modelResponse As PYresponse, targetResponse As PYresponse, stageNum As Integer, ByRef currentRatio As Double) As Double
            ' Simple ratio-based fitness function that just compares final capacities
            ' Returns a value where:
            '   1.0 = perfect match
            '   < 1.0 = model underestimates capacity
            '   > 1.0 = model overestimates capacity

            Try
                Dim modelY() As Double = modelResponse.P
                Dim testY() As Double = targetResponse.P

                ' If arrays are empty, return bad fitness
                If modelY.Length = 0 OrElse testY.Length = 0 Then
                    currentRatio = -1
                    Return 0.0
                End If

                ' Get final capacities
                Dim testFinalCapacity As Double = testY(testY.Length - 1)
                Dim modelFinalCapacity As Double = modelY(modelY.Length - 1)

                ' Prevent division by zero
                If testFinalCapacity <= 0 Then
                    currentRatio = -1
                    Return 0.0
                End If

                ' Calculate ratio of final capacities
                Dim ratio As Double = modelFinalCapacity / testFinalCapacity
                ' currentRatio keeps the raw ratio even where the return value is clamped. For
                ' example, a ratio of 0.05 returns 0.1, and a ratio of -0.3 returns 0 while
                ' currentRatio is -0.3.
                currentRatio = ratio

                ' Keep result in reasonable range to avoid extreme values
                If ratio <= 0 Then Return 0.0
                If ratio > 10.0 Then Return 10.0
                If ratio < 0.1 Then Return 0.1

                Return ratio

            Catch ex As Exception
                Console.WriteLine("Error in CalculateSettlementFitnessRatioSimple: " & ex.Message)
                currentRatio = -1
                Return 0.0 ' Return worst possible score on error
            End Try
        End Function

        ''' <summary>
        ''' Tournament selection for parent selection
        ''' </summary>
        Private Function TournamentSelection(fitness() As Double, tournamentSize As Integer, rng As Random) As Integer
            ' The first contender is drawn at random, and tournamentSize - 1 more are drawn with
            ' replacement, so the same index can appear more than once. A size of 1 or less
            ' returns a purely random index. An empty fitness array fails on the first lookup.
            Dim bestIdx As Integer = rng.Next(0, fitness.Length)
            Dim bestFit As Double = fitness(bestIdx)

            For i = 1 To tournamentSize - 1
                Dim idx As Integer = rng.Next(0, fitness.Length)
                ' A strictly lower fitness wins, so ties keep the earlier draw. Candidates that
                ' failed with Double.MaxValue win only when every contender also failed.
                If fitness(idx) < bestFit Then
                    bestIdx = idx
                    bestFit = fitness(idx)
                End If
            Next

            Return bestIdx
        End Function

        ''' <summary>
        ''' Get indices of best individuals (elitism)
        ''' </summary>
        Private Function GetEliteIndices(fitness() As Double, count As Integer) As List(Of Integer)
            ' The indices are sorted by ascending fitness, and the first count of them are taken.
            ' A count greater than the population returns every index. List.Sort is not stable, so
            ' the order among equal fitness values is not fixed.
            Dim indices As New List(Of Integer)
            For i = 0 To fitness.Length - 1
                indices.Add(i)
            Next

            indices.Sort(Function(a, b) fitness(a).CompareTo(fitness(b)))
            Return indices.Take(count).ToList()
        End Function

        ''' <summary>
        ''' Crossover - combine two parents
        ''' </summary>
        Private Function Crossover(parent1 As List(Of Soil), parent2 As List(Of Soil), rng As Random) As List(Of Soil)
            ' Builds the child layer by layer. parent2 must have at least as many entries as
            ' parent1, with the same layer at each index.
            Dim offspring As New List(Of Soil)

            For soilIdx = 0 To parent1.Count - 1
                ' Get parent soil
                Dim parentSoil As Soil = If(rng.NextDouble() < 0.5, parent1(soilIdx), parent2(soilIdx))

                ' Start with clone of parent
                Dim newSoil As Soil = parentSoil.Clone(False, False)

                ' Cross over each parameter independently
                If parentSoil.UseInVariation Then
                    Select Case parentSoil.SoilType
                        Case SoilTypeEN.clay
                            ' IsUndrained is read without an analysis mode, while CreateIndividual
                            ' uses IsUndrainedState with the stage's mode.
                            If parentSoil.IsUndrained Then
                                If rng.NextDouble() < 0.5 Then newSoil.Su = parent1(soilIdx).Su Else newSoil.Su = parent2(soilIdx).Su
                                If rng.NextDouble() < 0.5 Then newSoil.E = parent1(soilIdx).E Else newSoil.E = parent2(soilIdx).E
                            Else
                                If rng.NextDouble() < 0.5 Then newSoil.c = parent1(soilIdx).c Else newSoil.c = parent2(soilIdx).c
                                If rng.NextDouble() < 0.5 Then newSoil.FR = parent1(soilIdx).FR Else newSoil.FR = parent2(soilIdx).FR
                                If rng.NextDouble() < 0.5 Then newSoil.E = parent1(soilIdx).E Else newSoil.E = parent2(soilIdx).E
                            End If
                            If rng.NextDouble() < 0.5 Then newSoil.m = parent1(soilIdx).m Else newSoil.m = parent2(soilIdx).m
                        ' For soft_rock only Bond, E, c and FR are drawn. BondConcreteWalls,
                        ' BondNails and RockQu stay as in the chosen parent.
                        Case SoilTypeEN.soft_rock
                            If rng.NextDouble() < 0.5 Then newSoil.Bond = parent1(soilIdx).Bond Else newSoil.Bond = parent2(soilIdx).Bond
                            If rng.NextDouble() < 0.5 Then newSoil.E = parent1(soilIdx).E Else newSoil.E = parent2(soilIdx).E
                            If rng.NextDouble() < 0.5 Then newSoil.c = parent1(soilIdx).c Else newSoil.c = parent2(soilIdx).c
                            If rng.NextDouble() < 0.5 Then newSoil.FR = parent1(soilIdx).FR Else newSoil.FR = parent2(soilIdx).FR
                        Case SoilTypeEN.SAND

                            If rng.NextDouble() < 0.5 Then newSoil.c = parent1(soilIdx).c Else newSoil.c = parent2(soilIdx).c
                            If rng.NextDouble() < 0.5 Then newSoil.FR = parent1(soilIdx).FR Else newSoil.FR = parent2(soilIdx).FR
                            If rng.NextDouble() < 0.5 Then newSoil.E = parent1(soilIdx).E Else newSoil.E = parent2(soilIdx).E
                            If rng.NextDouble() < 0.5 Then newSoil.m = parent1(soilIdx).m Else newSoil.m = parent2(soilIdx).m
                        Case SoilTypeEN.SILT

                            If rng.NextDouble() < 0.5 Then newSoil.c = parent1(soilIdx).c Else newSoil.c = parent2(soilIdx).c
                            If rng.NextDouble() < 0.5 Then newSoil.FR = parent1(soilIdx).FR Else newSoil.FR = parent2(soilIdx).FR
                            If rng.NextDouble() < 0.5 Then newSoil.E = parent1(soilIdx).E Else newSoil.E = parent2(soilIdx).E
                            If rng.NextDouble() < 0.5 Then newSoil.m = parent1(soilIdx).m Else newSoil.m = parent2(soilIdx).m
                        Case SoilTypeEN.GRAVEL

                            If rng.NextDouble() < 0.5 Then newSoil.c = parent1(soilIdx).c Else newSoil.c = parent2(soilIdx).c
                            If rng.NextDouble() < 0.5 Then newSoil.FR = parent1(soilIdx).FR Else newSoil.FR = parent2(soilIdx).FR
                            If rng.NextDouble() < 0.5 Then newSoil.E = parent1(soilIdx).E Else newSoil.E = parent2(soilIdx).E
                            If rng.NextDouble() < 0.5 Then newSoil.m = parent1(soilIdx).m Else newSoil.m = parent2(soilIdx).m
                        Case SoilTypeEN.weak_rock

                            If rng.NextDouble() < 0.5 Then newSoil.c = parent1(soilIdx).c Else newSoil.c = parent2(soilIdx).c
                            If rng.NextDouble() < 0.5 Then newSoil.FR = parent1(soilIdx).FR Else newSoil.FR = parent2(soilIdx).FR
                            If rng.NextDouble() < 0.5 Then newSoil.E = parent1(soilIdx).E Else newSoil.E = parent2(soilIdx).E
                            If rng.NextDouble() < 0.5 Then newSoil.m = parent1(soilIdx).m Else newSoil.m = parent2(soilIdx).m

                        Case Else
                            If rng.NextDouble() < 0.5 Then newSoil.c = parent1(soilIdx).c Else newSoil.c = parent2(soilIdx).c
                            If rng.NextDouble() < 0.5 Then newSoil.FR = parent1(soilIdx).FR Else newSoil.FR = parent2(soilIdx).FR
                            If rng.NextDouble() < 0.5 Then newSoil.E = parent1(soilIdx).E Else newSoil.E = parent2(soilIdx).E
                            If rng.NextDouble() < 0.5 Then newSoil.m = parent1(soilIdx).m Else newSoil.m = parent2(soilIdx).m
                    End Select

                    ' Crossover residual parameters
                    If newSoil.UseStrainSoftening Then
                        If rng.NextDouble() < 0.5 Then newSoil.ePeak = parent1(soilIdx).ePeak Else newSoil.ePeak = parent2(soilIdx).ePeak
                        If rng.NextDouble() < 0.5 Then newSoil.eResidual = parent1(soilIdx).eResidual Else newSoil.eResidual = parent2(soilIdx).eResidual
                        If rng.NextDouble() < 0.5 Then newSoil.RatioResidualReduce = parent1(soilIdx).RatioResidualReduce Else newSoil.RatioResidualReduce = parent2(soilIdx).RatioResidualReduce
                    End If
                End If

                ' Soils whose UseInVariation is false are added as a plain clone of the randomly
                ' chosen parent.
                offspring.Add(newSoil)
            Next

            Return offspring
        End Function

#End Region

    End Class

End Module
