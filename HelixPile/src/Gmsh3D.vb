''' <summary>
''' Builds a Gmsh geometry script from points, straight and arc segments and closed surface loops
''' held in memory, runs the gmsh executable on it, and reads the resulting nodes and elements back
''' into finite element lists. The add methods look up points by rounded coordinates and segments by
''' endpoint ids, so an edge shared by two surfaces becomes one segment, and each surface records
''' whether it uses that segment forward or reversed. Points, segments and surfaces get ids equal to
''' their list index, and the writers emit each as id+1 because Gmsh tags start at 1. Callers add
''' geometry, write it with outMesh or outMesh2Dsurfaces to MeshInput.geo in the mesh folder, call
''' rungmsh3D or rungmsh2D there, then call ReadMesh on the same folder to load MeshOutput.msh.
''' </summary>
Public Class Gmsh3D

    ''' <summary>
    ''' When True, outMesh skips the size fields and writes one uniform MathEval size equal to
    ''' lsoil.
    ''' </summary>
    Public SuperCoarseMesh As Boolean = False
    ''' <summary>
    ''' When True, outMesh writes no Box(1), so only the added surfaces and curves take part in the
    ''' boolean fragments.
    ''' </summary>
    Public IgnoreBox As Boolean = False
    ''' <summary>
    ''' When True, outMesh appends Mesh.Algorithm=5 to the script.
    ''' </summary>
    Public useDelaunay As Boolean = False
    ''' <summary>
    ''' When True, outMesh fragments every surface by every point, which places all points into the
    ''' surfaces they lie on.
    ''' </summary>
    Public AllPointsInSurfaces As Boolean = False 'basado em compare Comp8 Sottile Elastic Soil supports mesh dependent results
    ''' <summary>
    ''' When False, outMesh writes three extra fragment passes that make all points and curves
    ''' conformal with the surfaces and volumes containing them.
    ''' </summary>
    Public LimitToSurfaceOnVolumes As Boolean = False
    ''' <summary>
    ''' Number of decimal places used when matching points; with 4, x = 1.00004 and x = 1.00001 both
    ''' round to 1.0 and resolve to the same point.
    ''' </summary>
    Public tolLength As Integer = 4
    ''' <summary>
    ''' Passed to gmsh as -order; a value of 2 yields the 6-node triangles and 10-node tetrahedra
    ''' that ReadMesh handles in cases 9 and 11.
    ''' </summary>
    Public meshorder As Integer = 1
    '----- outer box----
    Public lsoil As Double
    ''' <summary>
    ''' The box spans from (xi, yi, zi) to (xf, yf, zf); outMesh writes it as an origin plus the
    ''' extents xf - xi, yf - yi and zf - zi.
    ''' </summary>
    Public xi As Double
    Public yi As Double
    Public zi As Double
    Public xf As Double
    Public yf As Double
    Public zf As Double
    '---- mesh points....
    Public points As New List(Of MeshNode3D)
    ''' <summary>
    ''' Type 0 is a straight line from n1 to n2, and type 1 is a circular arc from n1 to n2 whose
    ''' center is n3.
    ''' </summary>
    Public segments As New List(Of MeshSegment3D)
    ''' <summary>
    ''' Each surface keeps its ordered segment list together with a parallel dir list of +1 or -1,
    ''' one entry per segment.
    ''' </summary>
    Public Surfaces As New List(Of MeshSurface3D)
    ''' <summary>
    ''' Filled by ReadMesh in file order; element rows index this list with node tag minus 1, so
    ''' node tags have to be consecutive from 1.
    ''' </summary>
    Public nodes As New List(Of FEnode3D)
    ''' <summary>
    ''' Element lists filled by ReadMesh: linear and quadratic triangles from 2D meshing, and linear
    ''' and quadratic tetrahedra from 3D meshing.
    ''' </summary>
    Public TriangleLinearElements As New List(Of FElinearTriangle3D)
    Public TetraLinearElements As New List(Of FElinearTetrahedral3D)
    Public TriangleQuadElements As New List(Of FEquadTriangle3D)
    Public TetraQuadElements As New List(Of FEquadTetrahedral3D)
    'from GMSH to be converted
    Public meshEdgeFields As New List(Of MeshFieldedge3D)
    Public meshFvalFields As New List(Of MeshFieldFval)
    ''' <summary>
    ''' Box fields are numbered after the edge fields; see the numbering in outMesh.
    ''' </summary>
    Public meshBoxFields As New List(Of MeshFieldBox3D)
    ''' <summary>
    ''' The invariant culture writes and parses numbers with '.' as the decimal separator, whatever
    ''' the regional settings of the machine.
    ''' </summary>
    Private Shared ReadOnly inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' Leaves the box corners and lsoil at 0, so the caller must set them before writing a script.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Takes lsoil as given, without the clamping the project-based constructor applies.
    ''' </summary>
    Friend Sub New(ByRef xi As Double, ByVal yi As Double, ByVal zi As Double, ByVal xf As Double, ByVal yf As Double, ByVal zf As Double, ByRef meshSoil As Double)
        Me.xi = xi
        Me.yi = yi
        Me.zi = zi
        Me.xf = xf
        Me.yf = yf
        Me.zf = zf
        Me.lsoil = meshSoil
    End Sub
    ''' <summary>
    ''' Takes lsoil from the user setting or computes it as half the box diagonal divided by
    ''' Soilrefinement. It is then clamped to half of each side length. Example: a 10 x 10 x 20 box
    ''' with refinement 5 gives sqrt(600)/2/5 ≈ 2.45, which is below every half side (5, 5, 10) and
    ''' so stays 2.45.
    ''' </summary>
    Friend Sub New(ByRef xi As Double, ByVal yi As Double, ByVal zi As Double, ByVal xf As Double, ByVal yf As Double, ByVal zf As Double, ByVal project As MOD_3D_Project.Project3D_Deep)
        Me.xi = xi
        Me.yi = yi
        Me.zi = zi
        Me.xf = xf
        Me.yf = yf
        Me.zf = zf
        If project.FEM3D_modelproperties.FE_UserdefinedMesh3D = True Then
            lsoil = project.FEM3D_modelproperties.FE_soilmesh3D
        Else
            lsoil = Math.Sqrt((xi - xf) ^ 2 + (zi - zf) ^ 2 + (yi - yf) ^ 2) / 2 / project.FEM3D_modelproperties.Soilrefinement
        End If
        ' Clamping to half of every side keeps at least two element lengths across the thinnest
        ' box dimension.
        lsoil = Math.Min(lsoil, Math.Abs(zi - zf) / 2)
        lsoil = Math.Min(lsoil, Math.Abs(xi - xf) / 2)
        lsoil = Math.Min(lsoil, Math.Abs(yi - yf) / 2)
        If SuperCoarseMesh = True Then lsoil = 10000
        ' A zero size, for example from a flat box side, is replaced by 10000 so the MathEval
        ' field never writes a zero length.
        If lsoil = 0 Then lsoil = 10000
    End Sub

    ''' <summary>
    ''' Scans every existing point, so each call costs time linear in the point count. It returns
    ''' the id of the first point whose x, y and z all match after rounding to tolLength decimals.
    ''' Otherwise it appends a new point whose id is the current count, which keeps id equal to list
    ''' index. Two values on either side of a rounding boundary, such as 0.00004 and 0.00006 at 4
    ''' decimals, stay separate points.
    ''' </summary>
    Public Function addgetPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Integer
        For i = 0 To points.Count - 1
            If Math.Round(x, tolLength) = Math.Round(points(i).x, tolLength) AndAlso Math.Round(y, tolLength) = Math.Round(points(i).y, tolLength) AndAlso Math.Round(z, tolLength) = Math.Round(points(i).z, tolLength) Then Return points(i).id
        Next
        points.Add(New MeshNode3D(points.Count, x, y, z))
        Return points(points.Count - 1).id
    End Function

    ''' <summary>
    ''' Same lookup as addgetPoint. Only a newly created point is flagged addInVolume, so reusing a
    ''' coordinate that already exists leaves the existing point's flag unchanged.
    ''' </summary>
    Public Function addgetPointInVolume(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Integer
        For i = 0 To points.Count - 1
            If Math.Round(x, tolLength) = Math.Round(points(i).x, tolLength) AndAlso Math.Round(y, tolLength) = Math.Round(points(i).y, tolLength) AndAlso Math.Round(z, tolLength) = Math.Round(points(i).z, tolLength) Then Return points(i).id
        Next
        points.Add(New MeshNode3D(points.Count, x, y, z))
        points(points.Count - 1).addInVolume = True
        Return points(points.Count - 1).id
    End Function

    ''' <summary>
    ''' Only straight segments (type 0) are matched, by endpoint ids, so points must already be
    ''' deduplicated. The ByRef dir returns 1 when the stored segment runs n1 to n2 and -1 when it
    ''' runs n2 to n1, and a newly added segment always returns 1.
    ''' </summary>
    Public Function addgetsegment(ByRef n1 As MeshNode3D, ByRef n2 As MeshNode3D, ByRef dir As Integer) As Integer
        For i = 0 To segments.Count - 1
            If segments(i).type = 0 Then
                If segments(i).n1.id = n1.id AndAlso segments(i).n2.id = n2.id Then
                    dir = 1
                    Return segments(i).id
                ElseIf segments(i).n1.id = n2.id AndAlso segments(i).n2.id = n1.id Then
                    dir = -1
                    Return segments(i).id
                End If
            End If
        Next
        segments.Add(New MeshSegment3D(segments.Count, n1, n2))
        dir = 1
        Return segments(segments.Count - 1).id
    End Function
    ''' <summary>
    ''' An arc matches only if it has the same center n3 and the same endpoints, in either order.
    ''' Two arcs sharing endpoints but with different centers therefore stay distinct.
    ''' </summary>
    Public Function addgetarcsegment(ByRef n1 As MeshNode3D, ByRef n2 As MeshNode3D, ByRef n3 As MeshNode3D, ByRef dir As Integer) As Integer
        For i = 0 To segments.Count - 1
            If segments(i).type = 1 AndAlso segments(i).n3.id = n3.id Then
                If segments(i).n1.id = n1.id AndAlso segments(i).n2.id = n2.id Then
                    dir = 1
                    Return segments(i).id
                ElseIf segments(i).n1.id = n2.id AndAlso segments(i).n2.id = n1.id Then
                    dir = -1
                    Return segments(i).id
                End If
            End If
        Next
        segments.Add(New MeshSegment3D(segments.Count, n1, n2, n3))
        dir = 1
        Return segments(segments.Count - 1).id
    End Function
    ''' <summary>
    ''' Unpacks the four corners of the quad and passes them to the coordinate overload.
    ''' </summary>
    Public Sub addplanarsurface(ByRef surfquad As surfaceQuad)
        addplanarsurface(surfquad.p1.x, surfquad.p1.y, surfquad.p1.z, surfquad.p2.x, surfquad.p2.y, surfquad.p2.z, surfquad.p3.x, surfquad.p3.y, surfquad.p3.z, surfquad.p4.x, surfquad.p4.y, surfquad.p4.z)
    End Sub
    ''' <summary>
    ''' Links the corners into a closed loop 1→2→3→4→1. The four dir values let the written Line
    ''' Loop reverse any edge that an earlier surface already created in the opposite direction.
    ''' Type 0 marks the surface as planar for outSurfaces.
    ''' </summary>
    Public Sub addplanarsurface(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef z3 As Double, ByRef x4 As Double, ByRef y4 As Double, ByRef z4 As Double)
        Dim i1 = addgetPoint(x1, y1, z1)
        Dim i2 = addgetPoint(x2, y2, z2)
        Dim i3 = addgetPoint(x3, y3, z3)
        Dim i4 = addgetPoint(x4, y4, z4)
        Dim dir12, dir23, dir34, dir41 As Integer
        Dim p1 As Integer = addgetsegment(points(i1), points(i2), dir12)
        Dim p2 As Integer = addgetsegment(points(i2), points(i3), dir23)
        Dim p3 As Integer = addgetsegment(points(i3), points(i4), dir34)
        Dim p4 As Integer = addgetsegment(points(i4), points(i1), dir41)
        Surfaces.Add(New MeshSurface3D(Surfaces.Count, New List(Of MeshSegment3D)({segments(p1), segments(p2), segments(p3), segments(p4)}), 0))
        Surfaces(Surfaces.Count - 1).dir = New List(Of Integer)({dir12, dir23, dir34, dir41})
    End Sub
    ''' <summary>
    ''' The x, y and z arrays must have equal length. n vertices give n segments, the last one
    ''' closing back to vertex 0. For example, three points give the segments 0→1, 1→2 and 2→0.
    ''' </summary>
    Public Sub addplanarSurfaceMultiPoints(ByRef x() As Double, ByRef y() As Double, ByRef z() As Double)
        Dim i(x.GetUpperBound(0)) As Integer
        For j = 0 To x.GetUpperBound(0)
            i(j) = addgetPoint(x(j), y(j), z(j))
        Next
        Dim dir(x.GetUpperBound(0)) As Integer
        Dim p(x.GetUpperBound(0)) As Integer
        For j = 0 To x.GetUpperBound(0) - 1
            p(j) = addgetsegment(points(i(j)), points(i(j + 1)), dir(j))
        Next
        p(x.GetUpperBound(0)) = addgetsegment(points(i(x.GetUpperBound(0))), points(i(0)), dir(x.GetUpperBound(0)))
        Dim segmentlist As New List(Of MeshSegment3D)
        Dim dirlist As New List(Of Integer)
        For j = 0 To x.GetUpperBound(0)
            segmentlist.Add(segments(p(j)))
            dirlist.Add(dir(j))
        Next
        Surfaces.Add(New MeshSurface3D(Surfaces.Count, segmentlist, 0))
        Surfaces(Surfaces.Count - 1).dir = dirlist
    End Sub

    ''' <summary>
    ''' Same closed-loop construction as the array overload, reading coordinates from Node3D items.
    ''' </summary>
    Friend Sub addplanarSurfaceMultiPoints(ByRef L As List(Of MOD_RC_Slab.Node3D))
        Dim npts As Integer = L.Count - 1
        Dim i(npts) As Integer
        For j = 0 To L.Count - 1
            i(j) = addgetPoint(L(j).X, L(j).Y, L(j).Z)
        Next
        Dim dir(npts) As Integer
        Dim p(npts) As Integer
        For j = 0 To npts - 1
            p(j) = addgetsegment(points(i(j)), points(i(j + 1)), dir(j))
        Next
        p(npts) = addgetsegment(points(i(npts)), points(i(0)), dir(npts))
        Dim segmentlist As New List(Of MeshSegment3D)
        Dim dirlist As New List(Of Integer)
        For j = 0 To npts
            segmentlist.Add(segments(p(j)))
            dirlist.Add(dir(j))
        Next
        Surfaces.Add(New MeshSurface3D(Surfaces.Count, segmentlist, 0))
        Surfaces(Surfaces.Count - 1).dir = dirlist
    End Sub
    ''' <summary>
    ''' Builds a rectangle at height zREF, walking (xmin,ymin) → (xmax,ymin) → (xmax,ymax) →
    ''' (xmin,ymax) so the vertex list forms one continuous loop. Optional points split each side
    ''' into about DX1 pieces so that neighbouring geometry can share them. The Double-to-Integer
    ''' assignment rounds the division: a span of 10 with DX1 = 3 gives 3 parts spaced 3.3333, and
    ''' with DX1 = 2.5 it gives 4 parts with points at 2.5, 5 and 7.5.
    ''' </summary>
    Friend Sub AddPlanarSurfaceWithIntermediateBoxPoints(ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef DX1 As Double, ByRef zREF As Double, Optional AddIntermediatePts As Boolean = True)
        Dim L As New List(Of MOD_RC_Slab.Node3D)
        Dim inter_soil As Integer = (ymax - ymin) / DX1
        L.Add(New MOD_RC_Slab.Node3D With {.X = xmin, .Y = ymin, .Z = zREF})
        If AddIntermediatePts = True Then
            inter_soil = (xmax - xmin) / DX1
            For i0 = 1 To inter_soil - 1
                L.Add(New MOD_RC_Slab.Node3D With {.Y = ymin, .X = xmin + Math.Round(i0 * (xmax - xmin) / inter_soil, 5), .Z = zREF})
            Next
            inter_soil = (ymax - ymin) / DX1
        End If
        L.Add(New MOD_RC_Slab.Node3D With {.X = xmax, .Y = ymin, .Z = zREF})
        If AddIntermediatePts = True Then
            For i0 = 1 To inter_soil - 1
                L.Add(New MOD_RC_Slab.Node3D With {.X = xmax, .Y = ymin + Math.Round(i0 * (ymax - ymin) / inter_soil, 5), .Z = zREF})
            Next
        End If
        L.Add(New MOD_RC_Slab.Node3D With {.X = xmax, .Y = ymax, .Z = zREF})
        If AddIntermediatePts = True Then
            inter_soil = (xmax - xmin) / DX1
            ' The top and left sides are walked backwards so the point order keeps going around
            ' the rectangle rather than jumping back.
            For i0 = inter_soil - 1 To 1 Step -1
                L.Add(New MOD_RC_Slab.Node3D With {.Y = ymax, .X = xmin + Math.Round(i0 * (xmax - xmin) / inter_soil, 5), .Z = zREF})
            Next
        End If
        L.Add(New MOD_RC_Slab.Node3D With {.X = xmin, .Y = ymax, .Z = zREF})
        If AddIntermediatePts = True Then
            inter_soil = (ymax - ymin) / DX1
            For i0 = inter_soil - 1 To 1 Step -1
                L.Add(New MOD_RC_Slab.Node3D With {.X = xmin, .Y = ymin + Math.Round(i0 * (ymax - ymin) / inter_soil, 5), .Z = zREF})
            Next
        End If
        ' Copies the ordered vertices into parallel arrays for the array-based multi-point
        ' overload.
        Dim L1 As Integer = L.Count - 1
        Dim x1(L1) As Double
        Dim y1(L1) As Double
        Dim z1(L1) As Double
        For i1 = 0 To L1
            x1(i1) = L(i1).X
            y1(i1) = L(i1).Y
            z1(i1) = L(i1).Z
        Next
        addplanarSurfaceMultiPoints(x1, y1, z1)
    End Sub
    ''' <summary>
    ''' Adds or reuses a straight segment and flags it addInVolume, so outMesh fragments the volume
    ''' with it as an embedded curve. Unlike addgetPointInVolume, the flag is also set when the
    ''' segment already existed.
    ''' </summary>
    Public Sub addLineInVolume(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double)

        Dim i2 As Integer = addgetPoint(x1, y1, z1)
        Dim i3 As Integer = addgetPoint(x2, y2, z2)
        Dim dir As Integer
        Dim p1 As Integer = addgetsegment(points(i2), points(i3), dir)
        segments(p1).addInVolume = True
    End Sub


    ''' <summary>
    ''' Places N vertices on a circle of radius R at angles 2πk/N for k = 1..N, relative to the
    ''' origin. For example, N = 4 and R = 1 give (0,1), (-1,0), (0,-1) and (1,0).
    ''' addExtrudedPolygon then shifts these vertices to both end points.
    ''' </summary>
    Public Sub addExtrudedNgon(N As Double, R As Double, x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double)
        Dim x(N - 1) As Double
        Dim y(N - 1) As Double
        For i As Integer = 1 To N
            x(i - 1) = R * Math.Cos(i / N * 2 * Math.PI)
            y(i - 1) = R * Math.Sin(i / N * 2 * Math.PI)
        Next
        addExtrudedPolygon(x, y, x1, y1, z1, x2, y2, z2)
    End Sub
    ''' <summary>
    ''' Builds a closed prism-like shell from a bottom loop (Xi, Yi, Zi) and a top loop (Xf, Yf, Zf)
    ''' that must have the same vertex count. It adds the bottom face, the top face and one
    ''' four-sided face per edge. Vertex j of the bottom loop is joined to vertex j of the top loop.
    ''' </summary>
    Public Sub addExtrudedPolygonArb(ByVal Xi() As Double, ByVal Yi() As Double, ByRef Zi() As Double, ByVal Xf() As Double, ByVal Yf() As Double, ByRef Zf() As Double)
        Dim i1(Xi.GetUpperBound(0)) As Integer
        For j = 0 To Xi.GetUpperBound(0)
            i1(j) = addgetPoint(Xi(j), Yi(j), Zi(j))
        Next

        Dim dir1(Xi.GetUpperBound(0)) As Integer
        Dim p1(Xi.GetUpperBound(0)) As Integer
        For j = 0 To Xi.GetUpperBound(0) - 1
            p1(j) = addgetsegment(points(i1(j)), points(i1(j + 1)), dir1(j))
        Next
        p1(Xi.GetUpperBound(0)) = addgetsegment(points(i1(Xi.GetUpperBound(0))), points(i1(0)), dir1(Xi.GetUpperBound(0)))

        Dim segmentlist As New List(Of MeshSegment3D)
        Dim dirlist As New List(Of Integer)
        For j = 0 To Xi.GetUpperBound(0)
            segmentlist.Add(segments(p1(j)))
            dirlist.Add(dir1(j))
        Next
        Surfaces.Add(New MeshSurface3D(Surfaces.Count, segmentlist, 0))
        Surfaces(Surfaces.Count - 1).dir = dirlist
        '--------------------------------
        Dim i2(Xf.GetUpperBound(0)) As Integer
        For j = 0 To Xf.GetUpperBound(0)
            i2(j) = addgetPoint(Xf(j), Yf(j), Zf(j))
        Next

        Dim dir2(Xf.GetUpperBound(0)) As Integer
        Dim p2(Xf.GetUpperBound(0)) As Integer
        For j = 0 To Xf.GetUpperBound(0) - 1
            p2(j) = addgetsegment(points(i2(j)), points(i2(j + 1)), dir2(j))
        Next
        p2(Xf.GetUpperBound(0)) = addgetsegment(points(i2(Xf.GetUpperBound(0))), points(i2(0)), dir2(Xf.GetUpperBound(0)))

        Dim segmentlist2 As New List(Of MeshSegment3D)
        Dim dirlist2 As New List(Of Integer)
        For j = 0 To Xf.GetUpperBound(0)
            segmentlist2.Add(segments(p2(j)))
            dirlist2.Add(dir2(j))
        Next
        Surfaces.Add(New MeshSurface3D(Surfaces.Count, segmentlist2, 0))
        Surfaces(Surfaces.Count - 1).dir = dirlist2

        '-----------------
        'lines... and surfaces
        Dim L1(Xf.GetUpperBound(0)) As Integer
        Dim Li2(Xf.GetUpperBound(0)) As Integer
        For j = 0 To Xf.GetUpperBound(0)
            ' These are the connecting edges between the loops; L1 holds each edge's orientation
            ' relative to a bottom-to-top direction.
            Li2(j) = addgetsegment(points(i1(j)), points(i2(j)), L1(j))
        Next
        For k = 0 To Xf.GetUpperBound(0) - 1
            ' Side face k follows bottom edge k forward, rises on connector k+1, runs top edge k
            ' backwards and drops on connector k. The negated dir values turn these edges into one
            ' continuous closed loop.
            Surfaces.Add(New MeshSurface3D(Surfaces.Count, New List(Of MeshSegment3D)({segments(p1(k)), segments(Li2(k + 1)), segments(p2(k)), segments(Li2(k))}), 0))
            Surfaces(Surfaces.Count - 1).dir = New List(Of Integer)({dir1(k), L1(k + 1), -dir2(k), -L1(k)})
        Next

        ' The closing side face uses the last bottom edge, which runs from the last vertex to
        ' vertex 0. It therefore rises on connector 0 and returns down the last connector.
        Surfaces.Add(New MeshSurface3D(Surfaces.Count, New List(Of MeshSegment3D)({segments(p1(p1.GetUpperBound(0))), segments(Li2(0)), segments(p2(p2.GetUpperBound(0))), segments(Li2(Li2.GetUpperBound(0)))}), 0))
        Surfaces(Surfaces.Count - 1).dir = New List(Of Integer)({dir1(p1.GetUpperBound(0)), L1(0), -dir2(p1.GetUpperBound(0)), -L1(Li2.GetUpperBound(0))})
    End Sub
    ''' <summary>
    ''' Works like addExtrudedPolygonArb, using one polygon outline translated to (x1, y1, z1) for
    ''' the bottom and to (x2, y2, z2) for the top. Each loop lies in a plane of constant z.
    ''' </summary>
    Public Sub addExtrudedPolygon(Xpol() As Double, Ypol() As Double, x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double)
        Dim i1(Xpol.GetUpperBound(0)) As Integer
        For j = 0 To Xpol.GetUpperBound(0)
            i1(j) = addgetPoint(x1 + Xpol(j), y1 + Ypol(j), z1)
        Next

        Dim dir1(Xpol.GetUpperBound(0)) As Integer
        Dim p1(Xpol.GetUpperBound(0)) As Integer
        For j = 0 To Xpol.GetUpperBound(0) - 1
            p1(j) = addgetsegment(points(i1(j)), points(i1(j + 1)), dir1(j))
        Next
        p1(Xpol.GetUpperBound(0)) = addgetsegment(points(i1(Xpol.GetUpperBound(0))), points(i1(0)), dir1(Xpol.GetUpperBound(0)))

        Dim segmentlist As New List(Of MeshSegment3D)
        Dim dirlist As New List(Of Integer)
        For j = 0 To Xpol.GetUpperBound(0)
            segmentlist.Add(segments(p1(j)))
            dirlist.Add(dir1(j))
        Next
        Surfaces.Add(New MeshSurface3D(Surfaces.Count, segmentlist, 0))
        Surfaces(Surfaces.Count - 1).dir = dirlist
        '--------------------------------
        Dim i2(Xpol.GetUpperBound(0)) As Integer
        For j = 0 To Xpol.GetUpperBound(0)
            i2(j) = addgetPoint(x2 + Xpol(j), y2 + Ypol(j), z2)
        Next

        Dim dir2(Xpol.GetUpperBound(0)) As Integer
        Dim p2(Xpol.GetUpperBound(0)) As Integer
        For j = 0 To Xpol.GetUpperBound(0) - 1
            p2(j) = addgetsegment(points(i2(j)), points(i2(j + 1)), dir2(j))
        Next
        p2(Xpol.GetUpperBound(0)) = addgetsegment(points(i2(Xpol.GetUpperBound(0))), points(i2(0)), dir2(Xpol.GetUpperBound(0)))

        Dim segmentlist2 As New List(Of MeshSegment3D)
        Dim dirlist2 As New List(Of Integer)
        For j = 0 To Xpol.GetUpperBound(0)
            segmentlist2.Add(segments(p2(j)))
            dirlist2.Add(dir2(j))
        Next
        Surfaces.Add(New MeshSurface3D(Surfaces.Count, segmentlist2, 0))
        Surfaces(Surfaces.Count - 1).dir = dirlist2

        '-----------------
        'lines... and surfaces
        Dim L1(Xpol.GetUpperBound(0)) As Integer
        Dim Li2(Xpol.GetUpperBound(0)) As Integer
        For j = 0 To Xpol.GetUpperBound(0)
            Li2(j) = addgetsegment(points(i1(j)), points(i2(j)), L1(j))
        Next
        For k = 0 To Xpol.GetUpperBound(0) - 1
            Surfaces.Add(New MeshSurface3D(Surfaces.Count, New List(Of MeshSegment3D)({segments(p1(k)), segments(Li2(k + 1)), segments(p2(k)), segments(Li2(k))}), 0))
            Surfaces(Surfaces.Count - 1).dir = New List(Of Integer)({dir1(k), L1(k + 1), -dir2(k), -L1(k)})
        Next

        Surfaces.Add(New MeshSurface3D(Surfaces.Count, New List(Of MeshSegment3D)({segments(p1(p1.GetUpperBound(0))), segments(Li2(0)), segments(p2(p2.GetUpperBound(0))), segments(Li2(Li2.GetUpperBound(0)))}), 0))
        Surfaces(Surfaces.Count - 1).dir = New List(Of Integer)({dir1(p1.GetUpperBound(0)), L1(0), -dir2(p1.GetUpperBound(0)), -L1(Li2.GetUpperBound(0))})
    End Sub
    ''' <summary>
    ''' Creates two flat circular faces, one centered at each end point, each with radius R/2 and
    ''' built from four quarter arcs. No side surface and no edges joining the two circles are
    ''' created. The center points are added through addgetPoint, so they are also written as Gmsh
    ''' points.
    ''' </summary>
    Public Sub addCylinder(R As Double, x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double)
        Dim p0 As Integer = points.Count - 1
        Dim p110 As Integer = addgetPoint(x1 + R / 2, y1, z1)
        Dim p1 As Integer = addgetPoint(x1, y1 + R / 2, z1)
        Dim p12 As Integer = addgetPoint(x1 - R / 2, y1, z1)
        Dim p13 As Integer = addgetPoint(x1, y1 - R / 2, z1)
        Dim p2 As Integer = addgetPoint(x1, y1, z1)
        Dim dirp1p2 As Integer
        Dim dirp2p3 As Integer
        Dim dirp3p4 As Integer
        Dim dirp4p1 As Integer
        ' Each arc is defined by its start, its end and the shared center p2; the arcs go around
        ' in the order +x, +y, -x, -y back to +x.
        Dim a1 As Integer = addgetarcsegment(points(p110), points(p1), points(p2), dirp1p2)
        Dim a2 As Integer = addgetarcsegment(points(p1), points(p12), points(p2), dirp2p3)
        Dim a3 As Integer = addgetarcsegment(points(p12), points(p13), points(p2), dirp3p4)
        Dim a4 As Integer = addgetarcsegment(points(p13), points(p110), points(p2), dirp4p1)

        Surfaces.Add(New MeshSurface3D(Surfaces.Count, New List(Of MeshSegment3D)({segments(a1), segments(a2), segments(a3), segments(a4)}), 0))
        Surfaces(Surfaces.Count - 1).dir = New List(Of Integer)({dirp1p2, dirp2p3, dirp3p4, dirp4p1})

        Dim dirp1p2b As Integer
        Dim dirp2p3b As Integer
        Dim dirp3p4b As Integer
        Dim dirp4p1b As Integer

        Dim p3 As Integer = addgetPoint(x2 + R / 2, y2, z2)
        Dim p32 As Integer = addgetPoint(x2, y2 + R / 2, z2)
        Dim p33 As Integer = addgetPoint(x2 - R / 2, y2, z2)
        Dim p34 As Integer = addgetPoint(x2, y2 - R / 2, z2)
        Dim p4 As Integer = addgetPoint(x2, y2, z2)
        Dim a1b As Integer = addgetarcsegment(points(p3), points(p32), points(p4), dirp1p2b)
        Dim a2b As Integer = addgetarcsegment(points(p32), points(p33), points(p4), dirp2p3b)
        Dim a3b As Integer = addgetarcsegment(points(p33), points(p34), points(p4), dirp3p4b)
        Dim a4b As Integer = addgetarcsegment(points(p34), points(p3), points(p4), dirp4p1b)

        Surfaces.Add(New MeshSurface3D(Surfaces.Count, New List(Of MeshSegment3D)({segments(a1b), segments(a2b), segments(a3b), segments(a4b)}), 0))
        Surfaces(Surfaces.Count - 1).dir = New List(Of Integer)({dirp1p2b, dirp2p3b, dirp3p4b, dirp4p1b})
    End Sub
    ''' <summary>
    ''' Writes the full 3D script in a fixed order: points, curves, surface loops, the optional box,
    ''' boolean fragments and finally the mesh-size settings. Curves and surfaces must be written
    ''' before the fragments that refer to them.
    ''' </summary>
    Public Sub outMesh(ByRef url As String)
        Using outputfile As New System.IO.StreamWriter(url)
            outputfile.WriteLine("SetFactory(""OpenCASCADE"");")
            'set points

            outPoints(outputfile)
            outSegments(outputfile)
            outSurfaces(outputfile)
            If IgnoreBox = False Then
                outputfile.WriteLine("//Create box volume:")
                outputfile.WriteLine("Box(1) = {" & xi.ToString(inv) & ", " & yi.ToString(inv) & ", " & zi.ToString(inv) & ", " & (xf - xi).ToString(inv) & ", " & (yf - yi).ToString(inv) & ", " & (zf - zi).ToString(inv) & "};")
            End If


            outputfile.WriteLine("//combine")

            Dim surfacestocombine As String = "1"
            For i = 1 To Surfaces.Count - 1
                surfacestocombine &= "," & i + 1
            Next
            ' Segment ids equal their list index, so s0 + 1 is the Gmsh curve tag.
            Dim seginVolume As New List(Of Integer)
            For s0 = 0 To segments.Count - 1
                If segments(s0).addInVolume = True Then seginVolume.Add(s0 + 1)
            Next
            If seginVolume.Count > 0 Then
                Dim seglist As String = seginVolume(0)
                For s1 = 1 To seginVolume.Count - 1
                    seglist &= "," & seginVolume(s1)
                Next
                ' Fragmenting every volume with the flagged curves embeds them in the volume mesh,
                ' so elements have edges along them.
                outputfile.WriteLine("v() = BooleanFragments { Volume{:}; Delete; }{ Curve{" & seglist & "}; Delete; };")
            End If
            Dim pointinvolume As New List(Of Integer)
            For p0 = 0 To points.Count - 1
                ' Point tags are likewise list index plus 1.
                If points(p0).addInVolume = True Then pointinvolume.Add(p0 + 1)
            Next
            If pointinvolume.Count > 0 Then
                Dim ptslist As String = pointinvolume(0)
                For p1 = 1 To pointinvolume.Count - 1
                    ptslist &= "," & pointinvolume(p1)
                Next
                outputfile.WriteLine("v() = BooleanFragments { Volume{:}; Delete; }{ Point{" & ptslist & "}; Delete; };")
            End If

            outputfile.WriteLine(" eps = 0.001;")

            If AllPointsInSurfaces = True Then
                outputfile.WriteLine("s() = BooleanFragments {Surface{:}; Delete; }{ Point{:}; Delete; };")
            End If
            ' Fragments surfaces by points and curves, then volumes by curves, so every geometric
            ' entity becomes conformal with whatever it lies inside.
            If LimitToSurfaceOnVolumes = False Then
                outputfile.WriteLine("s() = BooleanFragments {Surface{:}; Delete; }{ Point{:}; Delete; };")
                outputfile.WriteLine("s() = BooleanFragments {Surface{:}; Delete; }{ Curve{:}; Delete; };")
                outputfile.WriteLine("v() = BooleanFragments {Volume{:}; Delete; }{ Curve{:}; Delete; };")
            End If

            ' Written in every case: fragmenting the volumes by all surfaces splits the box at
            ' inner surfaces, so the resulting volumes share mesh faces there.
            outputfile.WriteLine("v() = BooleanFragments {Volume{:}; Delete; }{ Surface{:}; Delete; };")

            ' With E edge fields and B box fields, edge field i is referenced as 2i+2, box field i
            ' gets 2(E-1)+2+i+1 = 2E+1+i, and Min gets 2E+B+1. For example, E = 2 and B = 1 give
            ' references 2 and 4, box field 5 and Min field 6. With E = 0 the box fields start at
            ' 1.
            If (meshEdgeFields.Count > 0 Or meshBoxFields.Count > 0) And SuperCoarseMesh = False Then
                Dim fieldslist As String = ""
                Dim BF As Integer
                For i = 0 To meshEdgeFields.Count - 1
                    meshEdgeFields(i).recordFieldOpenCascade(outputfile)
                    If fieldslist = "" Then
                        fieldslist = 2 * i + 2
                    Else
                        fieldslist &= "," & 2 * i + 2
                    End If
                Next
                For i = 0 To meshBoxFields.Count - 1
                    BF = 2 * (meshEdgeFields.Count - 1) + 2 + i + 1
                    meshBoxFields(i).recordField(BF, outputfile)
                    If fieldslist = "" Then
                        fieldslist = BF
                    Else
                        fieldslist &= "," & BF
                    End If
                Next
                Dim min_field As Integer = 2 * meshEdgeFields.Count + meshBoxFields.Count + 1
                outputfile.WriteLine("Field[" & min_field & "] = Min;")
                outputfile.WriteLine("Field[" & min_field & "].FieldsList = {" & fieldslist & "};")
                outputfile.WriteLine("Background Field = " & min_field & ";")
                ' Turning off size from boundaries, points and curvature leaves the background
                ' field as the only source of element size.
                outputfile.WriteLine("Mesh.CharacteristicLengthExtendFromBoundary = 0;")
                outputfile.WriteLine("Mesh.CharacteristicLengthFromPoints = 0;")
                outputfile.WriteLine("Mesh.CharacteristicLengthFromCurvature = 0;")
                ' Requests the MSH 2.2 text format, whose node and element lines ReadMesh parses.
                outputfile.WriteLine("Mesh.MshFileVersion = 2.2;")
            Else
                ' A constant MathEval expression applies the size lsoil uniformly everywhere.
                outputfile.WriteLine(" Field[1] = MathEval;")
                outputfile.WriteLine("Field[1].F =""" & lsoil.ToString(inv) & """;")
                outputfile.WriteLine("Background Field = " & 1 & ";")
                outputfile.WriteLine("Mesh.CharacteristicLengthExtendFromBoundary = 0;")
                outputfile.WriteLine("Mesh.CharacteristicLengthFromPoints = 0;")
                outputfile.WriteLine("Mesh.CharacteristicLengthFromCurvature = 0;")
                outputfile.WriteLine("Mesh.MshFileVersion = 2.2;")
            End If

            If useDelaunay = True Then outputfile.WriteLine("Mesh.Algorithm=5;")
        End Using
    End Sub
    ''' <summary>
    ''' Writes only the points, curves, surface loops and size flags, with no box, fragments or size
    ''' field. It is meant for surface meshing with rungmsh2D.
    ''' </summary>
    Public Sub outMesh2Dsurfaces(ByRef url As String)
        Using outputfile As New System.IO.StreamWriter(url)
            outputfile.WriteLine("SetFactory(""OpenCASCADE"");")
            'set points

            outPoints(outputfile)
            outSegments(outputfile)
            outSurfaces(outputfile)

            outputfile.WriteLine("Mesh.CharacteristicLengthExtendFromBoundary = 0;")
            outputfile.WriteLine("Mesh.CharacteristicLengthFromPoints = 0;")
            outputfile.WriteLine("Mesh.CharacteristicLengthFromCurvature = 0;")
            outputfile.WriteLine("Mesh.MshFileVersion = 2.2;")
        End Using
    End Sub
    ''' <summary>
    ''' Skips segments whose Active flag is off. A Gmsh Circle lists start, center and end, which is
    ''' why n3 is written in the middle.
    ''' </summary>
    Public Sub outSegments(ByVal outputfile As System.IO.StreamWriter)
        For i = 0 To segments.Count - 1
            If segments(i).Active = True Then
                If segments(i).type = 0 Then 'straight segment
                    outputfile.WriteLine("Line(" & segments(i).id + 1 & ") = {" & segments(i).n1.id + 1 & ", " & segments(i).n2.id + 1 & "};")
                ElseIf segments(i).type = 1 Then
                    outputfile.WriteLine("Circle(" & segments(i).id + 1 & ") = {" & segments(i).n1.id + 1 & ", " & segments(i).n3.id + 1 & ", " & segments(i).n2.id + 1 & "};")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every point is written with a characteristic length of 4. Both script writers set
    ''' CharacteristicLengthFromPoints to 0, so this value does not set element size.
    ''' </summary>
    Public Sub outPoints(ByVal outputfile)
        For ii = 0 To points.Count - 1
            outputfile.WriteLine("Point(" & points(ii).id + 1 & ") = {" & points(ii).x.ToString(inv) & ", " & points(ii).y.ToString(inv) & ", " & points(ii).z.ToString(inv) & ", " & 4 & "};")
        Next
    End Sub
    ''' <summary>
    ''' Loop tags start after the segment count and step by 2, keeping them clear of curve tags. For
    ''' example, with 10 segments surface 0 uses loop 11 and surface 1 uses loop 13. Each loop entry
    ''' is dir*(segment id + 1), where a negative tag tells Gmsh to run that curve backwards. Type 0
    ''' becomes a Plane Surface; type 1 becomes a Curve Loop filled by a general Surface.
    ''' </summary>
    Public Sub outSurfaces(ByVal outputfile)
        For ii = 0 To Surfaces.Count - 1
            Dim id = segments.Count + 2 * ii + 1
            If Surfaces(ii).type = 0 Then
                Dim s1 As String = "Line Loop(" & id & ") = {" & Surfaces(ii).dir(0) * (Surfaces(ii).segmentlist(0).id + 1)
                For j = 1 To Surfaces(ii).segmentlist.Count - 1
                    s1 &= "," & Surfaces(ii).dir(j) * (Surfaces(ii).segmentlist(j).id + 1)
                Next
                outputfile.WriteLine(s1 & "};")
                outputfile.WriteLine("Plane Surface(" & Surfaces(ii).id + 1 & ") = {" & id & "} ;")
            ElseIf Surfaces(ii).type = 1 Then
                Dim s1 As String = "Curve Loop(" & id & ") = {" & Surfaces(ii).dir(0) * (Surfaces(ii).segmentlist(0).id + 1)
                For j = 1 To Surfaces(ii).segmentlist.Count - 1
                    s1 &= "," & Surfaces(ii).dir(j) * (Surfaces(ii).segmentlist(j).id + 1)
                Next
                outputfile.WriteLine(s1 & "};")
                outputfile.WriteLine("Surface(" & Surfaces(ii).id + 1 & ") = {" & id & "} ;")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Runs gmsh.exe from meshDir with meshDir as the working directory, so MeshInput.geo and
    ''' MeshOutput.msh are resolved there. It blocks until gmsh exits and returns its exit code. The
    ''' -3 option meshes volumes.
    ''' </summary>
    Public Function rungmsh3D(ByRef meshDir As String)
        Dim processo As Process
        processo = System.Diagnostics.Process.Start(New ProcessStartInfo With {.FileName = meshDir & "\gmsh.exe",
                   .Arguments = "MeshInput.geo -3 -order " & meshorder & " -o MeshOutput.msh", .WorkingDirectory = meshDir, .WindowStyle = ProcessWindowStyle.Normal})
        processo.WaitForExit()
        Dim exitCode As Integer = processo.ExitCode
        processo.Dispose()
        Return exitCode
    End Function
    ''' <summary>
    ''' Same as rungmsh3D, with -2 so that only surfaces are meshed.
    ''' </summary>
    Public Function rungmsh2D(ByRef meshDir As String)
        Dim processo As Process
        processo = System.Diagnostics.Process.Start(New ProcessStartInfo With {.FileName = meshDir & "\gmsh.exe",
                   .Arguments = "MeshInput.geo -2 -order " & meshorder & " -o MeshOutput.msh", .WorkingDirectory = meshDir, .WindowStyle = ProcessWindowStyle.Normal})
        processo.WaitForExit()
        Dim exitCode As Integer = processo.ExitCode
        processo.Dispose()
        Return exitCode
    End Function
    ''' <summary>
    ''' Parses an MSH 2.2 file line by line, splitting on spaces and tabs. Before the $Elements
    ''' line, any line with exactly four tokens (tag x y z) becomes a node; header lines such as
    ''' "2.2 0 8" have three tokens and are skipped. After it, token 1 gives the element type and
    ''' nodes are read from token 5 onward, which assumes two tags per element.
    ''' </summary>
    Public Sub ReadMesh(ByVal meshdir As String)
        Dim meshreader As String = meshdir & "\MeshOutput.msh"
        Dim fileinput As New System.IO.StreamReader(meshreader)
        Try
        Dim NodeSection As Boolean = True
        While fileinput.EndOfStream = False
            Dim line = fileinput.ReadLine
            Dim chars As String() = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If NodeSection = True And chars.GetUpperBound(0) = 3 Then
                nodes.Add(New FEnode3D(CInt(chars(0)), Double.Parse(chars(1), inv), Double.Parse(chars(2), inv), Double.Parse(chars(3), inv), 3))
            ElseIf NodeSection = False And chars.GetUpperBound(0) > 1 Then
                Select Case chars(1)
                    Case 2 'triangle
                        ' Takes nodes in the order 5, 7, 6, swapping the second and third nodes,
                        ' which reverses the triangle's orientation compared with the file.
                        TriangleLinearElements.Add(New FElinearTriangle3D(nodes(CInt(chars(5) - 1)), nodes(CInt(chars(7) - 1)), nodes(CInt(chars(6) - 1))))
                    Case 4 'tetrahedral
                        Try
                            ' A tetrahedron row whose node lookup or construction throws is
                            ' dropped without any message.
                            TetraLinearElements.Add(New FElinearTetrahedral3D(nodes(CInt(chars(5) - 1)), nodes(CInt(chars(8) - 1)), nodes(CInt(chars(6) - 1)), nodes(CInt(chars(7) - 1))))
                        Catch ex As Exception

                        End Try

                    Case 9 '6-node triangle (-ORDER 2)
                        Try
                            TriangleQuadElements.Add(New FEquadTriangle3D(nodes(CInt(chars(5) - 1)), nodes(CInt(chars(6) - 1)), nodes(CInt(chars(7) - 1)), nodes(CInt(chars(8) - 1)), nodes(CInt(chars(9) - 1)), nodes(CInt(chars(10) - 1))))
                        Catch ex As Exception
                            MsgBox("Can't load quad triangle mesh" & vbNewLine & ex.Message)
                        End Try

                    Case 11 'tetrahedral 11 - 10-node tetrahedron (-ORDER 2)
                        Try
                            ' The last two mid-edge nodes are taken as tokens 14 then 13, swapping
                            ' their order relative to the file.
                            TetraQuadElements.Add(New FEquadTetrahedral3D(nodes(CInt(chars(5) - 1)), nodes(CInt(chars(6) - 1)), nodes(CInt(chars(7) - 1)), nodes(CInt(chars(8) - 1)), nodes(CInt(chars(9) - 1)), nodes(CInt(chars(10) - 1)), nodes(CInt(chars(11) - 1)), nodes(CInt(chars(12) - 1)), nodes(CInt(chars(14) - 1)), nodes(CInt(chars(13) - 1))))
                        Catch ex As Exception
                            MsgBox("Can't load quad tetra mesh" & vbNewLine & ex.Message)
                        End Try
                End Select
            End If
            ' The switch happens after the current line is handled, so every later line is treated
            ' as an element row.
            If chars(0) = "$Elements" Then NodeSection = False

        End While
        Finally
            ' The Finally block closes the reader even when parsing a line throws.
            fileinput.Close()
        End Try

    End Sub
End Class
