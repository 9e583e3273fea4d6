''' <summary>
''' Runs pile capacity and lateral analyses for supports. It packs each support's per-stage axial
''' and lateral forces into a single-load LoadGroup, picks an analysis profile from the pile install
''' method (an unassigned method is set to BORED), finds the boring at the pile location, sets up
''' the lateral assumptions and passes everything to PileAnalysisCalculator.
''' CalculatePileCapacityAllStages writes into F.MyRes and then copies the capacities into
''' F.MySupport. CalculatePileCapacityAllStages3D first builds a stripped design-section clone at
''' the element's location. The push-over and Support analyses return a new HelicalPileResults
''' instead. Exceptions from the analysis calls are swallowed, so results may be only partly filled.
''' </summary>
Module MOD_SupportElementCalculator
    Public Class SupportElementCalculator

        ''' <summary>
        ''' The order is: MN envelopes, load group, stage count, result sizing, activity flags,
        ''' profile, boring, analysis, then the copy-back. Every stage loop runs from 0 to nstages
        ''' inclusive, so F.IsActive needs at least nstages+1 entries.
        ''' </summary>
        Public Sub CalculatePileCapacityAllStages(ByRef DS As DesignSection, ByRef F As SupportElement, ByRef MySoils As List(Of Soil),
                                              ByRef LAT_ANALYSIS_TYPE As Integer, ByRef OPTfromfem As Boolean, ByRef P3 As Project3D_Deep,
                                              Optional ByVal IsFEM3D As Boolean = False, Optional ByVal SkipMNenvelope As Boolean = False)

            Dim nstages As Integer = DS.GetNumberOfStages
            Dim Mymload As LoadGroup = PassLoadsToLoadGroup(F)
            Dim Mpos(), Mneg() As Double 'This is declared in order to call the Subroutine CalculateNHsectionMNenvelopes. In this context the geometry loading does not count

            ' SkipMNenvelope is forwarded as given, which lets callers suppress the envelope work
            ' inside this call.
            PileAnalysisCalculator.CalculateNHsectionMNenvelopes(DS, Mpos, Mneg, P3, SkipMNenvelope)


            ' When IsFEM3D is False, -1 is passed to CalculateAllLoadsAllStages and nstages stays
            ' at the section's own count. In FEM3D mode, both the load calculation and the result
            ' arrays use the project-wide maximum stage count.
            Dim mxstage As Integer = -1
            If IsFEM3D = True Then
                mxstage = P3.MaxNumberOfStages
                nstages = mxstage
            End If


            Mymload.CalculateAllLoadsAllStages(DS, mxstage)
            Dim exclude As Integer = -1
            ' The results are resized before the next loop because that loop writes into
            ' F.MyRes.IsActive.
            F.MyRes.Redim_ResultsNstages(nstages, False, exclude)

            Dim ANPROF As PileAnalysisProfile
            Dim PSC As PileAnalysisCalculator
            Dim BXX As Boring
            Dim TRLOADgroup As TrapLoadGroup
            For i = 0 To nstages
                F.MyRes.IsActive(i) = F.IsActive(i)
            Next i

            Mymload.Z = F.z1
            ' An unassigned install method is replaced on the pile object itself, so later code
            ' sees BORED as well.
            If F.MyPile.MyPile.MyPile.PileInstallMethod = PileInstallMethods.NOT_ASSIGNED_INSTALL Then F.MyPile.MyPile.MyPile.PileInstallMethod = PileInstallMethods.BORED
            ANPROF = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)
            ' The caller's lateral analysis type and the pile's head-fixity flag override whatever
            ' the selected profile held.
            ANPROF.H.LateralAssume.AnalysisType = LAT_ANALYSIS_TYPE
            ANPROF.H.LateralAssume.HeadIsFixedForRotation = F.MyPile.PileIsFixed
            PSC = New PileAnalysisCalculator
            PSC.OptpasfromFEM = OPTfromfem
            PSC.femresults = F.FEMres
            ' In 2D the boring is found by X alone. In FEM3D a lookup by X and Y is tried first,
            ' and the X-only search is the fallback when it returns Nothing.
            If IsFEM3D = False Then
                BXX = DS.BoringAtX(F.MyPile.MyPile.X, 0, MySoils, P3.Borings, P3, False)
            Else
                BXX = P3.GetBoringAtFEM3D(F.MyPile.MyPile.X, F.MyPile.MyPile.Y, 0)
                If BXX Is Nothing Then
                    BXX = DS.BoringAtX(F.MyPile.MyPile.X, 0, MySoils, P3.Borings, P3, False)
                End If
            End If
            TRLOADgroup = New TrapLoadGroup
            Dim PY As New PYred
            PY.Pred.Add(1)
            'Calculate the coefficients	 
            'Update the overall Factor Of Safety
            Try
                ' If AnalyzeDeepEX throws, the loop below still runs and copies whatever F.MyRes
                ' holds after Redim_ResultsNstages.
                PSC.AnalyzeDeepEX(P3, MySoils, DS, F.MyPile.MyPile.MyPile, ANPROF.H, F.MyRes, BXX, Mymload, TRLOADgroup, True, False, Nothing)
            Catch ex As Exception

            End Try

            ' Geotechnical and structural capacities, stress checks and result flags are mirrored
            ' stage by stage into the support.
            For i = 0 To nstages
                F.MySupport.PallGEO(i) = F.MyRes.PallGEO(i)
                F.MySupport.PultGEO(i) = F.MyRes.PultGEO(i)
                F.MySupport.PultSTR(i) = F.MyRes.PultSTR(i)
                F.MySupport.PallSTR(i) = F.MyRes.PallSTR(i)
                F.MySupport.StressCheck(i) = F.MyRes.StressCheck(i)
                F.MySupport.StressCheckGEO(i) = F.MyRes.StressCheckGEO(i)
                F.MySupport.StressCheckSTR(i) = F.MyRes.StressCheckSTR(i)
                F.MySupport.ResultsExist(i) = F.MyRes.ResultsExist(i)
            Next i

        End Sub

        ''' <summary>
        ''' Builds one NORMAL load. In each stage value, the support's axial force Fx goes into FZ
        ''' and its lateral force Flat goes into FX. The stage count comes from StageInput: four
        ''' inputs give an upper bound of 3, so stages 0 to 3 are filled, and F.IsActive, Fx and
        ''' Flat must each reach that index.
        ''' </summary>
        Public Function PassLoadsToLoadGroup(ByRef F As SupportElement) As LoadGroup
            Dim MLGroup As LoadGroup = New LoadGroup
            Dim uppbound As Integer = F.StageInput.Count - 1
            MLGroup.AddLoad(uppbound)
            MLGroup.MyLoads(0).Type = LoadType.NORMAL
            For i = 0 To uppbound
                MLGroup.MyLoads(0).VAL(i).FZ = F.MySupport.Fx(i)
                MLGroup.MyLoads(0).VAL(i).FX = F.MySupport.Flat(i)
                MLGroup.MyLoads(0).VAL(i).IsActive = F.IsActive(i)
            Next
            Return MLGroup
        End Function
        ''' <summary>
        ''' This Shared overload does the same for a Support, but takes the stage upper bound from
        ''' F.IsActive. Fx and Flat must therefore be at least as long as IsActive.
        ''' </summary>
        Public Shared Function PassLoadsToLoadGroup(ByRef F As Support) As LoadGroup
            Dim MLGroup As New LoadGroup
            Dim uppbound As Integer = F.IsActive.GetUpperBound(0)
            MLGroup.AddLoad(uppbound)
            MLGroup.MyLoads(0).Type = LoadType.NORMAL
            For i = 0 To uppbound
                MLGroup.MyLoads(0).VAL(i).FZ = F.Fx(i)
                MLGroup.MyLoads(0).VAL(i).FX = F.Flat(i)
                MLGroup.MyLoads(0).VAL(i).IsActive = F.IsActive(i)
            Next
            Return MLGroup
        End Function
        ''' <summary>
        ''' Runs one stage's ultimate lateral push-over for stage MyN with the pile's soil
        ''' resistance switched off above the given elevation EL. The distance along the pile is DX
        ''' = (head Z − EL) / sin(angle). For example, Z=10 and EL=4 give Hdist=6, which makes DX=6
        ''' at 90° and DX=12 at 30°.
        ''' </summary>
        Public Function PerformePilePushOverAllStagesAtLengthFromTop(ByRef DS As DesignSection, ByRef F As SupportElement, ByRef MySoils As List(Of Soil), ByRef EL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByRef DR_SIDE As Integer) As HelicalPileResults
            Dim RESULTS As New HelicalPileResults

            Dim nstages As Integer = DS.GetNumberOfStages
            Dim Mymload As LoadGroup = PassLoadsToLoadGroup(F)

            Mymload.CalculateAllLoadsAllStages(DS, -1)
            Dim exclude As Integer = -1
            F.MyRes.Redim_ResultsNstages(DS.GetNumberOfStages, False, exclude)

            Dim ANPROF As PileAnalysisProfile
            Dim PSC As PileAnalysisCalculator
            Dim BXX As Boring
            Dim TRLOADgroup As TrapLoadGroup
            For i = 0 To DS.GetNumberOfStages
                F.MyRes.IsActive(i) = F.IsActive(i)
            Next i

            Mymload.Z = F.z1
            Dim PileDIAMETER As Double
            Dim Hdist As Double
            Dim DX As Double
            If F.MyPile.MyPile.MyPile.PileInstallMethod = PileInstallMethods.NOT_ASSIGNED_INSTALL Then F.MyPile.MyPile.MyPile.PileInstallMethod = PileInstallMethods.BORED
            ANPROF = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)

            ANPROF.H.LateralAssume.AnalysisType = LateralAnalysisType.ULT_NON_HELICAL
            ANPROF.H.LateralAssume.HeadIsFixedForRotation = F.MyPile.PileIsFixed
            PSC = New PileAnalysisCalculator
            PSC.OptpasfromFEM = False
            BXX = DS.BoringAtX(F.MyPile.MyPile.X, 0, MySoils, P3.Borings, P3, False)
            Dim PY As New PYred

            PY.Pred.Add(1)

            ' Diameter is taken at section index 0 and only sets where the multiplier ramp starts.
            PileDIAMETER = F.MyPile.MyPile.MyPile.GetDiameterBasic(0, DS.ProjectInfo, P3.HelicalAnchors, P3.NonHelicalSections)
            Hdist = F.MyPile.MyPile.Z - EL
            DX = Hdist / Math.Sin(RAD(F.MyPile.MyPile.Angle))

            Dim MINMPHI As Double = 1

            ' Multiplier points 0 and 1 give zero p-y resistance down to DX − diameter (at least
            ' 0.01). Points 2 and 3 give full resistance (MINMPHI=1) from DX down to the pile
            ' length. With DX=6 and diameter 0.5, there is no soil resistance to 5.5 and full
            ' resistance from 6 down.
            ANPROF.H.LateralAssume.PYmult = New LateralPYmult(3) {}
            ANPROF.H.LateralAssume.PYmult(0).P = 0  'degrades rapidly to 0
            ANPROF.H.LateralAssume.PYmult(0).y = 1 'and slowly increases to 1
            ANPROF.H.LateralAssume.PYmult(1).D = Math.Max(DX - PileDIAMETER, 0.01)
            ANPROF.H.LateralAssume.PYmult(1).P = 0  'degrades rapidly to 0
            ANPROF.H.LateralAssume.PYmult(1).y = 1 'and slowly increases to 1
            ANPROF.H.LateralAssume.PYmult(2).D = Math.Max(DX, 0.01)
            ANPROF.H.LateralAssume.PYmult(2).P = MINMPHI 'does not degrade
            ANPROF.H.LateralAssume.PYmult(2).y = 1 'but increases slowly
            ANPROF.H.LateralAssume.PYmult(3).D = F.MyPile.MyPile.MyPile.GetLength
            ANPROF.H.LateralAssume.PYmult(3).P = MINMPHI 'does not degrade
            ANPROF.H.LateralAssume.PYmult(3).y = 1 'but increases slowly

            ANPROF.H.LateralAssume.UsePYmultipliers = True
            ' DX(0) is set to 0.001 after SetDefaultDX has run, so the override sticks.
            ANPROF.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
            ANPROF.H.LateralAssume.DX(0) = 0.001

            ANPROF.H.LateralAssume.AnalysisType = LateralAnalysisType.ULT_NON_HELICAL
            ' Only IsActive is sized here; AnalyzeOneStageDeepEX fills the other result fields.
            ReDim RESULTS.IsActive(DS.GetNumberOfStages)
            For i = 0 To DS.GetNumberOfStages
                RESULTS.IsActive(i) = F.IsActive(i)
            Next
            ' The push-over depth given to the calculator is the along-pile distance DX, not the
            ' vertical distance Hdist.
            PSC.PushOverCustomDepth = DX

            'Now lets bypass this Hack (for LuV such as clays)
            If DX = 0 Then
                ANPROF.H.LateralAssume.AnalysisType = LateralAnalysisType.ULT_General
            End If
            ' Only stage MyN is analysed, on side DR_SIDE. If it fails, RESULTS is returned
            ' holding only the activity flags.
            Try
                'Calculate the coefficients, Update the overall Factor Of Safety, Pass results to the Output Matrix
                PSC.AnalyzeOneStageDeepEX(P3, MyN, MySoils, DS, F.MyPile.MyPile.MyPile, ANPROF.H, RESULTS, BXX, Mymload, TRLOADgroup, True, False, Nothing, DR_SIDE)
            Catch ex As Exception

            End Try

            Return RESULTS
        End Function

        ''' <summary>
        ''' Runs a ULS general lateral analysis for one stage MyN of a Support, with a free head and
        ''' p-y multipliers turned off. FxTension keeps only the negative part of Fx: Fx=-20 gives
        ''' -20, and Fx=15 gives 0.
        ''' </summary>
        Public Shared Function PerformSupportPileAnalysisOneStage(ByRef DS As DesignSection, ByRef F As Support, ByRef MySoils As List(Of Soil), ByRef MyN As Integer, ByRef parsefromfem As Boolean, ByRef P3 As Project3D_Deep, ByRef DR_Side As Integer) As HelicalPileResults
            Dim RESULTS As New HelicalPileResults

            Dim nstages As Integer = DS.GetNumberOfStages
            Dim Mymload As LoadGroup = PassLoadsToLoadGroup(F)

            Dim BXX As Boring = DS.BoringAtX(F.X, 0, MySoils, P3.Borings, P3, False)
            Mymload.CalculateAllLoadsAllStages(DS, -1)
            Dim exclude As Integer = -1
            F.MyPileRes.Redim_ResultsNstages(DS.GetNumberOfStages, False, exclude)

            Dim ANPROF As PileAnalysisProfile
            Dim PSC As PileAnalysisCalculator
            Dim TRLOADgroup As TrapLoadGroup
            For i = 0 To DS.GetNumberOfStages
                F.MyPileRes.IsActive(i) = F.IsActive(i)
            Next i

            Mymload.Z = F.Z
            If F.MyPile.MyPile.MyPile.PileInstallMethod = PileInstallMethods.NOT_ASSIGNED_INSTALL Then F.MyPile.MyPile.MyPile.PileInstallMethod = PileInstallMethods.BORED
            ANPROF = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)

            ANPROF.H.LateralAssume.AnalysisType = LateralAnalysisType.ULS_General
            ANPROF.H.LateralAssume.HeadIsFixedForRotation = False
            PSC = New PileAnalysisCalculator
            PSC.OptpasfromFEM = parsefromfem
            PSC.femresults = F.FEMres
            Dim PileDIAMETER As Double = F.MyPile.MyPile.MyPile.GetDiameterBasic(0, DS.ProjectInfo, P3.HelicalAnchors, P3.NonHelicalSections)
            Dim PY As New PYred
            PY.Pred.Add(1)
            ' The unit multipliers over Lfix+Lfree are filled in, but UsePYmultipliers is False.
            ANPROF.H.LateralAssume.PYmult = New LateralPYmult(1) {}
            ANPROF.H.LateralAssume.PYmult(0).P = 1  'does not degrade
            ANPROF.H.LateralAssume.PYmult(0).y = 1 'but increases slowly
            ANPROF.H.LateralAssume.PYmult(1).D = F.Lfix + F.Lfree
            ANPROF.H.LateralAssume.PYmult(1).P = 1  'does not degrade
            ANPROF.H.LateralAssume.PYmult(1).y = 1 'but increases slowly
            ANPROF.H.LateralAssume.UsePYmultipliers = False
            ANPROF.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
            ANPROF.H.LateralAssume.DX(0) = 0.001
            ReDim RESULTS.IsActive(DS.GetNumberOfStages)
            ReDim RESULTS.Fx(DS.GetNumberOfStages) : ReDim RESULTS.FxTension(DS.GetNumberOfStages)
            For i = 0 To DS.GetNumberOfStages
                RESULTS.IsActive(i) = F.IsActive(i)
                RESULTS.Fx(i) = F.Fx(i)
                RESULTS.FxTension(i) = Math.Min(F.Fx(i), 0)
            Next

            ' LuV is copied onto the pile object before the analysis, so it persists on the pile
            ' afterwards.
            F.MyPile.MyPile.MyPile.LuV = F.LuV

            Try
                ' This sits inside the Try. If the pile has no Li(0), the analysis is skipped and
                ' RESULTS is returned with only IsActive, Fx and FxTension.
                F.MyPile.MyPile.MyPile.Li(0).NonHelicalIndex = F.Index
                'Calculate the coefficients, Update the overall Factor Of Safety, Pass results to the Output Matrix
                PSC.AnalyzeOneStageDeepEX(P3, MyN, MySoils, DS, F.MyPile.MyPile.MyPile, ANPROF.H, RESULTS, BXX, Mymload, TRLOADgroup, True, False, Nothing, DR_Side)
            Catch ex As Exception

            End Try

            Return RESULTS
        End Function
        ''' <summary>
        ''' Like the one-stage version, but uses MULTIPY_PY with the depth analysis turned off. It
        ''' analyses every active stage in turn, taking each stage's DR_Side from the staging of the
        ''' support's wall. Each stage has its own Try, so a failing stage does not stop the later
        ''' ones. RESULTS.FxTension is not sized here.
        ''' </summary>
        Public Shared Function PerformSupportPileAnalysisAllStages(ByRef DS As DesignSection, ByRef F As Support, ByRef MySoils As List(Of Soil), ByRef UseFem As Boolean, ByRef P3 As Project3D_Deep) As HelicalPileResults
            Dim RESULTS As New HelicalPileResults

            Dim nstages As Integer = DS.GetNumberOfStages
            Dim Mymload As LoadGroup = PassLoadsToLoadGroup(F)

            Dim BXX As Boring = DS.BoringAtX(F.X, 0, MySoils, P3.Borings, P3, False)
            Mymload.CalculateAllLoadsAllStages(DS, -1)
            Dim exclude As Integer = -1
            F.MyPileRes.Redim_ResultsNstages(DS.GetNumberOfStages, False, exclude)

            Dim ANPROF As PileAnalysisProfile
            Dim PSC As PileAnalysisCalculator
            Dim TRLOADgroup As TrapLoadGroup
            For i = 0 To DS.GetNumberOfStages
                F.MyPileRes.IsActive(i) = F.IsActive(i)
            Next i

            Mymload.Z = F.Z
            If F.MyPile.MyPile.MyPile.PileInstallMethod = PileInstallMethods.NOT_ASSIGNED_INSTALL Then F.MyPile.MyPile.MyPile.PileInstallMethod = PileInstallMethods.BORED
            ANPROF = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)

            ANPROF.H.LateralAssume.AnalysisType = LateralAnalysisType.MULTIPY_PY
            ANPROF.H.PerformDepthAnalysis = False
            ANPROF.H.LateralAssume.HeadIsFixedForRotation = False
            PSC = New PileAnalysisCalculator
            PSC.OptpasfromFEM = UseFem
            Dim PileDIAMETER As Double = F.MyPile.MyPile.MyPile.GetDiameterBasic(0, DS.ProjectInfo, P3.HelicalAnchors, P3.NonHelicalSections)
            Dim PY As New PYred
            PY.Pred.Add(1)

            ANPROF.H.LateralAssume.PYmult = New LateralPYmult(1) {}
            ANPROF.H.LateralAssume.PYmult(0).P = 1  'does not degrade
            ANPROF.H.LateralAssume.PYmult(0).y = 1 'but increases slowly
            ANPROF.H.LateralAssume.PYmult(1).D = F.Lfix + F.Lfree
            ANPROF.H.LateralAssume.PYmult(1).P = 1  'does not degrade
            ANPROF.H.LateralAssume.PYmult(1).y = 1 'but increases slowly
            ANPROF.H.LateralAssume.UsePYmultipliers = False
            ANPROF.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
            ANPROF.H.LateralAssume.DX(0) = 0.001
            ReDim RESULTS.IsActive(DS.GetNumberOfStages)
            ReDim RESULTS.Fx(DS.GetNumberOfStages)
            For i = 0 To DS.GetNumberOfStages
                RESULTS.IsActive(i) = F.IsActive(i)
                RESULTS.Fx(i) = F.Fx(i)
            Next


            ' WallIndex picks which staging list supplies the per-stage DR_Side. An index out of
            ' range throws inside the Try, and that stage is skipped.
            Dim WA As Integer = F.WallIndex
            For i = 0 To nstages
                If F.IsActive(i) Then
                    Try
                        Dim DR_Side As Integer = DS.Staging(WA).S(i).DR_Side
                        'Calculate the coefficients, Update the overall Factor Of Safety, Pass results to the Output Matrix
                        PSC.AnalyzeOneStageDeepEX(P3, i, MySoils, DS, F.MyPile.MyPile.MyPile, ANPROF.H, RESULTS, BXX, Mymload, TRLOADgroup, True, False, Nothing, DR_Side)
                    Catch ex As Exception

                    End Try
                End If
            Next

            Return RESULTS
        End Function
        ''' <summary>
        ''' Copies the project soils and clones the design section, then clears every wall, support,
        ''' load, train, tunnel and reinforcement from the clone. The clone's stages are aligned
        ''' with the project maximum, and the section is moved to the element's x1, y1 position. It
        ''' then sets each stage's surface and water levels from the project at the element's start
        ''' node and runs the all-stage capacity calculation. The calculation runs with FEM results
        ''' turned on and 2D boring lookup.
        ''' </summary>
        Public Sub CalculatePileCapacityAllStages3D(ByRef F As SupportElement, ByRef DSindex As Integer, ByRef LAT_ANALYSIS_TYPE As Integer, ByRef OPTfromfem As Boolean, ByRef P3 As Project3D_Deep)
            Dim MySoils As New List(Of Soil)
            Soil.CopyArray(P3.Soils, MySoils, False, True)
            Dim DDS As DesignSection = P3.DesignSections(DSindex).Clone(P3)
            Dim nstages As Integer = DDS.GetNumberOfStages
            Dim mxstage As Integer = P3.MaxNumberOfStages
            DDS.WallElements.Clear()
            DDS.Supports.Clear()
            DDS.LineLoads.Clear()
            DDS.MomentLoads.Clear()
            DDS.Trains.Clear()
            DDS.SupportElements.Clear()
            DDS.Surcharges.Clear()
            DDS.PrescribedLoads.Clear()
            DDS.TunnelInstances.Clear()
            DDS.SoilReinforcements.Clear()
            DDS.AdjustStages(mxstage, P3)
            DDS.MoveToProjectXY(F.x1, F.y1, 0)
            If DDS.GetNumberOfWalls > 0 Then
                ' Wall staging entries are removed from the highest index down to 1, so removing
                ' one does not shift the indices still to be removed; only Staging(0) is left.
                For i = DDS.GetNumberOfWalls To 1 Step -1
                    DDS.Staging.RemoveAt(i)
                Next
            End If
            For i = 0 To mxstage
                Dim SurElev As Double = P3.GetSurfaceElevation(F.StartNode.X, F.StartNode.Y, i)
                Dim PWLevel As Double = P3.GetWaterElevation(F.StartNode.X, F.StartNode.Y, i, DDS)
                ' Both Water.Z and Water.Zexc get the same project water level at the start node,
                ' so the water is level on both sides.
                DDS.SetLevelSurface(SurElev, 0, 0, i, i, P3) : DDS.Staging(0).S(i).Water.Z = PWLevel : DDS.Staging(0).S(i).Water.Zexc = PWLevel

            Next i
            ' The parameter is ByRef, so the caller's variable is also set to 0.
            LAT_ANALYSIS_TYPE = 0
            CalculatePileCapacityAllStages(DDS, F, MySoils, LAT_ANALYSIS_TYPE, True, P3, False, False)
        End Sub
    End Class

End Module
