Imports DevExpress.Utils
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_FootingSettlements
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_HelicalPileAnalysis
Imports HelixPile.MOD_PileCapResults
Imports System.Xml.Serialization
Imports DeepEx
Imports DeepEx.DeepExFEM
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.CBino
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Runs the whole cap analysis in order: interaction factors, the raft response,
        ''' single-pile analyses, then the staged or FEM group solve, and finally the cap and pile
        ''' summaries. Stage loops run from 0 to the stage count inclusive.
        ''' </summary>
        Public Sub AnalyzePileCapComplete(ByRef F As Footing, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils As List(Of Soil),
                                             ByRef OptUsePileProfileSettings As Boolean,
                                             ByRef HAsingle As List(Of Helical_Analysis_Settings), ByRef P3 As Project3D_Deep)
            ' Scount and NumstagesS hold the same count. Arrays sized with it hold Scount + 1
            ' stage entries.
            Dim Scount As Integer = DS.GetNumberOfStages
            Dim NumstagesS As Integer = DS.GetNumberOfStages
            Dim nn As Integer = F.Piles.Count - 1
            ' With no piles nn is -1, and only raft treatment can carry the cap. The exit happens
            ' before F.RES.Reset, so earlier results are left as they were.
            If nn < 0 And Not F.TreatAsPileRaft Then
                MsgBox("Treat as a raft option is essential for foundations without piles. Analysis aborted.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' Results are sized for every stage before any stage writes into them.
            F.RES.Reset(NumstagesS)

            '### 1. PXPY REDUCTION FACTORS
            Dim CriticalED As Double = 0.1 ' minimum free head deflection to recalculate Port reduction factor.
            Dim hinc As Double = 0.25
            Dim gam As Double = 0.67
            Dim Dz As Double = 6
            Dim PyRed() As PYred
            Dim PxRedZ() As PYred 'for flow direction
            Dim ped() As PYred

            ' One entry per pile, indexed 0 to nn to match F.Piles. With no piles these arrays are
            ' empty and the per-pile loops below do not run.
            ReDim PyRed(nn), PxRedZ(nn), ped(nn)
            Call CalculatePXPYlateralInteractionFactors(F, PxRedZ, ped, PyRed, Scount, Dz, CriticalED, hinc, gam, DS)
            Dim PzRed() As PYred
            Dim Pzt() As PYred
            ReDim PzRed(nn), Pzt(nn)
            Call CalculatePZaxialInteractiorFactors(F, PzRed, Pzt, Scount, DS, MySoils, P3)

            '### 2. CYCLIC Accumulated Pile-Head Settlements
            Dim FST As New FootingSettlementCalculator(2) 'iterative boussinesq not valid when combined with full mindlin
            ' These backbone settings are fixed here and passed unchanged to both the raft
            ' response and the staged group analysis.
            Dim PilesCalculatePQadmMethods As Integer = 0
            Dim Backbone As Double = 0.2
            Dim PQpointForBackbone As Boolean = True
            Dim PileRaftStageForBackBone As Integer = 0


            '''  2.1 TREAT AS PILE RAFT (not a big deal as Piles supporteing single pile caps have the same head deflection than the pile cap.
            Dim PQresponse As MOD_HelicalPileResults.PYresponse
            Dim ForcePYresponse As Double
            ' PQresponse stays Nothing when the cap is not treated as a raft. Later calls receive it
            ' in that state.
            If F.TreatAsPileRaft Then
                Try
                    PQresponse = FST.SetPQresponse(F, 0, F.x, F.y, MySoils, ForcePYresponse, Backbone, DS, PQpointForBackbone, PileRaftStageForBackBone, PilesCalculatePQadmMethods, 20)
                    Dim PNotZero As Boolean = False
                    For i As Integer = 0 To PQresponse.P.GetUpperBound(0)
                        If PQresponse.P(i) <> 0 Then PNotZero = True
                    Next
                    ' An all-zero curve is replaced by three points: two at (0, 0) from the ReDim,
                    ' and a last point of 0.0001 at displacement 1. This gives the curve a small
                    ' nonzero slope.
                    If Not PNotZero Then
                        ReDim PQresponse.P(2)
                        ReDim PQresponse.y(2)
                        PQresponse.P(2) = 0.0001
                        PQresponse.y(2) = 1
                    End If
                Catch ex As Exception
                    MsgBox("The pile raft response could not be calculated: " & ex.Message & " Analysis aborted.", MsgBoxStyle.Exclamation)
                    Exit Sub
                End Try
            End If


            ''' 2.2 STEP A: Lateral Piles/Caissons can be done together
            Dim InitialHAsingle As New List(Of Helical_Analysis_Settings) 'Helical analysis settings for analysis for each stage. Only assume for start stage are considered for each loading stage from stage 1
            Dim LoadGroup_List1 As New List(Of TrapLoadGroup)
            Dim LoadGroup_List2 As New List(Of LoadGroup)
            Dim HetP1 As New List(Of Helical_Pile)

            ' Items added to LoadGroup_List2, LoadGroup_List1, HetP1 and InitialHAsingle line up
            ' with F.Piles by index. The loops below read them as (i).
            For i As Integer = 0 To F.Piles.Count - 1 ' from i =0 gets lateral assumptions from first stage forall 
                F.Piles(i).MyPile.MyRes.MyTipPlate.RedimStages(NumstagesS)

                '######PROCESSING LATERAL ASSUMPTIONS#########
                Dim ApplicablePAP As PileAnalysisProfile
                If OptUsePileProfileSettings Then
                    ApplicablePAP = PileAnalysisProfile.ReturnApplicableAnalysisProfile(
                            F.Piles(i).MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, DS.ProjectInfo)
                End If
                ' Falls back to a profile copied from stage 0 settings when profiles are turned
                ' off or none matches the pile's install method.
                If Not OptUsePileProfileSettings Or ApplicablePAP Is Nothing Then
                    ApplicablePAP = New PileAnalysisProfile(DS.ProjectInfo)
                    ApplicablePAP.H = New Helical_Analysis_Settings(DS.ProjectInfo)
                    ApplicablePAP.PileInstallMethods.Add(F.Piles(i).MyPile.MyPile.PileInstallMethod)
                    DS.Stages(0).HelicalSettings.CopyTo(ApplicablePAP.H, DS.ProjectInfo)
                End If
                ' Whatever the profile says, the lateral analysis type is forced to 0 and head
                ' rotation fixity is taken from the footing.
                ApplicablePAP.H.LateralAssume.AnalysisType = 0 'override to fully restrained or TOL4
                ApplicablePAP.H.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                ApplicablePAP.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
                ApplicablePAP.H.PerformSettlementAnalysis = True


                '######SETTING LOADINGS TO PILES.##########################
                'Loadgroup_List1 used to set IL load group for single loading group.  
                '(trapload groups not used in the lateral analysis) 
                LoadGroup_List2.Add(New LoadGroup) : LoadGroup_List2(i).AddLoad(Scount)
                LoadGroup_List2(i).CalculateAllLoadsAllStages(DS, -1)

                ' Starts empty. Trap loads are set stage by stage by
                ' SetTrapLoadsForPileWavesGroupAnalysis before the group solve.
                LoadGroup_List1.Add(New TrapLoadGroup)

                Dim NewHetP1 As New Helical_Pile
                F.Piles(i).MyPile.MyPile.CopySupport(F.Piles(i).MyPile.MyPile, NewHetP1, True, True)
                For j As Integer = 0 To NewHetP1.Li.Count - 1
                    NewHetP1.Z = F.z
                Next
                HetP1.Add(NewHetP1)

                InitialHAsingle.Add(ApplicablePAP.H)
                F.Piles(i).MyPile.MyPile.Redim_InputDataNstages(Scount, True)
            Next
            Dim FHC As New PileAnalysisCalculator
            ' Lateral analysis is off only while each pile is analysed on its own. It is switched
            ' back on before the cap stages are built.
            EnableLateralPileAnalysis = False
            ' Piles are flagged non-redundant only when the cap has more than one pile.
            If F.Piles.Count > 1 Then
                For i As Integer = 0 To F.Piles.Count - 1
                    F.Piles(i).MyPile.MyPile.IsNotRedundant = True
                Next
            End If

            For i As Integer = 0 To F.Piles.Count - 1
                'redim results 
                Dim nplates As Integer = F.Piles(i).MyPile.nPlates
                F.Piles(i).MyPile.MyRes.Redim_ResultsNstages(Scount, False, nplates)
                ' Each pile's stage activity copies the footing's, so a stage inactive for the cap
                ' is inactive for all its piles.
                For II As Integer = 0 To Scount
                    F.Piles(i).MyPile.MyRes.IsActive(II) = F.IsActive(II)
                Next
                'call pile analysis.
                Dim CurrentBoring As Boring = DS.BoringAtX(F.Piles(i).MyPile.X, 0, MySoils)
                Dim PileHAlist As List(Of Helical_Analysis_Settings) = SetPileGroupHelicalAssumptionsListForFTpile(F.Piles(i), F, DS, OptUsePileProfileSettings)

                ' Entry i of every reduction-factor array belongs to pile i.
                FHC.Analyze(P3, MySoils, DS, DSindex, F.Piles(i).MyPile.MyPile, PileHAlist, F.Piles(i).MyPile.MyRes, CurrentBoring, LoadGroup_List2(i), LoadGroup_List1(i), True,
                            PyRed(i).Pred, PxRedZ(i).Pred, ped(i).Pred, Pzt(i).Pred, PzRed(i).Pred)

                'Pile result defaults
                F.Piles(i).MyPile.MyRes.LateralCritical_COMB.DX = 0
                F.Piles(i).MyPile.MyRes.LateralCritical_COMB.M = 0
                F.Piles(i).MyPile.MyRes.LateralCritical_COMB.Fx = 0

                ' Preserve keeps any stage results already written while making sure there are
                ' Scount + 1 entries. The next loop needs PileHAlist to have at least Scount + 1
                ' settings.
                ReDim Preserve F.Piles(i).MyPile.MyRes.LateralPY(Scount)
                For Stage As Integer = 0 To Scount
                    F.Piles(i).MyPile.MyRes.Redim_LateralStageResults(F.Piles(i).MyPile.MyRes.LateralPY(Stage), PileHAlist(Stage))
                    F.Piles(i).MyPile.MyRes.Redim_LateralStageResults(F.Piles(i).MyPile.MyRes.LateralPY_YY(Stage), PileHAlist(Stage))
                Next
            Next

            EnableLateralPileAnalysis = True

            ' 2c CAP and soil stress CAP-Settlements , Rotations (STEP B above)
            F.CapMeshResults.Clear() : F.CapMeshResultsDyn.Clear() : F.soilMeshResults.Clear()
            ' Spring reactions get one slot per stage, 0 to Scount.
            For i4 As Integer = 0 To F.RestrainSlabSprings.Count - 1
                ReDim F.RestrainSlabSprings(i4).Rx(Scount)
                ReDim F.RestrainSlabSprings(i4).Ry(Scount)
                ReDim F.RestrainSlabSprings(i4).Rz(Scount)
            Next
            MOD_DeepCalculator.DeepCalculatorSimple.SetSideWallResultsForFooting(DS, F, P3)

            Call CalculateWaveAndFlowPressuresForAllStagesSingleFooting(DS, F, F.RES, P3, True)

            ' Cap side wall pressures are applied only for the staged model, ModelType 0.
            If DS.ModelType = 0 Then
                MOD_DeepCalculator.DeepCalculatorSimple.SetPileCapSideWallPressures(F, DS, P3)
            End If


            F.SlabResults.Clear() : F.ShellCoords.Clear()
            For i3 As Integer = 0 To Scount
                'Add slab results for this analysis stage
                F.CapMeshResults.Add(New PileCapMeshResults) : F.CapMeshResultsDyn.Add(New List(Of PileCapMeshResults))
                F.soilMeshResults.Add(New SoilmeshResults)
                ' Inactive stages keep empty result objects and are not analysed.
                If F.IsActive(i3) Then
                    Dim InitialLateralHA As New List(Of Helical_Analysis_Settings)
                    InitialLateralHA = SetPileGroupHelicalAssumptionsListForFTstage(i3, F, DS, OptUsePileProfileSettings)
                    '#### Alternative Stress Interaction Method---
                    '#### Vertical Stress distribution with wave aproach then Soil Settlements
                    SetTrapLoadsForPileWavesGroupAnalysis(F, DS, i3, LoadGroup_List1)  ' sets trap loads from STRUCTURAL load groups

                    '#### End Settlement Analysis Type Dependent (Wave or Integral) Vertical Stress distribution .
                    '#### Alternative Stress Interaction Method---

                    Select Case DS.ModelType
                        Case 0
                            FHC.PerformPYAnalysisPilegroup(F, i3, DS.Stages(i3).HelicalSettings.LateralAssume.AnalysisType, False, DS,
                                    F.Piles, InitialLateralHA, LoadGroup_List2, LoadGroup_List1, PyRed, PzRed, Pzt, PxRedZ, ped, PQresponse, MySoils, FST,
                                    Backbone, PQpointForBackbone, PileRaftStageForBackBone, PilesCalculatePQadmMethods, P3)
                        ' No per-stage work for the FEM model. It is solved once for all stages
                        ' after this loop.
                        Case 1
                            Exit Select
                    End Select

                End If
            Next
            ' A single FEM call covers stages 0 through Scount.
            If DS.ModelType = 1 Then
                'FEM analysis
                FHC.PerformFEMAnalysisPilegroup(F, 0, Scount, DS.Stages(9).HelicalSettings.LateralAssume.AnalysisType, False, DS,
                            F.Piles, LoadGroup_List2, LoadGroup_List1, PyRed, PzRed, Pzt, PxRedZ, ped, PQresponse, MySoils, FST,
                            Backbone, PQpointForBackbone, PileRaftStageForBackBone, PilesCalculatePQadmMethods)

            End If

            'Combine moments each stage
            Call SetPileCombinedDXallStages(F.Piles)
            Call SetCombinedMomentsAllStages(F.Piles)
            Call CalculatePileCapsAndChecksAllStages(F, DS, OptUsePileProfileSettings, True, P3)
            Call Set3DgraphCapResults(F)

            ' Pile critical results are summarized before the cap summary is set.
            Call SummarizeCriticalLateralPileResultsFooting(F)
            Call SetCriticalSummaryResults(F.RES.CapSummaryResults, F)

        End Sub
        ''' <summary>
        ''' This routine can be used to recalculate the assumptions for a stage that can be modified e.g., axial load factor for stage aggregation, loads, etc
        ''' </summary>
        ''' <param name="F">Active foundation</param>
        ''' <param name="DS">Design section</param>
        ''' <param name="DSindex">Active design section</param>
        ''' <param name="MySoils">List of soils</param>
        ''' <param name="OptUsePileProfileSettings">use pile settings or global settings</param>
        ''' <param name="HAsingle">Helical assumptions for each stage</param>
        ''' <param name="P3">Project 3D.</param>
        Public Sub RunPrerequisitesForFEM(ByRef F As Footing, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils As List(Of Soil),
                                             ByRef OptUsePileProfileSettings As Boolean,
                                             ByRef HAsingle As List(Of Helical_Analysis_Settings), ByRef P3 As Project3D_Deep)
            ' Repeats the setup of AnalyzePileCapComplete: interaction factors, raft response and
            ' single-pile analyses. It does not run the staged or FEM group solve.
            Dim Scount As Integer = DS.GetNumberOfStages
            Dim NumstagesS As Integer = DS.GetNumberOfStages
            Dim nn As Integer = F.Piles.Count - 1

            ' Everything is skipped when the footing has no piles, even if it is treated as a
            ' raft.
            If nn >= 0 Then
                'PXPY REDUCTION FACTORS
                Dim CriticalED As Double = 0.1 ' minimum free head deflection to recalculate Port reduction factor.
                Dim hinc As Double = 0.25
                Dim gam As Double = 0.67
                Dim Dz As Double = 6
                Dim PyRed() As PYred
                Dim PxRedZ() As PYred 'for flow direction
                Dim ped() As PYred

                ReDim PyRed(nn), PxRedZ(nn), ped(nn)
                Call CalculatePXPYlateralInteractionFactors(F, PxRedZ, ped, PyRed, Scount, Dz, CriticalED, hinc, gam, DS)
                Dim PzRed() As PYred
                Dim Pzt() As PYred
                ReDim PzRed(nn), Pzt(nn)
                Call CalculatePZaxialInteractiorFactors(F, PzRed, Pzt, Scount, DS, MySoils, P3)

                '2. second: CYCLIC Accumulated Pile-Head Settlements
                Dim FST As New FootingSettlementCalculator(2) 'iterative boussinesq not valid when combined with full mindlin
                Dim PilesCalculatePQadmMethods As Integer = 0
                Dim Backbone As Double = 0.2
                Dim PQpointForBackbone As Boolean = True
                Dim PileRaftStageForBackBone As Integer = 0


                '#B pile-cap-settl
                Dim PQresponse As MOD_HelicalPileResults.PYresponse
                Dim ForcePYresponse As Double
                ' PQresponse stays Nothing when the cap is not a raft or building the response
                ' throws.
                If F.TreatAsPileRaft Then
                    Try
                        PQresponse = FST.SetPQresponse(F, 0, F.x, F.y, MySoils, ForcePYresponse, Backbone, DS, PQpointForBackbone, PileRaftStageForBackBone, PilesCalculatePQadmMethods, 20)
                        Dim PNotZero As Boolean = False
                        For i As Integer = 0 To PQresponse.P.GetUpperBound(0)
                            If PQresponse.P(i) <> 0 Then PNotZero = True
                        Next
                        ' An all-zero curve becomes three points ending at 0.0001 at displacement
                        ' 1, giving it a small nonzero slope.
                        If Not PNotZero Then
                            ReDim PQresponse.P(2)
                            ReDim PQresponse.y(2)
                            PQresponse.P(2) = 0.0001
                            PQresponse.y(2) = 1
                        End If
                    Catch ex As Exception
                        nn = nn
                    End Try
                End If


                'a.Lateral Piles/Caissons can be done together
                Dim InitialHAsingle As New List(Of Helical_Analysis_Settings) 'Helical analysis settings for analysis for each stage. Only assume for start stage are considered for each loading stage from stage 1
                Dim LoadGroup_List1 As New List(Of TrapLoadGroup)
                Dim LoadGroup_List2 As New List(Of LoadGroup)
                Dim HetP1 As New List(Of Helical_Pile)

                For i As Integer = 0 To F.Piles.Count - 1 ' from i =0 gets lateral assumptions from first stage forall 
                    F.Piles(i).MyPile.MyRes.MyTipPlate.RedimStages(NumstagesS)

                    '######PROCESSING LATERAL ASSUMPTIONS#########
                    Dim ApplicablePAP As PileAnalysisProfile
                    If OptUsePileProfileSettings Then
                        ApplicablePAP = PileAnalysisProfile.ReturnApplicableAnalysisProfile(
                                F.Piles(i).MyPile.MyPile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)
                    End If
                    If Not OptUsePileProfileSettings Or ApplicablePAP Is Nothing Then
                        ApplicablePAP = New PileAnalysisProfile(DS.ProjectInfo)
                        ApplicablePAP.H = New Helical_Analysis_Settings(DS.ProjectInfo)
                        ApplicablePAP.PileInstallMethods.Add(F.Piles(i).MyPile.MyPile.PileInstallMethod)
                        DS.Stages(0).HelicalSettings.CopyTo(ApplicablePAP.H, P3.GeneralInfo)
                    End If
                    ApplicablePAP.H.LateralAssume.AnalysisType = 0 'override to fully restrained or TOL4
                    ApplicablePAP.H.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                    ApplicablePAP.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
                    ApplicablePAP.H.PerformSettlementAnalysis = True


                    '######SETTING LOADINGS TO PILES.##########################
                    'Loadgroup_List1 used to set IL load group for single loading group.  
                    '(trapload groups not used in the lateral analysis) 
                    LoadGroup_List2.Add(New LoadGroup) : LoadGroup_List2(i).AddLoad(Scount)
                    LoadGroup_List2(i).CalculateAllLoadsAllStages(DS, -1)

                    LoadGroup_List1.Add(New TrapLoadGroup)

                    Dim NewHetP1 As New Helical_Pile
                    F.Piles(i).MyPile.MyPile.CopySupport(F.Piles(i).MyPile.MyPile, NewHetP1, True, True)
                    For j As Integer = 0 To NewHetP1.Li.Count - 1
                        NewHetP1.Z = F.z
                    Next
                    HetP1.Add(NewHetP1)

                    InitialHAsingle.Add(ApplicablePAP.H)
                    F.Piles(i).MyPile.MyPile.Redim_InputDataNstages(Scount, True)
                Next
                Dim FHC As New PileAnalysisCalculator
                ' Lateral analysis is switched off during the single-pile runs and back on at the
                ' end of this block.
                EnableLateralPileAnalysis = False
                If F.Piles.Count > 1 Then
                    For i As Integer = 0 To F.Piles.Count - 1
                        F.Piles(i).MyPile.MyPile.IsNotRedundant = True
                    Next
                End If

                For i As Integer = 0 To F.Piles.Count - 1
                    'redim results 
                    Dim nplates As Integer = F.Piles(i).MyPile.nPlates
                    F.Piles(i).MyPile.MyRes.Redim_ResultsNstages(Scount, False, nplates)
                    For II As Integer = 0 To Scount
                        F.Piles(i).MyPile.MyRes.IsActive(II) = F.IsActive(II)
                    Next
                    'call pile analysis.
                    Dim CurrentBoring As Boring = DS.BoringAtX(F.Piles(i).MyPile.X, 0, MySoils)
                    Dim PileHAlist As List(Of Helical_Analysis_Settings) = SetPileGroupHelicalAssumptionsListForFTpile(F.Piles(i), F, DS, OptUsePileProfileSettings)

                    FHC.Analyze(P3, MySoils, DS, DSindex, F.Piles(i).MyPile.MyPile, PileHAlist, F.Piles(i).MyPile.MyRes, CurrentBoring, LoadGroup_List2(i), LoadGroup_List1(i), True,
                                PyRed(i).Pred, PxRedZ(i).Pred, ped(i).Pred, Pzt(i).Pred, PzRed(i).Pred)

                    'Pile result defaults
                    F.Piles(i).MyPile.MyRes.LateralCritical_COMB.DX = 0
                    F.Piles(i).MyPile.MyRes.LateralCritical_COMB.M = 0
                    F.Piles(i).MyPile.MyRes.LateralCritical_COMB.Fx = 0

                    ' Preserve keeps existing stage results while ensuring there are Scount + 1
                    ' lateral entries.
                    ReDim Preserve F.Piles(i).MyPile.MyRes.LateralPY(Scount)
                    For Stage As Integer = 0 To Scount
                        F.Piles(i).MyPile.MyRes.Redim_LateralStageResults(F.Piles(i).MyPile.MyRes.LateralPY(Stage), PileHAlist(Stage))
                        F.Piles(i).MyPile.MyRes.Redim_LateralStageResults(F.Piles(i).MyPile.MyRes.LateralPY_YY(Stage), PileHAlist(Stage))
                    Next
                Next

                EnableLateralPileAnalysis = True
            End If

        End Sub
    End Class


End Module
