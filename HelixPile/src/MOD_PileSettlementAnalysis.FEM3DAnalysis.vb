' Runs the pile design checks for a single pile as a coordinated sequence of calls on the results
' object. The steps are axial support capacity, helical structural capacity, load ratios, critical
' stage selection, settlement, installation torque, then per-stage structural and lateral checks.
' Analyze_FEM3D_DEEPEX builds its load from bottom forces already stored in the results.
' AnalyzeOneStageDeepEX recomputes everything but finishes only stage MyN. FEMprerequisitesSingle
' and FEMpostanalysisDesignSingle split the work before and after an external FEM solution. Each
' path calls DetermineCriticalLoadsAndStages again after the structural and lateral passes, so the
' final critical values include them.
Imports HelixPile.MODsoils
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_Drilling
Imports System.Windows.Forms
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_PileCapResults
Imports MathNet.Numerics.Optimization

Partial Module MOD_PileSettlementAnalysis
    Partial Class PileAnalysisCalculator

        ''' <summary>
        ''' Rebuilds a single axial/lateral load from the pile forces already held in RES, then
        ''' reruns capacity ratios and per-stage structural checks without recomputing soil support
        ''' capacity or settlement.
        ''' </summary>
        Public Function Analyze_FEM3D_DEEPEX(ByRef P3 As Project3D_Deep, ByRef MySoils As System.Collections.Generic.List(Of Soil), ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef RES As HelicalPileResults, ByRef MyB As Boring, OptionLimitSVEtoTopOfPile As Boolean, OptAnalyzeNHcapacityEnvelopes As Boolean, Optional Preduction As List(Of Double) = Nothing) As Integer

            ' The soils are copied into a separate list, so later analysis steps cannot alter the
            ' caller's Soil objects.
            Dim tempSoils As New System.Collections.Generic.List(Of Soil)
            For i = 0 To MySoils.Count - 1
                tempSoils.Add(New Soil(False))
                MySoils(i).CopyTo(tempSoils(i), False, False)
            Next

            'determine max number of stages
            Dim nStages As Integer
            ' The stage count comes from the 3D project rather than from DS, which the other entry
            ' points use.
            nStages = P3.MaxNumberOfStages()

            IsCalculated = False
            Dim MyAxLoads As New LoadGroup
            Dim myload As New BasicLoad
            myload.ResetStages(nStages)
            myload.Type = 1
            ' Stage indexes run from 0 through nStages inclusive, so a count of 3 fills four stage
            ' slots.
            For i = 0 To nStages
                myload.VAL(i).IsActive = RES.IsActive(i)

                ' Each stage load is taken from the bottom-end forces and moments of the first p-y
                ' result element (index 0), for both XX and YY directions.
                myload.VAL(i).FX = RES.StressPoints(i).PYpileRES(0).VBOT_XX
                myload.VAL(i).FY = RES.StressPoints(i).PYpileRES(0).VBOT_YY
                myload.VAL(i).FZ = RES.StressPoints(i).PYpileRES(0).PaxialBot
                myload.VAL(i).Mxx = RES.StressPoints(i).PYpileRES(0).MBOT_XX
                myload.VAL(i).Myy = RES.StressPoints(i).PYpileRES(0).MBOT_YY


            Next

            ' Wraps the single settings object in a one-entry list because the capacity routines
            ' take a list of settings.
            Dim tempHA As New List(Of Helical_Analysis_Settings)
            tempHA.Add(HA)


            Dim L As New TrapLoadGroup
            'calculate all capacities for all stages
            RES.StressCheckMaxSTR = 0
            ' The load group holds exactly one load, a copy of myload, so later edits to myload do
            ' not reach it.
            MyAxLoads.MyLoads = New List(Of BasicLoad)
            MyAxLoads.MyLoads.Add(New BasicLoad)
            myload.CopyTo(MyAxLoads.MyLoads(0))
            MyAxLoads.CalculateAllLoadsAllStages(DS, nStages)

            Dim tempMPLwithoutConcrete() As Double
            Dim tempMPLwithConc() As Double

            ' The NH capacity envelopes are needed when any of the three options is on. Cached
            ' arrays are reused when MPLwithConc already exists; otherwise they are computed from
            ' DS.
            If OptAnalyzeNHcapacityEnvelopes = True Or OptpasfromFEM = True Or OptpasFromFEM3DEEPEX = True Then
                If MPLwithConc IsNot Nothing Then
                    Array_Copy(MPLwithoutConcrete, tempMPLwithoutConcrete)
                    Array_Copy(MPLwithConc, tempMPLwithConc)
                Else
                    CalculateNHsectionMNenvelopes(DS, tempMPLwithoutConcrete, tempMPLwithConc, P3, False)
                End If

            End If

            ' Depth-analysis arrays are cleared so that depth results from an earlier run are not
            ' mixed into this one.
            RES.FdepthCOMP = Nothing
            RES.FdepthCOMP_ULT = Nothing
            RES.FdepthTEN = Nothing
            RES.FdepthTEN_ULT = Nothing
            RES.Zdepth = Nothing

            If SP.IsHelical = True Then
                CalculateStructuralCapAllStages(SP, DS, P3.HelicalAnchors, RES, MyAxLoads, tempHA)
            End If

            ' The first ratio pass runs with the flag set to False, before the per-stage
            ' structural checks exist. A second pass with True follows when lateral analysis is
            ' enabled.
            Call CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, False, SP, RES, tempHA, L)

            ' Critical loads must be known here because the per-stage structural checks below read
            ' from RES.
            RES.DetermineCriticalLoadsAndStages()


            IsCalculated = True
            RES.TorqueIsCalculated = False
            ' Iterates over every stage slot in RES.IsActive. Lateral result arrays are resized
            ' even for inactive stages, but only active stages get a structural check.
            For i = 0 To RES.IsActive.GetUpperBound(0)
                RES.Redim_LateralStageResults(RES.LateralPY(i), HA)
                If RES.IsActive(i) = True Then
                    CalculateStructuralCapacityWithCodesStressPoints(i, SP, DS, P3.HelicalAnchors, RES.StressPoints(i), HA, RES, MyAxLoads, False, False, P3)
                End If

            Next

            ' With lateral analysis on, each stage's critical structural check is found first,
            ' then ratios and p-y stress ratios are recomputed from it.
            If EnableLateralPileAnalysis = True Then
                For i = 0 To nStages
                    RES.DetermineCriticalStructuralCheck(i)
                Next
                CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, True, SP, RES, tempHA, L)
                SetStressRatios_PYresponseList(DS, RES, MyAxLoads)
            End If

            ' Critical loads are determined a second time so that they reflect the structural
            ' checks above; max/min values are then gathered across all stages.
            RES.DetermineCriticalLoadsAndStages()
            RES.SetMaxMinValuesFromAllStages()


        End Function

        ''' <summary>
        ''' Recomputes capacities, ratios, settlement and torque for every stage, then runs the
        ''' structural or lateral analysis for stage MyN only. The function result is assigned only
        ''' in the lateral branch; on other paths it keeps the Integer default of 0.
        ''' </summary>
        Public Function AnalyzeOneStageDeepEX(ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef MySoils As System.Collections.Generic.List(Of Soil), ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef RES As HelicalPileResults, ByRef MyB As Boring, ByRef MyAxLoads As LoadGroup, ByRef MyTrapLoads As TrapLoadGroup, OptionLimitSVEtoTopOfPile As Boolean, OptAnalyzeNHcapacityEnvelopes As Boolean, Optional Preduction As List(Of Double) = Nothing, Optional OverrideDriveSide As Integer = 0) As Integer

            Dim tempSoils As New System.Collections.Generic.List(Of Soil)
            For i = 0 To MySoils.Count - 1
                tempSoils.Add(New Soil(False))
                MySoils(i).CopyTo(tempSoils(i), False, False)
            Next

            'determine max number of stages
            Dim nStages As Integer
            ' This path takes the stage count from DS, unlike Analyze_FEM3D_DEEPEX.
            nStages = DS.GetNumberOfStages()

            IsCalculated = False

            'calculate all capacities for all stages   
            MyAxLoads.CalculateAllLoadsAllStages(DS, -1)


            Dim tempHA As New List(Of Helical_Analysis_Settings)
            tempHA.Add(HA)

            ' Direct shear is always included on this path.
            Dim OptAnalyzeDirectShear As Boolean = True

            Dim tempMPLwithoutConcrete() As Double
            Dim tempMPLwithConc() As Double

            If OptAnalyzeNHcapacityEnvelopes Then CalculateNHsectionMNenvelopes(DS, tempMPLwithoutConcrete, tempMPLwithConc, P3, False)

            ' The choice between a single capacity calculation and a depth-wise analysis follows
            ' HA.PerformDepthAnalysis, not whether the pile is helical.
            If HA.PerformDepthAnalysis = False Then
                CalculateSupportCapacities(DS, SP, tempSoils, RES.MyXML, RES, MyB, nStages, HA, OptionLimitSVEtoTopOfPile, P3, OptAnalyzeDirectShear, True)
            Else
                CalculateSupportCapacitiesDepthAnalysis(DS, SP, tempSoils, RES.MyXML, RES, MyB, nStages, tempHA, MyAxLoads, OptionLimitSVEtoTopOfPile, P3, MyTrapLoads, OptAnalyzeDirectShear)
            End If

            ' Only helical piles get the structural capacity calculated across all stages.
            If SP.IsHelical = True Then CalculateStructuralCapAllStages(SP, DS, P3.HelicalAnchors, RES, MyAxLoads, tempHA)

            Call CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, False, SP, RES, tempHA, MyTrapLoads)


            ' Critical loads must be set before the settlement and lateral steps below, which read
            ' them from RES.
            RES.DetermineCriticalLoadsAndStages()

            IsCalculated = True

            'calculate 1D settlement curve
            If OptpasfromFEM = False Then
                ' The 1D settlement curve is skipped when results come from staged FEM, since the
                ' FEM supplies the pile response instead.
                Call PerformSettlementAnalysis(tempSoils, SP, DS, tempHA, RES, OptAnalyzeDirectShear, P3)
                Call SettlementAnalysis_PassCriticalValuesToDS(RES, tempHA)
                Call SetStressRatios_PYresponseList(DS, RES, MyAxLoads)
            End If

            'calculate torque
            RES.TorqueIsCalculated = False
            ' Torque runs only for helical piles with a non-negative torque factor profile and
            ' torque analysis switched on.
            If SP.IsHelical = True AndAlso (HA.TorqueFactorProfile >= 0 And HA.PerformTorqueAnalysis = True) Then CalculateInstallationTorqueDepthAnalysis(DS, tempSoils, SP, HA, RES, OptionLimitSVEtoTopOfPile, P3, Nothing)

            Dim nRES As Integer = MyN

            ' With staged FEM, the FEM forces for stage MyN are copied into its stress points and
            ' checked structurally, instead of running a lateral analysis here.
            If OptpasfromFEM = True Then
                'pass old stage to new calculator if using staged FEM
                RES.Redim_LateralStageResults(RES.LateralPY(nRES), HA)
                If RES.IsActive(MyN) = True Then
                    FemtoPileresults(nRES, RES.StressPoints(nRES))
                    ' A copy of HA is modified, so forcing mobilized axial load into the
                    ' structural check does not change the caller's settings.
                    Dim HA2 As New Helical_Analysis_Settings(DS.ProjectInfo)
                    HA.CopyTo(HA2, DS.ProjectInfo)
                    HA2.UseMobAxialForSTRcheckAxial = True
                    CalculateStructuralCapacityWithCodesStressPoints(nRES, SP, DS, P3.HelicalAnchors, RES.StressPoints(nRES), HA2, RES, MyAxLoads, False, False, P3)
                End If

            Else

                RES.Redim_LateralStageResults(RES.LateralPY(nRES), HA)
                If RES.IsActive(nRES) = True Then

                    ' Builds the soil-code factors for this stage from the design section's user
                    ' code; its first resistance factor is passed to the lateral analysis.
                    Dim myFK As New General_SoilCode
                    Reset_SoilCode(myFK)
                    DS.Return_TempUserCode(nRES, DS.Return_UserCodeIndex, myFK)

                    'perform analysis at the correct load for direction
                    'currently at the working load 
                    Dim ErrorNum As Integer

                    If EnableLateralPileAnalysis Then

                        ' AnalysisType is saved here and restored after the calls because the
                        ' analyses below run with different types. The p-y multiplier settings
                        ' made on HA, however, remain after return.
                        Dim tempAnalysisType As Integer
                        tempAnalysisType = HA.LateralAssume.AnalysisType
                        AdjustPYfactorsForLatAnalysis(Preduction, HA, nRES, SP.GetLength)

                        ' Types 1 and 4 first get their own analysis. A type-0 analysis then
                        ' always runs, and its error number becomes the result.
                        If HA.LateralAssume.AnalysisType = 1 OrElse HA.LateralAssume.AnalysisType = 4 Then
                            ErrorNum = PerformLateralAnalysisOneStageBasic(nRES, HA.LateralAssume.AnalysisType, DS, myFK.S(0).F_RES, 0, False, P3, True)
                        End If
                        ErrorNum = PerformLateralAnalysisOneStageBasic(nRES, 0, DS, myFK.S(0).F_RES, 0, True, P3, True)
                        HA.LateralAssume.AnalysisType = tempAnalysisType
                        AnalyzeOneStageDeepEX = ErrorNum

                    Else
                        Dim Hold As Double
                        Hold = MyAxLoads.TotalLoadXmax(nRES)
                    End If

                End If


            End If

            ' Only stage MyN gets its critical structural check; ratios and p-y stress ratios are
            ' then recomputed for all loads.
            If EnableLateralPileAnalysis = True Then
                RES.DetermineCriticalStructuralCheck(nRES)
                CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, True, SP, RES, tempHA, MyTrapLoads)
                SetStressRatios_PYresponseList(DS, RES, MyAxLoads)
            End If

            RES.DetermineCriticalLoadsAndStages()
            RES.SetMaxMinValuesFromAllStages()


        End Function

        ''' <summary>
        ''' Sizes RES for the design section's stages and helical plates, and copies each stage's
        ''' active flag from the pile.
        ''' </summary>
        Public Sub InitializeResultsetc(ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults, ByRef DS As DesignSection)

            Dim nanchors As Integer = -1I
            Dim nStages As Integer = DS.GetNumberOfStages()

            If SP.IsHelical Then
                ' The anchor count is the plates array's upper bound, plus one for an external
                ' pipe. For example, three plates (upper bound 2) with a pipe gives 3. Non-helical
                ' piles keep -1.
                nanchors = HelicalAnchors(SP.Index).MyPlates.GetUpperBound(0)
                If HelicalAnchors(SP.Index).HasExternalPipe Then nanchors = nanchors + 1
            End If

            RES.Redim_ResultsNstages(nStages, False, nanchors)
            RES.soilMeshResults.Clear()
            For i = 0 To nStages
                RES.IsActive(i) = SP.IsActive(i)

                ' For model type 1, one soil mesh result is added per stage, so the list ends with
                ' nStages + 1 entries.
                If DS.ModelType = 1 Then
                    RES.soilMeshResults.Add(New SoilmeshResults)
                End If
            Next

        End Sub

        Public Sub ExamineNonHelicalMaterialIndexes()

            ' Sections are handled as Object, so CheckMaterialIndexes is resolved late. An
            ' exception from one section is swallowed so the remaining sections are still checked.
            For Each MySection As Object In NonHelicalSections()
                Try
                    MySection.CheckMaterialIndexes()
                Catch ex As Exception
                End Try
            Next

        End Sub


        'analysis prerequisites for single pile ANALYSIS 
        Public Sub FEMprerequisitesSingle(ByRef P3 As Project3D_Deep, ByRef MySoils As System.Collections.Generic.List(Of Soil), ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef SP As Helical_Pile, ByRef HA As List(Of Helical_Analysis_Settings), ByRef RES As HelicalPileResults, ByRef MyB As Boring, ByRef MyAxLoads As LoadGroup, ByRef MyTrapLoads As TrapLoadGroup, OptionLimitSVEtoTopOfPile As Boolean, Optional Preduction As List(Of Double) = Nothing, Optional Predxx As List(Of Double) = Nothing, Optional Predyy As List(Of Double) = Nothing, Optional PRED_AXIAL As System.Collections.Generic.List(Of Double) = Nothing, Optional PRED_SIDE As System.Collections.Generic.List(Of Double) = Nothing)

            ' Soils are copied so the capacity and settlement steps work on private copies.
            Dim tempSoils As New System.Collections.Generic.List(Of Soil)
            For i = 0 To MySoils.Count - 1
                tempSoils.Add(New Soil(False))
                MySoils(i).CopyTo(tempSoils(i), False, False)
            Next

            'determine max number of stages

            Dim nStages As Integer = DS.GetNumberOfStages()

            IsCalculated = False

            'calculate all capacities for all stages   
            MyAxLoads.CalculateAllLoadsAllStages(DS, -1)


            ' Direct shear is always included on this path.
            Dim OptAnalyzeDirectShear As Boolean = True

            'initialize results for SP
            Dim nanchors As Integer = -1I
            ' The same anchor-count rule as InitializeResultsetc: the plates' upper bound, plus
            ' one with an external pipe, or -1 for non-helical piles.
            If SP.IsHelical Then
                nanchors = HelicalAnchors(SP.Index).MyPlates.GetUpperBound(0)
                If HelicalAnchors(SP.Index).HasExternalPipe Then nanchors = nanchors + 1
            End If

            ' Results are sized before any capacity call, because those calls write into the
            ' per-stage arrays.
            RES.Redim_ResultsNstages(nStages, False, nanchors)
            RES.soilMeshResults.Clear()
            For i = 0 To nStages
                RES.IsActive(i) = SP.IsActive(i)

                If DS.ModelType = 1 Then
                    Dim MySoilMeshresults As New SoilmeshResults

                    RES.soilMeshResults.Add(MySoilMeshresults)

                End If
            Next

            'perform analysis
            If HA(0).PerformDepthAnalysis = False Then
                ' HA is indexed by stage below; HA(0) supplies the settings that apply to the
                ' whole pile, such as depth analysis and torque.
                MyScratch.WriteMSG("1. Analyze axial capacity for helical pile")
                CalculateSupportCapacities(DS, SP, tempSoils, RES.MyXML, RES, MyB, nStages, HA, OptionLimitSVEtoTopOfPile, PRED_AXIAL, PRED_SIDE, P3, OptAnalyzeDirectShear, True)
            Else
                MyScratch.WriteMSG("1. Analyze axial capacity for nonhelical pile")
                CalculateSupportCapacitiesDepthAnalysis(DS, SP, tempSoils, RES.MyXML, RES, MyB, nStages, HA, MyAxLoads, OptionLimitSVEtoTopOfPile, P3, MyTrapLoads, OptAnalyzeDirectShear)
            End If

            If SP.IsHelical Then
                MyScratch.WriteMSG("2. Analyze structural capacity for helical pile")
                CalculateStructuralCapAllStages(SP, DS, HelicalAnchors, RES, MyAxLoads, HA)
            End If


            ' update results with added loads
            MyScratch.WriteMSG("3. Calculate axial ratios and pass loads.")
            ' Ratios are computed with the flag False here. The True pass is left to
            ' FEMpostanalysisDesignSingle, after FEM results are combined.
            CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, False, SP, RES, HA, MyTrapLoads)
            MyScratch.WriteMSG("4. Determine critical axial loads and stages.")
            RES.DetermineCriticalLoadsAndStages()

            ' Every stage in DS is marked calculated, whether or not the pile is active in it.
            IsCalculated = True
            For i = 0 To nStages
                DS.Stages(i).IsCalculated = True
            Next

            'calculate 1D settlement curve
            MyScratch.WriteMSG("5. Perform settlement analysis.")
            ' Settlement always runs on this path, regardless of OptpasfromFEM.
            Call PerformSettlementAnalysis(tempSoils, SP, DS, HA, RES, OptAnalyzeDirectShear, P3)
            Call SettlementAnalysis_PassCriticalValuesToDS(RES, HA)
            Call SetStressRatios_PYresponseList(DS, RES, MyAxLoads)


            'calculate torque
            RES.TorqueIsCalculated = False
            If SP.IsHelical = True AndAlso (HA(0).TorqueFactorProfile >= 0 And HA(0).PerformTorqueAnalysis = True) Then
                MyScratch.WriteMSG("5.5 Perform torque analysis for helical pile.")
                CalculateInstallationTorqueDepthAnalysis(DS, tempSoils, SP, HA(0), RES, OptionLimitSVEtoTopOfPile, P3, MyTrapLoads)
            End If


            ' For each stage, both XX and YY lateral result arrays are resized with that stage's
            ' settings. Downdrag is prepared only for active stages that do not ignore lateral
            ' analysis for single piles.
            For i = 0 To RES.IsActive.GetUpperBound(0)
                Dim myFK As New General_SoilCode
                Reset_SoilCode(myFK)
                DS.Return_TempUserCode(i, DS.Return_UserCodeIndex, myFK)

                RES.Redim_LateralStageResults(RES.LateralPY(i), HA(i))
                RES.Redim_LateralStageResults(RES.LateralPY_YY(i), HA(i))
                If RES.IsActive(i) = True Then
                    If HA(i).LateralAssume.IgnoreLateralAnalysisSinglepiles = False Then

                        Dim ErrorNumber As Integer = -1

                        ' An ANALYSIS_TYPE above 0 turns on downdrag. Shaft-resistance results are
                        ' first passed into the stress points, and the downdrag loads are then
                        ' generated from them.
                        If HA(i).DownDragSettings.ANALYSIS_TYPE > 0 Then
                            Dim mytl As New TrapLoadGroup
                            DownDragAnalysis.PassDownDragFromShaftResistance(RES.StressPoints(i))

                            Dim DownDragLoads As TrapLoadGroup
                            DownDragLoads = DownDragAnalysis.GenerateDownDragLoads(HA(i).DownDragSettings, RES.StressPoints(i), True, ErrorNumber, RES, i, Me, DS, SP, HA(i), MyAxLoads, MyTrapLoads, myFK, P3)
                        End If

                    End If


                End If

            Next


        End Sub

        ''' <summary>
        ''' Runs after FEM results exist: combines stress point results, checks structural capacity
        ''' for every stage (active or not), and, with lateral analysis on, repeats the
        ''' critical-check and ratio pass.
        ''' </summary>
        Public Sub FEMpostanalysisDesignSingle(ByRef P3 As Project3D_Deep, ByRef MySoils As System.Collections.Generic.List(Of Soil), ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef SP As Helical_Pile, ByRef HA As List(Of Helical_Analysis_Settings), ByRef RES As HelicalPileResults, ByRef MyB As Boring, ByRef MyAxLoads As LoadGroup, ByRef MyTrapLoads As TrapLoadGroup, OptionLimitSVEtoTopOfPile As Boolean, Optional Preduction As List(Of Double) = Nothing, Optional Predxx As List(Of Double) = Nothing, Optional Predyy As List(Of Double) = Nothing, Optional PRED_AXIAL As System.Collections.Generic.List(Of Double) = Nothing, Optional PRED_SIDE As System.Collections.Generic.List(Of Double) = Nothing)
            'copy back to the results: 

            Dim nStages As Integer = DS.GetNumberOfStages()

            ' Stress points are combined first, so the structural checks below read the merged
            ' results.
            RES.SetCombinedStressPointResults()
            For i = 0 To nStages
                CalculateStructuralCapacityWithCodesStressPoints(i, SP, DS, HelicalAnchors, RES.StressPoints(i), HA(i), RES, MyAxLoads, True, True, P3)
            Next

            If EnableLateralPileAnalysis = True Then
                For i = 0 To nStages
                    RES.DetermineCriticalStructuralCheck(i)
                Next
                CalculateRatiosAndPassLoads(MyAxLoads, RES.MyXML, DS, True, SP, RES, HA, MyTrapLoads)
                SetStressRatios_PYresponseList(DS, RES, MyAxLoads)
            End If

            ' Critical loads are determined again so they include the structural checks of this
            ' pass.
            RES.DetermineCriticalLoadsAndStages()


        End Sub

        ''' <summary>
        ''' Sets p-y multipliers from the reduction list for stage MyN. Stages past the end of the
        ''' list use the last entry.
        ''' </summary>
        Private Sub AdjustPYfactorsForLatAnalysis(ByRef Preduction As List(Of Double), ByRef HA As Helical_Analysis_Settings, ByRef MyN As Integer, PileLength As Double)
            ' Multipliers are turned off first, so an empty or missing list leaves them disabled.
            HA.LateralAssume.UsePYmultipliers = False
            If Preduction Is Nothing OrElse Preduction.Count = 0 Then Exit Sub
            Dim lastindex As Integer = Preduction.Count - 1
            ' The index is the smaller of MyN and the list's last index. For example, with {1.0,
            ' 0.8} and MyN = 3, index 1 gives 0.8 and multipliers are enabled; with MyN = 0, the
            ' value is 1.0 and they stay off.
            If MyN <= lastindex Then lastindex = MyN
            ' A factor of exactly 1.0 means no reduction, so the multipliers are left disabled.
            If Preduction(lastindex) <> 1.0 Then
                HA.LateralAssume.UsePYmultipliers = True
                HA.SetPYMult(Preduction(lastindex), 1, PileLength)
            End If
        End Sub


        ''' <summary>
        ''' The same selection rule as AdjustPYfactorsForLatAnalysis, applied to a given assumptions
        ''' object instead of the one inside a settings object.
        ''' </summary>
        Private Sub AdjustPYfactorsForLatAnalysisXY(ByRef Preduction As List(Of Double), ByRef LateralAssume As LateralPileAnalysisAssumptions, ByRef MyN As Integer, PileLength As Double)
            LateralAssume.UsePYmultipliers = False
            If Preduction Is Nothing OrElse Preduction.Count = 0 Then Exit Sub
            Dim lastindex As Integer = Preduction.Count - 1
            If MyN <= lastindex Then lastindex = MyN
            If Preduction(lastindex) <> 1.0 Then
                LateralAssume.UsePYmultipliers = True
                LateralAssume.SetPYMult(Preduction(lastindex), 1, PileLength)
            End If
        End Sub

        ''' <summary>
        ''' For each p-y element of the stress point, axial force, moment, shear, displacement and
        ''' horizontal reaction are taken from this calculator's FEM results for support id. Each
        ''' getter is given the element's result fields together with its X and Z coordinates. Only
        ''' the XX-direction moment, shear and reaction are set.
        ''' </summary>
        Sub FemtoPileresults(id As Integer, ByRef stress As StressPoint)
            For i = 0 To stress.PYpileRES.GetUpperBound(0)
                'extract nodal results from FEM
                Me.femresults(id).getN(stress.PYpileRES(i).Paxial, stress.PYpileRES(i).PaxialBot, stress.X(i), stress.Z(i))
                Me.femresults(id).getM(stress.PYpileRES(i).MTOP_XX, stress.PYpileRES(i).MBOT_XX, stress.X(i), stress.Z(i))
                Me.femresults(id).getQ(stress.PYpileRES(i).VTOP_XX, stress.PYpileRES(i).VBOT_XX, stress.X(i), stress.Z(i))
                Me.femresults(id).getDx(stress.PYpileRES(i).DX, stress.X(i), stress.Z(i))
                Me.femresults(id).getHreaction(stress.PYpileRES(i).HReaction_XX, stress.X(i), stress.Z(i))
            Next
        End Sub

        ''' <summary>
        ''' A shared form of FemtoPileresults that takes the FEM results array as an argument, so it
        ''' can be called without a calculator instance.
        ''' </summary>
        Public Shared Sub FemResultsToPileResults(ByRef iD As Integer, ByRef stress As StressPoint, ByRef femResults() As supportElement_FEMresults)
            For i = 0 To stress.PYpileRES.GetUpperBound(0)
                'extract nodal results from FEM
                femResults(iD).getN(stress.PYpileRES(i).Paxial, stress.PYpileRES(i).PaxialBot, stress.X(i), stress.Z(i))
                femResults(iD).getM(stress.PYpileRES(i).MTOP_XX, stress.PYpileRES(i).MBOT_XX, stress.X(i), stress.Z(i))
                femResults(iD).getQ(stress.PYpileRES(i).VTOP_XX, stress.PYpileRES(i).VBOT_XX, stress.X(i), stress.Z(i))
                femResults(iD).getDx(stress.PYpileRES(i).DX, stress.X(i), stress.Z(i))
                femResults(iD).getHreaction(stress.PYpileRES(i).HReaction_XX, stress.X(i), stress.Z(i))
            Next
        End Sub

        ''' <summary>
        ''' Clears the depth-analysis arrays so results from an earlier depth analysis do not
        ''' remain, then delegates to CalculateCapacitiesBase with the module's helical anchors.
        ''' </summary>
        Public Sub CalculateSupportCapacities(ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef tempSoils As System.Collections.Generic.List(Of Soil), ByRef MyXL() As MyXML_Result, ByRef RES As HelicalPileResults, ByRef MyB As Boring, ByRef nStages As Integer, ByRef HA As List(Of Helical_Analysis_Settings), ByRef OptionLimitSVEtopOfPile As Boolean, Optional PRED_AXIAL As System.Collections.Generic.List(Of Double) = Nothing, Optional ByVal PRED_SIDE As System.Collections.Generic.List(Of Double) = Nothing, Optional ByRef P3 As Project3D_Deep = Nothing, Optional ByVal OptIncludeExternalRC As Boolean = True, Optional ByVal RedimResults As Boolean = True)
            RES.FdepthCOMP = Nothing
            RES.FdepthCOMP_ULT = Nothing
            RES.FdepthTEN = Nothing
            RES.FdepthTEN_ULT = Nothing
            RES.Zdepth = Nothing
            CalculateCapacitiesBase(P3, DS, HelicalAnchors, MyB, tempSoils, MyXL, SP, RES, nStages, HA, OptionLimitSVEtopOfPile, OptIncludeExternalRC, PRED_AXIAL, PRED_SIDE, RedimResults)

        End Sub

    End Class

End Module
