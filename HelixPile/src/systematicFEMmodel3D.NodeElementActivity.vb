' Prepares a 3D finite element soil model for staged construction analysis. Each soil element gets
' its material from the soil layer that holds its centroid. Soil nodes and elements are marked
' active or inactive for every stage from the stage surface and the volume excavations, and
' activity and soil interfaces for structural members are handed to each member.
' DefineNodeActivity must run before DefineElementActivity: the pruning at the end of the element
' pass writes into the node activity arrays, and running the node pass later would overwrite that
' pruning. Node ids are 1-based throughout, so node id k is read from Nodes(k-1).
Imports System.Linq
Imports MOD_3D_Project
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports GeometryLibNet
Imports GeometryLibNet.SweptCirclesConvexHull
Imports MOD_3D_Project.Project3D_Linear

Partial Class systematicFEMmodel3D
    '-------------------------------------------data for the preprocessing of the construction stages

    Public Sub verifyElement(ByRef tt As FEquadTetrahedral3D)
        ' Compares the coordinates of each of the element's ten nodes with the node of the same id
        ' in Nodes and shows a message box for every coordinate that differs. Nothing is
        ' corrected, so one bad node can raise up to three boxes.
        If tt.N1.x <> Nodes(tt.N1.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N1.y <> Nodes(tt.N1.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N1.z <> Nodes(tt.N1.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N2.x <> Nodes(tt.N2.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N2.y <> Nodes(tt.N2.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N2.z <> Nodes(tt.N2.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N3.x <> Nodes(tt.N3.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N3.y <> Nodes(tt.N3.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N3.z <> Nodes(tt.N3.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N4.x <> Nodes(tt.N4.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N4.y <> Nodes(tt.N4.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N4.z <> Nodes(tt.N4.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N5.x <> Nodes(tt.N5.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N5.y <> Nodes(tt.N5.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N5.z <> Nodes(tt.N5.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N6.x <> Nodes(tt.N6.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N6.y <> Nodes(tt.N6.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N6.z <> Nodes(tt.N6.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N7.x <> Nodes(tt.N7.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N7.y <> Nodes(tt.N7.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N7.z <> Nodes(tt.N7.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N8.x <> Nodes(tt.N8.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N8.y <> Nodes(tt.N8.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N8.z <> Nodes(tt.N8.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N9.x <> Nodes(tt.N9.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N9.y <> Nodes(tt.N9.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N9.z <> Nodes(tt.N9.id - 1).z Then
            MsgBox("gg")
        End If

        If tt.N10.x <> Nodes(tt.N10.id - 1).x Then
            MsgBox("gg")
        End If
        If tt.N10.y <> Nodes(tt.N10.id - 1).y Then
            MsgBox("gg")
        End If
        If tt.N10.z <> Nodes(tt.N10.id - 1).z Then
            MsgBox("gg")
        End If
    End Sub
    ''' <summary>
    ''' Interface groups adjust the soil nodes and elements first, then each structural collection
    ''' in turn locates its soil interface. Every call receives the whole model, so later members
    ''' see whatever earlier ones changed.
    ''' </summary>
    Public Sub AssignInterfaceRegions()
        For i As Integer = 0 To Me.interfacegroups.Count - 1
            Me.interfacegroups(i).AdjustsoilNodesElements(Me)
        Next
        For i As Integer = 0 To Me.arb_Volumes.Count - 1
            Me.arb_Volumes(i).locateSoilInterface(Me)
        Next
        For i As Integer = 0 To Me.walls.Count - 1
            Me.walls(i).locateSoilInterface(Me)
        Next
        For i As Integer = 0 To Me.slabs.Count - 1
            Me.slabs(i).locateSoilInterface(Me)
        Next
        For i As Integer = 0 To Me.Tiebacks.Count - 1
            Me.Tiebacks(i).locateSoilInterface(Me)
        Next
        For i As Integer = 0 To Me.Wallpiles.Count - 1
            Me.Wallpiles(i).locateSoilInterface(Me)
        Next
        For i As Integer = 0 To Me.foundations.Count - 1
            Me.foundations(i).locateSoilInterface(Me)
        Next
        For i As Integer = 0 To Me.piles.Count - 1
            Me.piles(i).locateSoilInterface(Me)
        Next
        For i As Integer = 0 To Me.TunnelLinings.Count - 1
            Me.TunnelLinings(i).locateSoilInterface(Me)
        Next
        For i As Integer = 0 To Me.Bolts.Count - 1
            Me.Bolts(i).locateSoilInterface(Me)
        Next
        ' Train tracks register their interface through AddInterface rather than
        ' locateSoilInterface.
        For i As Integer = 0 To Me.TrainTracks.Count - 1
            TrainTracks(i).AddInterface(Me)
        Next
        For i As Integer = 0 To Me.buildings.Count - 1
            Me.buildings(i).locateSoilInterface(Me)
        Next
    End Sub
    Public Sub ApplyPropertiesonSoils()
        ' The material is chosen at the element centroid (xc, yc, zc), so an element that
        ' straddles two layers takes the properties of whichever layer holds its centroid.
        For i As Integer = 0 To Me.soilElements.Count - 1
            Dim il = getSoilId(Me.soilElements(i).xc, Me.soilElements(i).yc, Me.soilElements(i).zc)
            ' Soils is indexed with il + 1, so material id 0 maps to Soils(1). The factor 3600 *
            ' 24 = 86400 scales a per-second permeability to a per-day value; for example, 1e-5
            ' becomes 0.864.
            Me.soilElements(i).Kx = Me.project.Soils(il + 1).Kx * 3600 * 24
            Me.soilElements(i).Ky = Me.project.Soils(il + 1).Kx * 3600 * 24
            Me.soilElements(i).Kz = Me.project.Soils(il + 1).Kz * 3600 * 24
            Me.soilElements(i).rho = Me.project.Soils(il + 1).rho
            Me.soilElements(i).matId = il
            ' Ko comes from a second, separate layer search at the same centroid.
            Me.soilElements(i).Ko = getSoilKo(Me.soilElements(i).xc, Me.soilElements(i).yc, Me.soilElements(i).zc)
            ' The body load wz is the soil's gt scaled by ConvG and negated, so it points down the
            ' z axis.
            Me.soilElements(i).wz = -Me.project.Soils(il + 1).gt * Me.project.GeneralInfo.ConvG
        Next
    End Sub

    ''' <summary>
    ''' Returns the matid of the first soil layer, in list order, whose volume contains the point,
    ''' so overlapping layers resolve to the earlier one. If no layer matches, it shows a critical
    ''' message and returns 0, which callers that add 1 map to Soils(1).
    ''' </summary>
    Public Function getSoilId(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Integer

        For i As Integer = 0 To Me.soilLayers.Count - 1
            If Me.soilLayers(i).pointInVolume(x, y, z) Then
                Return Me.soilLayers(i).matid
            End If
        Next
        MsgBox("soil not found for coordinates" & x & " " & y & " " & z & " ,default soil soil id=0 is used.", MsgBoxStyle.Critical)
        Return 0
    End Function

    ''' <summary>
    ''' Uses the same first-match search as getSoilId but returns the layer's Ko. If no layer
    ''' contains the point, it shows the message and returns 0.
    ''' </summary>
    Public Function getSoilKo(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double

        For i As Integer = 0 To Me.soilLayers.Count - 1
            If Me.soilLayers(i).pointInVolume(x, y, z) Then
                Return Me.soilLayers(i).Ko
            End If
        Next
        MsgBox("soil not found for coordinates" & x & " " & y & " " & z & " ,default soil soil id=0 is used.", MsgBoxStyle.Critical)
        Return 0
    End Function
    Public Sub DefineNodeActivity()
        For i As Integer = 0 To Me.soilNodes.Count - 1
            ' A VB array bound is an upper index, so each node gets Nstages + 1 flags covering
            ' stages 0 through Nstages. For example, Nstages = 3 gives indices 0..3.
            Me.soilNodes(i).Active = New Boolean(Me.Nstages) {}
        Next
        ' Stages form the outer loop. Each flag is set independently from the node's own
        ' coordinates, with no reference to the previous stage.
        For j As Integer = 0 To Me.Nstages
            For i As Integer = 0 To Me.soilNodes.Count - 1
                Me.soilNodes(i).Active(j) = DefineSpecificNodeActivity(Me.soilNodes(i).x, Me.soilNodes(i).y, Me.soilNodes(i).z, j)
            Next

        Next

    End Sub
    ''' <summary>
    ''' A node is inactive when it lies above the stage surface, or strictly inside any excavation
    ''' that is active at that stage. pointInVolumeExcludeSurface keeps nodes that sit on an
    ''' excavation boundary active, so the faces of the surviving soil keep their nodes. With no
    ''' return type declared, the Boolean is returned as Object.
    ''' </summary>
    Public Function DefineSpecificNodeActivity(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double, ByRef stg As Integer)
        If Me.StageSurfaces(stg).pointaboveSurface(xp, yp, zp) Then
            Return False
        End If
        For i As Integer = 0 To Me.VolumeExcavations.Count - 1
            If Me.VolumeExcavations(i).isActive(stg) Then
                ' The bounding-box test is a cheap filter before the full volume test.
                If Me.VolumeExcavations(i).InExternalBox(xp, yp, zp) Then
                    If Me.VolumeExcavations(i).pointInVolumeExcludeSurface(xp, yp, zp) Then
                        Return False
                    End If
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Element activity uses the same stage-surface and excavation rules as node activity, tested
    ''' at the element centroid.
    ''' </summary>
    Public Sub DefineElementActivity()
        For i As Integer = 0 To Me.soilElements.Count - 1
            Me.soilElements(i).Active = New Boolean(Me.Nstages) {}
        Next
        For j As Integer = 0 To Me.Nstages
            For i As Integer = 0 To Me.soilElements.Count - 1
                Me.soilElements(i).Active(j) = DefineSpecificElementActivity(Me.soilElements(i).xc, Me.soilElements(i).yc, Me.soilElements(i).zc, j)
            Next
        Next
        ' Must come after the element flags are filled, because it switches off nodes that no
        ' active element uses.
        Call renormalizeIntersectingTangentVolumes()
    End Sub
    ''' <summary>
    ''' Each member builds its own per-stage activity from Nstages. Only these six collections are
    ''' handled here; walers, struts, anchors, tiebacks, piles, bolts and train tracks are not.
    ''' </summary>
    Public Sub DefineStructuralNodesElementsActivity()
        For i As Integer = 0 To Me.arb_Volumes.Count - 1
            Me.arb_Volumes(i).defineActivity(Me.Nstages)
        Next
        For i As Integer = 0 To Me.walls.Count - 1
            Me.walls(i).defineActivity(Me.Nstages)
        Next
        For i As Integer = 0 To Me.slabs.Count - 1
            Me.slabs(i).defineActivity(Me.Nstages)
        Next
        For i As Integer = 0 To Me.foundations.Count - 1
            Me.foundations(i).defineActivity(Me.Nstages)
        Next

        For i As Integer = 0 To Me.TunnelLinings.Count - 1
            Me.TunnelLinings(i).defineActivity(Me.Nstages)
        Next
        For i As Integer = 0 To Me.buildings.Count - 1
            Me.buildings(i).defineActivity(Me.Nstages)
        Next

    End Sub
    ''' <summary>
    ''' Walls, slabs and tunnel linings rebuild their geometry first. Each soil element's ten node
    ''' copies are then refreshed from Nodes by id, so node moves made during the rebuild reach the
    ''' elements.
    ''' </summary>
    Public Sub ConstructModifiedGeometry()
        For i As Integer = 0 To Me.walls.Count - 1
            Me.walls(i).ConstructModifiedGeometry()
        Next
        For i As Integer = 0 To Me.slabs.Count - 1
            Me.slabs(i).ConstructModifiedGeometry()
        Next
        For i As Integer = 0 To Me.TunnelLinings.Count - 1
            Me.TunnelLinings(i).ConstructModifiedGeometry()
        Next

        For i As Integer = 0 To Me.soilElements.Count - 1
            Me.soilElements(i).N1.x = Me.Nodes(Me.soilElements(i).N1.id - 1).x
            Me.soilElements(i).N1.y = Me.Nodes(Me.soilElements(i).N1.id - 1).y
            Me.soilElements(i).N1.z = Me.Nodes(Me.soilElements(i).N1.id - 1).z
            Me.soilElements(i).N2.x = Me.Nodes(Me.soilElements(i).N2.id - 1).x
            Me.soilElements(i).N2.y = Me.Nodes(Me.soilElements(i).N2.id - 1).y
            Me.soilElements(i).N2.z = Me.Nodes(Me.soilElements(i).N2.id - 1).z
            Me.soilElements(i).N3.x = Me.Nodes(Me.soilElements(i).N3.id - 1).x
            Me.soilElements(i).N3.y = Me.Nodes(Me.soilElements(i).N3.id - 1).y
            Me.soilElements(i).N3.z = Me.Nodes(Me.soilElements(i).N3.id - 1).z
            Me.soilElements(i).N4.x = Me.Nodes(Me.soilElements(i).N4.id - 1).x
            Me.soilElements(i).N4.y = Me.Nodes(Me.soilElements(i).N4.id - 1).y
            Me.soilElements(i).N4.z = Me.Nodes(Me.soilElements(i).N4.id - 1).z
            Me.soilElements(i).N5.x = Me.Nodes(Me.soilElements(i).N5.id - 1).x
            Me.soilElements(i).N5.y = Me.Nodes(Me.soilElements(i).N5.id - 1).y
            Me.soilElements(i).N5.z = Me.Nodes(Me.soilElements(i).N5.id - 1).z
            Me.soilElements(i).N6.x = Me.Nodes(Me.soilElements(i).N6.id - 1).x
            Me.soilElements(i).N6.y = Me.Nodes(Me.soilElements(i).N6.id - 1).y
            Me.soilElements(i).N6.z = Me.Nodes(Me.soilElements(i).N6.id - 1).z
            Me.soilElements(i).N7.x = Me.Nodes(Me.soilElements(i).N7.id - 1).x
            Me.soilElements(i).N7.y = Me.Nodes(Me.soilElements(i).N7.id - 1).y
            Me.soilElements(i).N7.z = Me.Nodes(Me.soilElements(i).N7.id - 1).z
            Me.soilElements(i).N8.x = Me.Nodes(Me.soilElements(i).N8.id - 1).x
            Me.soilElements(i).N8.y = Me.Nodes(Me.soilElements(i).N8.id - 1).y
            Me.soilElements(i).N8.z = Me.Nodes(Me.soilElements(i).N8.id - 1).z
            Me.soilElements(i).N9.x = Me.Nodes(Me.soilElements(i).N9.id - 1).x
            Me.soilElements(i).N9.y = Me.Nodes(Me.soilElements(i).N9.id - 1).y
            Me.soilElements(i).N9.z = Me.Nodes(Me.soilElements(i).N9.id - 1).z
            Me.soilElements(i).N10.x = Me.Nodes(Me.soilElements(i).N10.id - 1).x
            Me.soilElements(i).N10.y = Me.Nodes(Me.soilElements(i).N10.id - 1).y
            Me.soilElements(i).N10.z = Me.Nodes(Me.soilElements(i).N10.id - 1).z
        Next

    End Sub

    ''' <summary>
    ''' For each stage, marks every node used by an active element and switches off any node left
    ''' unmarked. It only turns nodes off, never on. For example, a node on an excavation face stays
    ''' active after the node pass, but if the centroids of all its elements lie inside the
    ''' excavation, no active element marks it and it becomes inactive here.
    ''' </summary>
    Public Sub renormalizeIntersectingTangentVolumes()
        For j = 0 To Me.Nstages

            ' A new array is made for each stage, so every entry starts False. It is sized by
            ' soilNodes and indexed by id - 1, which requires every element node id to lie between
            ' 1 and soilNodes.Count.
            Dim tempBoolinterfaces(Me.soilNodes.Count - 1) As Boolean
            For i As Integer = 0 To Me.soilElements.Count - 1
                If Me.soilElements(i).Active(j) Then
                    tempBoolinterfaces(Me.soilElements(i).N1.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N2.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N3.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N4.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N5.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N6.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N7.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N8.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N9.id - 1) = True
                    tempBoolinterfaces(Me.soilElements(i).N10.id - 1) = True
                End If
            Next
            For i As Integer = 0 To Me.soilNodes.Count - 1
                If tempBoolinterfaces(i) = False Then Me.soilNodes(i).Active(j) = False
            Next

        Next

    End Sub
    ''' <summary>
    ''' Unlike the node test, this uses pointInVolume at the centroid, which includes the boundary
    ''' surface. An element whose centroid lies inside or on an active excavation is removed.
    ''' </summary>
    Public Function DefineSpecificElementActivity(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double, ByRef stg As Integer)
        If Me.StageSurfaces(stg).pointaboveSurface(xp, yp, zp) Then
            Return False
        End If
        For i As Integer = 0 To Me.VolumeExcavations.Count - 1
            If Me.VolumeExcavations(i).isActive(stg) Then
                If Me.VolumeExcavations(i).InExternalBox(xp, yp, zp) Then
                    If Me.VolumeExcavations(i).pointInVolume(xp, yp, zp) Then
                        Return False
                    End If
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Walers and struts each append their messages to a local list that this routine creates.
    ''' </summary>
    Public Sub checkWarningsSystem()
        Dim warnings As New List(Of String)
        For i As Integer = 0 To Me.walers.Count - 1
            Me.walers(i).checkWarnings(warnings)
        Next
        For i As Integer = 0 To Me.struts.Count - 1
            Me.struts(i).checkWarnings(warnings)
        Next
    End Sub
    ''' <summary>
    ''' Redraws the preprocessing view for stage stg: the stage surface, any water surface, soil
    ''' layers, soil loads and zones, and each structural collection.
    ''' </summary>
    Public Sub update3DFEMpreprocessing(ByRef stg As Integer)
        ' The geological model is refreshed only when the stratigraphy type is 1.
        If Project3D.SoilStratigraphy3DFEM.StratigraphyType = 1 Then
            Project3D.SoilStratigraphy3DFEM.GEOmodel.updategraphics()
        End If

        Me.StageSurfaces(stg).updateGraphics(System.Drawing.Color.LightGoldenrodYellow, 0.01)
        ' A water surface is drawn only if one exists at index stg; with fewer water surfaces than
        ' stages, later stages show none.
        If Me.WaterSurfaces.Count - 1 >= stg Then
            Me.WaterSurfaces(stg).updateGraphics(Color.Aqua, 0)
        End If

        For i As Integer = 0 To Me.soilLayers.Count - 1
            ' The layer colour uses the same matid + 1 offset into Soils as
            ' ApplyPropertiesonSoils.
            Me.soilLayers(i).updateGraphics(Me.project.Soils(Me.soilLayers(i).matid + 1).Color)
        Next
        For i As Integer = 0 To Me.planeLoadsSoil.Count - 1
            Me.planeLoadsSoil(i).updateGraphics(Me.ArrowTh, Me.LoadScale, stg, System.Drawing.Color.Red)
        Next
        For i As Integer = 0 To Me.LinearLoadsSoil.Count - 1
            Me.LinearLoadsSoil(i).updateGraphics(Me.ArrowTh, Me.LoadScale, stg, System.Drawing.Color.Red)
        Next
        For i As Integer = 0 To Me.pointLoadsSoil.Count - 1
            Me.pointLoadsSoil(i).updateGraphics(Me.ArrowTh, Me.LoadScale, stg, System.Drawing.Color.Red)
        Next
        For i As Integer = 0 To Me.soilzones.Count - 1
            Me.soilzones(i).updateGraphics(stg)
        Next
        For i As Integer = 0 To Me.arb_Volumes.Count - 1
            ' Arbitrary volumes are the only members filtered by stage activity here. Walls and
            ' slabs below also draw their holes and mesh loads for stg.
            If Me.arb_Volumes(i).isActive(stg) Then
                Me.arb_Volumes(i).updateGraphics(Me.arb_Volumes(i).Mycolor)
            End If
        Next
        For i As Integer = 0 To Me.walls.Count - 1
            Me.walls(i).updateGraphics_Pre()
            Me.walls(i).updateGraphics_Pre_Holes(stg)
            Me.walls(i).updateGraphics_Mesh_Loads(Me.ArrowTh, Me.LoadScale, stg)
        Next
        For i As Integer = 0 To Me.walers.Count - 1
            Me.walers(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.struts.Count - 1
            Me.struts(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.slabs.Count - 1
            Me.slabs(i).updateGraphics_Pre()
            Me.slabs(i).updateGraphics_Pre_Holes(stg)
            Me.slabs(i).updateGraphics_Mesh_Loads(Me.ArrowTh, Me.LoadScale, stg)
        Next
        For i As Integer = 0 To Me.Anchors.Count - 1
            Me.Anchors(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.Tiebacks.Count - 1
            Me.Tiebacks(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.Wallpiles.Count - 1
            Me.Wallpiles(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.foundations.Count - 1
            Me.foundations(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.piles.Count - 1
            Me.piles(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.TunnelLinings.Count - 1
            Me.TunnelLinings(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.Bolts.Count - 1
            Me.Bolts(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.TrainTracks.Count - 1
            Me.TrainTracks(i).updateGraphics_Pre()
        Next
        For i As Integer = 0 To Me.buildings.Count - 1
            Me.buildings(i).updateGraphics_Pre()
        Next
    End Sub
End Class
