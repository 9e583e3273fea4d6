' Runs the analysis of a design section and stores its pile, footing or bridge results.
' CalculateDesignSection copies the soils, builds per-stage analysis settings and then picks a
' path. The choice depends on DaldaDexanalysisMode and ModelType: a per-pile analysis, a 3D
' finite-element run for a single pile or a pile group, pile-cap and slab design, or a bridge
' analysis. The FEM helpers share the systematicFEMmodel field: an import routine rebuilds it, a
' run routine meshes and solves stage 0, and ImportOutputFEM reads calculated stages back into
' piles or footings. AdjustModelBottom separately lowers the project bottom below the deepest pile
' reach.
Imports System.Text.Json.Serialization
Imports DeepEx.CorrelationTool
Imports DeepEx2
Imports Triangle.Geometry


Partial Module MOD_DesignSection

    Partial Public Class DesignSection

        ''' <summary>
        ''' Lowers the bottom so every pile's deepest reach fits above it. It starts 5 above the
        ''' current bottom, takes the minimum over piles of Z minus the vertical part of the maximum
        ''' depth, floors to the increment and subtracts one more increment. Example: bottom -50,
        ''' pile Z 0, MaxDepth 60, angle 90 gives -60, then Int(-12)*5-5 = -65, which replaces -50.
        ''' Int floors toward minus infinity, so -62 gives Int(-12.4) = -13 and a bottom of -70.
        ''' </summary>
        Public Sub AdjustModelBottom()
            'Adjust model bottom based on pile elevations at various stages

            Dim MyBottom As Double = ProjectInfo.Bottom + 5
            Dim DepthIncrement As Double = 5 'Snap bottom to nearest 5 feet
            ' A UnitSystem above 1 snaps to 2 instead of 5.
            If ProjectInfo.UnitSystem > 1 Then
                DepthIncrement = 2
            End If


            For Each p In PileSupports
                ' The angle is in degrees, so it is converted to radians; only stage 0's MaxDepth
                ' is used for all piles.
                MyBottom = Math.Min(p.MyPile.Z - Stages(0).HelicalSettings.MaxDepth * Math.Sin(p.MyPile.Angle * Math.PI / 180), MyBottom)
            Next
            MyBottom = Int(MyBottom / DepthIncrement) * DepthIncrement - DepthIncrement
            ' The bottom is only ever lowered here, never raised, and ProjectInfo and MyInfo are
            ' kept equal.
            If MyBottom < ProjectInfo.Bottom Then
                ProjectInfo.Bottom = MyBottom
                MyInfo.Bottom = MyBottom
            End If

        End Sub
        ''' <summary>
        ''' Produces results in place on the piles, footings and bridge model of this section;
        ''' nothing is returned. IsCalculated is cleared first and set again after the main
        ''' analysis.
        ''' </summary>
        Public Sub CalculateDesignSection(ByRef MySoils As List(Of Soil), ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)
            Dim MySoilsSP As List(Of Soil)

            ' Any runtime error jumps straight to L1, skipping the remaining steps but still
            ' amplifying pile results.
            On Error GoTo L1
            Dim NoStabilityErrorCode = 0
            Dim StabilityErrorMessage As String
            Dim WarnFromCapAmplificationFactor As Boolean
            Dim CapsWarning As Boolean

            IsCalculated = False
            PassFromLinkedDesignSection(DSindex, P3)
            ' SPTindex becomes -1 both when the record list is Nothing and when it is empty; the
            ' ElseIf keeps Count from being read on Nothing.
            If P3.SPT_Records Is Nothing Then
                Me.SPTindex = -1
            ElseIf P3.SPT_Records.Count <= 0 Then
                Me.SPTindex = -1
            End If

            ' The analyses receive new Soil objects filled by CopyTo, not the caller's objects.
            MySoilsSP = New List(Of Soil)
            For i = 0 To MySoils.Count - 1
                MySoilsSP.Add(New Soil(False))
                MySoils(i).CopyTo(MySoilsSP(i), False, False)
            Next

            IsCalculated = False

            ' In any mode other than 0, depth analysis is switched off for every stage.
            If DaldaDexanalysisMode > 0 Then
                For i = 0 To Stages.Count - 1
                    Stages(i).HelicalSettings.PerformDepthAnalysis = False
                Next
            End If


            '------------------------------ANALYSIS-----------------------------------

            Dim p_analyis_Calculator As New PileAnalysisCalculator
            Dim LateralAssume As New List(Of Helical_Analysis_Settings)

            ' These Soil_Equation settings come from stage 0 only and are only ever switched on
            ' here, so a flag set by an earlier run stays set.
            If Stages(0).HelicalSettings.SoilFrictionFromSPT > 0 Then
                Soil_Equation.SoilFrictionSPT_Equation = Stages(0).HelicalSettings.SoilFrictionFromSPT
            End If

            If Stages(0).HelicalSettings.Soil_EstimateE_FromSPT Then
                Soil_Equation.EstimateE_FromSPT = True
            End If
            If Stages(0).HelicalSettings.Soil_EstimateSu_FromSPT Then
                Soil_Equation.EstimateSu_FromSPT = True
            End If
            If Stages(0).HelicalSettings.Soil_EstimateOCR_FromSPT Then
                Soil_Equation.EstimateKoOCR_FromSPT = True
            End If
            ' One settings copy per stage, from 0 through GetNumberOfStages inclusive, each also
            ' carrying this section's torque analysis flag and torque factor profile.
            For K = 0 To GetNumberOfStages()
                Dim ma = New Helical_Analysis_Settings(ProjectInfo)
                Stages(K).HelicalSettings.CopyTo(ma, ProjectInfo)
                ma.PerformTorqueAnalysis = Me.PerformTorqueAnalysis
                ma.TorqueFactorProfile = Me.TorqueFactorProfile
                LateralAssume.Add(ma)
            Next

            ' The analysis log is reset and opened before any analysis writes to it; it is closed
            ' after the per-pile work.
            MyScratch.SetDefault()
            MyScratch.DestinationFile = MyScratch.DestinationFolder + "AnalysisLog.TXT"
            MyScratch.StartFile()

            ' A failed calibration check only records code 2 here; the penalty is applied after
            ' the analysis.
            If MODsoils.PerformStabilityCheck Then 'check if stability check is eanbled
                'check if there is a valid calibration file
                If Not PassiveThrustIntegrity.ValidateCalibrationSource(MODsoils.SoilsDatabaseDirectoryForStability) Then
                    NoStabilityErrorCode = 2
                End If

            End If

            ' Mode 0 analyses individual piles: ModelType 1 uses the FEM model, anything else
            ' calls Analyze once per pile.
            If DaldaDexanalysisMode = 0 Then
                If ModelType = 1 Then
                    PileSupports(0).IsHelical()
                    ' Leaving here returns before L1, so IsCalculated stays False and no
                    ' amplification happens.
                    If EnableFEM = False Then
                        MsgBox("FEM module not enabled. Please visit Northwind Geotech to purchase.", MsgBoxStyle.Exclamation, MyProgName + ": Warning")
                        Exit Sub
                    End If

                    ' The order matters: the model is built and solved, each pile gets its
                    ' prerequisites, the results are imported, and then each pile is
                    ' post-processed.
                    runFEManalysisSinglePile(DSindex)
                    For Each p In PileSupports
                        p_analyis_Calculator.FEMprerequisitesSingle(P3, MySoilsSP, Me, DSindex, p.MyPile, LateralAssume, p.MyRes, P3.Borings(Me.BoringIndex), p.MyLoads, p.myLoadsTrap, False, Nothing, Nothing, Nothing, Nothing, Nothing)
                    Next
                    ImportOutputFEM(DSindex)
                    For Each p In PileSupports
                        p_analyis_Calculator.FEMpostanalysisDesignSingle(P3, MySoilsSP, Me, DSindex, p.MyPile, LateralAssume, p.MyRes, P3.Borings(Me.BoringIndex), p.MyLoads, p.myLoadsTrap, False, Nothing, Nothing, Nothing, Nothing, Nothing)
                    Next

                    DetermineCriticalLoadsAndStages()

                Else
                    For i = 0 To PileSupports.Count - 1
                        Dim p As Pile = PileSupports(i)
                        ' Each pile is analysed with its own results and loads against the
                        ' section's selected boring.
                        p_analyis_Calculator.Analyze(P3, MySoilsSP, Me, DSindex, p.MyPile, LateralAssume, p.MyRes, P3.Borings(Me.BoringIndex), p.MyLoads, p.myLoadsTrap, False, Nothing, Nothing, Nothing, Nothing, Nothing)
                    Next
                End If

                DetermineCriticalLoadsAndStages()

            End If


            MyScratch.CloseFile()
            If MODsoils.PerformStabilityCheck Then 'Update the stability check if an error is generated due to no calibration files
                If NoStabilityErrorCode > 0 Then
                    PassiveThrustIntegrity.AddToStabilityNumber(NoStabilityErrorCode)  'Update the penalty for initial and current stability cases
                End If
            End If

            IsCalculated = True
            If MODsoils.PerformStabilityCheck Then

                'check if there is a valid calibration file
                PassiveThrustIntegrity.ValidateCalibrationSource(MODsoils.SoilsDatabaseDirectoryForStability)

            End If

            ' With the lateral module off, any stage with a nonzero TotalLoadXmax on any pile
            ' raises the warning. Exit For leaves only the stage loop, and the flag stays True.
            If EnableLateralPileAnalysis = False Then
                For Each p In PileSupports
                    For n = 0 To Me.GetNumberOfStages()
                        If p.MyLoads.TotalLoadXmax(n) <> 0 Then
                            WarnFromCapAmplificationFactor = True
                            Exit For
                        End If
                    Next
                Next
            End If


            If WarnFromCapAmplificationFactor = True Then
                MsgBox("Lateral pile analysis module not enabled. Please visit our website and purchase additional module.", vbOKOnly, MyProgName + ": Module not enabled")
            End If

            If DaldaDexanalysisMode = 0 Then
                For Each p In PileSupports
                    ' Reported lateral displacements in X, Y and combined are refreshed from stage
                    ' 0's lateral settings.
                    p.MyRes.UpdateLateralReportedDX(Stages(0).HelicalSettings.LateralAssume, Me, False)
                    p.MyRes.UpdateLateralReportedDY(Stages(0).HelicalSettings.LateralAssume, Me, False)
                    p.MyRes.UpdateLateralReportedCombined(Stages(0).HelicalSettings.LateralAssume)
                Next
            End If

            If VersionRelease = True Then
                ' Warnforcaps runs only when VersionRelease is True and fills
                ' StabilityErrorMessage. A True result shows that message and skips all cap and
                ' bridge work.
                CapsWarning = Me.Warnforcaps(StabilityErrorMessage)
            End If
            If CapsWarning Then
                MsgBox(StabilityErrorMessage, vbOKOnly, MyProgName + ": Module not enabled")
            Else
                '------------------------------RESULTS PILECAPS-----------------------------------
                If DaldaDexanalysisMode = 1 Then
                    'Reset pile footing results for deep foundation design mode
                    If ModelType = 1 Then
                        ' Same early exit as the single-pile FEM path: the FEM design is not run
                        ' and L1 is skipped.
                        If EnableFEM = False Then
                            MsgBox("FEM module not enabled. Please visit Northwind Geotech to purchase.", MsgBoxStyle.Exclamation, MyProgName + ": Warning")
                            Exit Sub
                        End If

                        ' Footing results are resized to the stage count before side wall results
                        ' and wave and flow pressures are written into them.
                        For Each f In Footings
                            'Calculate punchout and beam shear loading for footing for each stage and each loading
                            f.RES.Reset(P3.DesignSections(DSindex).GetNumberOfStages)
                            DeepCalculatorSimple.SetSideWallResultsForFooting(P3.DesignSections(DSindex), f, P3)
                            Dim p_analyis_Calculator2 As New PileAnalysisCalculator
                            p_analyis_Calculator2.CalculateWaveAndFlowPressuresForAllStagesSingleFooting(P3.DesignSections(DSindex), f, f.RES, P3, True)
                        Next

                        ' Only the piles of the first footing are marked helical before the group
                        ' model is built.
                        For i = 0 To Footings(0).Piles.Count - 1
                            Footings(0).Piles(i).MyPile.IsHelical()
                        Next
                        ' The group model is solved first, then each footing gets its
                        ' prerequisites, then the results are imported back.
                        runFEManalysisSinglePilegroup(DSindex)

                        For Each F In Me.Footings
                            p_analyis_Calculator.RunPrerequisitesForFEM(F, Me, DSindex, MySoilsSP, Me.UseDefaultPileAnalysisProfiles, LateralAssume, P3)
                        Next
                        ImportOutputFEM(DSindex)

                        For i = 0 To P3.DesignSections(DSindex).Footings.Count - 1
                            Dim F As Footing = P3.DesignSections(DSindex).Footings(i)
                            ' Maximum structural ratios are zeroed so the cap checks below start
                            ' from zero for this run.
                            F.RAT_MAX_STR = 0

                            F.RAT_MAX_STR_MOMENT = 0
                            F.RAT_MAX_STR_SHEAR = 0
                            ' Combined displacements and moments are set on the piles before the
                            ' cap checks that use them.
                            p_analyis_Calculator.SetPileCombinedDXallStages(F.Piles)

                            p_analyis_Calculator.SetCombinedMomentsAllStages(F.Piles)

                            p_analyis_Calculator.CalculatePileCapsAndChecksAllStages(F, P3.DesignSections(DSindex), False, True, P3)
                            p_analyis_Calculator.Set3DgraphCapResults(F)

                            p_analyis_Calculator.SummarizeCriticalLateralPileResultsFooting(F)
                            p_analyis_Calculator.SetCriticalSummaryResults(F.RES.CapSummaryResults, P3.DesignSections(DSindex).systematicFEMmodel)
                        Next

                    Else
                        For Each F In Footings
                            ' Without FEM, each footing goes through the complete cap analysis in
                            ' one call.
                            p_analyis_Calculator.AnalyzePileCapComplete(F, Me, DSindex, MySoilsSP, Me.UseDefaultPileAnalysisProfiles, LateralAssume, P3)
                        Next
                    End If
                    If Footings.Count > 0 Then
                        For i = 0 To Footings.Count - 1
                            ' Results are passed by footing position i, so footing order must
                            ' match the stored results.
                            PileAnalysisCalculator.PassCapResultsFrom3DFEM(Footings(i), Me, i)
                        Next


                        DetermineCriticalLoadsAndStagesFootings(True)

                        If EnablePileCapDesign = True Then
                            Dim lcap As Integer = -1
                            For Each F In Footings
                                lcap = lcap + 1
                                ' lcap tracks the footing's position in the list and is passed
                                ' with the footing.
                                SlabStripGenerator.CalculateStripsForFooting(F, ProjectInfo, Me, lcap, P3) 'Caclulate max and min moments for strip
                            Next

                            ' Strip maxima are merged with linked design sections before the
                            ' punching zones are computed.
                            SetFootingStripGlobal(DSindex, P3)

                            For Each F In Footings
                                ' Punching stage results are cleared so each run starts from empty
                                ' lists.
                                F.PunchingResults.StageRes.Clear()
                                F.PunchingResults.StageResTension.Clear()
                                SlabStripGenerator.CalculatePunchingZones(F, Me, P3)
                            Next

                            ' Capacities and checks run only after every footing has its punching
                            ' zones.
                            For Each F In Footings
                                SlabStripGenerator.CalculatePunchingCapacitiesAndChecks(F, Me)
                            Next

                        End If
                    End If

                    IsCalculated = True


                ElseIf DaldaDexanalysisMode = 2 Then
                    ' One static analysis per stage, 0 through GetNumberOfStages, with OpenSeesDIR
                    ' passed without its final character; design runs once afterwards.
                    For n = 0 To Me.GetNumberOfStages
                        Me.BridgeAnalysis.PerformStaticAnalysis(n, Me, DSindex, MySoilsSP, OpenSeesDIR.Substring(0, OpenSeesDIR.Length - 1))
                    Next
                    Me.BridgeAnalysis.Bridgemodel.design(Me, p_analyis_Calculator)

                End If
            End If

' Reached both after normal completion and after a runtime error.
L1:

            AmplifyPileResults(Me)

        End Sub
        Public Sub CalculateAllLoads()
            For Each my_Pile In Me.PileSupports
                ' Recomputes every stage's loads for each pile, passing -1 as the second argument.
                my_Pile.MyLoads.CalculateAllLoadsAllStages(Me, -1)
            Next
        End Sub

        ''' <summary>
        ''' Returns the indices of other design sections whose parent, from GetMyDSparent, equals
        ''' this section's parent; its own index is excluded. Example: parents 0, 0, 2 with
        ''' MyDSindex 1 gives a list holding only 0.
        ''' </summary>
        Public Function GetListOfLinkedDesignSections(ByRef MyDSindex As Integer, ByRef DS() As MOD_DesignSection.DesignSection) As List(Of Integer)
            Dim myDSparentIndex As Integer = GetMyDSparent(DS, MyDSindex)
            Dim ListDSoutof3D As New List(Of Integer)
            For i = 0 To DS.GetUpperBound(0)
                If i = MyDSindex Then Continue For

                If GetMyDSparent(DS, i) = myDSparentIndex Then
                    ListDSoutof3D.Add(i)
                End If
            Next
            Return ListDSoutof3D
        End Function
        ''' <summary>
        ''' Strip maxima are merged only from linked sections that are already calculated and have
        ''' the same number of footings. Footings are paired by position.
        ''' </summary>
        Public Sub SetFootingStripGlobal(ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)
            Dim ListDSoutof3D As List(Of Integer) = Me.GetListOfLinkedDesignSections(DSindex, P3.DesignSections)
            If ListDSoutof3D.Count > 0 Then
                For Each ds In ListDSoutof3D
                    If P3.DesignSections(ds).IsCalculated AndAlso P3.DesignSections(ds).Footings.Count = Me.Footings.Count Then
                        For i = 0 To Me.Footings.Count - 1
                            Me.Footings(i).PassMatchSlabStripGlobalMax(P3.DesignSections(ds).Footings(i))
                        Next
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' True exactly when ModelType is 1.
        ''' </summary>
        Function UseFE() As Boolean
            If ModelType = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Rebuilds the single-pile model and solves only stage 0. PostProcesstype is 1 for the
        ''' mesh update and 2 for reading results. The post-processing update runs only if the stage
        ''' reports calculated.
        ''' </summary>
        Public Sub runFEManalysisSinglePile(ByRef DSindex As Integer)
            ImportModelinSystematicFEMSinglePile(DSindex)


            'normal analysis
            Dim Stageindex As Integer = 0
            systematicFEMmodel.GenerateMesh()
            systematicFEMmodel.ConstructModel()
            systematicFEMmodel.RecordModel()
            systematicFEMmodel.PostProcesstype = 1
            systematicFEMmodel.update3DFEMmesh(Stageindex)


            systematicFEMmodel.RunAnalysis(False, False, False)

            systematicFEMmodel.PostProcesstype = 2
            systematicFEMmodel.readResults(Stageindex)

            If systematicFEMmodel.IsCalculated(Stageindex) Then systematicFEMmodel.update3DFEMpost(Stageindex)

        End Sub
        ''' <summary>
        ''' Same build-and-solve sequence as the single-pile run, but on a model filled with pile
        ''' groups.
        ''' </summary>
        Public Sub runFEManalysisSinglePilegroup(ByRef DSindex As Integer)
            ImportModelinSystematicFEMpilegroup(DSindex)


            'normal analysis
            Dim Stageindex As Integer = 0
            systematicFEMmodel.GenerateMesh()
            systematicFEMmodel.ConstructModel()
            systematicFEMmodel.RecordModel()
            systematicFEMmodel.PostProcesstype = 1
            systematicFEMmodel.update3DFEMmesh(Stageindex)


            systematicFEMmodel.RunAnalysis(False, False, False)

            systematicFEMmodel.PostProcesstype = 2
            systematicFEMmodel.readResults(Stageindex)

            If systematicFEMmodel.IsCalculated(Stageindex) Then systematicFEMmodel.update3DFEMpost(Stageindex)

        End Sub

        ''' <summary>
        ''' For each calculated stage the results are read and then imported: into every footing in
        ''' mode 1, into the first pile support only in mode 0. Other modes import nothing.
        ''' </summary>
        Public Sub ImportOutputFEM(ByRef DSindex As Integer)
            Dim Stageindex As Integer
            If DaldaDexanalysisMode = 1 Then
                For Stageindex = 0 To Nstages
                    If systematicFEMmodel.IsCalculated(Stageindex) Then
                        systematicFEMmodel.readResults(Stageindex)

                        For j = 0 To Footings.Count - 1
                            systematicFEMmodel.ImportPilegroupProperties(Me, Stageindex, Footings(j))
                        Next
                    End If
                Next
            ElseIf DaldaDexanalysisMode = 0 Then
                For Stageindex = 0 To Nstages
                    If systematicFEMmodel.IsCalculated(Stageindex) Then
                        systematicFEMmodel.readResults(Stageindex)
                        systematicFEMmodel.ImportPileProperties(Me, Stageindex, PileSupports(0))
                    End If
                Next
            End If
            Stageindex = 0

            ' Stage 0 is read again last, so the model ends holding stage 0 results.
            If systematicFEMmodel.IsCalculated(Stageindex) Then systematicFEMmodel.readResults(Stageindex)


        End Sub

        ''' <summary>
        ''' Reads every calculated stage without importing, then rereads stage 0 so it is the last
        ''' one loaded.
        ''' </summary>
        Public Sub ImportOutputFEMsingle(ByRef DSindex As Integer)
            Dim Stageindex As Integer
            For Stageindex = 0 To Nstages
                If systematicFEMmodel.IsCalculated(Stageindex) Then systematicFEMmodel.readResults(Stageindex)

            Next
            Stageindex = 0

            If systematicFEMmodel.IsCalculated(Stageindex) Then systematicFEMmodel.readResults(Stageindex)


        End Sub
        Public Sub ImportModelinSystematicFEMpilegroup(ByRef dsindex As Integer)
            Dim FEM_Staged_Constuction_ As [Boolean]() = New [Boolean](Nstages) {}

            ' The model is created with a unit weight from the first design section's first
            ' staging water g, times ConvG, and Nstages.
            systematicFEMmodel = New systematicFEMmodel3D(Project3D.DesignSections(0).Staging(0).Water.g * Project3D.GeneralInfo.ConvG, Nstages)
            systematicFEMmodel.project = Project3D
            systematicFEMmodel.DSindex = dsindex
            systematicFEMmodel.project.FEM3d_stageproperties.Clear()

            ' Every stage uses the Krylov algorithm with a sub-step tolerance of 0.03. The
            ' project's stage property list is cleared and refilled with these same entries.
            For i = 0 To systematicFEMmodel.Stage_Properties.Count - 1
                systematicFEMmodel.Stage_Properties(i).Algorithm = systematicFEMmodel.Stage_Properties(i).algorithm_krylov
                systematicFEMmodel.Stage_Properties(i).FE_SubStepRelativeTolerance = 0.03
                systematicFEMmodel.project.FEM3d_stageproperties.Add(systematicFEMmodel.Stage_Properties(i))
            Next

            systematicFEMmodel.CphiReductionResults = New Double(Nstages) {}
            Dim minX As Double = ProjectInfo.Left
            Dim maxX As Double = ProjectInfo.Right
            Dim minY As Double = ProjectInfo.Bottom
            ' The box is square in plan: its Y span equals the X span and is centred on the first
            ' footing. Example: Left 0, Right 100 and footing y 20 give Y from -30 to 70.
            Dim minymaxy As Double = Footings(0).y - ((ProjectInfo.Right - ProjectInfo.Left) / 2.0)
            Dim maxyminy As Double = Footings(0).y + ((ProjectInfo.Right - ProjectInfo.Left) / 2.0)
            systematicFEMmodel.addBoxDimensions(minX, minymaxy, minY, maxX, maxyminy) 'add dimensions


            Dim WALLsurf As FEsurface3D
            Dim WATERsurf As FEsurface3D

            Dim Bor As Boring


            ''generate stage surfaces
            'ground/soil surfaces
            For i = 0 To Nstages
                WALLsurf = New FEsurface3D()

                ' Each stage's ground surface is flat at EL(1) of the boring found at the box's X
                ' centre for that stage.
                Bor = BoringAtX((minX + maxX) / 2.0, i, Project3D.Soils)
                WALLsurf.addHorizontalBaseSurface(minX, maxX, minymaxy, maxyminy, minY, Bor.EL(1))
                WALLsurf.generateLocationMesh()
                systematicFEMmodel.StageSurfaces.Add(WALLsurf)
            Next

            systematicFEMmodel.DryAnalysis = False
            'water surfaces
            For i = 0 To Nstages
                WATERsurf = New FEsurface3D()
                Dim WatObj As Integer
                ' Each stage's water surface is flat at the water elevation computed at the box's
                ' X centre.
                WATERsurf.addHorizontalBaseSurface(minX, maxX, minymaxy, maxyminy, minY, Water_EL(i, (minX + maxX) / 2.0, Me, WatObj))
                WATERsurf.generateLocationMesh()
                systematicFEMmodel.WaterSurfaces.Add(WATERsurf)
            Next
            ' Soil layers come from the stage 0 boring at the centre, so layering does not vary
            ' across the box.
            systematicFEMmodel.InputHorizontalLayers(BoringAtX((minX + maxX) / 2.0, 0, Project3D.Soils))
            ''generate piles
            For i = 0 To Footings.Count - 1
                ' Every footing is added as a pile group, in list order.
                systematicFEMmodel.addPilegroup(Me, Footings(i))
            Next
        End Sub

    End Class


End Module
