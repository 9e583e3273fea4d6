' Holds the state of a staged 3D finite element model built from a deep-excavation project. This
' includes per-stage properties, lists of soil, structural and load entities, and result and
' display settings. The project constructors snap nearly coincident plan nodes, import the model,
' then run update3DFEMpreprocessing once for each stage index 0 through Nstages. addPile turns
' each pile segment into a beam carrying its section stiffness, then calls addPileLoads to attach
' one point load with per-stage values at the start of the first segment.
Imports OpenTK
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MOD_Helical
Imports MOD_StructuralMaterials
Imports MOD_PileClass
Imports MOD_3D_Project
Imports MOD_AnalysisDeep
Imports MOD_SoilMC_CurvedFailureSurface3DFEM
Imports TriangleNet
Imports HelixPile.MOD_Plates3D


Partial Class systematicFEMmodel3D
    ''' <summary>
    ''' Set to the water g times the project's ConvG by the project constructor; the numeric
    ''' constructor receives it directly.
    ''' </summary>
    Private Rho_x_g As Double


    Public IgnoreSoil As Boolean = False

    Friend project As Project3D_Deep
    Public DSindex As String
    Public IgnoreGF_localProperties As Boolean = False
    Public Model_Properties As New FEM3D_Model_properties
    ''' <summary>
    ''' Indexed by stage 0 through Nstages; the numeric constructor fills all Nstages + 1 slots.
    ''' </summary>
    Public Stage_Properties() As FEM3D_Stage_properties
    Public boxXi As Double
    Public boxYi As Double
    Public boxZi As Double
    Public boxXf As Double
    Public boxYf As Double
    Public boxZf As Double
    Public Nstages As Integer
    Private TolLength As Double = 0.0001
    Private Mesh3D As Gmsh3D
    Public meshorder As Integer = 1
    Public FiberSections As New List(Of FEfibersection)
    Public UniaxialMaterials As New List(Of FEuniaxialmaterial)
    Public StageSurfaces As New List(Of FEsurface3D)
    Public soilLayers As New List(Of FEvolume3D)
    Public VolumeExcavations As New List(Of FEexcavationVolume3D)
    Public WaterSurfaces As New List(Of FEsurface3D)
    Public DryAnalysis As Boolean = False
    Public Gw As Double
    Public LoadScale As Double
    Public ArrowTh As Double
    Public pointLoadsSoil As New List(Of FEpointloadSoil3D)
    Public LinearLoadsSoil As New List(Of FElinearloadSoil3D)
    Public planeLoadsSoil As New List(Of FEplaneloadSoil3D)
    Public soilSurfaceLoadsWater As New List(Of FEplaneloadSoil3D)
    Public planeContractionSoil As New List(Of FEplaneContractionSoil3D)
    Public interfacegroups As New List(Of InterfaceGroupFE3D)
    Public SurfaceMesh As New List(Of FEslab3D)
    Public CutVisualizationPlane As CutVisualization
    Public arb_Volumes As New List(Of FEgenericExtrudedVolume3D)
    Public walls As New List(Of FEslab3D)
    Private Wallpiles As New List(Of FEgenericBeam3D)
    Private walers As New List(Of FEgenericBeam3D)
    Private struts As New List(Of FEgenericBeam3D)
    Private Tiebacks As New List(Of FEtieback3D)
    Private Anchors As New List(Of FEanchor3D)
    Private slabs As New List(Of FEslab3D)
    Public foundations As New List(Of FEfoundation3D)
    Public piles As New List(Of FEpile3D)
    Public TunnelLinings As New List(Of FEslab3D)
    Private Bolts As New List(Of FEtieback3D)
    Private testx As New List(Of Double)
    Private testy As New List(Of Double)
    Private testz As New List(Of Double)
    Private TrainTracks As New List(Of FEtrack3D)
    Public buildings As New List(Of FEbuilding3D)
    Public PileGroups As New List(Of FEpilegroup3D)
    Public soilzones As New List(Of FEsoilzoneVolume3D)
    Public Nodes As New List(Of FEnode3D)
    Public soilNodes As New List(Of FEnode3D)
    Public NumberofElements As Integer
    Public soilElements As New List(Of FEquadTetrahedral3D)
    Public IsCalculated() As Boolean
    Private graphicObjects3dSoil_mesh As New List(Of GraphicsObjectInt)
    Private graphicObjects3dSoil_mesh_IsSoilZone As New List(Of Boolean)
    Public ShowPlaneGraphics As Boolean = False
    Public planeCutGraphics As New PlaneSectionGraphics(2, 0)
    Public ShowLineGraphics As Boolean = False
    Public lineCutGraphics As LineSectionGraphics
    Private graphicObjects3dSoil_post As New List(Of GraphicsObjectInt)
    Private SoilResults As New soilMediumResults3D
    Public GlobalMaxMin As New MOD_GlobalFEM3Dresults.GlobalFEM3Dresults
    Public beamResults As New EulerBeamResults3D
    Public ShellResultsCoordinator As New shellResultsCoordinator
    Public CphiReductionResults() As Double
    Public DeformScale As Double = 0
    Public ShowDeform As Boolean = False
    ''' <summary>
    ''' Index constants into soil result arrays: 0-5 are stress components, 6-8 displacement
    ''' components, 15-17 displacement norm, failure ratio and Lode angle; indices 9-14 have no
    ''' constant here.
    ''' </summary>
    Public Const SoilFEMResults_sxx As Integer = 0
    Public Const SoilFEMResults_syy As Integer = 1
    Public Const SoilFEMResults_szz As Integer = 2
    Public Const SoilFEMResults_txy As Integer = 3
    Public Const SoilFEMResults_txz As Integer = 4
    Public Const SoilFEMResults_tyz As Integer = 5
    Public Const SoilFEMResults_ux As Integer = 6
    Public Const SoilFEMResults_uy As Integer = 7
    Public Const SoilFEMResults_uz As Integer = 8
    Public Const SoilFEMResults_u_norm As Integer = 15
    Public Const SoilFEMResults_failRatio As Integer = 16
    Public Const SoilFEMResults_lodeangle As Integer = 17
    ''' <summary>
    ''' Takes one of the three PostProcesstype_ values below: preprocessing, mesh or results.
    ''' </summary>
    Public PostProcesstype As Integer = 0
    Public Const PostProcesstype_preprocess As Integer = 0
    Public Const PostProcesstype_Mesh As Integer = 1
    Public Const PostProcesstype_Results As Integer = 2
    ''' <summary>
    ''' Shared, so every instance reads and writes the same value; -1 until something assigns it.
    ''' </summary>
    Public Shared beamFEMresults As Integer = -1
    Public Shared VolumeFEMresults As Integer = -1

    ''' <summary>
    ''' Builds an empty model for nstg stages without changing either ByRef argument. For example,
    ''' nstg = 3 gives Stage_Properties and IsCalculated slots 0..3, each stage new and marked not
    ''' calculated.
    ''' </summary>
    Public Sub New(ByRef Rho_x_g As Double, ByRef nstg As Integer)
        Me.Rho_x_g = Rho_x_g
        Nstages = nstg
        ReDim Stage_Properties(Nstages)
        For i As Integer = 0 To Nstages
            Stage_Properties(i) = New FEM3D_Stage_properties
        Next
        ReDim IsCalculated(Nstages)
        For i As Integer = 0 To Nstages
            IsCalculated(i) = False
        Next
    End Sub

    Public Sub New(ByRef project3d As Project3D_Deep, Optional OptAskSurfaceChangeB As Boolean = False, Optional OptCheckInitialSurface As Boolean = False)
        project = project3d
        Rho_x_g = project.DesignSections(0).Staging(0).Water.g * project.GeneralInfo.ConvG
        ' Snapping runs before the import so the imported model is built from the adjusted node
        ' positions.
        CorrectIllMesh()
        ImportModelinSystematicFEM(OptAskSurfaceChangeB, OptCheckInitialSurface)
        For i As Integer = 0 To Nstages
            update3DFEMpreprocessing(i)
        Next
    End Sub

    ''' <summary>
    ''' Compares every ordered pair of project nodes by plan distance only, ignoring Z, and moves
    ''' node i onto node j's X and Y when they are closer than 0.1 project length units but not
    ''' coincident.
    ''' </summary>
    Public Sub CorrectIllMesh()
        Dim askUser As Boolean = True
        For i As Integer = 0 To project.NODES.Count - 1
            For j As Integer = 0 To project.NODES.Count - 1
                If i <> j Then
                    Dim dist As Double = Math.Sqrt((project.NODES(i).X - project.NODES(j).X) ^ 2 + (project.NODES(i).Y - project.NODES(j).Y) ^ 2)
                    ' Example: nodes at (0, 0) and (0.05, 0) give dist 0.05, so node 0 moves to
                    ' (0.05, 0); when the loop later reaches the reversed pair, dist is 0 and it
                    ' is skipped.
                    If dist > 0 And dist < 0.1 Then
                        ' The user is asked only once; declining at that prompt exits with no node
                        ' moved, while accepting lets every later close pair snap without asking.
                        If askUser Then
                            If MsgBox("Overlapping project Nodes with negligible distance located in the model (L<0.1" & project.GeneralInfo.UnitL & "). Should nodes be adjusted to the same location to cope with potential ill mesh generation? ", MsgBoxStyle.YesNo, ModMain.MyProgName & ": 3D node proximity") = MsgBoxResult.No Then
                                Exit Sub
                            End If
                            askUser = False
                        End If
                        project.NODES(i).X = project.NODES(j).X
                        project.NODES(i).Y = project.NODES(j).Y
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the model from the project while reusing previously built stage and water surfaces.
    ''' CorrectIllMesh is not called here, so node positions are used as they stand.
    ''' </summary>
    Public Sub New(ByRef project3d As Project3D_Deep, ByRef StageSurfacesOld As List(Of FEsurface3D), ByRef WaterSurfacesOld As List(Of FEsurface3D))
        project = project3d
        ImportModelinSystematicFEM_update(StageSurfacesOld, WaterSurfacesOld)
        For i As Integer = 0 To Nstages
            update3DFEMpreprocessing(i)
        Next
    End Sub

    ''' <summary>
    ''' Converts one project pile into an FEpile3D of beam segments, one per element, each active in
    ''' the same stages as the pile. It adds the pile to piles and then attaches its loads with
    ''' point loads included.
    ''' </summary>
    Friend Sub addPile(ByRef DS As MOD_DesignSection.DesignSection, ByRef Pile As MOD_PileClass.Pile)
        Dim ndigits As Integer = 2
        Dim isActive(Nstages) As Boolean
        Dim segments As List(Of FEgenericBeam3D)
        Dim elements As List(Of FEbeamEuler3D)
        Dim sections As List(Of Graphics3DbeamSection)
        Dim segmentsL As List(Of Lsection) = Nothing
        Dim fePile As FEpile3D
        For i As Integer = 0 To Nstages
            isActive(i) = Pile.IsActive(i)
        Next
        segments = New List(Of FEgenericBeam3D)
        elements = ListOfPileElements(Pile.MyPile)
        sections = New List(Of Graphics3DbeamSection)
        Dim anchor As MOD_Helical.Helical_Anchor
        ' Helical piles take their anchor by the pile's Index. The loop below reads segmentsL(q)
        ' and sections(q) for each element, so in this branch both come from
        ' ListOfPileElementsHelical.
        If Pile.IsHelical() Then
            anchor = MOD_3D_Project.HelicalAnchors(Pile.MyPile.Index)
            elements = ListOfPileElementsHelical(anchor, sections, Pile.MyPile, segmentsL)
        Else
            ' Non-helical piles use the pile's own Li segments and build one IndianRed section per
            ' element from the non-helical section table.
            elements = ListOfPileElements(Pile.MyPile)
            segmentsL = Pile.MyPile.Li
            For m As Integer = 0 To elements.Count - 1
                sections.Add(getPileGraphicOjbject(MOD_3D_Project.Project3D.NonHelicalSections(Pile.MyPile.Li(m).NonHelicalIndex), Color.IndianRed))
            Next
        End If
        ' elements, sections and segmentsL are read at the same index, so all three must hold at
        ' least as many entries as elements.
        For q As Integer = 0 To elements.Count - 1
            ' Segment end nodes are located by their start and end lengths Li and Lf along the
            ' pile.
            Dim startNode As FEnode3D = Pile.MyPile.getNodeAtL(segmentsL(q).Li)
            Dim endNode As FEnode3D = Pile.MyPile.getNodeAtL(segmentsL(q).Lf)
            Dim section As Graphics3DbeamSection = sections(q)
            ' Coordinates are rounded to two decimals, so 3.14159 becomes 3.14.
            Dim beam As New FEgenericBeam3D("MyPilesec" & CStr(q), 1, Math.Round(startNode.x, ndigits), Math.Round(startNode.y, ndigits), Math.Round(startNode.z, ndigits), Math.Round(endNode.x, ndigits), Math.Round(endNode.y, ndigits), Math.Round(endNode.z, ndigits), isActive, section, True)
            ' The mesh refinement length is the total pile length over 30; for example Lfix 6 plus
            ' Lfree 3 gives 0.3.
            beam.addMeshRefinement((Pile.Lfix() + Pile.Lfree()) / 30)
            beam.ModifyProperties(elements(q).E, elements(q).G, elements(q).A, elements(q).Iy, elements(q).Iz, elements(q).J, 0, 0)
            segments.Add(beam)
        Next
        fePile = New FEpile3D("MyPile", isActive, segments)
        ' ConnectSegment runs after all segments are collected and before loads are attached.
        fePile.ConnectSegment()
        piles.Add(fePile)
        addPileLoads(False, Pile, fePile)
    End Sub

    Public Sub AddHelicalplates(ByRef section As MOD_Helical.Helical_Anchor)
        For i As Integer = 1 To section.MyPlates.Count() - 1
        Next
    End Sub

    ''' <summary>
    ''' Builds one point load with per-stage arrays for forces and moments and adds it to fempile at
    ''' the start of its first segment, using the pile's activity flags. When ignorepointloads is
    ''' True, every array stays zero but the load is still added.
    ''' </summary>
    Public Sub addPileLoads(ByRef ignorepointloads As Boolean, ByRef mypile As MOD_PileClass.Pile, ByRef fempile As FEpile3D)
        Dim loadX(Nstages) As Double
        Dim loadY(Nstages) As Double
        Dim loadZ(Nstages) As Double
        Dim momX(Nstages) As Double
        Dim momY(Nstages) As Double
        Dim momZ(Nstages) As Double
        Dim hx, hy As Double
        For i As Integer = 0 To Nstages
            If Not ignorepointloads Then
                hx = mypile.MyLoads.TotalLoadXmax(i)
                ' Keeps the signed extreme: Xmax 5 with Xmin -8 gives hx = -8, while Xmax 5 with
                ' Xmin -3 keeps 5. The Y direction is chosen the same way.
                If Math.Abs(mypile.MyLoads.TotalLoadXmin(i)) > hx Then
                    hx = mypile.MyLoads.TotalLoadXmin(i)
                End If
                hy = mypile.MyLoads.TotalLoadYmax(i)
                If Math.Abs(mypile.MyLoads.TotalLoadYmin(i)) > hy Then
                    hy = mypile.MyLoads.TotalLoadYmin(i)
                End If
                loadX(i) = hx
                loadY(i) = hy
                ' Compression and the X and Y moments are negated; momZ is never set, so it stays
                ' zero in every stage.
                loadZ(i) = -mypile.MyLoads.TotalLoadZcomp(i)
                momX(i) = -mypile.MyLoads.TotalLoadMx(i)
                momY(i) = -mypile.MyLoads.TotalLoadMy(i)
            End If
        Next
        Dim targetPile As FEpile3D = fempile
        Dim load As New FEpointload3D(fempile.pileSegments(0).xs, fempile.pileSegments(0).ys, fempile.pileSegments(0).zs, loadX, loadY, loadZ, momX, momY, momZ, fempile.isActive)
        targetPile.addpointload(load)
    End Sub
End Class
