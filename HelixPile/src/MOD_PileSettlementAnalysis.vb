Imports Microsoft.VisualBasic.Logging

Partial Module MOD_PileSettlementAnalysis
    ''' <summary>
    ''' Module-wide switch read by both analysis routines: when False, the per-stage lateral runs
    ''' are skipped, along with the closing per-stage structural checks, the second ratio pass and
    ''' the stress-ratio refresh.
    ''' </summary>
    Public EnableLateralPileAnalysis As Boolean = True
    ''' <summary>
    ''' Euclidean distance from stress point 0 to stress point i; for example, point 0 at (0,0,0)
    ''' and point i at X=3, Z=4, Y=0 gives 5. Index i must be valid in the X, Y and Z arrays; it is
    ''' passed ByRef but never changed.
    ''' </summary>
    Function StressPointDistanceFromStart(ByRef i As Integer, ByRef SP As MOD_HelicalPileResults.StressPoint) As Double

        Return Math.Sqrt((SP.X(0) - SP.X(i)) ^ 2 + (SP.Z(0) - SP.Z(i)) ^ 2 + (SP.Y(0) - SP.Y(i)) ^ 2)

    End Function
    ''' <summary>
    ''' Distance from the pile's own X, Y, Z origin to stress point i, using the same Euclidean
    ''' formula as the other helpers.
    ''' </summary>
    Function StressPointDistanceFromPileStart(ByRef HP As MOD_Helical.Helical_Pile, ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef i As Integer) As Double

        Return Math.Sqrt((HP.X - STRP.X(i)) ^ 2 + (HP.Z - STRP.Z(i)) ^ 2 + (HP.Y - STRP.Y(i)) ^ 2)

    End Function
    ''' <summary>
    ''' Distance between stress points i1 and i2; the result is symmetric in i1 and i2 and is zero
    ''' when they are equal.
    ''' </summary>
    Function StressPointDistanceFromNodes(ByRef i1 As Integer, ByRef i2 As Integer, ByRef SP As MOD_HelicalPileResults.StressPoint) As Double

        Return Math.Sqrt((SP.X(i1) - SP.X(i2)) ^ 2 + (SP.Z(i1) - SP.Z(i2)) ^ 2 + (SP.Y(i1) - SP.Y(i2)) ^ 2)

    End Function

    ''' <summary>
    ''' Distance from stress point i1 to the location stored in a plate result record.
    ''' </summary>
    Function StressPointDistanceToHelicalPlate(ByRef i1 As Integer, ByRef P As MOD_Helical.HelicPlateResults, ByRef SP As MOD_HelicalPileResults.StressPoint) As Double

        Return Math.Sqrt((SP.X(i1) - P.X) ^ 2 + (SP.Z(i1) - P.Z) ^ 2 + (SP.Y(i1) - P.Y) ^ 2)

    End Function
    ''' <summary>
    ''' Overload for a positioned plate; it uses the identical formula, and the compiler picks
    ''' between the two overloads by the declared type of P.
    ''' </summary>
    Function StressPointDistanceToHelicalPlate(ByRef i1 As Integer, ByRef P As MOD_Helical.HelicPlatePositioned, ByRef SP As MOD_HelicalPileResults.StressPoint) As Double

        Return Math.Sqrt((SP.X(i1) - P.X) ^ 2 + (SP.Z(i1) - P.Z) ^ 2 + (SP.Y(i1) - P.Y) ^ 2)

    End Function
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Set False at the start of each analysis and True once the axial critical loads are
        ''' determined, which is before settlement, torque and lateral work run.
        ''' </summary>
        Public IsCalculated As Boolean
        Public MPLwithConcHELICAL() As Double
        Public MPLwithoutConcreteHELICAL() As Double
        ''' <summary>
        ''' When True, Analyze_BASE_DeepEX skips settlement and lateral analysis and fills each
        ''' active stage's stress points from FEM results before running structural capacity checks.
        ''' </summary>
        Public OptpasfromFEM As Boolean

        ''' <summary>
        ''' Sends AnalyzeDeepEX down the FEM3D path; Analyze_BASE_DeepEX also reads it to take the
        ''' stage count from the project and to trigger the M-N envelope calculation.
        ''' </summary>
        Public OptpasFromFEM3DEEPEX As Boolean = False
        Public femresults() As supportElement_FEMresults
        Public PushOverCustomDepth As Double
        Public PerformLateralAnalysis As Boolean = True
        Public MaxMeshPile As Integer = 50
        Public minmeshPile As Integer = 25
        Public DepthPushOver As Double
        ''' <summary>
        ''' Integer codes for the steel surface types; the three values 0, 1 and 2 are distinct.
        ''' </summary>
        Public Const Type_Steel_ZincCoated As Integer = 0
        Public Const Type_Steel_Bare As Integer = 1
        Public Const Type_Steel_PowderCoated As Integer = 2
        Public Shared IgnoreGlobalCapacityRecalc As Boolean = False
        ''' <summary>
        ''' Runs the full per-stage sequence for one pile; HA is indexed by stage, so it must hold
        ''' at least as many entries as RES.IsActive. PRED_AXIAL and PRED_SIDE go to the axial
        ''' capacity routine, and Preduction is used only for the P-Y adjustment.
        ''' </summary>
        Public Sub Analyze(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySoils As List(Of MODsoils.Soil),
                               ByRef DS As MOD_DesignSection.DesignSection,
                               ByRef DSindex As Integer, ByRef SP As MOD_Helical.Helical_Pile,
                               ByRef HA As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings),
                               ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyB As MOD_BoringClass.Boring,
                               ByRef MyAxLoads As MOD_LoadGroup.LoadGroup, ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup,
                               ByVal OptionLimitSVEtoTopOfPile As Boolean,
                               Optional ByVal Preduction As List(Of Double) = Nothing,
                               Optional ByVal Predxx As List(Of Double) = Nothing,
                               Optional ByVal Predyy As List(Of Double) = Nothing,
                               Optional ByVal PRED_AXIAL As List(Of Double) = Nothing,
                               Optional ByVal PRED_SIDE As List(Of Double) = Nothing)
            Dim JR As Boolean
            Dim PB As Integer
            Dim AnalysisLateralFlag As Integer
            Dim DONEFLAG As Boolean
            Dim die As Integer
            Dim PushOVERdepth As Integer
            Dim SoilsList As New List(Of MODsoils.Soil)

            ' Each caller soil is copied via CopyTo into a new Soil, and every downstream step
            ' receives SoilsList, so the routines work on objects separate from those in MySoils.
            For die = 0 To MySoils.Count - 1
                SoilsList.Add(New MODsoils.Soil(False))
                MySoils(die).CopyTo(SoilsList(die), False, False)
            Next
            ' PB is used as an inclusive upper bound in the stage loops below, so stages 0 through
            ' PB are visited.
            PB = DS.GetNumberOfStages

            IsCalculated = False

            Call ExamineNonHelicalMaterialIndexes()
            ' Stages whose water unit weight is zero get a density from the project info; this
            ' writes into the caller's DS and must happen before the loads are computed.
            For iw = 0 To DS.Staging.Count - 1
                If DS.Staging(iw).Water.g = 0 Then DS.Staging(iw).Water.g = WaterSetDensity(0, DS.ProjectInfo)
            Next
            ' Loads for all stages (-1) are computed first because the capacity, ratio and lateral
            ' steps all read them.
            MyAxLoads.CalculateAllLoadsAllStages(DS, -1)
            Call InitializeResultsetc(SP, RES, DS)

            JR = True

            ' The first settings entry alone decides which capacity routine runs for every stage.
            If HA(0).PerformDepthAnalysis = False Then
                MyScratch.WriteMSG("1. Analyze axial capacity for helical pile")
                Call CalculateSupportCapacities(DS, SP, SoilsList, RES.MyXML, RES, MyB, PB, HA, OptionLimitSVEtoTopOfPile, PRED_AXIAL, PRED_SIDE, P3, JR, True)

            Else
                MyScratch.WriteMSG("1. Analyze axial capacity for nonhelical pile")

                Call CalculateSupportCapacitiesDepthAnalysis(DS, SP, SoilsList, RES.MyXML, RES, MyB, PB, HA, MyAxLoads, OptionLimitSVEtoTopOfPile, P3, MyTrapLoads, JR)
            End If

            If SP.IsHelical Then
                MyScratch.WriteMSG("2. Analyze structural capacity for helical pile")
                Call CalculateStructuralCapAllStages(SP, DS, MOD_3D_Project.HelicalAnchors, RES, MyAxLoads, HA)
            End If
            MyScratch.WriteMSG("3. Calculate axial ratios and pass loads.")

            ' First ratio pass (False) runs on axial results only; a second pass with True runs
            ' after lateral analysis.
            Call CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, False, SP, RES, HA, MyTrapLoads)
            MyScratch.WriteMSG("4. Determine critical axial loads and stages.")
            Call RES.DetermineCriticalLoadsAndStages()

            IsCalculated = True

            ' Stages are marked calculated once the axial critical values exist, before settlement
            ' and lateral results are added.
            For iw = 0 To PB
                DS.Stages(iw).IsCalculated = True
            Next
            MyScratch.WriteMSG("5. Perform settlement analysis.")
            Call PerformSettlementAnalysis(SoilsList, SP, DS, HA, RES, JR, P3)

            Call SettlementAnalysis_PassCriticalValuesToDS(RES, HA)


            Call SetStressRatios_PYresponseList(DS, RES, MyAxLoads)
            ' Cleared before the optional torque run, so a flag left over from an earlier analysis
            ' does not survive when torque analysis is skipped.
            RES.TorqueIsCalculated = False

            If SP.IsHelical = True Then
                ' Torque analysis needs a non-negative torque factor profile and the enable flag,
                ' both read from the first settings entry.
                If (HA(0).TorqueFactorProfile >= 0) And (HA(0).PerformTorqueAnalysis = True) Then
                    MyScratch.WriteMSG("5.5 Perform torque analysis for helical pile.")
                    Call CalculateInstallationTorqueDepthAnalysis(DS, SoilsList, SP, HA(0), RES, OptionLimitSVEtoTopOfPile, P3, MyTrapLoads)
                End If
            End If

            ' Wave and flow pressures are computed for all stages before the lateral loop, which
            ' turns them into wave trap loads per stage.
            Call CalculateWaveAndFlowPressuresForAllStagesSinglePile(DS, SP, RES)
            DONEFLAG = True
            ' Lateral result arrays for both directions are re-dimensioned for every stage,
            ' including inactive ones, so inactive stages end with fresh empty results.
            For ii As Integer = 0 To RES.IsActive.GetUpperBound(0)
                ' A per-stage soil code is built from the design section's user code; its first
                ' entry's F_RES is handed to the lateral analysis.
                Dim tempCode As New MOD_SoilCodes.General_SoilCode
                Call Reset_SoilCode(tempCode)
                Call DS.Return_TempUserCode(ii, DS.Return_UserCodeIndex, tempCode)
                Call RES.Redim_LateralStageResults(RES.LateralPY(ii), HA(ii))
                Call RES.Redim_LateralStageResults(RES.LateralPY_YY(ii), HA(ii))
                If RES.IsActive(ii) = True Then
                    If Not HA(ii).LateralAssume.IgnoreLateralAnalysisSinglepiles Then
                        ' Reset to -1 for each stage; it is passed to both the down-drag generator
                        ' and the lateral runs.
                        PushOVERdepth = -1
                        Dim TrapLoadgroupAvgDownDrag As TrapLoadGroup = Nothing
                        Dim TrapLoadGroupWave As TrapLoadGroup = Nothing

                        ' For down-drag, shaft resistance is first transferred onto the stress
                        ' points and then converted into a trap load group for the lateral run.
                        If HA(ii).DownDragSettings.ANALYSIS_TYPE > 0 Then
                            TrapLoadgroupAvgDownDrag = New TrapLoadGroup
                            MOD_DownDrag.DownDragAnalysis.PassDownDragFromShaftResistance(RES.StressPoints(ii))
                            TrapLoadgroupAvgDownDrag = MOD_DownDrag.DownDragAnalysis.GenerateDownDragLoads(HA(ii).DownDragSettings,
                                                                                                           RES.StressPoints(ii), True, PushOVERdepth, RES, ii, Me, DS, SP, HA(ii), MyAxLoads, MyTrapLoads, tempCode, P3)
                        End If

                        ' A wave trap load is built when either a wave design method or a flood
                        ' calculation mode is set for the stage.
                        If (DS.Stages(ii).WaveSettings.DesignMethod > 0) Or (DS.Stages(ii).FloodSettings.CalculationMode > 0) Then

                            TrapLoadGroupWave = GenerateWaveTrapLoadForLateralAnalysis(RES.StressPoints(ii), SP, DS, ii)

                        End If
                        If EnableLateralPileAnalysis Then
                            MyScratch.WriteMSG("6.0: Lateral analysis for stage " & ii)
                            ' The analysis type is saved and written back after the lateral calls,
                            ' so each stage starts from the user's setting.
                            AnalysisLateralFlag = HA(ii).LateralAssume.AnalysisType

                            MyScratch.WriteMSG("6.1: Adjust P-Y reduction factors for lateral pile analysis.")

                            ' P-Y reductions are adjusted only in DaldaDexanalysisMode 1.
                            If DS.DaldaDexanalysisMode = 1 Then Call AdjustPYfactorsForLatAnalysis(Preduction, HA(ii), ii, SP.GetLength())
                            ' Push-over stages (type 1) run two passes in order: a push-over pass
                            ' in mode 1, then a pass in mode 0 with the given loads, both sharing
                            ' PushOVERdepth and DONEFLAG.
                            If HA(ii).LateralAssume.AnalysisType = 1 Then
                                MyScratch.WriteMSG("6.2 Perform push over lateral pile analysis.")
                                Dim DONEFLAGPushover As Boolean = False
                                Call PerformLateralAnalysisOneStage(ii, 1, DONEFLAGPushover, DS, SP, HA(ii), RES, MyAxLoads, MyTrapLoads, tempCode.S(0).F_RES, TrapLoadgroupAvgDownDrag,
                                                                    PushOVERdepth, False, TrapLoadGroupWave, P3, DONEFLAG,
                                                                    0)

                                MyScratch.WriteMSG("6.3 Perform lateral pile analysis with given loads")

                                Call PerformLateralAnalysisOneStage(ii, 0, True, DS, SP, HA(ii), RES, MyAxLoads, MyTrapLoads, tempCode.S(0).F_RES,
                                                                    TrapLoadgroupAvgDownDrag,
                                                                    PushOVERdepth, True, TrapLoadGroupWave, P3, DONEFLAG,
                                                                    0)
                            Else
                                MyScratch.WriteMSG("6.3 Perform lateral pile analysis with given loads")
                                Call PerformLateralAnalysisOneStage(ii, HA(ii).LateralAssume.AnalysisType, True, DS, SP, HA(ii), RES, MyAxLoads, MyTrapLoads, tempCode.S(0).F_RES,
                                                                TrapLoadgroupAvgDownDrag,
                                                                PushOVERdepth, True, TrapLoadGroupWave, P3, DONEFLAG,
                                                                0)

                            End If
                            HA(ii).LateralAssume.AnalysisType = AnalysisLateralFlag
                        Else

                            Dim AxAXIAL As Double = MyAxLoads.TotalLoadXmax(ii)
                        End If
                    End If
                End If

            Next

            ' General type 2 piles get an extra stone column stress check after the lateral loop.
            If SP.GeneralType = 2 Then
                Call CalculateStoneColumnStressChecks(SP, DS, RES)
            End If
            ' After lateral results exist, each stage 0..PB gets its critical structural check,
            ' and ratios and stress ratios are recomputed with lateral data included.
            If EnableLateralPileAnalysis Then
                For ik As Integer = 0 To PB
                    RES.DetermineCriticalStructuralCheck(ik)
                Next


                Call CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, True, SP, RES, HA, MyTrapLoads)
                Call SetStressRatios_PYresponseList(DS, RES, MyAxLoads)
            End If
            ' Critical loads are determined again so they reflect the lateral results, and then
            ' max and min values are gathered across all stages.
            Call RES.DetermineCriticalLoadsAndStages()

            Call RES.SetMaxMinValuesFromAllStages()
        End Sub
        ''' <summary>
        ''' Dispatcher: with the FEM3D flag off, the base routine runs with the loads and trap
        ''' loads; with it on, the FEM3D routine runs without them but receives Preduction.
        ''' </summary>
        Public Function AnalyzeDeepEX(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySoils As List(Of MODsoils.Soil),
                               ByRef DS As MOD_DesignSection.DesignSection,
                               ByRef SP As MOD_Helical.Helical_Pile,
                               ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                               ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyB As MOD_BoringClass.Boring,
                               ByRef MyAxLoads As MOD_LoadGroup.LoadGroup, ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup,
                               ByVal OptionLimitSVEtoTopOfPile As Boolean,
                               ByVal OptAnalyzeNHcapacityEnvelopes As Boolean,
                               Optional ByVal Preduction As List(Of Double) = Nothing) As Integer
            If OptpasFromFEM3DEEPEX = False Then
                Return Me.Analyze_BASE_DeepEX(P3, MySoils, DS, SP, HA, RES, MyB, MyAxLoads, MyTrapLoads, OptionLimitSVEtoTopOfPile, OptAnalyzeNHcapacityEnvelopes)
            Else
                Return Me.Analyze_FEM3D_DEEPEX(P3, MySoils, DS, SP, HA, RES, MyB, OptionLimitSVEtoTopOfPile, OptAnalyzeNHcapacityEnvelopes, Preduction)
            End If
        End Function
        ''' <summary>
        ''' Specific approach for single pile analysis using the DeepEX Integrated FEM approach.
        ''' Any updates to analysis code here should be migrated to other analysis functions.
        ''' </summary>
        Public Function Analyze_BASE_DeepEX(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySoils As List(Of MODsoils.Soil),
                               ByRef DS As MOD_DesignSection.DesignSection,
                               ByRef SP As MOD_Helical.Helical_Pile,
                               ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                               ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyB As MOD_BoringClass.Boring,
                               ByRef MyAxLoads As MOD_LoadGroup.LoadGroup, ByRef MyTrapLoads As MOD_DesignSection.TrapLoadGroup,
                               ByVal OptionLimitSVEtoTopOfPile As Boolean,
                               ByVal OptAnalyzeNHcapacityEnvelopes As Boolean,
                               Optional ByVal Preduction As List(Of Double) = Nothing) As Integer
            Dim JR As Boolean
            Dim PB As Integer
            Dim AnalysisLateralFlag As Integer
            Dim FLAGX As Integer
            ' The single settings object is wrapped in a one-element list so routines that expect
            ' a list can be called; stage lookups clamp to its only entry.
            Dim TEMPHA As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            Dim DONEFLAG As Boolean
            Dim PushOVERdepth As Integer
            Dim SoilsList As New List(Of MODsoils.Soil)
            Dim PushOverHveNA() As Double
            Dim PushOverMveNA() As Double
            For die = 0 To MySoils.Count - 1
                SoilsList.Add(New MODsoils.Soil(False))
                MySoils(die).CopyTo(SoilsList(die), False, False)
            Next
            PB = DS.GetNumberOfStages
            ' With the FEM3D flag set, the project's maximum stage count replaces the design
            ' section's count for the closing loop.
            If OptpasFromFEM3DEEPEX = True Then PB = P3.MaxNumberOfStages
            IsCalculated = False

            MyAxLoads.CalculateAllLoadsAllStages(DS, -1)

            JR = True


            TEMPHA = New List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            TEMPHA.Add(HA)
            ' The M-N envelopes are computed when any of the three options is set.
            If (OptAnalyzeNHcapacityEnvelopes Or OptpasfromFEM Or OptpasFromFEM3DEEPEX) Then
                Call CalculateNHsectionMNenvelopes(DS, PushOverHveNA, PushOverMveNA, P3, False)
            End If
            If HA.PerformDepthAnalysis = False Then
                ' Unlike Analyze, this call passes the single settings object rather than the
                ' list, and it passes no P-Y reduction lists.
                Call CalculateSupportCapacities(DS, SP, SoilsList, RES.MyXML, RES, MyB, PB, HA, OptionLimitSVEtoTopOfPile, P3, JR, True)

            Else

                Call CalculateSupportCapacitiesDepthAnalysis(DS, SP, SoilsList, RES.MyXML, RES, MyB, PB, TEMPHA, MyAxLoads, OptionLimitSVEtoTopOfPile, P3, MyTrapLoads, JR)
            End If

            If SP.IsHelical Then
                Call CalculateStructuralCapAllStages(SP, DS, P3.HelicalAnchors, RES, MyAxLoads, TEMPHA)
            End If
            Call CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, False, SP, RES, TEMPHA, MyTrapLoads)

            Call RES.DetermineCriticalLoadsAndStages()

            IsCalculated = True
            ' With FEM results in use, settlement and the settlement-based stress ratios are
            ' skipped.
            If OptpasfromFEM = False Then

                Call PerformSettlementAnalysis(SoilsList, SP, DS, TEMPHA, RES, JR, P3)

                Call SettlementAnalysis_PassCriticalValuesToDS(RES, TEMPHA)
                Call SetStressRatios_PYresponseList(DS, RES, MyAxLoads)
            End If
            RES.TorqueIsCalculated = False

            If SP.IsHelical = True Then
                If (HA.TorqueFactorProfile >= 0) And (HA.PerformTorqueAnalysis = True) Then
                    Call CalculateInstallationTorqueDepthAnalysis(DS, SoilsList, SP, HA, RES, OptionLimitSVEtoTopOfPile, P3, MyTrapLoads)
                End If
            End If
            ' FEM branch: each active stage takes its stress-point results from the FEM data and
            ' then runs structural capacity checks; no lateral analysis runs, so FLAGX keeps its
            ' default of 0.
            If OptpasfromFEM Then

                For ii As Integer = 0 To RES.IsActive.GetUpperBound(0)
                    Call RES.Redim_LateralStageResults(RES.LateralPY(ii), HA)
                    If RES.IsActive(ii) Then
                        FemtoPileresults(ii, RES.StressPoints(ii))
                        Call CalculateStructuralCapacityWithCodesStressPoints(ii, SP, DS, P3.HelicalAnchors, RES.StressPoints(ii), HA, RES, MyAxLoads, False, False, P3)
                    End If
                Next


            Else

                DONEFLAG = True
                For ii As Integer = 0 To RES.IsActive.GetUpperBound(0)
                    Call RES.Redim_LateralStageResults(RES.LateralPY(ii), HA)
                    If RES.IsActive(ii) Then

                        Dim tempCode As New MOD_SoilCodes.General_SoilCode
                        Call Reset_SoilCode(tempCode)
                        Call DS.Return_TempUserCode(ii, DS.Return_UserCodeIndex, tempCode)
                        If EnableLateralPileAnalysis Then

                            Dim TrapLoadgroupAvgDownDrag As TrapLoadGroup = Nothing
                            Dim TrapLoadGroupWave As TrapLoadGroup = Nothing
                            PushOVERdepth = -1
                            ' Clamps the stage index to the list; with one entry, stage 3 gives
                            ' Math.Min(3, 0) = 0, so every stage uses the same settings.
                            Dim I3 As Integer = Math.Min(ii, TEMPHA.Count - 1)
                            If TEMPHA(I3).DownDragSettings.ANALYSIS_TYPE > 0 Then
                                TrapLoadgroupAvgDownDrag = New TrapLoadGroup
                                MOD_DownDrag.DownDragAnalysis.PassDownDragFromShaftResistance(RES.StressPoints(ii))
                                TrapLoadgroupAvgDownDrag = MOD_DownDrag.DownDragAnalysis.GenerateDownDragLoads(TEMPHA(I3).DownDragSettings,
                                                                                                           RES.StressPoints(ii), True, PushOVERdepth, RES, ii, Me, DS, SP, HA, MyAxLoads, MyTrapLoads, tempCode, P3)
                            End If
                            If (DS.Stages(ii).WaveSettings.DesignMethod > 0) Or (DS.Stages(ii).FloodSettings.CalculationMode > 0) Then

                                TrapLoadGroupWave = GenerateWaveTrapLoadForLateralAnalysis(RES.StressPoints(ii), SP, DS, ii)

                            End If

                            AnalysisLateralFlag = HA.LateralAssume.AnalysisType
                            ' Here the P-Y adjustment runs for every active stage, whereas Analyze
                            ' does it only in DaldaDexanalysisMode 1.
                            Call AdjustPYfactorsForLatAnalysis(Preduction, HA, ii, SP.GetLength())
                            ' Analysis types 1 and 4 get a preliminary run in their own mode
                            ' before the common run below; other types go straight to it.
                            Select Case HA.LateralAssume.AnalysisType
                                Case 1, 4

                                    Call PerformLateralAnalysisOneStage(ii, HA.LateralAssume.AnalysisType, False, DS, SP, HA, RES, MyAxLoads, MyTrapLoads, tempCode.S(0).F_RES, TrapLoadgroupAvgDownDrag,
                                                                    PushOVERdepth, False, TrapLoadGroupWave, P3, DONEFLAG,
                                                                    0)
                            End Select
                            Dim CSDONE As Integer = 0
                            ' The common run's return value is kept in FLAGX; -3 ends the stage
                            ' loop at once, leaving later stages without lateral results, and the
                            ' value is returned to the caller.
                            FLAGX = PerformLateralAnalysisOneStage(ii, CSDONE, True, DS, SP, TEMPHA(I3), RES, MyAxLoads, MyTrapLoads, tempCode.S(0).F_RES,
                                                                TrapLoadgroupAvgDownDrag,
                                                                PushOVERdepth, False, TrapLoadGroupWave, P3, DONEFLAG,
                                                                0)
                            HA.LateralAssume.AnalysisType = AnalysisLateralFlag
                            If FLAGX = -3 Then
                                Exit For
                            End If
                        Else
                            Dim AxAXIAL As Double = MyAxLoads.TotalLoadXmax(ii)
                        End If
                    End If
                Next
            End If
            ' Same closing pass as in Analyze: per-stage critical structural checks, then ratios
            ' with lateral data and refreshed stress ratios.
            If EnableLateralPileAnalysis Then

                For ik As Integer = 0 To PB
                    RES.DetermineCriticalStructuralCheck(ik)
                Next
                Call CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, True, SP, RES, TEMPHA, MyTrapLoads)

                Call SetStressRatios_PYresponseList(DS, RES, MyAxLoads)
            End If
            Call RES.DetermineCriticalLoadsAndStages()

            Call RES.SetMaxMinValuesFromAllStages()

            ' Returns the flag from the last lateral run that executed, or 0 if none ran.
            Return FLAGX
        End Function

    End Class


End Module
