' Builds a layered 3D soil model inside the project's model box from borehole logs, and turns it
' into closed triangle-mesh volumes, one per soil layer. The constructor reads the box bounds and
' either keeps the borehole list or, with exactly three boreholes, rebuilds it so that boreholes 1
' and 2 each appear at two positions. CreateVolumes then runs the main sequence: it groups layer
' tops across boreholes, sorts and fills the layers, builds each layer surface, resamples every
' surface onto one shared triangle mesh, and closes the space between consecutive surfaces into
' volumes. The fields Boreholes, Layers, Volumes and the box bounds are shared by all of these
' steps. The graphics and text-export methods read the same Boreholes and Layers afterwards.
Imports HelixPile.MOD_3D_Project
Public Class geologicalModel3D
    ''' <summary>
    ''' Most loops below start at 1, so element 0 of this list and element 0 of each borehole's
    ''' MyLayers are not read by them.
    ''' </summary>
    Dim Boreholes As New List(Of MOD_BoringClass.Boring)
    ''' <summary>
    ''' Source of the box bounds, soil colours, Ko values and soil count used throughout.
    ''' </summary>
    Dim project As Project3D_Deep
    ''' <summary>
    ''' Model box bounds copied from the project in the constructor. boxZi is the model bottom and
    ''' serves as the floor elevation for missing layers, for the last volume and for the last drawn
    ''' borehole segment.
    ''' </summary>
    Dim BoxXi As Double, BoxXf As Double, BoxYi As Double, BoxYf As Double, boxZi As Double
    ''' <summary>
    ''' Square count passed to CreateCubicPlains when RestructureType is 1.
    ''' </summary>
    Dim NumSquares As Integer = 3
    ''' <summary>
    ''' Grid count that CalculateCubicTriangles multiplies by 4 before generating triangles, so the
    ''' default 4 gives 16.
    ''' </summary>
    Dim NumSquares_PlotGrid As Integer = 4

    ''' <summary>
    ''' The box bounds are read before the borehole list is handled because PlanarStratigraphy uses
    ''' them. When the count is not three, the caller's list object itself is stored, so later
    ''' changes to it are seen by both sides.
    ''' </summary>
    Friend Sub New(ByRef project As Project3D_Deep, ByRef boreholes As List(Of MOD_BoringClass.Boring), ByRef ExtrapolationType As Integer, ByRef RestructureType As Integer)
        Me.project = project
        Me.BoxXi = project.FEM3D_modelproperties.Xmin
        Me.BoxXf = project.FEM3D_modelproperties.Xmax
        Me.BoxYi = project.FEM3D_modelproperties.Ymin
        Me.BoxYf = project.FEM3D_modelproperties.Ymax
        Me.boxZi = project.FEM3D_modelproperties.Zmin
        ' With exactly three boreholes, the stored list becomes five entries: element 0 is kept,
        ' and boreholes 1 and 2 are each placed at two new positions.
        If boreholes.Count = 3 Then
            Call PlanarStratigraphy(boreholes)
        Else
            Me.Boreholes = boreholes
        End If
        Me.ExtrapolationType = ExtrapolationType
        Me.RestructureType = RestructureType
    End Sub
    ''' <summary>
    ''' Replaces Boreholes with five clones: borehole 0 unchanged, then boreholes 1 and 2 at a first
    ''' pair of new positions, then again at a second pair. In the general case the new positions
    ''' lie on two parallel lines of slope m through the original locations of boreholes 1 and 2.
    ''' They are offset on each side by a quarter of the smallest distance from either borehole to a
    ''' box side, so layer tops come from four x,y positions.
    ''' </summary>
    Friend Sub PlanarStratigraphy(ByRef boreholes As List(Of MOD_BoringClass.Boring))
        Dim Boreholes2 As New List(Of MOD_BoringClass.Boring)
        Boreholes2.Add(boreholes(0).Clone(False, False))
        Dim r1x As Double = boreholes(1).X, r2x As Double = boreholes(2).X
        Dim r1y As Double = boreholes(1).Y, r2y As Double = boreholes(2).Y
        ' m is the negated slope of the line from borehole 1 to borehole 2, and c1 and c2 are the
        ' intercepts of lines of slope m through each of them. Example: r1 at (20,30) and r2 at
        ' (40,60) give m = -(-30)/(-20) = -1.5, c1 = 60 and c2 = 120.
        Dim m As Double = -(r1y - r2y) / (r1x - r2x), c1 As Double = r1y - m * r1x, c2 As Double = r2y - m * r2x
        Dim xr As New List(Of Double), yr As New List(Of Double)
        ' If either borehole sits on or outside the box in x or y, the four positions are fixed at
        ' the box's thirds. Positions (1/3,1/3) and (1/3,2/3) take borehole 1's log, and (2/3,2/3)
        ' and (2/3,1/3) take borehole 2's.
        If r1x <= BoxXi Or r1x >= BoxXf Or r2x <= BoxXi Or r2x >= BoxXf Or r1y <= BoxYi Or r1y >= BoxYf Or r2y <= BoxYi Or r2y >= BoxYf Then
            xr.Add(BoxXi + (BoxXf - BoxXi) / 3)
            xr.Add(BoxXi + (BoxXf - BoxXi) * 2 / 3)
            xr.Add(BoxXi + (BoxXf - BoxXi) / 3)
            xr.Add(BoxXi + (BoxXf - BoxXi) * 2 / 3)
            yr.Add(BoxYi + (BoxYf - BoxYi) / 3)
            yr.Add(BoxYi + (BoxYf - BoxYi) * 2 / 3)
            yr.Add(BoxYi + (BoxYf - BoxYi) * 2 / 3)
            yr.Add(BoxYi + (BoxYf - BoxYi) / 3)
        ElseIf r1x = r2x Then
            Dim C As New List(Of Double)
            C.Add(Math.Abs(BoxXi - r1x) / 4)
            C.Add(Math.Abs(BoxXi - r2x) / 4)
            C.Add(Math.Abs(BoxXf - r1x) / 4)
            C.Add(Math.Abs(BoxXf - r2x) / 4)
            C.Add(Math.Abs(BoxYi - r1y) / 4)
            C.Add(Math.Abs(BoxYi - r2y) / 4)
            C.Add(Math.Abs(BoxYf - r1y) / 4)
            C.Add(Math.Abs(BoxYf - r2y) / 4)
            ' Picks the index of the smallest of the eight quarter-distances, and ties keep the
            ' earlier index. Example: a box spanning 0 to 100 in both axes, with r1 at (20,30) and
            ' r2 at (40,60), gives 5, 10, 20, 15, 7.5, 15, 17.5 and 10, so the index is 0 and C =
            ' 5.
            Dim i1 As Integer = -1
            For i = 0 To C.Count - 1
                If i1 = -1 Then
                    i1 = i
                ElseIf C(i) < C(i1) Then
                    i1 = i
                End If
            Next
            xr.Add(C(i1) + r1x)
            xr.Add(C(i1) + r2x)
            xr.Add(-C(i1) + r1x)
            xr.Add(-C(i1) + r2x)
            yr.Add(r1y)
            yr.Add(r2y)
            yr.Add(r1y)
            yr.Add(r2y)

        ElseIf r1y = r2y Then
            Dim C As New List(Of Double)
            C.Add(Math.Abs(BoxXi - r1x) / 4)
            C.Add(Math.Abs(BoxXi - r2x) / 4)
            C.Add(Math.Abs(BoxXf - r1x) / 4)
            C.Add(Math.Abs(BoxXf - r2x) / 4)
            C.Add(Math.Abs(BoxYi - r1y) / 4)
            C.Add(Math.Abs(BoxYi - r2y) / 4)
            C.Add(Math.Abs(BoxYf - r1y) / 4)
            C.Add(Math.Abs(BoxYf - r2y) / 4)
            Dim i1 As Integer = -1
            For i = 0 To C.Count - 1
                If i1 = -1 Then
                    i1 = i
                ElseIf C(i) < C(i1) Then
                    i1 = i
                End If
            Next
            yr.Add(C(i1) + r1y)
            yr.Add(C(i1) + r2y)
            yr.Add(-C(i1) + r1y)
            yr.Add(-C(i1) + r2y)
            xr.Add(r1x)
            xr.Add(r2x)
            xr.Add(r1x)
            xr.Add(r2x)

        Else
            ' General case: the positions are found on the slope-m lines through each borehole,
            ' shifting whichever axis gave the smallest distance.
            Dim C As New List(Of Double)
            C.Add(Math.Abs(BoxXi - r1x) / 4)
            C.Add(Math.Abs(BoxXi - r2x) / 4)
            C.Add(Math.Abs(BoxXf - r1x) / 4)
            C.Add(Math.Abs(BoxXf - r2x) / 4)
            C.Add(Math.Abs(BoxYi - r1y) / 4)
            C.Add(Math.Abs(BoxYi - r2y) / 4)
            C.Add(Math.Abs(BoxYf - r1y) / 4)
            C.Add(Math.Abs(BoxYf - r2y) / 4)
            Dim i1 As Integer = -1
            For i = 0 To C.Count - 1
                If i1 = -1 Then
                    i1 = i
                ElseIf C(i) < C(i1) Then
                    i1 = i
                End If
            Next
            ' Indices 0 to 3 shift along x and solve y from each line. Any other index shifts
            ' along y and solves x.
            If i1 < 4 Then
                ' Continuing the example, x = 25, 45, 15 and 35, and y = -1.5 times x plus c gives
                ' 22.5, 52.5, 37.5 and 67.5. Borehole 1's log lands at (25,22.5) and (15,37.5),
                ' and borehole 2's at (45,52.5) and (35,67.5).
                xr.Add(r1x + C(i1))
                xr.Add(r2x + C(i1))
                xr.Add(r1x - C(i1))
                xr.Add(r2x - C(i1))
                yr.Add(m * xr(0) + c1)
                yr.Add(m * xr(1) + c2)
                yr.Add(m * xr(2) + c1)
                yr.Add(m * xr(3) + c2)
            Else
                ' Solving x divides by m, which is nonzero here because r1y differs from r2y in
                ' this branch.
                yr.Add(r1y + C(i1))
                yr.Add(r2y + C(i1))
                yr.Add(r1y - C(i1))
                yr.Add(r2y - C(i1))
                xr.Add((yr(0) - c1) / m)
                xr.Add((yr(1) - c2) / m)
                xr.Add((yr(2) - c1) / m)
                xr.Add((yr(3) - c2) / m)
            End If
        End If

        ' The first pair of clones takes positions 0 and 1, and the second pair takes positions 2
        ' and 3. The clones' layer lists are not touched, so each new position repeats the log of
        ' the borehole it came from.
        Boreholes2.Add(boreholes(1).Clone(False, False))
        Boreholes2.Add(boreholes(2).Clone(False, False))
        Boreholes2(Boreholes2.Count - 2).X = xr(0)
        Boreholes2(Boreholes2.Count - 2).Y = yr(0)
        Boreholes2(Boreholes2.Count - 1).X = xr(1)
        Boreholes2(Boreholes2.Count - 1).Y = yr(1)

        Boreholes2.Add(boreholes(1).Clone(False, False))
        Boreholes2.Add(boreholes(2).Clone(False, False))
        Boreholes2(Boreholes2.Count - 2).X = xr(2)
        Boreholes2(Boreholes2.Count - 2).Y = yr(2)
        Boreholes2(Boreholes2.Count - 1).X = xr(3)
        Boreholes2(Boreholes2.Count - 1).Y = yr(3)

        ' Boreholes now holds five entries, ordered by source borehole as 0, 1, 2, 1, 2. The
        ' caller's list is only read.
        Me.Boreholes = Boreholes2

    End Sub
    ''' <summary>
    ''' Returns the straight-line distance between (x1, y1) and (x2, y2). Both x values come first,
    ''' then both y values, so Det(0, 3, 0, 4) is 5.
    ''' </summary>
    Function Det(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double) As Double
        Return Math.Sqrt((x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2))

    End Function
    ''' <summary>
    ''' Soil layers, sorted by CreateVolumes from highest to lowest mean top elevation. Volume k
    ''' spans Layers(k) down to Layers(k+1), or down to boxZi for the last layer.
    ''' </summary>
    Public Layers As List(Of layerGEO3D)
    ''' <summary>
    ''' Filled by CreateLayerVolumes and never cleared in this class, so each call of CreateVolumes
    ''' appends another full set.
    ''' </summary>
    Public Volumes As New List(Of FEvolume3D)
    ''' <summary>
    ''' Compared as an integer in CreateLayerSurface: 0 selects CreateTriangleBasis_NNextrap and 1
    ''' selects CreateTriangleBasis_LinearExtrap. The constructor overwrites this default.
    ''' </summary>
    Dim ExtrapolationType As Integer = 1
    ''' <summary>
    ''' In redefineSurface, 0 samples each surface from its basic triangle mesh and 1 samples it
    ''' with getCubicZ. A value of 1 also triggers CalculateCubicTriangles in CreateVolumes.
    ''' </summary>
    Dim RestructureType As Integer = 0
    ''' <summary>
    ''' Named values matching the integer codes that CreateLayerSurface tests.
    ''' </summary>
    Public Enum ExtrapolationTypes
        extrapolationType_NN = 0
        extrapolationType_Linear = 1

    End Enum
    ''' <summary>
    ''' Named values matching the integer codes that CreateVolumes and redefineSurface test.
    ''' </summary>
    Public Enum RestructureTypes
        Restructure_Linear = 0
        Restructure_bicubic = 1

    End Enum
    ''' <summary>
    ''' Layers must be sorted top to bottom before FillingIn, which copies missing points from the
    ''' layer below, and before CreateLayerVolumes, which pairs each layer with the next. Every
    ''' layer surface is resampled on the same mesh, so triangle i has the same x,y footprint in
    ''' every layer. CreateVolumeFromSurfaces relies on that when it pairs triangles by index.
    ''' </summary>
    Sub CreateVolumes()
        Call FindDifBoreholes()

        ' At least one layer is needed, since Layers(0) is read below to seed the mesh.
        Layers = Me.SelectIncludedSoils
        Call Me.SortSoilLayers()
        Call Me.FillingIn()
        For i = 0 To Layers.Count - 1
            Call CreateLayerSurface(Layers(i))
        Next
        ' Target element size for the shared mesh is one fifth of the shorter box side; a 100 by
        ' 60 box gives min(20, 12) = 12.
        Dim wi As Double = Math.Min((BoxXf - BoxXi) / 5, (BoxYf - BoxYi) / 5)
        Dim MeshDef As New TriangleMeshGEO3D
        ' The shared mesh is seeded from the top layer's point locations. After FillingIn, those
        ' include every borehole location from index 1 on.
        Call MeshDef.TriangleMeshCreation(wi, Layers(0).x, Layers(0).y, project.FEM3D_modelproperties.Xmin, project.FEM3D_modelproperties.Xmax, project.FEM3D_modelproperties.Ymin, project.FEM3D_modelproperties.Ymax)

        ' The cubic data is prepared before redefineSurface, which in this mode samples each layer
        ' with getCubicZ.
        If RestructureType = 1 Then
            Call CalculateCubicTriangles(Layers, NumSquares, BoxXi, BoxXf, BoxYi, BoxYf, NumSquares_PlotGrid)
        End If

        For i = 0 To Layers.Count - 1
            Call redefineSurface(MeshDef, Layers(i))
        Next
        Call CreateLayerVolumes()
    End Sub
    Sub FindDifBoreholes()
        Dim borhols As New List(Of Dpoint)
    End Sub
    ''' <summary>
    ''' Groups layer entries from boreholes 1 onward by LayerIndx, creating one layerGEO3D per
    ''' distinct index in first-seen order. Each entry adds its borehole's x and y and the entry's
    ''' EL as a top point. A borehole listing the same index twice adds two points at one location.
    ''' </summary>
    Function SelectIncludedSoils() As List(Of layerGEO3D)
        Dim SoilLayers As New List(Of layerGEO3D)
        For i = 1 To Boreholes.Count - 1
            For j = 1 To Boreholes(i).MyLayers.Count - 1
                Dim found As Boolean = False
                For k = 0 To SoilLayers.Count - 1
                    If Boreholes(i).MyLayers(j).LayerIndx = SoilLayers(k).Soilindex Then
                        SoilLayers(k).AddTopPoint(Boreholes(i).X, Boreholes(i).Y, Boreholes(i).MyLayers(j).EL)
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    SoilLayers.Add(New layerGEO3D(Boreholes(i).MyLayers(j).LayerIndx))
                    SoilLayers(SoilLayers.Count - 1).AddTopPoint(Boreholes(i).X, Boreholes(i).Y, Boreholes(i).MyLayers(j).EL)
                End If
            Next
        Next
        Return SoilLayers
    End Function
    ''' <summary>
    ''' Sorts by mean top elevation, highest first, and ties keep their earlier order. Example:
    ''' means of 5, 10 and 7 give the layer order 1, 2, 0.
    ''' </summary>
    Sub SortSoilLayers()
        Dim ids As New List(Of Integer)
        Dim elevations As New List(Of Double)
        Dim sortedLayers As List(Of layerGEO3D)
        For i = 0 To Layers.Count - 1
            Layers(i).calcZmean()
            ids.Add(i)
            elevations.Add(Layers(i).Ztop_mean)
        Next
        Call SortByElevationId(elevations, ids)
        sortedLayers = New List(Of layerGEO3D)
        For i = 0 To ids.Count - 1
            sortedLayers.Add(Layers(ids(i)))
        Next
        Layers = sortedLayers
    End Sub
    ''' <summary>
    ''' Walks each borehole location through the layers from bottom to top. A layer with no point
    ''' there gets one: the bottom layer at boxZi, any other layer at the elevation of the layer
    ''' directly below. Bottom-up order is needed because each layer copies from the one below,
    ''' which has already been filled for this borehole. Example: with layers A, B and C sorted top
    ''' down and a borehole that logs only A and B, C gets a point at boxZi, giving zero thickness
    ''' there.
    ''' </summary>
    Sub FillingIn()
        For i = 1 To Boreholes.Count - 1
            Dim bh As MOD_BoringClass.Boring = Boreholes(i)
            For j = 0 To Layers.Count - 1
                Dim n As Integer = Layers.Count - 1 - j
                Dim found As Boolean = False
                For k = 0 To Layers(n).x.Count - 1
                    ' Locations are matched by exact equality of x and y.
                    If Layers(n).x(k) = bh.X And Layers(n).y(k) = bh.Y Then
                        found = True
                    End If
                Next
                If Not found Then
                    If n = Layers.Count - 1 Then
                        Layers(n).x.Add(bh.X)
                        Layers(n).y.Add(bh.Y)
                        Layers(n).ztop.Add(boxZi)
                    Else
                        ' If the lower layer holds several points at this location, each one is
                        ' copied.
                        For k = 0 To Layers(n + 1).x.Count - 1
                            If Layers(n + 1).x(k) = bh.X And Layers(n + 1).y(k) = bh.Y Then
                                Layers(n).x.Add(Layers(n + 1).x(k))
                                Layers(n).y.Add(Layers(n + 1).y(k))
                                Layers(n).ztop.Add(Layers(n + 1).ztop(k))
                            End If
                        Next
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Insertion sort that moves each entry of sequence together with its entry of vertexlist,
    ''' changing both lists in place. The negated test stops when the earlier value is greater than
    ''' or equal to z. As a result, values end in descending order and equal values keep their input
    ''' order.
    ''' </summary>
    Sub SortByElevationId(ByRef vertexlist As List(Of Double), ByRef sequence As List(Of Integer))
        Dim i As Integer, j As Integer, seq As Integer
        Dim z As Double
        For i = 1 To vertexlist.Count - 1
            z = vertexlist(i)
            seq = sequence(i)
            For j = i - 1 To 0 Step -1
                ' Exit For leaves j at the stopping position. If the loop runs to completion, j
                ' ends at -1, so the element goes to index 0.
                If -vertexlist(j) <= -z Then Exit For
                vertexlist(j + 1) = vertexlist(j)
                sequence(j + 1) = sequence(j)
            Next
            vertexlist(j + 1) = z
            sequence(j + 1) = seq
        Next
    End Sub
    ''' <summary>
    ''' Values other than 0 and 1 make no call, leaving the layer's basic mesh as it was.
    ''' </summary>
    Sub CreateLayerSurface(ByRef layer As layerGEO3D)
        If ExtrapolationType = 0 Then
            layer.CreateTriangleBasis_NNextrap(project.FEM3D_modelproperties.Xmin, project.FEM3D_modelproperties.Xmax, project.FEM3D_modelproperties.Ymin, project.FEM3D_modelproperties.Ymax)
        ElseIf ExtrapolationType = 1 Then
            layer.CreateTriangleBasis_LinearExtrap(project.FEM3D_modelproperties.Xmin, project.FEM3D_modelproperties.Xmax, project.FEM3D_modelproperties.Ymin, project.FEM3D_modelproperties.Ymax)
        End If
    End Sub


    ''' <summary>
    ''' Gives the layer its own copy of the shared mesh, with new point objects for every vertex of
    ''' every triangle. That way z can be set per layer without touching the shared mesh or other
    ''' layers. Triangle order is kept, so index i stays the same footprint in every layer. Any
    ''' RestructureType other than 0 or 1 leaves the z values copied from the shared mesh.
    ''' </summary>
    Sub redefineSurface(ByRef ConsistentMesh As TriangleMeshGEO3D, ByRef layer As layerGEO3D)
        layer.TriangleSmoothedMesh = New TriangleMeshGEO3D
        For Each tri In ConsistentMesh.Triangles
            layer.TriangleSmoothedMesh.Triangles.Add(New surfaceTriangle(0, New surfacePoint(0, tri.p1.x, tri.p1.y, tri.p1.z), New surfacePoint(0, tri.p2.x, tri.p2.y, tri.p2.z), New surfacePoint(0, tri.p3.x, tri.p3.y, tri.p3.z)))
        Next
        If RestructureType = 0 Then

            For i = 0 To layer.TriangleSmoothedMesh.Triangles.Count - 1
                layer.TriangleSmoothedMesh.Triangles(i).p1.z = layer.TriangleBasicMesh.getZ(layer.TriangleSmoothedMesh.Triangles(i).p1.x, layer.TriangleSmoothedMesh.Triangles(i).p1.y)
                layer.TriangleSmoothedMesh.Triangles(i).p2.z = layer.TriangleBasicMesh.getZ(layer.TriangleSmoothedMesh.Triangles(i).p2.x, layer.TriangleSmoothedMesh.Triangles(i).p2.y)
                layer.TriangleSmoothedMesh.Triangles(i).p3.z = layer.TriangleBasicMesh.getZ(layer.TriangleSmoothedMesh.Triangles(i).p3.x, layer.TriangleSmoothedMesh.Triangles(i).p3.y)
            Next
            ' Runs once all vertex heights of the copy have been set.
            layer.TriangleSmoothedMesh.ResetPlaneCoordinates()
        ElseIf RestructureType = 1 Then

            For i = 0 To layer.TriangleSmoothedMesh.Triangles.Count - 1
                layer.TriangleSmoothedMesh.Triangles(i).p1.z = layer.getCubicZ(layer.TriangleSmoothedMesh.Triangles(i).p1.x, layer.TriangleSmoothedMesh.Triangles(i).p1.y)
                layer.TriangleSmoothedMesh.Triangles(i).p2.z = layer.getCubicZ(layer.TriangleSmoothedMesh.Triangles(i).p2.x, layer.TriangleSmoothedMesh.Triangles(i).p2.y)
                layer.TriangleSmoothedMesh.Triangles(i).p3.z = layer.getCubicZ(layer.TriangleSmoothedMesh.Triangles(i).p3.x, layer.TriangleSmoothedMesh.Triangles(i).p3.y)
            Next
            layer.TriangleSmoothedMesh.ResetPlaneCoordinates()
        End If

    End Sub

    ''' <summary>
    ''' At least one layer is needed. Each volume lies between one layer's surface and the surface
    ''' of the next layer below it, and the last layer is closed by a flat copy of its own surface
    ''' at boxZi.
    ''' </summary>
    Sub CreateLayerVolumes()
        For i = 0 To Layers.Count - 2

            Volumes.Add(Me.CreateVolumeFromSurfaces(Layers(i), Layers(i).TriangleSmoothedMesh, Layers(i + 1).TriangleSmoothedMesh))

        Next
        Dim LastVol As TriangleMeshGEO3D = Layers(Layers.Count - 1).TriangleSmoothedMesh.singleElevationCopy(boxZi)
        Volumes.Add(Me.CreateVolumeFromSurfaces(Layers(Layers.Count - 1), Layers(Layers.Count - 1).TriangleSmoothedMesh, LastVol))

    End Sub
    ''' <summary>
    ''' Builds one volume from triangles paired by index, with surf1 on top and surf2 below, so both
    ''' must have the same triangle count and order. A pair at or below at every vertex gives
    ''' nothing. A pair at or above at every vertex, and above at one at least, is kept whole. A
    ''' pair that crosses is cut where the surfaces meet, and only the part where surf1 is higher is
    ''' kept. CheckVolumeBoundary adds side walls on the box faces.
    ''' </summary>
    Function CreateVolumeFromSurfaces(ByRef layer As layerGEO3D, ByVal surf1 As TriangleMeshGEO3D, ByRef surf2 As TriangleMeshGEO3D)
        Dim vol As New FEvolume3D
        ' The material id is one less than the soil index, while Ko is read from project.Soils at
        ' the soil index itself.
        vol.matid = layer.Soilindex - 1
        vol.Ko = project.Soils(layer.Soilindex).KoNC
        For i = 0 To surf1.Triangles.Count - 1
            Dim tr1 As surfaceTriangle = surf1.Triangles(i), tr2 As surfaceTriangle = surf2.Triangles(i)
            ' When the top is at or below the bottom at all three vertices, the thickness is zero
            ' or negative and no triangles are added.
            If tr1.p1.z <= tr2.p1.z And tr1.p2.z <= tr2.p2.z And tr1.p3.z <= tr2.p3.z Then
                Continue For

            ElseIf tr1.p1.z < tr2.p1.z And tr1.p2.z < tr2.p2.z Then
                '                       tr1.p3
                '       tr1.p1                          tr1.p2
                '----------------------------------------------

                '------------------------------------------
                '       tr2.p1                          tr2.p2
                '                       tr2.p3
                Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                ' With p1 and p2 strictly below, only p3 is above, so the kept part is a wedge.
                ' Its top is the two crossing points with tr1.p3, and its bottom is the same
                ' points with tr2.p3.
                Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)
                vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr1.p3))
                vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr2.p3))
                Call Me.CheckVolumeBoundary(vol.meshTriangles, vol.meshTriangles(vol.meshTriangles.Count - 2), vol.meshTriangles(vol.meshTriangles.Count - 1))
            ElseIf tr1.p1.z < tr2.p1.z And tr1.p3.z < tr2.p3.z Then
                '                       tr2.p2
                '       tr1.p1                          tr2.p1
                '----------------------------------------------
                '       tr1.p2                          tr2.p3
                Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                ' Here only p2 is above, so both wedge faces use p2.
                Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)
                vol.meshTriangles.Add(New surfaceTriangle(0, pc2, tr1.p2, pc1))
                vol.meshTriangles.Add(New surfaceTriangle(0, pc2, tr2.p2, pc1))
                Call Me.CheckVolumeBoundary(vol.meshTriangles, vol.meshTriangles(vol.meshTriangles.Count - 2), vol.meshTriangles(vol.meshTriangles.Count - 1))
            ElseIf tr1.p2.z < tr2.p2.z And tr1.p3.z < tr2.p3.z Then
                '       tr2.p1                          tr1.p1
                '       tr2.p3                          tr1.p2
                '----------------------------------------------
                '                       tr2.p2
                Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                ' Here only p1 is above, so both wedge faces use p1.
                Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)
                vol.meshTriangles.Add(New surfaceTriangle(0, tr1.p1, pc1, pc2))
                vol.meshTriangles.Add(New surfaceTriangle(0, tr2.p1, pc1, pc2))
                Call Me.CheckVolumeBoundary(vol.meshTriangles, vol.meshTriangles(vol.meshTriangles.Count - 2), vol.meshTriangles(vol.meshTriangles.Count - 1))
            Else
                ' From here at most one vertex is strictly below, here p1, and at least one other
                ' vertex is above.
                If tr1.p1.z < tr2.p1.z Then
                    '       tr2.p2 -------tr1.p1
                    '    tr1.p2           tr2.p3
                    '             tr1.p3
                    If tr1.p2.z = tr2.p2.z Or tr1.p3.z = tr2.p3.z Then
                        '       tr2.p2 --------- tr1.p1
                        '    tr1.p2                tr2.p3
                        '                 tr1.p3
                        Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                        ' When one of the other vertices has equal heights, the crossing points
                        ' include that vertex. The kept part is then a single wedge toward the
                        ' vertex that is above.
                        Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)
                        ' If the heights are equal at p2, then p3 is the vertex above, and the
                        ' other way round.
                        If tr1.p2.z = tr2.p2.z Then
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr1.p3))
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr2.p3))
                        Else
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr1.p2))
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr2.p2))
                        End If
                        Call Me.CheckVolumeBoundary(vol.meshTriangles, vol.meshTriangles(vol.meshTriangles.Count - 2), vol.meshTriangles(vol.meshTriangles.Count - 1))
                    Else
                        '       tr2.p2 -------tr1.p1
                        '    tr1.p2  /pc1 pc2   tr2.p3
                        '             tr1.p3
                        Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                        ' With two vertices above, the kept part is a quadrilateral made of the
                        ' two crossing points and those two vertices. It is split into two
                        ' triangles on each surface, each carrying its source triangle's plane.
                        Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)
                        Dim Triangles1 As New List(Of surfaceTriangle), Triangles2 As New List(Of surfaceTriangle)
                        Call Create_2_Triangles_From_Plane({pc1, pc2, tr1.p2, tr1.p3}, Triangles1, tr1.plane)
                        Call Create_2_Triangles_From_Plane({pc1, pc2, tr2.p2, tr2.p3}, Triangles2, tr2.plane)
                        For j = 0 To Triangles1.Count - 1
                            vol.meshTriangles.Add(Triangles1(j))
                            vol.meshTriangles.Add(Triangles2(j))
                            Call Me.CheckVolumeBoundary(vol.meshTriangles, vol.meshTriangles(vol.meshTriangles.Count - 2), vol.meshTriangles(vol.meshTriangles.Count - 1))
                        Next
                    End If
                ElseIf tr1.p2.z < tr2.p2.z Then
                    '       tr2.p3 -------tr1.p2
                    '    tr1.p3           tr2.p1
                    '             tr1.p1
                    If tr1.p1.z = tr2.p1.z Or tr1.p3.z = tr2.p3.z Then
                        '       tr2.p3 ---------tr1.p2
                        '    tr1.p3               tr2.p1
                        '             tr1.p1
                        Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                        Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)

                        If tr1.p1.z = tr2.p1.z Then
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr1.p3))
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr2.p3))
                        Else
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr1.p1))
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr2.p1))
                        End If
                        Call Me.CheckVolumeBoundary(vol.meshTriangles, vol.meshTriangles(vol.meshTriangles.Count - 2), vol.meshTriangles(vol.meshTriangles.Count - 1))
                    Else
                        '       tr2.p3 -------tr1.p2
                        '     tr1.p3  /pc1 pc2   tr2.p1
                        '             tr1.p1
                        Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                        ' Same quadrilateral split as above, with p2 below and p3 and p1 above.
                        Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)
                        Dim Triangles1 As New List(Of surfaceTriangle), Triangles2 As New List(Of surfaceTriangle)
                        Call Create_2_Triangles_From_Plane({pc1, pc2, tr1.p3, tr1.p1}, Triangles1, tr1.plane)
                        Call Create_2_Triangles_From_Plane({pc1, pc2, tr2.p3, tr2.p1}, Triangles2, tr2.plane)
                        For j = 0 To Triangles1.Count - 1
                            vol.meshTriangles.Add(Triangles1(j))
                            vol.meshTriangles.Add(Triangles2(j))
                            Call Me.CheckVolumeBoundary(vol.meshTriangles, vol.meshTriangles(vol.meshTriangles.Count - 2), vol.meshTriangles(vol.meshTriangles.Count - 1))
                        Next
                    End If
                ElseIf tr1.p3.z < tr2.p3.z Then
                    '       tr2.p1 -------tr1.p3
                    '    tr1.p1           tr2.p2
                    '             tr1.p2
                    If tr1.p1.z = tr2.p1.z Or tr1.p2.z = tr2.p2.z Then
                        '       tr2.p1 ---------tr1.p3
                        '    tr1.p1               tr2.p2
                        '             tr1.p2
                        Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                        Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)

                        If tr1.p1.z = tr2.p1.z Then
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr1.p2))
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr2.p2))
                        Else
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr1.p1))
                            vol.meshTriangles.Add(New surfaceTriangle(0, pc1, pc2, tr2.p1))
                        End If
                        Call Me.CheckVolumeBoundary(vol.meshTriangles, vol.meshTriangles(vol.meshTriangles.Count - 2), vol.meshTriangles(vol.meshTriangles.Count - 1))
                    Else
                        '       tr2.p1 -------tr1.p3
                        '     tr1.p1  /pc1 pc2   tr2.p2
                        '             tr1.p2
                        Dim pc1 As New surfacePoint, pc2 As New surfacePoint
                        ' Same quadrilateral split as above, with p3 below and p1 and p2 above.
                        Call CalculateIntersectionTriangles(pc1, pc2, tr1, tr2)
                        Dim Triangles1 As New List(Of surfaceTriangle), Triangles2 As New List(Of surfaceTriangle)
                        Call Create_2_Triangles_From_Plane({pc1, pc2, tr1.p1, tr1.p2}, Triangles1, tr1.plane)
                        Call Create_2_Triangles_From_Plane({pc1, pc2, tr2.p1, tr2.p2}, Triangles2, tr2.plane)
                        For j = 0 To Triangles1.Count - 1
                            vol.meshTriangles.Add(Triangles1(j))
                            vol.meshTriangles.Add(Triangles2(j))
                            ' Triangles1(j) and Triangles2(j) are the same objects as the two
                            ' triangles just added.
                            Call Me.CheckVolumeBoundary(vol.meshTriangles, Triangles1(j), Triangles2(j))
                        Next
                    End If
                Else

                    ' No vertex is below and at least one is above, so both triangles are kept as
                    ' they are.
                    vol.meshTriangles.Add(surf1.Triangles(i))
                    vol.meshTriangles.Add(surf2.Triangles(i))
                    Call Me.CheckVolumeBoundary(vol.meshTriangles, surf1.Triangles(i), surf2.Triangles(i))

                End If
            End If

        Next


        ' Runs after every triangle, walls included, is in the list.
        vol.calculateMinMaxCord()
        Call vol.SortTrianglesOnBoundaries(BoxXi, BoxXf, BoxYi, BoxYf)
        Return vol
    End Function
    ''' <summary>
    ''' Splits four points into two triangles sharing one edge, choosing it with
    ''' SegmentsNotIntersecting tests, and tags both triangles with PlaneType. Callers pass the two
    ''' crossing points first, then the two vertices.
    ''' </summary>
    Shared Sub Create_2_Triangles_From_Plane(ByRef Plane() As surfacePoint, ByRef Triangles As List(Of surfaceTriangle), ByRef PlaneType As FEplane3D)
        Dim plan As New PlaneSectionGraphics(2, 1)
        ' If both tests pass, the split runs along 0 to 2, giving triangles 0-1-2 and 2-3-0.
        If plan.SegmentsNotIntersecting({Plane(1), Plane(2)}, {Plane(3), Plane(0)}) And plan.SegmentsNotIntersecting({Plane(0), Plane(1)}, {Plane(2), Plane(3)}) Then
            Triangles.Add(New surfaceTriangle(0, Plane(0), Plane(1), Plane(2)))
            Triangles.Add(New surfaceTriangle(0, Plane(2), Plane(3), Plane(0)))
            Triangles(Triangles.Count - 1).plane = PlaneType
            Triangles(Triangles.Count - 2).plane = PlaneType
        ElseIf plan.SegmentsNotIntersecting({Plane(1), Plane(2)}, {Plane(0), Plane(3)}) Then
            Triangles.Add(New surfaceTriangle(0, Plane(0), Plane(1), Plane(2)))
            Triangles.Add(New surfaceTriangle(0, Plane(0), Plane(1), Plane(3)))
            Triangles(Triangles.Count - 1).plane = PlaneType
            Triangles(Triangles.Count - 2).plane = PlaneType
        Else
            ' Otherwise the triangles are 1-2-0 and 1-2-3, sharing edge 1-2.
            Triangles.Add(New surfaceTriangle(0, Plane(1), Plane(2), Plane(0)))
            Triangles.Add(New surfaceTriangle(0, Plane(1), Plane(2), Plane(3)))
            Triangles(Triangles.Count - 1).plane = PlaneType
            Triangles(Triangles.Count - 2).plane = PlaneType
        End If
    End Sub
    ''' <summary>
    ''' Tests each of the three edges for the point where surface 1's edge and surface 2's edge over
    ''' the same x,y meet in height. When the crossing falls on a shared vertex, both adjacent edges
    ''' return it, so exact duplicates are dropped before the first two distinct points are chosen.
    ''' With one point only PC1 is set, and with none neither is set, so the caller's empty
    ''' surfacePoint objects stay in place.
    ''' </summary>
    Sub CalculateIntersectionTriangles(ByRef PC1 As surfacePoint, ByRef PC2 As surfacePoint, ByRef Triangle1 As surfaceTriangle, ByRef Triangle2 As surfaceTriangle)
        Dim pc12 As surfacePoint = calculate_Intersection_Between_Surface_Points_With_Same_X_Y(Triangle1.p1, Triangle1.p2, Triangle2.p1, Triangle2.p2)
        Dim pc23 As surfacePoint = calculate_Intersection_Between_Surface_Points_With_Same_X_Y(Triangle1.p2, Triangle1.p3, Triangle2.p2, Triangle2.p3)
        Dim pc31 As surfacePoint = calculate_Intersection_Between_Surface_Points_With_Same_X_Y(Triangle1.p3, Triangle1.p1, Triangle2.p3, Triangle2.p1)
        If pc12 IsNot Nothing And pc23 IsNot Nothing Then
            If pc12.x = pc23.x And pc12.y = pc23.y And pc12.z = pc23.z Then
                pc23 = Nothing
            End If
        End If
        If pc12 IsNot Nothing And pc31 IsNot Nothing Then
            If pc12.x = pc31.x And pc12.y = pc31.y And pc12.z = pc31.z Then
                pc31 = Nothing
            End If
        End If
        If pc23 IsNot Nothing And pc31 IsNot Nothing Then
            If pc23.x = pc31.x And pc23.y = pc31.y And pc23.z = pc31.z Then
                pc31 = Nothing
            End If
        End If


        ' The pairs are tried in the order 12 with 23, then 23 with 31, then 31 with 12.
        If pc12 IsNot Nothing And pc23 IsNot Nothing Then
            PC1 = pc12
            PC2 = pc23
        ElseIf pc23 IsNot Nothing And pc31 IsNot Nothing Then
            PC1 = pc23
            PC2 = pc31
        ElseIf pc12 IsNot Nothing And pc31 IsNot Nothing Then
            PC1 = pc31
            PC2 = pc12
        ElseIf pc12 IsNot Nothing Then
            PC1 = pc12
        ElseIf pc23 IsNot Nothing Then
            PC1 = pc23
        ElseIf pc31 IsNot Nothing Then
            PC1 = pc31
        End If


    End Sub
    ''' <summary>
    ''' Treats both edges as lying over the same x,y line and finds the fraction r along it where
    ''' their heights meet. Setting A1z + r·dA equal to B1z + r·dB gives r = (A1z - B1z)/(dB - dA).
    ''' Example: A heights running 10 to 4 and B heights running 6 to 8 give r = 4/8 = 0.5 and z =
    ''' 7. Parallel edges make the divisor zero, and the resulting infinite or NaN coordinates fail
    ''' the range test, so Nothing is returned.
    ''' </summary>
    Function calculate_Intersection_Between_Surface_Points_With_Same_X_Y(ByRef P_A1 As surfacePoint, ByRef P_A2 As surfacePoint, ByRef P_B1 As surfacePoint, ByRef P_B2 As surfacePoint)
        Dim vec1 As New Node3D(P_A2.x - P_A1.x, P_A2.y - P_A1.y, P_A2.z - P_A1.z)
        Dim vec2 As New Node3D(P_B2.x - P_B1.x, P_B2.y - P_B1.y, P_B2.z - P_B1.z)
        Dim r As Double = (P_A1.z - P_B1.z) / (vec2.Z - vec1.Z), xp As Double = r * vec1.X + P_A1.x, yp As Double = r * vec1.Y + P_A1.y
        Dim zp As Double = r * vec1.Z + P_A1.z
        ' The point is accepted only if its x and y lie within edge A's extent, which limits it to
        ' that edge.
        If (xp - P_A1.x) * (xp - P_A2.x) <= 0 And (yp - P_A1.y) * (yp - P_A2.y) <= 0 Then
            Return New surfacePoint(0, xp, yp, zp)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Finds the crossing of two edges with different footprints. Edge B is parameterised by x, so
    ''' at fraction r along A, B's parameter is t1 + b·r. r then follows from matching z, or from
    ''' matching y when both edges have equal end heights. Edge B must change in x.
    ''' </summary>
    Function calculate_Intersection_Between_Surface_Points(ByRef P_A1 As surfacePoint, ByRef P_A2 As surfacePoint, ByRef P_B1 As surfacePoint, ByRef P_B2 As surfacePoint)
        Dim vec1 As New Node3D(P_A2.x - P_A1.x, P_A2.y - P_A1.y, P_A2.z - P_A1.z)
        Dim vec2 As New Node3D(P_B2.x - P_B1.x, P_B2.y - P_B1.y, P_B2.z - P_B1.z)
        Dim t1 As Double = (P_A1.x - P_B1.x) / vec2.X
        Dim b As Double = vec1.X / vec2.X

        Dim t2 As Double = (P_A1.x + vec1.X - P_B1.x) / vec2.X
        Dim r As Double = 0
        If P_A1.z <> P_B1.z Or P_A2.z <> P_B2.z Then
            r = (P_A1.z - P_B1.z - vec2.Z * t1) / (vec2.Z * b - vec1.Z)

        ElseIf P_A1.y <> P_B1.y Or P_A2.y <> P_B2.y Then
            r = (P_A1.y - P_B1.y - vec2.Y * t1) / (vec2.Y * b - vec1.Y)

        Else
            ' Returned when the edges match in z and in y at both ends.
            Return Nothing
        End If


        Dim xp As Double = r * vec1.X + P_A1.x, yp As Double = r * vec1.Y + P_A1.y
        Dim zp As Double = r * vec1.Z + P_A1.z
        ' The point must fall within both edges' x and y extents.
        If (xp - P_A1.x) * (xp - P_A2.x) <= 0 And (yp - P_A1.y) * (yp - P_A2.y) <= 0 And (xp - P_B1.x) * (xp - P_B2.x) <= 0 And (yp - P_B1.y) * (yp - P_B2.y) <= 0 Then
            Return New surfacePoint(0, xp, yp, zp)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Adds side-wall triangles where tr1 has an edge lying on a box face, joining it to tr2's
    ''' matching edge below. Only tr1's coordinates are tested, relying on tr2 sharing its
    ''' footprint, and they are compared exactly with the box bounds. If the heights match at one
    ''' end the wall is one triangle, otherwise two. Each of the four faces is tested separately, so
    ''' a corner triangle can get walls on two faces. Within one face, only the first matching edge
    ''' in the order 1-2, 1-3, 2-3 gets a wall.
    ''' </summary>
    Sub CheckVolumeBoundary(ByRef triangles As List(Of surfaceTriangle), ByRef tr1 As surfaceTriangle, ByRef tr2 As surfaceTriangle)
        ' Example: with BoxXi = 0, tr1.p1 at (0,10,5), tr1.p2 at (0,20,6), tr2.p1 at (0,10,5) and
        ' tr2.p2 at (0,20,2), the p1 heights match. One triangle through tr1.p1, tr1.p2 and tr2.p2
        ' then closes the wall.
        If tr1.p1.x = BoxXi And tr1.p2.x = BoxXi Then
            If tr1.p1.z = tr2.p1.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p2, tr2.p2))
            ElseIf tr1.p2.z = tr2.p2.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p2))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p2, tr2.p2))
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p2))
            End If
        ElseIf tr1.p1.x = BoxXi And tr1.p3.x = BoxXi Then
            If tr1.p1.z = tr2.p1.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p3, tr2.p3))
            ElseIf tr1.p3.z = tr2.p3.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p3))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p3, tr2.p3))
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p3))
            End If
        ElseIf tr1.p2.x = BoxXi And tr1.p3.x = BoxXi Then
            If tr1.p2.z = tr2.p2.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr1.p3, tr2.p3))
            ElseIf tr1.p3.z = tr2.p3.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr2.p2, tr2.p3))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr1.p3, tr2.p3))
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr2.p2, tr2.p3))
            End If
        End If


        If tr1.p1.x = BoxXf And tr1.p2.x = BoxXf Then
            If tr1.p1.z = tr2.p1.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p2, tr2.p2))
            ElseIf tr1.p2.z = tr2.p2.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p2))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p2, tr2.p2))
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p2))
            End If
        ElseIf tr1.p1.x = BoxXf And tr1.p3.x = BoxXf Then
            If tr1.p1.z = tr2.p1.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p3, tr2.p3))
            ElseIf tr1.p3.z = tr2.p3.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p3))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p3, tr2.p3))
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p3))
            End If
        ElseIf tr1.p2.x = BoxXf And tr1.p3.x = BoxXf Then
            If tr1.p2.z = tr2.p2.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr1.p3, tr2.p3))
            ElseIf tr1.p3.z = tr2.p3.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr2.p2, tr2.p3))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr1.p3, tr2.p3))
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr2.p2, tr2.p3))
            End If
        End If
        If tr1.p1.y = BoxYi And tr1.p2.y = BoxYi Then
            If tr1.p1.z = tr2.p1.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p2, tr2.p2))
            ElseIf tr1.p2.z = tr2.p2.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p2))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p2, tr2.p2))
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p2))
            End If
        ElseIf tr1.p1.y = BoxYi And tr1.p3.y = BoxYi Then
            If tr1.p1.z = tr2.p1.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p3, tr2.p3))
            ElseIf tr1.p3.z = tr2.p3.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p3))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p3, tr2.p3))
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p3))
            End If
        ElseIf tr1.p2.y = BoxYi And tr1.p3.y = BoxYi Then
            If tr1.p2.z = tr2.p2.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr1.p3, tr2.p3))
            ElseIf tr1.p3.z = tr2.p3.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr2.p2, tr2.p3))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr1.p3, tr2.p3))
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr2.p2, tr2.p3))
            End If
        End If
        If tr1.p1.y = BoxYf And tr1.p2.y = BoxYf Then
            If tr1.p1.z = tr2.p1.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p2, tr2.p2))
            ElseIf tr1.p2.z = tr2.p2.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p2))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p2, tr2.p2))
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p2))
            End If
        ElseIf tr1.p1.y = BoxYf And tr1.p3.y = BoxYf Then
            If tr1.p1.z = tr2.p1.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p3, tr2.p3))
            ElseIf tr1.p3.z = tr2.p3.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p3))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr1.p3, tr2.p3))
                triangles.Add(New surfaceTriangle(0, tr1.p1, tr2.p1, tr2.p3))
            End If
        ElseIf tr1.p2.y = BoxYf And tr1.p3.y = BoxYf Then
            If tr1.p2.z = tr2.p2.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr1.p3, tr2.p3))
            ElseIf tr1.p3.z = tr2.p3.z Then
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr2.p2, tr2.p3))
            Else
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr1.p3, tr2.p3))
                triangles.Add(New surfaceTriangle(0, tr1.p2, tr2.p2, tr2.p3))
            End If
        End If

    End Sub


    ''' <summary>
    ''' Collects, for each soil, the points at the base of its layer in each borehole and passes
    ''' them to outputGEMPY. The bottom of layer entry j is the EL of entry j+1, so the last entry
    ''' of each borehole gives no point.
    ''' </summary>
    Friend Sub ExportBoringForGEMPY()

        ' Sized to the soil count, so every LayerIndx must be below project.Soils.Count. This loop
        ' marks soil indices from every borehole and entry, element 0 included.
        Dim SoilsIncluded(project.Soils.Count - 1) As Boolean
        For i = 0 To Boreholes.Count - 1
            For j = 0 To Boreholes(i).MyLayers.Count - 1
                SoilsIncluded(Boreholes(i).MyLayers(j).LayerIndx) = True
            Next
        Next
        ' Gets a list only for marked indices from 1 up, and the later loops read only those.
        Dim SurfaceBottomPoints(SoilsIncluded.GetUpperBound(0)) As List(Of point3d)

        For i = 1 To project.Soils.Count - 1
            If SoilsIncluded(i) = True Then
                SurfaceBottomPoints(i) = New List(Of point3d)
            End If
        Next
        ' Boreholes and entries are read from index 1, as elsewhere in this class.
        For i = 1 To Boreholes.Count - 1
            For j = 1 To Boreholes(i).MyLayers.Count - 2
                Dim ndx As Integer = Boreholes(i).MyLayers(j).LayerIndx
                If SoilsIncluded(ndx) Then
                    SurfaceBottomPoints(ndx).Add(New point3d(Boreholes(i).X, Boreholes(i).Y, Boreholes(i).MyLayers(j + 1).EL, 0))
                End If
            Next

        Next


        Call outputGEMPY(SurfaceBottomPoints, SoilsIncluded)

    End Sub
    ''' <summary>
    ''' Writes one add_surfaces line naming each included soil as "surface" plus its index, then one
    ''' add_surface_points line per collected point. The file next to the executable is overwritten
    ''' on each call.
    ''' </summary>
    Sub outputGEMPY(ByVal SurfaceBottomPoints() As List(Of point3d), ByRef SoilsIncluded() As Boolean)
        Using writer As New IO.StreamWriter(Application.StartupPath + Convert.ToString("/outGEOLOGI.txt"))
            Dim s As String = "geo_model.add_surfaces(["
            For i = 1 To project.Soils.Count - 1
                If SoilsIncluded(i) Then
                    s += "'surface" + CStr(i) + "', "
                End If

            Next
            ' The list keeps its trailing separator, so soils 1 and 3 give
            ' geo_model.add_surfaces(['surface1', 'surface3', ]).
            s += "])"
            writer.WriteLine(s)

            For i = 1 To SurfaceBottomPoints.GetUpperBound(0)
                If SoilsIncluded(i) Then
                    For j = 0 To SurfaceBottomPoints(i).Count - 1
                        ' InvariantCulture keeps a period as the decimal separator whatever the
                        ' user's locale.
                        writer.WriteLine("geo_model.add_surface_points(X = " + Convert.ToString(SurfaceBottomPoints(i)(j).x, System.Globalization.CultureInfo.InvariantCulture) + ", Y = " + Convert.ToString(SurfaceBottomPoints(i)(j).y, System.Globalization.CultureInfo.InvariantCulture) + ", Z = " + Convert.ToString(SurfaceBottomPoints(i)(j).z, System.Globalization.CultureInfo.InvariantCulture) + ", Surface ='surface" + CStr(i) + "')")
                    Next
                End If

            Next

        End Using
        ' Opens the written file with the program the system associates with text files.
        Process.Start(Application.StartupPath + Convert.ToString("/outGEOLOGI.txt"))
    End Sub
    ''' <summary>
    ''' The flag tells each layer whether the cubic resampling mode is active, and colours come from
    ''' each layer's soil.
    ''' </summary>
    Sub updategraphics()
        For Each layer In Layers
            layer.updateGraphics(project.Soils(layer.Soilindex).Color, RestructureType = 1)
        Next
    End Sub
    Sub rendergraphics()
        For Each layer In Layers
            layer.renderGraphics()
        Next
        Call renderBorings()
    End Sub
    ''' <summary>
    ''' Draws each borehole from index 1 as stacked cylinders, one per layer entry from 1 and
    ''' coloured by soil. Each cylinder spans the entry's EL down to the next entry's EL, or down to
    ''' boxZi for the last entry.
    ''' </summary>
    Sub renderBorings()

        For i = 1 To Boreholes.Count - 1
            For j = 1 To Boreholes(i).MyLayers.Count - 1
                Dim sct As New GraphicsObjectInt

                Dim Cyl As New Gr3D_Circle(1, 0, project.Soils(Boreholes(i).MyLayers(j).LayerIndx).Color)
                Dim layerBottomEL As Double = boxZi
                If j < Boreholes(i).MyLayers.Count - 1 Then
                    layerBottomEL = Boreholes(i).MyLayers(j + 1).EL
                End If
                sct = Cyl.createGraphics(Boreholes(i).X, Boreholes(i).Y, Boreholes(i).MyLayers(j).EL, Boreholes(i).X, Boreholes(i).Y, layerBottomEL)
                sct.drawWire()
                sct.drawGraphicsLight()
            Next

        Next
    End Sub

    ''' <summary>
    ''' Makes three passes over all layers in this order: CreateCubicPlains with the square count,
    ''' triangle generation for every entry of CubicInterpolationPlains, then CreateCubicTriangles.
    ''' With the default fields the square count is 3 and the grid count passed on is 4 times 4 =
    ''' 16.
    ''' </summary>
    Sub CalculateCubicTriangles(ByRef GeoLayers As List(Of layerGEO3D), ByRef NumOfSquares As Integer, ByRef Xmin As Double, ByRef Xmax As Double, ByRef Ymin As Double, ByRef Ymax As Double, ByRef NumberOfNewGrid As Integer)
        For Each lr In GeoLayers
            lr.CreateCubicPlains(Xmin, Xmax, Ymin, Ymax, NumOfSquares)
        Next
        Call Me.CalculateForEachPoint(GeoLayers, 4 * NumberOfNewGrid)

        For Each geolayer In GeoLayers
            geolayer.CreateCubicTriangles()
        Next
    End Sub
    ''' <summary>
    ''' The grid count arrives already multiplied by 4 and is used unchanged for every plain of
    ''' every layer.
    ''' </summary>
    Sub CalculateForEachPoint(ByRef GeoLayers As List(Of layerGEO3D), ByRef NumberOfNewGrid As Integer)
        For Each layer In GeoLayers

            For Each cub In layer.CubicInterpolationPlains
                cub.GenTrianglesfromGrid(NumberOfNewGrid)
            Next

        Next

    End Sub
End Class
