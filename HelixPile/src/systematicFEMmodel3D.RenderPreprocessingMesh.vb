' Draws the staged 3D finite element model in three views: geometry before meshing, the meshed
' model, and post-processing results. Each view works for one construction stage index stg. Each
' view loops over the model's object lists and draws an object only when its Hide flag in
' FEM3D_modelproperties is off and, for most types, when isActive reports it present in that
' stage. update3DFEMmesh rebuilds the cached soil element graphics and refreshes every object's
' mesh and load arrows. It must therefore run for a stage before render3DFEMmesh, or the mesh
' fallback in render3DFEMpost, can show that stage.
Imports HelixPile.MOD_3D_Project
Imports rDNAlib3D.MOD_MESH3D.MOD_MESH3D
Imports Triangle.Meshing
Imports OpenTK
Imports OpenTK.Graphics
Imports DeepExCloud.DeepEx
Imports g3 = GeometryLibNet.g3
Imports System.Math
Imports HelixPile.rDNAlib3D.MOD_MESH3D
Partial Class systematicFEMmodel3D


    'render 3D Graphics


    Public Sub render3DFEMpreprocessing(ByRef stg As Integer)
        ' StratigraphyType 1 selects the GEOmodel representation of the soil, which is drawn ahead
        ' of everything else; other stratigraphy types draw nothing at this step.
        If Project3D.SoilStratigraphy3DFEM.StratigraphyType = 1 Then Project3D.SoilStratigraphy3DFEM.GEOmodel.rendergraphics()

        ' Each entry in arb_Volumes is drawn only when isActive(stg) is true; stg is passed ByRef
        ' throughout this file, but no method here changes it.
        For i = 0 To arb_Volumes.Count - 1
            If arb_Volumes(i).isActive(stg) Then arb_Volumes(i).renderGraphics()
        Next
        ' Walls draw their pre-mesh geometry first and then their loads; only the loads call
        ' receives stg, so the geometry drawing is the same in every stage where the wall is
        ' active.
        If Project3D.FEM3D_modelproperties.HideExcavationWalls = False Then
            For i = 0 To walls.Count - 1
                If walls(i).isActive(stg) Then
                    walls(i).renderGraphics_Pre()
                    walls(i).renderGraphics_Mesh_Loads(stg)
                End If
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideExcavationSlabs = False Then
            For i = 0 To slabs.Count - 1
                If slabs(i).isActive(stg) Then
                    slabs(i).renderGraphics_Pre()
                    slabs(i).renderGraphics_Mesh_Loads(stg)
                End If
            Next
        End If
        ' Walers, struts, anchors and tiebacks draw geometry only, with no load arrows in this
        ' view.
        If Project3D.FEM3D_modelproperties.HideExcavationWalers = False Then
            For i = 0 To walers.Count - 1
                If walers(i).isActive(stg) Then walers(i).renderGraphics_Pre()
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideExcavationStruts = False Then
            For i = 0 To struts.Count - 1
                If struts(i).isActive(stg) Then struts(i).renderGraphics_Pre()
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideExcavationAnchors = False Then
            For i = 0 To Anchors.Count - 1
                If Anchors(i).isActive(stg) Then
                    Anchors(i).renderGraphics_Pre()
                End If
            Next
        End If

        ' Tiebacks share the HideExcavationAnchors flag with Anchors, so hiding anchors also hides
        ' tiebacks.
        If Project3D.FEM3D_modelproperties.HideExcavationAnchors = False Then
            For i = 0 To Tiebacks.Count - 1
                If Tiebacks(i).IsActive(stg) Then
                    Tiebacks(i).renderGraphics_Pre()
                End If
            Next
        End If

        ' Wallpiles follow the HideExcavationWalls flag but, unlike walls, are drawn with no
        ' isActive check; foundations, train tracks and buildings below are likewise drawn in
        ' every stage in this view.
        If Project3D.FEM3D_modelproperties.HideExcavationWalls = False Then
            For i = 0 To Wallpiles.Count - 1
                Wallpiles(i).renderGraphics_Pre()
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideFoundations = False Then
            For i = 0 To foundations.Count - 1
                foundations(i).renderGraphics_Pre()
            Next
        End If


        ' Piles have no Hide flag here; only their stage activity decides whether they are drawn.
        For i = 0 To piles.Count - 1
            If piles(i).isActive(stg) Then piles(i).renderGraphics_Pre()
        Next
        If Project3D.FEM3D_modelproperties.HideTunnelLinings = False Then
            For i = 0 To TunnelLinings.Count - 1
                If TunnelLinings(i).isActive(stg) Then _
                    TunnelLinings(i).renderGraphics_Pre()
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideBolts = False Then
            For i = 0 To Bolts.Count - 1
                If Bolts(i).IsActive(stg) Then
                    Bolts(i).renderGraphics_Pre()
                End If
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideTrainTracks = False Then
            For i = 0 To TrainTracks.Count - 1
                TrainTracks(i).renderGraphics_Pre()
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideBuildings = False Then
            For i = 0 To buildings.Count - 1
                buildings(i).renderGraphics_Pre()
            Next
        End If


        ' Every soil zone is drawn and receives stg itself, so any per-stage choice is made by the
        ' zone rather than filtered here.
        For i = 0 To soilzones.Count - 1
            soilzones(i).renderGraphics(stg)
        Next

        ' The single HidePlaneLoadsSoil flag governs plane, line and point loads on soil alike.
        If project.FEM3D_modelproperties.HidePlaneLoadsSoil = False Then
            For i = 0 To planeLoadsSoil.Count - 1
                If planeLoadsSoil(i).isActive(stg) Then
                    planeLoadsSoil(i).renderGraphics()
                End If
            Next

            For i = 0 To LinearLoadsSoil.Count - 1
                If LinearLoadsSoil(i).isActive(stg) Then
                    LinearLoadsSoil(i).renderGraphics()
                End If
            Next

            For i = 0 To pointLoadsSoil.Count - 1
                If pointLoadsSoil(i).isActive(stg) Then
                    pointLoadsSoil(i).renderGraphics()
                End If
            Next
        End If

        If project.FEM3D_modelproperties.HideWaterTable = False Then
            ' The bounds check skips the water surface for stages past the last entry, e.g. with 3
            ' surfaces stage 3 draws none. StageSurfaces has no such check, so it needs an entry
            ' for every stg this is called with while soil is shown.
            If WaterSurfaces.Count - 1 >= stg Then WaterSurfaces(stg).renderGraphicsOpacity()
        End If
        If project.FEM3D_modelproperties.HideSoil = False Then
            StageSurfaces(stg).renderGraphics()
            ' Soil layers are drawn only while soil itself is visible, since this test sits inside
            ' the HideSoil branch.
            If project.FEM3D_modelproperties.HideLayers = False Then
                For i = 0 To soilLayers.Count - 1
                    soilLayers(i).renderGraphics()
                Next
            End If

        End If
    End Sub


    Public Sub update3DFEMmesh(ByRef stg As Integer)
        ' Both arrays hold one slot per soil element, indexed by element position; Boolean slots
        ' start False, so an element keeps its own material colour unless a soil zone overrides
        ' it.
        Dim hassoilcolors(soilElements.Count - 1) As Boolean
        Dim soilColors(soilElements.Count - 1) As Drawing.Color


        ' The overrides are filled before the graphics are rebuilt, so elements in zones that
        ' change material in this stage are coloured with the new material.
        Update3DFEMmesh_soilzones(hassoilcolors, soilColors, stg)
        ' The two lists are cleared together and grown in step, so entry k of the IsSoilZone list
        ' tells whether mesh object k took a zone colour. Inactive elements are skipped, so k
        ' differs from the element index once any element is inactive. Example: elements 0..3 with
        ' element 1 inactive give three entries, and entry 1 is element 2.
        graphicObjects3dSoil_mesh.Clear()
        graphicObjects3dSoil_mesh_IsSoilZone.Clear()
        For i = 0 To soilElements.Count - 1
            If soilElements(i).Active(stg) Then
                If hassoilcolors(i) Then
                    graphicObjects3dSoil_mesh.Add(soilElements(i).renderObject(soilColors(i), False, 0))
                    graphicObjects3dSoil_mesh_IsSoilZone.Add(True)
                Else
                    graphicObjects3dSoil_mesh.Add(soilElements(i).renderObject(
                    project.Soils(soilElements(i).matId + 1).Color, False, 0))
                    graphicObjects3dSoil_mesh_IsSoilZone.Add(False)
                End If
            End If

        Next

        ' The water surface for the stage is rebuilt in Aqua only when WaterSurfaces holds an
        ' entry for stg.
        If WaterSurfaces.Count - 1 >= stg Then WaterSurfaces(stg).updateGraphics(Drawing.Color.Aqua, 0)


        ' Load arrows are rebuilt for every load, active or not, using arrow thickness ArrowTh and
        ' scale LoadScale; the stage is handed to each load instead of being filtered here.
        For i = 0 To planeLoadsSoil.Count - 1
            planeLoadsSoil(i).updateGraphics(ArrowTh, LoadScale, stg, Drawing.Color.Red)
        Next

        For i = 0 To LinearLoadsSoil.Count - 1
            LinearLoadsSoil(i).updateGraphics(ArrowTh, LoadScale, stg, Drawing.Color.Red)
        Next

        For i = 0 To pointLoadsSoil.Count - 1
            pointLoadsSoil(i).updateGraphics(ArrowTh, LoadScale, stg, Drawing.Color.Red)
        Next

        ' Water surface loads use SkyBlue, which sets them apart from the red soil loads above.
        For i = 0 To soilSurfaceLoadsWater.Count - 1
            soilSurfaceLoadsWater(i).updateGraphics(ArrowTh, LoadScale, stg, Drawing.Color.SkyBlue)
        Next
        For i = 0 To arb_Volumes.Count - 1
            If arb_Volumes(i).isActive(stg) Then arb_Volumes(i).updateGraphics_Mesh()
        Next

        ' Walls, slabs, foundations, tunnel linings and buildings receive the stage and the
        ' extrudeView setting for their mesh; walls and slabs also rebuild their load arrows.
        For i = 0 To walls.Count - 1
            If walls(i).isActive(stg) Then
                walls(i).updateGraphics_Mesh(stg, project.FEM3D_modelproperties.extrudeView)
                walls(i).updateGraphics_Mesh_Loads(ArrowTh, LoadScale, stg)
            End If

        Next
        For i = 0 To walers.Count - 1
            If walers(i).isActive(stg) Then walers(i).updateGraphics_Mesh()
        Next
        For i = 0 To struts.Count - 1
            If struts(i).isActive(stg) Then struts(i).updateGraphics_Mesh()
        Next
        For i = 0 To slabs.Count - 1
            If slabs(i).isActive(stg) Then
                slabs(i).updateGraphics_Mesh(stg, project.FEM3D_modelproperties.extrudeView)
                slabs(i).updateGraphics_Mesh_Loads(ArrowTh, LoadScale, stg)
            End If
        Next

        For i = 0 To Anchors.Count - 1
            If Anchors(i).isActive(stg) Then Anchors(i).updateGraphics_Mesh()
        Next

        For i = 0 To Tiebacks.Count - 1
            If Tiebacks(i).IsActive(stg) Then Tiebacks(i).updateGraphics_Mesh()
        Next


        ' Wallpiles, foundations, piles and train tracks are refreshed with no isActive check, so
        ' their mesh graphics are current for any stage.
        For i = 0 To Wallpiles.Count - 1
            Wallpiles(i).updateGraphics_Mesh()
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).updateGraphics_Mesh(stg, project.FEM3D_modelproperties.extrudeView)
        Next

        For i = 0 To piles.Count - 1
            piles(i).updateGraphics_Mesh()
        Next

        For i = 0 To TunnelLinings.Count - 1
            If TunnelLinings(i).isActive(stg) Then _
                TunnelLinings(i).updateGraphics_Mesh(stg, project.FEM3D_modelproperties.extrudeView)
        Next

        For i = 0 To Bolts.Count - 1
            If Bolts(i).IsActive(stg) Then Bolts(i).updateGraphics_Mesh()
        Next
        For i = 0 To TrainTracks.Count - 1
            TrainTracks(i).updateGraphics_Mesh()
        Next
        For i = 0 To buildings.Count - 1
            If buildings(i).isActive(stg) Then
                buildings(i).updateGraphics_Mesh(stg, project.FEM3D_modelproperties.extrudeView)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Walks each zone whose MatChange(stg) is true and marks every element of its volume. eleId is
    ''' 1-based, so eleId 1 writes slot 0. When two changing zones share an element, the later zone
    ''' in soilzones wins. The arrays must have at least as many slots as the largest eleId,
    ''' otherwise an IndexOutOfRangeException is thrown. Elements in no changing zone are left as
    ''' they were.
    ''' </summary>
    Public Sub Update3DFEMmesh_soilzones(ByRef hassoilcolors() As Boolean,
                                         ByRef soilcolors() As Drawing.Color, ByRef stg As Integer)
        For i = 0 To soilzones.Count - 1
            If soilzones(i).MatChange(stg) Then
                For j = 0 To soilzones(i).volume.volumeElements.Count - 1
                    hassoilcolors(soilzones(i).volume.volumeElements(j).eleId - 1) = True
                    soilcolors(soilzones(i).volume.volumeElements(j).eleId - 1) =
                    project.Soils(soilzones(i).MatIdChange(stg)).Color
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same walk as the colour overload, but it stores the new material index MatIdChange(stg)
    ''' instead of its colour.
    ''' </summary>
    Public Sub Update3DFEMmesh_soilzones(ByRef hassoilcolors() As Boolean,
                                ByRef soilids() As Integer, ByRef stg As Integer)
        For i = 0 To soilzones.Count - 1
            If soilzones(i).MatChange(stg) Then
                For j = 0 To soilzones(i).volume.volumeElements.Count - 1
                    hassoilcolors(soilzones(i).volume.volumeElements(j).eleId - 1) = True
                    soilids(soilzones(i).volume.volumeElements(j).eleId - 1) =
                    soilzones(i).MatIdChange(stg)
                Next
            End If
        Next
    End Sub
    Public Sub render3DFEMmesh(ByRef stg As Integer)
        Dim hassoilcolors(soilElements.Count - 1) As Boolean
        Dim soilColors(soilElements.Count - 1) As Drawing.Color


        ' The soil drawing below reads only the cached graphicObjects3dSoil_mesh objects, so the
        ' colours on screen are those chosen at the last update3DFEMmesh call.
        Update3DFEMmesh_soilzones(hassoilcolors, soilColors, stg)

        ' Each cached soil element draws its wireframe and then its lit faces; HideSoil is tested
        ' per object, so hidden soil still loops through the list without drawing.
        For i = 0 To graphicObjects3dSoil_mesh.Count - 1
            If Project3D.FEM3D_modelproperties.HideSoil = False Then
                graphicObjects3dSoil_mesh(i).drawWire()
                graphicObjects3dSoil_mesh(i).drawGraphicsLight()
            End If
        Next

        If project.FEM3D_modelproperties.HidePlaneLoadsSoil = False Then
            ' These loads are drawn without an isActive check; the stage reached them only through
            ' updateGraphics in update3DFEMmesh.
            For i = 0 To planeLoadsSoil.Count - 1
                planeLoadsSoil(i).renderGraphics()
            Next
            For i = 0 To LinearLoadsSoil.Count - 1
                LinearLoadsSoil(i).renderGraphics()
            Next
            For i = 0 To pointLoadsSoil.Count - 1
                pointLoadsSoil(i).renderGraphics()
            Next

        End If

        ' Water surface loads ignore HidePlaneLoadsSoil and depend only on their stage activity.
        For i = 0 To soilSurfaceLoadsWater.Count - 1
            If soilSurfaceLoadsWater(i).isActive(stg) Then _
            soilSurfaceLoadsWater(i).renderGraphics()
        Next
        For i = 0 To arb_Volumes.Count - 1
            If arb_Volumes(i).isActive(stg) Then arb_Volumes(i).renderGraphics_Mesh()
        Next
        ' In the mesh view, walls and slabs again draw their stage loads after the mesh, while the
        ' other structural members draw mesh only.
        If Project3D.FEM3D_modelproperties.HideExcavationWalls = False Then
            For i = 0 To walls.Count - 1
                If walls(i).isActive(stg) Then
                    walls(i).renderGraphics_Mesh()
                    walls(i).renderGraphics_Mesh_Loads(stg)
                End If
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideExcavationWalers = False Then
            For i = 0 To walers.Count - 1
                If walers(i).isActive(stg) Then walers(i).renderGraphics_Mesh()
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideExcavationStruts = False Then
            For i = 0 To struts.Count - 1
                If struts(i).isActive(stg) Then struts(i).renderGraphics_Mesh()
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideExcavationSlabs = False Then
            For i = 0 To slabs.Count - 1
                If slabs(i).isActive(stg) Then
                    slabs(i).renderGraphics_Mesh()
                    slabs(i).renderGraphics_Mesh_Loads(stg)
                End If
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideExcavationAnchors = False Then
            For i = 0 To Anchors.Count - 1
                If Anchors(i).isActive(stg) Then Anchors(i).renderGraphics_Mesh()
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideExcavationAnchors = False Then
            For i = 0 To Tiebacks.Count - 1
                If Tiebacks(i).IsActive(stg) Then Tiebacks(i).renderGraphics_Mesh()
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideExcavationWalls = False Then
            For i = 0 To Wallpiles.Count - 1
                Wallpiles(i).renderGraphics_Mesh()
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideFoundations = False Then
            For i = 0 To foundations.Count - 1
                foundations(i).renderGraphics_Mesh()
            Next

        End If
        For i = 0 To piles.Count - 1
            If piles(i).isActive(stg) Then piles(i).renderGraphics_Mesh()
        Next

        If Project3D.FEM3D_modelproperties.HideTunnelLinings = False Then
            For i = 0 To TunnelLinings.Count - 1
                If TunnelLinings(i).isActive(stg) Then
                    TunnelLinings(i).renderGraphics_Mesh()
                End If
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideBolts = False Then
            For i = 0 To Bolts.Count - 1
                If Bolts(i).IsActive(stg) Then
                    Bolts(i).renderGraphics_Mesh()
                End If
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideTrainTracks = False Then
            For i = 0 To TrainTracks.Count - 1
                TrainTracks(i).renderGraphics_Mesh()
            Next
        End If

        If Project3D.FEM3D_modelproperties.HideBuildings = False Then
            For i = 0 To buildings.Count - 1
                If buildings(i).isActive(stg) Then
                    buildings(i).renderGraphics_Mesh()
                End If
            Next
        End If
        ' The water surface is drawn last in this view, so its opacity rendering is composited
        ' over the geometry already in the frame.
        If project.FEM3D_modelproperties.HideWaterTable = False Then
            If WaterSurfaces.Count - 1 >= stg Then WaterSurfaces(stg).renderGraphicsOpacity()
        End If
    End Sub
    Public Sub render3DFEMpost(ByRef stg As Integer)
        Dim hassoilcolors(soilElements.Count - 1) As Boolean
        Dim soilColors(soilElements.Count - 1) As Drawing.Color


        ' Builds the same per-element override arrays as render3DFEMmesh, again sized to
        ' soilElements.Count.
        Update3DFEMmesh_soilzones(hassoilcolors, soilColors, stg)

        ' SoilFEMresults of -1 means no soil result is selected, so the cached mesh is drawn as in
        ' render3DFEMmesh. Otherwise graphicObjects3dSoil_post is drawn, each entry wireframed and
        ' then drawn with drawgraphicsAuto.
        If SoilFEMresults = -1 Then
            'show no post for soil show soil mesh
            For i = 0 To graphicObjects3dSoil_mesh.Count - 1
                If Project3D.FEM3D_modelproperties.HideSoil = False Then
                    graphicObjects3dSoil_mesh(i).drawWire()
                    graphicObjects3dSoil_mesh(i).drawGraphicsLight()
                End If
            Next
        Else
            'show soil mesh
            For i = 0 To graphicObjects3dSoil_post.Count - 1
                If Project3D.FEM3D_modelproperties.HideSoil = False Then
                    graphicObjects3dSoil_post(i).drawWire()
                    graphicObjects3dSoil_post(i).drawgraphicsAuto()
                End If
            Next
        End If
        ' The plane cut is drawn only when enabled and already created; it receives the full
        ' soilElements list and the stage.
        If ShowPlaneGraphics And (Not IsNothing(planeCutGraphics)) Then
            planeCutGraphics.renderGraphics(soilElements, stg)
        End If

        ' In the results view only plane loads are drawn; line and point loads on soil are left
        ' out.
        If project.FEM3D_modelproperties.HidePlaneLoadsSoil = False Then

            For i = 0 To planeLoadsSoil.Count - 1
                planeLoadsSoil(i).renderGraphics()
            Next
        End If

        For i = 0 To soilSurfaceLoadsWater.Count - 1
            If soilSurfaceLoadsWater(i).isActive(stg) Then _
            soilSurfaceLoadsWater(i).renderGraphics()
        Next
        For i = 0 To arb_Volumes.Count - 1

        Next
        ' Walls, slabs and tunnel linings always draw results. The beam-type members below switch
        ' on beamFEMresults, where -1 means no beam result is selected and they fall back to their
        ' mesh drawing.
        If Project3D.FEM3D_modelproperties.HideExcavationWalls = False Then
            For i = 0 To walls.Count - 1
                If walls(i).isActive(stg) Then walls(i).renderGraphics_Post()
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideExcavationWalers = False Then
            For i = 0 To walers.Count - 1
                If walers(i).isActive(stg) Then
                    If beamFEMresults = -1 Then
                        walers(i).renderGraphics_Mesh()
                    Else
                        walers(i).renderGraphics_Post()
                    End If
                End If
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideExcavationStruts = False Then
            For i = 0 To struts.Count - 1
                If struts(i).isActive(stg) Then
                    If beamFEMresults = -1 Then
                        struts(i).renderGraphics_Mesh()
                    Else
                        struts(i).renderGraphics_Post()
                    End If
                End If
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideExcavationSlabs = False Then
            For i = 0 To slabs.Count - 1
                If slabs(i).isActive(stg) Then
                    slabs(i).renderGraphics_Post()
                End If
            Next
        End If

        ' Tiebacks come before anchors here, the reverse of the other two views; both use the same
        ' -1 fallback.
        If Project3D.FEM3D_modelproperties.HideExcavationAnchors = False Then
            For i = 0 To Tiebacks.Count - 1
                If Tiebacks(i).IsActive(stg) Then
                    If beamFEMresults = -1 Then
                        Tiebacks(i).renderGraphics_Mesh()
                    Else
                        Tiebacks(i).renderGraphics_Post()
                    End If
                End If
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideExcavationAnchors = False Then
            For i = 0 To Anchors.Count - 1
                If Anchors(i).isActive(stg) Then
                    If beamFEMresults = -1 Then
                        Anchors(i).renderGraphics_Mesh()

                    Else
                        Anchors(i).renderGraphics_Post()
                    End If
                End If
            Next
        End If
        'Wallpiles
        If Project3D.FEM3D_modelproperties.HideExcavationWalls = False Then
            ' Wallpiles have no isActive check here either, so they show mesh or results in every
            ' stage.
            For i = 0 To Wallpiles.Count - 1
                If beamFEMresults = -1 Then
                    Wallpiles(i).renderGraphics_Mesh()
                Else
                    Wallpiles(i).renderGraphics_Post()
                End If
            Next
        End If


        If Project3D.FEM3D_modelproperties.HideFoundations = False Then
            For i = 0 To foundations.Count - 1
                ' Foundations and buildings receive the stage and this model instance for their
                ' result drawing; foundations are drawn regardless of stage activity.
                foundations(i).renderGraphics_Post(stg, Me)
            Next
        End If
        ' Piles again have no Hide flag and are filtered only by stage activity before the beam
        ' result switch.
        For i = 0 To piles.Count - 1
            If piles(i).isActive(stg) Then
                If beamFEMresults = -1 Then
                    piles(i).renderGraphics_Mesh()
                Else
                    piles(i).renderGraphics_Post()
                End If
            End If
        Next
        If Project3D.FEM3D_modelproperties.HideTunnelLinings = False Then
            For i = 0 To TunnelLinings.Count - 1
                If TunnelLinings(i).isActive(stg) Then
                    TunnelLinings(i).renderGraphics_Post()
                End If
            Next
        End If
        If Project3D.FEM3D_modelproperties.HideBolts = False Then
            For i = 0 To Bolts.Count - 1
                If Bolts(i).IsActive(stg) Then
                    If beamFEMresults = -1 Then
                        Bolts(i).renderGraphics_Mesh()
                    Else
                        Bolts(i).renderGraphics_Post()
                    End If
                End If
            Next
        End If


        If Project3D.FEM3D_modelproperties.HideBuildings = False Then
            For i = 0 To buildings.Count - 1
                If buildings(i).isActive(stg) Then
                    buildings(i).renderGraphics_Post(stg, Me)
                End If
            Next
        End If
        ' The water surface is drawn last, as in the mesh view, and only when WaterSurfaces has an
        ' entry for stg.
        If project.FEM3D_modelproperties.HideWaterTable = False Then
            If WaterSurfaces.Count - 1 >= stg Then WaterSurfaces(stg).renderGraphicsOpacity()
        End If
    End Sub

End Class
