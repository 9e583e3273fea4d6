' Builds and runs the staged nonlinear soil-spring model of a pile group under one footing, then
' post-processes the cap results. CreateModelLORNETIA computes lateral and axial group reduction
' factors for every pile and, for a pile raft, a footing pressure–displacement response. It then
' runs a single-pile analysis on each pile to size its staged result arrays, and finally hands the
' whole group to PerformPYAnalysisPilegroupLORNETIA for the current stage. The two settings
' builders return parallel lists: one per stage for a single pile, or one per pile for a single
' stage. designFootingLORNETIA runs the cap checks and summaries afterwards.
Imports MathNet.Numerics

Imports System.Math

Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_FootingSettlements
Imports System.Windows

Imports HelixPile.MOD_LoadGroup

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Runs one stage of the group model; stage-0 calls also resize the per-pile input and
        ''' result arrays, so stage 0 must be run before any later stage. NodeIndex, ElementIndex,
        ''' sectionIndex and materialIndex are passed by reference into the group analysis, so
        ''' changes it makes reach the caller.
        ''' </summary>
        Public Sub CreateModelLORNETIA(ByRef filename As String, ByRef stg As Integer, ByRef bentid As NodeLORNETIA, ByRef F As Footing, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef OptUsePileProfileSettings As Boolean, ByRef foundationid As Integer, ByRef NodeIndex As Integer, ByRef ElementIndex As Integer, ByRef sectionIndex As Integer, ByRef materialIndex As Integer, ByRef P3 As Project3D_Deep)
            'Purpose: calculate and charecterize PXPY nonlinear elements at various depths along pile plates throughout a footing
            'stg is the stage index
            Dim numstages As Integer = DS.GetNumberOfStages() 'changed to LORNETIA stages
            ' Same value as numstages; it is kept separately only to size the tip-plate stage
            ' arrays.
            Dim totalstages As Integer = DS.GetNumberOfStages()

            ' MaxI is -1 for a footing with no piles, and then the whole body below is skipped.
            Dim MaxI As Integer = F.Piles.Count - 1
            Dim PYredLateralGroup(), PYredLateralGroupYY(), PYDredLateralGroupYY() As MOD_PYred.PYred

            If MaxI >= 0 Then
                'Default values for DS and da_DT
                Dim Default_DS As Double = 0.1
                ' Evaluates to 0.25.
                Dim DEFAULT_da_DT As Double = 1.5 / 6
                Dim DEFAULT_F_F_F As Double = 0.67

                'Default MT vertical factors
                Dim ALAM = 6.0

                Dim pyredRESP As MOD_HelicalPileResults.PYresponse

                ReDim PYredLateralGroup(MaxI)
                ReDim PYredLateralGroupYY(MaxI)
                ReDim PYDredLateralGroupYY(MaxI)
                ' Fills one reduction entry per pile in each array; their Pred members are read
                ' per pile in the Analyze call and in the group analysis.
                CalculatePXPYlateralInteractionFactors(F, PYredLateralGroupYY, PYDredLateralGroupYY, PYredLateralGroup, numstages, ALAM, Default_DS, DEFAULT_da_DT, DEFAULT_F_F_F, DS)

                Dim PZredAxialYY(MaxI), PYDredAxialYY(MaxI) As MOD_PYred.PYred
                ' Axial counterparts, sized MaxI + 1 so that they line up with F.Piles by index.
                CalculatePZaxialInteractiorFactors(F, PZredAxialYY, PYDredAxialYY, numstages, DS, MySoils, P3)

                Dim MyFTsettleCalculator As New FootingSettlementCalculator(2.0)

                ' Stage index fixed at 0, passed both to SetPQresponse and to the group analysis.
                Dim ii As Integer = 0 'index of stage
                Dim maxA As Double = 0.2

                'determine if an active mesh footing load exists
                'if not, apply small value to active load group
                Dim myfx As Double
                Dim applyPH As Boolean = True
                Dim hasfoot As Integer = 0

                'determine if any active footing loads are present
                'if not, assign a small nominal value so there is a soln to the simulation
                If F.TreatAsPileRaft Then
                    Try
                        ' pyredRESP is assigned only for a pile raft; otherwise it reaches the
                        ' group analysis without being set here. An exception inside this block
                        ' leaves it in whatever state it had reached.
                        pyredRESP = MyFTsettleCalculator.SetPQresponse(F, 0, F.x, F.y, MySoils, myfx, maxA, DS, applyPH, hasfoot, ii, 20)

                        'Make sure the pq response has a value
                        Dim hasvalues As Boolean = False
                        For iz = 0 To pyredRESP.P.GetUpperBound(0)
                            If pyredRESP.P(iz) <> 0 Then
                                hasvalues = True
                            End If
                        Next
                        ' An all-zero response is replaced by a three-point curve. ReDim without
                        ' Preserve clears the arrays, so for example P = {0,0,0,0} becomes P =
                        ' {0,0,0.0001} with y = {0,0,1}, which is a tiny nonzero stiffness.
                        If Not hasvalues Then
                            ReDim pyredRESP.P(2)
                            ReDim pyredRESP.y(2)
                            pyredRESP.P(2) = 0.0001
                            pyredRESP.y(2) = 1
                        End If
                    Catch ex As Exception
                        MaxI = MaxI
                    End Try
                End If


                'assign the various analysis proparameters, settings and resultss for the footing analysis
                Dim FTsettings As New List(Of Helical_Analysis_Settings)
                Dim LoadsTrap As New List(Of TrapLoadGroup)
                Dim LoadsMeshGroup As New List(Of LoadGroup)
                Dim HelicalPiles As New List(Of Helical_Pile)
                ' Each pass appends exactly one entry to LoadsMeshGroup, LoadsTrap, HelicalPiles
                ' and FTsettings, so these lists stay indexed in the same order as F.Piles.
                Dim maxN = F.Piles.Count - 1
                For i = 0 To maxN 'calculate for each pile
                    If stg = 0 Then 'if this is the first stage, re-dimension results array equal to max number of stages (b)
                        F.Piles(i).MyPile.MyRes.MyTipPlate.RedimStages(totalstages)
                    End If


                    Dim myProfile As PileAnalysisProfile

                    ' When profiles are off, myProfile keeps its default Nothing and the fallback
                    ' below runs.
                    If OptUsePileProfileSettings Then myProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.Piles(i).MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)

                    If OptUsePileProfileSettings = False Or myProfile Is Nothing Then
                        myProfile = New PileAnalysisProfile(DS.ProjectInfo)
                        myProfile.H = New Helical_Analysis_Settings(DS.ProjectInfo)
                        myProfile.PileInstallMethods.Add(F.Piles(i).MyPile.MyPile.PileInstallMethod)

                        ' The fallback copies stage-0 helical settings, whatever stage is being
                        ' modelled.
                        DS.Stages(0).HelicalSettings.CopyTo(myProfile.H, P3.GeneralInfo) 'default SHOULD be stage 0 unles we become more sophisticated
                    End If

                    'override certian settings

                    myProfile.H.LateralAssume.AnalysisType = LateralResistanceModel.PYcurves 'used for LORNETIA
                    myProfile.H.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                    myProfile.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
                    myProfile.H.PerformSettlementAnalysis = True

                    LoadsMeshGroup.Add(New LoadGroup)
                    LoadsMeshGroup(i).AddLoad(numstages)
                    ' The -1 argument is passed as given to compute the loads for all stages.
                    LoadsMeshGroup(i).CalculateAllLoadsAllStages(DS, -1)

                    LoadsTrap.Add(New TrapLoadGroup)
                    Dim tempPile As New Helical_Pile


                    ' The pile is copied into a fresh Helical_Pile so that the Z change below
                    ' touches only the copy.
                    F.Piles(i).MyPile.MyPile.CopySupport(F.Piles(i).MyPile.MyPile, tempPile, True, True)

                    For k = 0 To tempPile.Li.Count - 1
                        tempPile.Z = F.z 'note that at this time, sine pile is normal, the Zs are all equal
                    Next

                    HelicalPiles.Add(tempPile)
                    FTsettings.Add(myProfile.H)
                    ' Input arrays are sized once on stage 0 and reused as they are by later
                    ' stages.
                    If stg = 0 Then
                        F.Piles(i).MyPile.MyPile.Redim_InputDataNstages(numstages, True)
                    End If
                Next

                Dim FTSim As New PileAnalysisCalculator

                'for LORNETIA, we don't need to analyze the pile for initial cap loads

                EnableLateralPileAnalysis = False
                For pileIndex = 0 To F.Piles.Count - 1
                    Dim nPlates As Integer = F.Piles(pileIndex).MyPile.nPlates
                    If stg = 0 Then
                        F.Piles(pileIndex).MyPile.MyRes.Redim_ResultsNstages(numstages, False, nPlates)
                    End If
                    ' The inclusive bound gives numstages + 1 entries, matching the arrays sized
                    ' just above.
                    For stageIndex = 0 To numstages
                        F.Piles(pileIndex).MyPile.MyRes.IsActive(stageIndex) = F.IsActive(stageIndex)
                    Next
                    Dim MyBoring As Boring = DS.BoringAtX(F.Piles(pileIndex).MyPile.X, 0, MySoils)
                    ' Returns GetNumberOfStages + 1 settings, which is the count stageIndex runs
                    ' through at the Redim_LateralStageResults calls below.
                    Dim FTsettings2 As List(Of Helical_Analysis_Settings) = SetPileGroupHelicalAssumptionsListForFTpile(F.Piles(pileIndex), F, DS, OptUsePileProfileSettings)
                    ' The group reduction factors for this pile index are passed in alongside its
                    ' loads, so the single-pile run reflects its place in the group.
                    FTSim.Analyze(P3, MySoils, DS, DSindex, F.Piles(pileIndex).MyPile.MyPile, FTsettings2, F.Piles(pileIndex).MyPile.MyRes, MyBoring, LoadsMeshGroup(pileIndex),
                                  LoadsTrap(pileIndex), True, PYredLateralGroup(pileIndex).Pred, PYredLateralGroupYY(pileIndex).Pred, PYDredLateralGroupYY(pileIndex).Pred,
                                  PYDredAxialYY(pileIndex).Pred, PZredAxialYY(pileIndex).Pred)

                    'finish
                    F.Piles(pileIndex).MyPile.MyRes.LateralCritical_COMB.DX = 0
                    F.Piles(pileIndex).MyPile.MyRes.LateralCritical_COMB.M = 0
                    F.Piles(pileIndex).MyPile.MyRes.LateralCritical_COMB.Fx = 0


                    If stg = 0 Then
                        ' Preserve keeps any existing stage entries while the array grows to
                        ' numstages + 1.
                        ReDim Preserve F.Piles(pileIndex).MyPile.MyRes.LateralPY(numstages)

                    End If
                    For stageIndex = 0 To numstages
                        If stg = 0 Then
                            ' Both lateral directions get per-stage result storage sized from that
                            ' stage's settings.
                            F.Piles(pileIndex).MyPile.MyRes.Redim_LateralStageResults(F.Piles(pileIndex).MyPile.MyRes.LateralPY(stageIndex), FTsettings2(stageIndex))
                        End If
                        If stg = 0 Then
                            F.Piles(pileIndex).MyPile.MyRes.Redim_LateralStageResults(F.Piles(pileIndex).MyPile.MyRes.LateralPY_YY(stageIndex), FTsettings2(stageIndex))
                        End If
                    Next
                Next
                EnableLateralPileAnalysis = True

                ' On stage 0 the cap mesh results are reset to one fresh entry; later stages keep
                ' it.
                If stg = 0 Then F.CapMeshResults.Clear()

                If stg = 0 Then F.CapMeshResults.Add(New PileCapMeshResults)

                ' Inactive stages skip the group analysis, leaving only the sizing work done
                ' above.
                If F.IsActive(stg) Then
                    Dim FTsettings2 As New List(Of Helical_Analysis_Settings)
                    ' This list has one entry per pile for the current stage, unlike the per-stage
                    ' list used for single piles.
                    FTsettings2 = SetPileGroupHelicalAssumptionsListForFTstage(stg, F, DS, OptUsePileProfileSettings)

                    FTSim.PerformPYAnalysisPilegroupLORNETIA(F, filename, stg, bentid, 0, False, DS, F.Piles, FTsettings2, LoadsMeshGroup, LoadsTrap, PYredLateralGroup, PZredAxialYY, PYDredAxialYY, PYredLateralGroupYY, PYDredLateralGroupYY, pyredRESP, MySoils, MyFTsettleCalculator, maxA, applyPH, hasfoot, ii, foundationid, NodeIndex, ElementIndex, sectionIndex, materialIndex, P3)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Combines the stage displacements and moments of every pile first, then runs the cap
        ''' checks, the 3D graph results, and the critical lateral and cap summaries, in that order.
        ''' </summary>
        Public Sub designFootingLORNETIA(ByRef F As Footing, ByRef DS As DesignSection, ByRef OptUsePileProfileSettings As Boolean, ByRef P3 As Project3D_Deep)

            'assign pile group axial loads from LBCs to individual piles
            SetPileCombinedDXallStages(F.Piles)
            SetCombinedMomentsAllStages(F.Piles)
            CalculatePileCapsAndChecksAllStages(F, DS, OptUsePileProfileSettings, True, P3)

            Set3DgraphCapResults(F)

            SummarizeCriticalLateralPileResultsFooting(F)
            SetCriticalSummaryResults(F.RES.CapSummaryResults, F.CapMeshResults)


        End Sub

        ''' <summary>
        ''' Appends wave or flood trap loads for stage stg to each pile's existing entry in
        ''' LoadsTrap, which must already hold one entry per pile in F.Piles order. Calling it twice
        ''' for the same stage appends the loads twice.
        ''' </summary>
        Public Sub SetTrapLoadsForPileWavesGroupAnalysis(ByRef F As MOD_Footings.Footing, ByRef DS As MOD_DesignSection.DesignSection,
                                                         ByRef stg As Integer, ByRef LoadsTrap As List(Of MOD_DesignSection.TrapLoadGroup))
            'DETERMINE LATERAL WAVE LOADS AT SEABED AND ASSIGN TO LOAD VARIABLE
            If DS.Stages(stg).WaveSettings.DesignMethod > WaveDesignMethod.NONE Or
               DS.Stages(stg).FloodSettings.CalculationMode > FloodAnalysisType.NONE Then
                'Loads to be applied to equivalent piles
                For pileIndex = 0 To F.Piles.Count - 1
                    'calculate equivalent pile loads
                    Dim TrapLoad As TrapLoadGroup = GenerateWaveTrapLoadForLateralAnalysis(F.Piles(pileIndex).MyPile.MyRes.StressPoints(stg), F.Piles(pileIndex).MyPile.MyPile, DS, stg)
                    'assign to AD HOC LoadGroup 
                    LoadsTrap(pileIndex).myLoads.AddRange(TrapLoad.myLoads)
                    ' Combinations are appended together with the loads so that their pairing
                    ' inside the group is kept.
                    LoadsTrap(pileIndex).Combinations.AddRange(TrapLoad.Combinations)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Builds one settings object per stage for one pile, copied from that stage's helical
        ''' settings and forced to p-y curves, settlement on, depth analysis off and wave loads
        ''' ignored.
        ''' </summary>
        Public Function SetPileGroupHelicalAssumptionsListForFTpile(ByRef F As FootingPile, ByRef FT As Footing, ByRef DS As DesignSection, ByRef UseProfiles As Boolean) As List(Of Helical_Analysis_Settings)
            'purpose: create a list of helical pile settings from the pile group methods

            Dim FTsettings As New List(Of Helical_Analysis_Settings)
            Dim tempSetting As Helical_Analysis_Settings
            Dim myProfile As PileAnalysisProfile
            If UseProfiles Then myProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, DS.ProjectInfo)
            ' myProfile is Nothing when profiles are off or none matches the install method, which
            ' sends control to the Else branch.
            If myProfile IsNot Nothing Then
                myProfile.H.LateralAssume.AnalysisType = LateralResistanceModel.PYcurves
                myProfile.H.LateralAssume.HeadIsFixedForRotation = FT.PilesAreFixed
                myProfile.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
                myProfile.H.PerformSettlementAnalysis = True

                For i = 0 To DS.GetNumberOfStages
                    tempSetting = New Helical_Analysis_Settings(DS.ProjectInfo)
                    DS.Stages(i).HelicalSettings.CopyTo(tempSetting, DS.ProjectInfo)
                    tempSetting.LateralAssume.AnalysisType = LateralResistanceModel.PYcurves
                    tempSetting.LateralAssume.HeadIsFixedForRotation = FT.PilesAreFixed
                    tempSetting.PerformSettlementAnalysis = True

                    'override the stage properties (stgX) with profile properties if applicable
                    tempSetting.BearingCapacityFormulation = myProfile.H.BearingCapacityFormulation
                    tempSetting.Shaft_Friction_Method = myProfile.H.Shaft_Friction_Method
                    tempSetting.MyTB.Adhesion_Mode = myProfile.H.MyTB.Adhesion_Mode
                    tempSetting.PerformDepthAnalysis = False

                    tempSetting.LateralAssume.IgnoreWaveLoads = True

                    ' A profile DFRC of zero or less keeps the stage's DFRC. For example, a
                    ' profile value of 0 leaves a stage value of 1.2 unchanged.
                    If myProfile.H.DFRC > 0 Then

                        tempSetting.DFRC = myProfile.H.DFRC

                    End If

                    FTsettings.Add(tempSetting)
                Next

            Else

                ' Same stage copy without profile overrides; SetDefaultDX is applied only to
                ' profiles, not to these copies.
                For i = 0 To DS.GetNumberOfStages
                    tempSetting = New Helical_Analysis_Settings(DS.ProjectInfo)
                    DS.Stages(i).HelicalSettings.CopyTo(tempSetting, DS.ProjectInfo)
                    tempSetting.LateralAssume.AnalysisType = LateralResistanceModel.PYcurves
                    tempSetting.LateralAssume.HeadIsFixedForRotation = FT.PilesAreFixed
                    tempSetting.LateralAssume.IgnoreWaveLoads = True
                    tempSetting.PerformSettlementAnalysis = True
                    tempSetting.PerformDepthAnalysis = False

                    FTsettings.Add(tempSetting)
                Next
            End If

            Return FTsettings

        End Function
        ''' <summary>
        ''' Builds one settings object per pile for stage MyN, each taking the profile that matches
        ''' that pile's install method.
        ''' </summary>
        Public Function SetPileGroupHelicalAssumptionsListForFTstage(ByRef MyN As Integer, ByRef F As Footing, ByRef DS As DesignSection, ByRef UseProfiles As Boolean) As List(Of Helical_Analysis_Settings)
            'purpose: create a list of helical pile settings from the pile group methods

            Dim FTsettings As New List(Of Helical_Analysis_Settings)
            Dim tempSetting As Helical_Analysis_Settings
            Dim myProfile As PileAnalysisProfile
            If UseProfiles Then
                For pileIndex = 0 To F.Piles.Count - 1
                    myProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.Piles(pileIndex).MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, DS.ProjectInfo)
                    ' The fallback profile is copied from the same stage, so its overrides below
                    ' reproduce the stage's own values.
                    If myProfile Is Nothing Then
                        myProfile = New PileAnalysisProfile(DS.ProjectInfo)
                        DS.Stages(MyN).HelicalSettings.CopyTo(myProfile.H, DS.ProjectInfo)
                    End If
                    myProfile.H.LateralAssume.AnalysisType = LateralResistanceModel.PYcurves
                    myProfile.H.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                    myProfile.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
                    myProfile.H.PerformSettlementAnalysis = True
                    tempSetting = New Helical_Analysis_Settings(DS.ProjectInfo)
                    DS.Stages(MyN).HelicalSettings.CopyTo(tempSetting, DS.ProjectInfo)
                    tempSetting.LateralAssume.AnalysisType = LateralResistanceModel.PYcurves
                    tempSetting.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                    tempSetting.PerformSettlementAnalysis = True

                    'override the stage properties (stgX) with profile properties if applicable
                    tempSetting.PerformDepthAnalysis = False
                    tempSetting.BearingCapacityFormulation = myProfile.H.BearingCapacityFormulation
                    tempSetting.Shaft_Friction_Method = myProfile.H.Shaft_Friction_Method
                    tempSetting.MyTB.Adhesion_Mode = myProfile.H.MyTB.Adhesion_Mode
                    If myProfile.H.DFRC > 0 Then

                        tempSetting.DFRC = myProfile.H.DFRC

                    End If
                    FTsettings.Add(tempSetting)
                Next
            Else
                ' Without profiles, every pile gets an identical copy of the stage MyN settings.
                For i = 0 To F.Piles.Count - 1
                    tempSetting = New Helical_Analysis_Settings(DS.ProjectInfo)
                    DS.Stages(MyN).HelicalSettings.CopyTo(tempSetting, DS.ProjectInfo)
                    tempSetting.LateralAssume.AnalysisType = LateralResistanceModel.PYcurves
                    tempSetting.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                    tempSetting.PerformSettlementAnalysis = True
                    tempSetting.PerformDepthAnalysis = False
                    FTsettings.Add(tempSetting)
                Next
            End If
            Return FTsettings
        End Function

    End Class

End Module
