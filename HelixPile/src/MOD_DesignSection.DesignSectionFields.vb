' Holds the state of one design section as public fields and gives indexed access to its per-wall
' staging. Staging keeps one StageHolder per wall: index 0 is the base wall and index 1 the right
' wall. Each holder carries its own stage list, water, wall instance and wall results, and the
' accessors below return items from that list directly. Counts that these methods return or accept
' are last indices (count minus one), and the stage count is always read from wall 0, so
' RedimPreserveStaging and the MultCode methods walk every wall to keep the stage lists in step.
' Staging must hold at least one wall with at least one stage before any accessor runs.
Imports DevExpress
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports System.Runtime.InteropServices
Imports System.Drawing.Graphics
Imports HelixPile.MOD_StageClass
Imports DevExpress.XtraReports.UI
Imports DeepEx
Imports HelixPile.MOD_SoilZone
Imports HelixPile.MOD_WallHoopAction
Imports OpenTK
Imports GeometryLibNet
Partial Module MOD_DesignSection
    Partial Public Class DesignSection

        Public TagManager As New MOD_DesignSectionTagManager.DesignSectionTagManager

        Public Nstages As Integer
        Public StageCur As Integer  ' current stage being changed by transform vectors
        Public CalculationState As Integer
        Public ProjectInfo As New MODprojectInfo.ProjectInformation
        Public MyInfo As New MODprojectInfo.ProjectInformation
        Public GlobalXY As New MODgraphs.GraphSetting

        Public SurfaceSettings() As MODgraphs.DataSeriesSettings ' surface line settings contains all the styles for plotting and tables
        Public WaterSettings() As MODgraphs.DataSeriesSettings
        Public LayerLineSettings() As MODgraphs.DataSeriesSettings

        ''' <summary>
        ''' One StageHolder per wall. Stages and the parameterless Water read index 0. Index 1 is
        ''' the wall that StagesR reads and that AddRightWall creates. Each holder's S list is
        ''' indexed by stage number from 0 to GetNumberOfStages.
        ''' </summary>
        Public Staging As New List(Of MOD_StageHolders.StageHolder)

        'use right wall?
        Public DontUseWalls As Boolean = True
        Public UseRightWall As Boolean
        Public UseSprings As Boolean
        Public UseFEM_DeepEX As Boolean
        Public PerformFEMinclinometerMatching As Boolean = False
        Public RunFromLastStage As Boolean = False

        Public femInteractorSYS As Object

        Public MeshDiscritization As Integer = 1
        Public FEMcombinealgorithms As Integer = 1
        Public AlgorithmicMethod As Integer

        Public FEMenableK0Conditions As Boolean = True


        Public LineLoads As New List(Of MOD_LineLoads.LineLoad)
        Public MomentLoads As New List(Of MOD_MomentLoads.MomentLoad)
        Public PrescribedLoads As New List(Of MOD_PrescribedConditions.PrescribedLoad)

        Public Surcharges As New List(Of MOD_StripSurcharges.Surcharge)

        Public SlopeSR() As MOD_SlopeStabl.SlopeSearch
        Public PileSupports As New List(Of MOD_PileClass.Pile)
        Public Trains As New List(Of MOD_TrainLoads.TrainTrackLoad)

        Public Supports As New List(Of MOD_Supports.Support)
        Public WaleBeams As New List(Of MOD_WaleBeams.WaleBeam)
        Public SupportElements As New List(Of MOD_SupportElement.SupportElement)
        Public IgnoreSupportElementChecks As Boolean = False
        Public ReqWall() As MOD_Walls.Wall
        Public ReqWall_IsDetermined() As Boolean

        Public DEEP_RED As New MOD_Redesign.DEEP_Redesign
        Public MySteelCode As Integer   ' steel section code used in design of supports
        Public MySupportSteelCodeALL As Integer
        Public MySupportSteelCodeULT As Integer
        Public UseServiceConcreteCodeIfApplicable As Boolean


        Public BuildingUsed(,) As Boolean

        Public FootingUsed(,) As Boolean


        Public SteelCodeIndex As Integer
        Public ConcCodeIndex As Integer
        Public TimberCodeIndex As Integer
        Public MySupportConcCodeALL As Integer
        Public MySupportConcCodeULT As Integer

        Public BoringIndex As Integer
        Public SPTindex As Integer
        Public Auto_Redesign_Supports As Boolean
        Public Auto_Redesign_Wall As Boolean
        Public Auto_SoilKp As Boolean
        Public Auto_Redesign_Toe As Boolean
        Public Auto_SoilKp_Caquot As Boolean
        Public Auto_SoikKo_Paratie As Boolean
        Public PARATIE_Mesh As Double
        Public PARATIE_Iterations As Integer
        Public STAT_nITER As Integer
        Public STAT_Confidence As Double

        Public STAT_Use As Boolean
        Public STAT_AutoSTRconfidence As Boolean

        Public UseConventional As Boolean
        Public UseSlopeFSforClough As Boolean
        Public STRmax As Double



        Public ControlESP As Boolean

        Public UseSoilBonds As Boolean     ' bonds between soil interfaces are implemented if true

        Public TabContainer As TabPage
        Public SizeStandard As Integer

        Public CopyParatieDirectory As Boolean

        Public MAT_Changes As New List(Of MOD_Materials.MaterialChange)
        Public AutoTiebackMethod As Integer
        Public AutoTiebackZuser As Double

        Public UseActualKpEquationsInParatie As Boolean

        Public MyWarnings As New List(Of MOD_Warnings.Warning)

        Public UpdateBitmapsNow As Boolean 'include in serialization
        Public UpdateDetectionPathsNow As Boolean

        Public StackDiagramsTypeL As Integer
        Public StackDiagramsTypeR As Integer

        Public LinkToDesignSection As Boolean   ' if true, soil parameters from design section instead of project ot project.projectInstance (same applies to water code.  
        Public LinkIndex As Integer    ' Index of design section to which parameters are being linked

        Public DoNotLinkAnalysisType As Boolean   ' not used
        Public DoNotLinkWallFriction As Boolean = False

        Public IncludeInReport As Boolean   ' include design section in report
        Public UseLoadCombination As Boolean
        Public LoadCombinationIndex As Integer

        Public OptionSolveUntilStage As Boolean
        Public OptionSolveUntilStageNumber As Integer

        Public DoNotPerformStructuralDesign As Boolean   ' Not used
        Public ExamineHighSeismicReinfRequire As Boolean
        Public UseOnlySteelForSecantPileShearCheck As Boolean ' not used
        Public Crack_AllowWidth_ShortTerm As Double
        Public Crack_AllowWidth_LongTerm As Double

        ' soil nails included in design section instead of project for paratie analysis

        Public SoilNails As New List(Of MOD_SlopeStabl.SoilNail)
        Public AllowMultipleWallBeams() As Boolean ' for display
        Public WallElements As New List(Of MOD_WallElements.WallElement)

        Public UseCustomLineMode As Boolean  ' Not used
        Public LayerLines As New List(Of ModBorings.SurfaceLine)
        Public PorePressureLines As New List(Of ModBorings.SurfaceLine)

        Public UserDrivingSide As Boolean

        Public ProblemType As Integer

        Public OptionNoTension As Boolean ' can L-Pile use tension?


        Public CustomSoilLineTablePosition As Integer = -1
        Public UseCustomResultAxisElevation As Boolean  ' Not used
        Public CustomAxisElevationDifference As Double  ' Not used

        Public UpdateSuAtEveryStage As Boolean

        Public Soil_Equation As New MOD_Soil_Equations.Soil_Equations

        Public UseCNmethodForSupportStiffness As Boolean

        Public StoreMSELEMsearches As Boolean = False

        Public Results As New MOD_OtherResults.OtherDeepEXresults

        Public ModelOptOptions As New MOD_ModelOptimizer.ModelOptimizer
        Public OptUseDistributionSVEImpactApproachLEM As Integer = 3
        Public BaseShearDistributionApproach As Integer = 0
        Public GravityWallDistributionImpactApproachLEM As Integer = 3

        Public FE_RefineMeshSurfaces As Boolean  'unused
        Public FE_MeshRefineMent As Double = -1.0F

        Public FE_TensionCutoffMode As Integer = 1
        Public FE_HardeningSoil_Solution As Integer = 0

        Public FE_UserdefinedMesh As Boolean = False

        Public FE_soilmeshDL As Double = 2.0F
        Public FE_wallmeshN As Double = 10
        Public FE_supportmeshN As Double = 6

        Public FE_UseMinimumCohesion As Boolean = True
        Public FE_MinCohesion As Double = 0.0F

        Public ConsiderSOEeffectOnFootingPiles As Boolean = True
        Public SOEfactorOnFootingPiles As Double = 0.5

        Public NL_ANALYSIS_TYPE As Integer = NL_ANALYSIS_TYPE_STANDARD
        Public Const NL_ANALYSIS_TYPE_STANDARD = 0
        Public Const NL_ANALYSIS_TYPE_CN = 1


        Public TunnelInstances As New List(Of MOD_Tunnels.TunnelInstance)
        Public SlopeStageAssumptions As New List(Of MOD_SlopeStabilityStage.SlopeStabilityStageAssumptions)
        Public TunnelSettlementResults As New List(Of MOD_TunnelSettlementCalcs.TunnelSettlementResults2D)
        Public FemSurfaceSettlementResults As New List(Of MOD_TunnelSettlementCalcs.TunnelSettlementResults2D)


        Public FmaxComp As Double ' maximum tension in tieback for section (design controlling)
        Public RmaxComp As Double ' maximum reaction at support for section (design controlling)
        Public FmaxTension As Double
        Public RmaxTension As Double
        Public RATmaxTension As Double
        Public RATmaxCompression As Double
        Public iCritComp As Integer
        Public iCritTen As Integer
        ''' <summary>
        ''' These two critical indices start at -1, which lies outside every list index, while the
        ''' other critical indices above start at 0.
        ''' </summary>
        Public iCritFoot As Integer = -1
        Public iCritFTpile As Integer = -1
        Public RmaxComp_PY As Double, YmaxComp_PY As Double    'upper index of maximum compression at support
        Public RallComp_PY As Double, YallComp_PY As Double    'lowest index of maximum compression at support
        Public Mmax As Double, Rmax As Double, FSslope As Double

        Public TorqueFactorProfile As Integer
        Public PerformTorqueAnalysis As Boolean
        Public CPTindex As Integer = -1
        Public Footings As New List(Of MOD_Footings.Footing)
        Public SoilZones As New List(Of MOD_SoilZone.SoilZone)

        '3/31/2016
        Public EmbankmentEffectOnPiles As Integer = EmbankmentEffect_Elasticity

        ''' <summary>
        ''' Codes for EmbankmentEffectOnPiles; the field defaults to the elasticity code 0, and -1
        ''' is the ignored setting.
        ''' </summary>
        Public Const EmbankmentEffect_Ignored = -1
        Public Const EmbankmentEffect_Elasticity = 0

        Public Inclino As New List(Of Object)
        Public InclinoMomentFits As New List(Of Object)
        Public MyPlotDate As Date

        '11/10/2016
        Public Soil_Changes As New List(Of MOD_SoilChanges.SOIL_CHANGE)
        Public StoneColumns As New List(Of MOD_StoneColumn.StoneColumn)

        '11/22/2016
        Public EquationInclude As New MOD_Reports.DeepEXequationOptions
        '2/19/2017
        Public MeshRefinements As New List(Of MOD_MeshZone.MeshZone)

        '5/6/2017
        Public SPTC_LaggingMode As Integer = SPTC_LaggingMode_EXC

        ''' <summary>
        ''' Values for SPTC_LaggingMode, running from 0 to 2; the field defaults to EXC, which is 1.
        ''' </summary>
        Public Const SPTC_LaggingMode_FULL = 0
        Public Const SPTC_LaggingMode_EXC = 1
        Public Const SPTC_LaggingMode_EXC_MinusDepth = 2

        Public SPTC_LaggingCheckDepthIncrease As Double = 0

        '5/6/2017
        Public SPTC_FS_MODE As Integer = SPTC_FS_MODE_DS
        ''' <summary>
        ''' Values for SPTC_FS_MODE, which defaults to DS (0). The two factors that follow start at
        ''' 1.4 for the standard case and 1.0 for the extreme case.
        ''' </summary>
        Public Const SPTC_FS_MODE_DS = 0
        Public Const SPTC_FS_MODE_USER = 1
        Public SPTC_FS_STANDARD As Double = 1.4
        Public SPTC_FS_EXTREME As Double = 1.0
        '9/18/2017
        Public PileAbutmentPileMODE As Integer = PileAbutmentPileMODE_DEFAULT

        ''' <summary>
        ''' Values for PileAbutmentPileMODE, which defaults to DEFAULT (0).
        ''' </summary>
        Public Const PileAbutmentPileMODE_DEFAULT = 0
        Public Const PileAbutmentPileMODE_ULT = 1
        Public MSEwalls() As MOD_MSE.MSEwall
        '10/26/2020
        Public SoilNailFacings As New List(Of MOD_SlopeStabl.SoilNailFacing)


        '3/17/2021
        Public SoilReinforcements As New List(Of MOD_SoilReinforcement.SoilReinforcement)

        '3/18/2021
        Public ShapeType As Integer

        '6/3/2021
        Public ExcavationLength As Double
        '6/14/2021 wall hoop forces
        Public IgnoreWallHoopAction As Boolean = False

        Public HeelBlocks As New List(Of MOD_HeelBlocks.HeelBlock)

        '9/13/2021
        Public EQ_SeismicModeTwoWalls As Integer
        Public OptUseDistributionSurchargeApproachLEM As Integer

        Public Const SurchargeMethod_NYCDEP = 7
        Public Const SurchargeMethod_AREMA = 8
        Public Const SurchargeMethod_Wedge = 9
        Public SuProfileTags As New List(Of String)  'will return one for each surface line
        Public UseActiveFactorBelowExcavation As Boolean 'to be removed
        Public MyPlanDetect As New MOD_NewDrawingFunctions.DetectionPath

        Public ConsequenceIndex As Integer = -1

        Public BridgeAnalysis As New BridgeAnalysis

        Public systematicFEMmodel As systematicFEMmodel3D

        Public meshrefinement As Integer = 2
        Public userMesh As Boolean = False
        Public meshNpilePY As Integer = 50 ' added 4/3/2023
        Public meshNpileFEM As Integer = 12
        Public meshSoilFEM As Double = 4.0F
        Public meshraftFEM As Double = 1.0F

        Public DaldaDexanalysisMode As Integer = 0
        Public UseDefaultPileAnalysisProfiles As Boolean = False
        Public ViewY As Double
        Public ViewWidth As Double = 2.0F

        Public HydFractureLines As New List(Of MOD_SubwayAlignment.SubwayAlignment)    'hydraulic fracture lines (plan view)
        Public HydFractureRES As New List(Of MOD_MicroTunnelHYDcalculator.HYDfractureStageResultHolder)
        Public HydCalcSettings As New MOD_MicroTunnelHYDcalculator.MicroTunnelHydraulicFractureCalculator
        Public UnsatResults As New List(Of MOD_UnsaturatedAnalysisSettings.UnsaturatedResults)


        '6/14/2023 pile cap analysis results
        Public PileCapPileSummary As MOD_HelicalPileResults.FootingPileSummary

        ''' <summary>
        ''' Has no initializer, so a new section starts at 0, the value of ModelType_PY declared
        ''' below.
        ''' </summary>
        Public ModelType As Integer

        Public Const ModelType_PY = 0
        Public Const ModelType_FEM = 1

        Public currentDynaStep As Integer = -1
        Public showSoilFEM As Boolean = True
        Public userscale As Double = 1.0

        Public DCP_Index As Integer = -1

        ''' <summary>
        ''' Field initializers run before this body, so the -1 given where
        ''' CustomSoilLineTablePosition is declared is replaced by 3 in every new section; the other
        ''' fields keep their declared defaults.
        ''' </summary>
        Public Sub New()
            CustomSoilLineTablePosition = 3
        End Sub


        ''' <summary>
        ''' Returns the last stage index, not the count: five stages in wall 0 give 4. Only wall 0
        ''' is read, so every wall is expected to carry the same number of stages, and an empty
        ''' Staging list throws at the indexer.
        ''' </summary>
        Public Function GetNumberOfStages() As Integer

            Return Staging(0).S.Count - 1

        End Function

        ''' <summary>
        ''' Returns the last wall index: 0 for a section with only the base wall, 1 once
        ''' AddRightWall has run.
        ''' </summary>
        Public Function GetNumberOfWalls() As Integer

            Return Staging.Count - 1

        End Function

        ''' <summary>
        ''' This overload reads the base wall's water. The overloads below pick a wall, or a wall
        ''' and a stage for per-stage water data.
        ''' </summary>
        Public Function Water() As MODwater.GroundWater

            Return Staging(0).Water

        End Function

        Public Function Water(ByRef Windex As Integer) As MODwater.GroundWater

            Return Staging(Windex).Water

        End Function

        Public Function Water(ByRef Windex As Integer, ByRef MyN As Integer) As MODwater.GroundWaterStageData

            Return Staging(Windex).S(MyN).Water

        End Function

        Public Function MyWall(ByVal Windex As Integer) As MOD_WallResults.WallInstance

            Return Staging(Windex).MyWall

        End Function

        ''' <summary>
        ''' Maps a wall holder to the project-level wall section through the holder's MyWallIndex,
        ''' so P3.WallSections has to be indexed the same way; the result comes back typed as
        ''' Object.
        ''' </summary>
        Public Function GetWallSection(ByVal Windex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Object

            Return P3.WallSections(Staging(Windex).MyWall.MyWallIndex)

        End Function

        Public Function WallResult(ByVal Windex As Integer) As MOD_WallResults.WallResults

            Return Staging(Windex).Wres

        End Function

        ''' <summary>
        ''' Stage lookups without a wall index always go to wall 0; StagesR below is the fixed
        ''' lookup for wall 1.
        ''' </summary>
        Public Function Stages(ByRef MyN As Integer) As MOD_StageClass.Stage

            Return Staging(0).S(MyN)

        End Function

        ''' <summary>
        ''' Returns wall 0's own list rather than a copy, so adding or removing through it changes
        ''' the base wall's staging directly.
        ''' </summary>
        Public Function Stages() As List(Of MOD_StageClass.Stage)

            Return Staging(0).S

        End Function

        Public Function BaseWallIsActive(ByRef Windex As Integer, ByRef MyN As Integer) As Boolean

            Return Staging(Windex).S(MyN).BaseWallIsActive

        End Function

        ''' <summary>
        ''' Reads wall 1 only, so it throws when the section has no right wall.
        ''' </summary>
        Public Function StagesR(ByRef MyN As Integer) As MOD_StageClass.Stage

            Return Staging(1).S(MyN)

        End Function

        Public Function MyWallIndex(ByRef Windex As Integer) As Integer

            Return Staging(Windex).MyWall.MyWallIndex

        End Function

        Public Function RT_Wal(ByRef Windex As Integer) As MOD_RT_WALL.RT_Wall

            Return Staging(Windex).RT_Wal

        End Function

        Public Function UseRT_Wall(ByRef Windex As Integer) As Boolean

            Return Staging(Windex).MyWall.UseRT_Wall

        End Function

        Public Function MyRT_WallIndex(ByRef Windex As Integer) As Integer

            Return Staging(Windex).MyWall.MyRT_WallIndex

        End Function

        ''' <summary>
        ''' Returns the left wall of the first pair of neighbouring walls whose X values bracket x,
        ''' ends included, with points left of the first wall counted as wall 0 and points past the
        ''' last wall as the last wall; the walk assumes wall X grows with index. With walls at X =
        ''' 0, 5, 10: x = -3 gives 0 at the first test, x = 5 gives 0, x = 7 gives 1 when compared
        ''' with X = 10, and x = 12 gives 2.
        ''' </summary>
        Public Function GetWallIndexAtX(ByRef x As Double) As Integer
            Dim iw As Integer, nW As Integer
            nW = Me.GetNumberOfWalls()
            For iw = 0 To nW
                If x <= Staging(iw).MyWall.X Then
                    Return iw
                End If
                If iw < nW Then
                    If x <= Staging(iw + 1).MyWall.X Then
                        Return iw
                    End If
                Else
                    If x > Staging(iw).MyWall.X Then
                        Return iw
                    End If

                End If
            Next
            ' Reached only when no comparison succeeds, such as for a NaN x, or when Staging is
            ' empty and the loop never runs.
            Return 0
        End Function

        ''' <summary>
        ''' SetNumberOfWalls takes a last index, so 1 means two holders; a section that already has
        ''' more walls is trimmed back to two before ADD_RIGHTWALL receives the stage lists of both
        ''' walls.
        ''' </summary>
        Public Sub AddRightWall(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim i1 As Integer
            i1 = 1
            Me.SetNumberOfWalls(i1)
            DeepCommandCenter.ADD_RIGHTWALL(Staging(0).S, Staging(1).S, ProjectInfo, Me, P3)

        End Sub


        ''' <summary>
        ''' Copies per-wall spacing values into each wall's results. A regular wall takes S, Sact,
        ''' Spass and Swater from the WSEC entry at its MyWallIndex. An RT wall starts at 1.0 for
        ''' all four; when its GeneralType is 1, it uses SpaceH with the active and passive values
        ''' capped at it, and WidthH for water.
        ''' </summary>
        Public Sub SetWallResultSpacings(ByRef WSEC() As MOD_Walls.Wall)
            Dim dW As Integer, nW As Integer
            Dim i As Integer

            nW = Me.GetNumberOfWalls()
            For i = 0 To nW
                ' An exception on one wall is dropped and the loop goes on with the next, so that
                ' wall keeps whatever values were set before the failure.
                Try
                    If Me.Staging(i).MyWall.UseRT_Wall = False Then
                        dW = Staging(i).MyWall.MyWallIndex
                        Staging(i).Wres.S = WSEC(dW).S
                        Staging(i).Wres.Sact = WSEC(dW).Sact
                        Staging(i).Wres.Spass = WSEC(dW).Spass
                        Staging(i).Wres.Swater = WSEC(dW).Swater
                    Else
                        Staging(i).Wres.S = 1.0F
                        Staging(i).Wres.Sact = 1.0F
                        Staging(i).Wres.Spass = 1.0F
                        Staging(i).Wres.Swater = 1.0F
                        If Staging(i).RT_Wal.GeneralType = 1 Then
                            ' Example: SpaceH = 2, Sact = 3, Spass = 1.5 gives S = 2, Sact = 2 and
                            ' Spass = 1.5.
                            Staging(i).Wres.S = Staging(i).RT_Wal.SpaceH
                            Staging(i).Wres.Sact = Math.Min(Staging(i).RT_Wal.Sact, Staging(i).RT_Wal.SpaceH)
                            Staging(i).Wres.Spass = Math.Min(Staging(i).RT_Wal.Spass, Staging(i).RT_Wal.SpaceH)
                            Staging(i).Wres.Swater = Staging(i).RT_Wal.WidthH
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
            Return
        End Sub

        Public Sub SetNumberOfWalls(ByRef nW As Integer)
            SetNumberOfWalls(nW, Staging)

        End Sub

        ''' <summary>
        ''' nW is the last index wanted, not a count. An empty list first gets one holder. Extra
        ''' holders are cut from the end, and missing ones are appended as new StageHolder objects
        ''' rather than copies of existing walls. For example, going from three holders (last index
        ''' 2) to nW = 0 removes the two at positions 1 and 2.
        ''' </summary>
        Public Sub SetNumberOfWalls(ByRef nW As Integer, ByRef S As List(Of MOD_StageHolders.StageHolder))
            'changes Staging to include different number of stages
            Dim j As Integer
            Dim nW1 As Integer
            nW1 = S.Count - 1
            If nW <> nW1 Then
                If nW1 < 0 Then
                    Dim myNewWall As New MOD_StageHolders.StageHolder
                    S.Add(myNewWall)
                    nW1 = 0
                End If

                If nW < nW1 Then
                    S.RemoveRange(nW + 1, nW1 - nW)
                Else
                    For j = (nW1 + 1) To nW
                        Dim myNewWall As New MOD_StageHolders.StageHolder
                        S.Add(myNewWall)
                    Next
                End If
            End If
        End Sub

        Public Sub RedimPreserveStaging(ByVal nST As Integer)
            RedimPreserveStaging(nST, Staging)
        End Sub

        ''' <summary>
        ''' Resizes the stage list of every wall to the same last index, passing each wall's
        ''' position so that a default first stage can be built for that wall.
        ''' </summary>
        Public Sub RedimPreserveStaging(ByVal nST As Integer, ByRef S As List(Of MOD_StageHolders.StageHolder))
            For iw = 0 To S.Count - 1
                RedimPreserveStaging(nST, S(iw).S, iw)
            Next

        End Sub

        ''' <summary>
        ''' nST is the last stage index wanted. An empty list first receives one stage set up by
        ''' SetDefaultStageMethods for this wall, and surplus stages are cut from the end.
        ''' </summary>
        Public Sub RedimPreserveStaging(ByVal nST As Integer, ByRef ST As List(Of Stage), ByRef iW As Integer)
            Dim nStp1 As Integer
            nStp1 = ST.Count - 1
            If nStp1 < 0 Then
                Dim j As Integer = 0
                Dim myStage As New Stage
                myStage.SetDefaultStageMethods(Me, j, iW)
                ST.Add(myStage)
                nStp1 = 0
            End If

            If nST <> nStp1 Then
                If nST < nStp1 Then
                    ST.RemoveRange(nST + 1, nStp1 - nST)
                Else
                    ' nStp1 is not advanced inside this loop, so every added stage copies the
                    ' stage that was last before growing. Going from two stages to nST = 3 adds
                    ' Stage 2 and Stage 3, both copied from stage 1.
                    For i = nStp1 + 1 To nST
                        Dim myStage As New Stage
                        ' If Copy fails, the new stage is still added, holding a fresh Stage's
                        ' defaults plus the name set below.
                        Try
                            ST(nStp1).Copy(myStage, True, True, True, False)
                        Catch ex As Exception

                        End Try
                        myStage.Name = "Stage " & i
                        ST.Add(myStage)
                    Next
                End If
            End If
        End Sub


        ''' <summary>
        ''' Reads the soil-code case of the first slope search and, for soil code CODE1, applies
        ''' that case's tieback settings to SlopeSR(0) only. Each of the two settings is asked about
        ''' in a Yes/No box when ASKB is True and applied without asking otherwise. Answering No
        ''' leaves that setting unchanged.
        ''' </summary>
        Public Sub SlopeApplySlopeCaseTiebackShearFactors(ByRef CODE1 As Integer, Optional ByRef ASKB As Boolean = True)

            Dim tiebackCode As Integer = SlopeSR(0).SoilCode_Case

            ' Shear factor: Yes turns on the base-shear increase for tiebacks and copies the
            ' code's factor into the search.
            If SoilCodes(CODE1).S(tiebackCode).UseSlopeFactorForTiebackShear Then
                Dim useOnAll As Boolean
                If ASKB Then
                    Dim ans As Integer
                    ans = MsgBox("Design approach for slope stability assumes that shear on slices induced by ground anchor normal force is adjusted by a factor of " & Math.Round(SoilCodes(CODE1).S(tiebackCode).SlopeFactorForTiebackShear, 3) & vbNewLine &
                                 "Would you like to use these settings (recommended)?",
                                 MsgBoxStyle.YesNo, ModMain.MyProgName & ":  Slope analysis options")
                    If ans = MsgBoxResult.Yes Then
                        useOnAll = True
                    End If
                Else
                    useOnAll = True
                End If
                If useOnAll Then
                    SlopeSR(0).Option_IncreaseBaseShearDueToTiebacks = True
                    SlopeSR(0).UseFactorForTiebackShear = True
                    SlopeSR(0).FactorTiebackShear = SoilCodes(CODE1).S(tiebackCode).SlopeFactorForTiebackShear
                End If
            End If

            Dim ignoreOnAll As Boolean = False

            ' Skipped when the search already ignores the tieback normal force at the wall, so the
            ' user is not asked about a setting that is already in place.
            If SoilCodes(CODE1).S(tiebackCode).IgnoreNormalTiebackAtWall And Not (SlopeSR(0).IgnoreTiebackNormalAtWall) Then

                If ASKB Then
                    Dim ans As Integer
                    ans = MsgBox("Design approach for slope stability ignores vertical force induced by ground anchor on wall slice." & Math.Round(SoilCodes(CODE1).S(tiebackCode).SlopeFactorForTiebackShear, 3) & vbNewLine &
                                 "Would you like to use these settings (recommended)?",
                                 MsgBoxStyle.YesNo, ModMain.MyProgName & ":  Slope analysis options")
                    If ans = MsgBoxResult.Yes Then
                        ignoreOnAll = True
                    End If
                Else
                    ignoreOnAll = True
                End If
                If ignoreOnAll Then
                    SlopeSR(0).IgnoreTiebackNormalAtWall = True
                End If
            End If

        End Sub

        ''' <summary>
        ''' Replaces every stage's MultCode list, on every wall, with one enabled entry. The index
        ''' is clamped at 0, so the default -1 gives 0 and 3 stays 3.
        ''' </summary>
        Public Sub ResetMultCodeUseAllStagesAndWalls(Optional ByRef codeUseIndx As Integer = -1)
            Dim iw As Integer, jL As Integer, nW As Integer, nL As Integer
            Dim myCode As MOD_StageClass.MultCodeUse
            Dim myCodeIndx As Integer
            myCodeIndx = Math.Max(codeUseIndx, 0)
            nW = Me.GetNumberOfWalls()
            For iw = 0 To nW
                ' The stage count comes from wall 0 for every wall, which relies on all walls
                ' having stage lists of equal length.
                nL = Me.GetNumberOfStages()
                For jL = 0 To nL
                    Me.Staging(iw).S(jL).MultCode.Clear()
                    myCode = New MultCodeUse
                    myCode.UseCode = True
                    myCode.UserCodeIndex = myCodeIndx
                    Me.Staging(iw).S(jL).MultCode.Add(myCode)
                Next
            Next
            Return

        End Sub

        ''' <summary>
        ''' Gives every stage of every wall the full set of entries 0 to nU, all enabled: nU = 2
        ''' gives indices 0, 1 and 2, and a negative nU gives an empty list.
        ''' </summary>
        Public Sub RedimDesignSectionMultipleUserSelect(ByRef nU As Integer)

            Dim myCodes As List(Of MOD_StageClass.MultCodeUse)
            Dim myCode As MOD_StageClass.MultCodeUse
            Dim jL As Integer, nL As Integer, iw As Integer, nW As Integer, i As Integer
            myCodes = New List(Of MultCodeUse)
            For i = 0 To nU
                myCode = New MOD_StageClass.MultCodeUse
                myCode.UseCode = True
                myCode.UserCodeIndex = i
                myCodes.Add(myCode)
            Next
            nW = Me.GetNumberOfWalls()
            For iw = 0 To nW
                nL = Me.GetNumberOfStages()
                For jL = 0 To nL
                    Me.Staging(iw).S(jL).MultCode = MultCodeUse.CloneList(myCodes)
                Next
            Next

        End Sub

        ''' <summary>
        ''' Treats the selection at wall 0, stage 0 as the master and writes clones of it to every
        ''' stage of every wall, including that stage itself. An empty master is replaced first by a
        ''' single enabled entry with index 0.
        ''' </summary>
        Public Sub PassUserCodeSelectionsToAllStages()
            Dim myCodes As New List(Of MOD_StageClass.MultCodeUse)
            Dim myCode As MOD_StageClass.MultCodeUse
            Dim nW As Integer, iw As Integer
            Dim jL As Integer, nL As Integer
            myCodes = MultCodeUse.CloneList(Me.Staging(0).S(0).MultCode)
            If myCodes.Count = 0 Then
                myCode = New MultCodeUse()
                myCode.UserCodeIndex = 0
                myCode.UseCode = True
                myCodes.Add(myCode)
            End If
            nW = Me.GetNumberOfWalls()
            For iw = 0 To nW
                nL = Me.GetNumberOfStages()
                For jL = 0 To nL
                    Me.Staging(iw).S(jL).MultCode = MultCodeUse.CloneList(myCodes)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Works like the method above, but first drops master entries whose index lies outside 0
        ''' to nCodes. The loop runs backward so that RemoveAt does not shift items still to be
        ''' visited: with nCodes = 2, indices 0, 3, 2, -1 become 0, 2.
        ''' </summary>
        Public Sub ExamineUserCodeLists(ByRef nCodes As Integer)
            Dim myCodes As New List(Of MOD_StageClass.MultCodeUse)
            Dim myCode As MOD_StageClass.MultCodeUse
            myCodes = MultCodeUse.CloneList(Me.Staging(0).S(0).MultCode)
            For i = myCodes.Count - 1 To 0 Step -1
                If myCodes(i).UserCodeIndex > nCodes Or myCodes(i).UserCodeIndex < 0 Then
                    myCodes.RemoveAt(i)
                End If
            Next
            ' If the filter removed every entry, this falls back to a single enabled entry with
            ' index 0.
            If myCodes.Count = 0 Then
                myCode = New MultCodeUse()
                myCode.UserCodeIndex = 0
                myCode.UseCode = True
                myCodes.Add(myCode)
            End If
            Dim iw As Integer, nW As Integer, nL As Integer, jL As Integer
            nW = Me.GetNumberOfWalls()
            For iw = 0 To nW
                nL = Me.GetNumberOfStages()
                For jL = 0 To nL
                    Me.Staging(iw).S(jL).MultCode = MultCodeUse.CloneList(myCodes)
                Next
            Next
        End Sub

        ''' <summary>
        ''' nST is the last stage index wanted. Stages are added one at a time with an empty name,
        ''' or deleted from the highest index down so that each index passed to DeleteStageDS still
        ''' exists: going from last index 5 to 2 deletes 5, 4 and 3.
        ''' </summary>
        Public Sub AdjustStages(ByRef nST As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim irep As Integer, nCurStages As Integer
            nCurStages = Me.GetNumberOfStages()
            If nST > nCurStages Then
                For irep = nCurStages + 1 To nST
                    Me.AddStage(P3, "")
                Next

            ElseIf nCurStages > nST Then
                For irep = nCurStages To nST + 1 Step -1
                    Me.DeleteStageDS(irep, P3)
                Next
            End If

        End Sub
    End Class

End Module
