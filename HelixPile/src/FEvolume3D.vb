' Treats meshTriangles as the boundary of a volume and answers bounding-box, point-location and
' vertical-extent queries on it, exports it for meshing and draws it. calculateMinMaxCord fills
' the bounds that pointInVolume, pointInVolumeExcludeSurface, InExternalBox and getTopBottomForXY
' read, so it must run after the triangles are loaded and again after they change. Point location
' casts a segment from an origin below the box to the query point and solves its intersection with
' each triangle through IntersectSurface. It then decides inside or outside by the parity of
' crossings, and OnEdgePreexistingInterfacePoint keeps a crossing on a shared edge from counting
' twice. updateGraphics builds the buffers that renderGraphics draws.
Imports DeepEx

Public Class FEvolume3D
    Public matid As Integer
    Public Ko As Double
    Public meshTriangles As New List(Of surfaceTriangle)

    Public xmin, ymin, zmin As Double
    Public xmax, ymax, zmax As Double

    Public roundOrder As Integer = 8
    ''' <summary>
    ''' Surface heights within tolEle of each other count as one in getTopBottomForXY.
    ''' </summary>
    Public tolEle As Double = 0.0001

    ''' <summary>
    ''' This tolerance applies to the dimensionless segment parameters t, u and v, not to
    ''' coordinates.
    ''' </summary>
    Private tol_RayCast As Double = 0.00000001
    Public graphics3D As GraphicsObjectInt
    ''' <summary>
    ''' The bounds are seeded at plus or minus 1e8, so coordinates must stay inside that range. With
    ''' no triangles the seeds remain and each min exceeds its max, so InExternalBox returns False
    ''' for every point.
    ''' </summary>
    Public Sub calculateMinMaxCord()
        Me.xmin = 100000000.0
        Me.ymin = 100000000.0
        Me.zmin = 100000000.0
        Me.xmax = -100000000.0
        Me.ymax = -100000000.0
        Me.zmax = -100000000.0
        For j = 0 To meshTriangles.Count() - 1
            Me.xmin = Math.Min(Math.Min(Math.Min(Me.xmin, Me.meshTriangles(j).p1.x), Me.meshTriangles(j).p2.x), Me.meshTriangles(j).p3.x)
            Me.ymin = Math.Min(Math.Min(Math.Min(Me.ymin, Me.meshTriangles(j).p1.y), Me.meshTriangles(j).p2.y), Me.meshTriangles(j).p3.y)
            Me.zmin = Math.Min(Math.Min(Math.Min(Me.zmin, Me.meshTriangles(j).p1.z), Me.meshTriangles(j).p2.z), Me.meshTriangles(j).p3.z)
            Me.xmax = Math.Max(Math.Max(Math.Max(Me.xmax, Me.meshTriangles(j).p1.x), Me.meshTriangles(j).p2.x), Me.meshTriangles(j).p3.x)
            Me.ymax = Math.Max(Math.Max(Math.Max(Me.ymax, Me.meshTriangles(j).p1.y), Me.meshTriangles(j).p2.y), Me.meshTriangles(j).p3.y)
            Me.zmax = Math.Max(Math.Max(Math.Max(Me.zmax, Me.meshTriangles(j).p1.z), Me.meshTriangles(j).p2.z), Me.meshTriangles(j).p3.z)
        Next
    End Sub

    ''' <summary>
    ''' Reorders meshTriangles: first the triangles with xc equal to xmin, then those matching xmax,
    ''' ymin and ymax, then those matching none. The parameters shadow the fields of the same names,
    ''' so the arguments, not the stored bounds, are compared, by exact equality. A triangle that
    ''' matches two tests, such as xc = xmin and yc = ymin, is added once for each match.
    ''' </summary>
    Sub SortTrianglesOnBoundaries(ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double)
        Dim addedTriangles As New List(Of surfaceTriangle)
        For j = 0 To Me.meshTriangles.Count - 1
            If Me.meshTriangles(j).xc = xmin Then
                addedTriangles.Add(Me.meshTriangles(j))
            End If
        Next
        For j = 0 To Me.meshTriangles.Count - 1
            If Me.meshTriangles(j).xc = xmax Then
                addedTriangles.Add(Me.meshTriangles(j))
            End If
        Next
        For j = 0 To Me.meshTriangles.Count - 1
            If Me.meshTriangles(j).yc = ymin Then
                addedTriangles.Add(Me.meshTriangles(j))
            End If
        Next
        For j = 0 To Me.meshTriangles.Count - 1
            If Me.meshTriangles(j).yc = ymax Then
                addedTriangles.Add(Me.meshTriangles(j))
            End If
        Next
        For j = 0 To Me.meshTriangles.Count - 1
            If Me.meshTriangles(j).yc <> ymax AndAlso Me.meshTriangles(j).yc <> ymin AndAlso Me.meshTriangles(j).xc <> xmax AndAlso Me.meshTriangles(j).xc <> xmin Then
                addedTriangles.Add(Me.meshTriangles(j))
            End If
        Next
        Me.meshTriangles = addedTriangles
    End Sub

    ''' <summary>
    ''' Passes each triangle to Mesh3D as one planar surface, given by its three x, y and z
    ''' coordinates.
    ''' </summary>
    Public Overridable Sub AddMesh(ByRef Mesh3D As Gmsh3D)
        For i = 0 To meshTriangles.Count() - 1
            Mesh3D.addplanarSurfaceMultiPoints({meshTriangles(i).p1.x, meshTriangles(i).p2.x, meshTriangles(i).p3.x},
                                               {meshTriangles(i).p1.y, meshTriangles(i).p2.y, meshTriangles(i).p3.y},
                                               {meshTriangles(i).p1.z, meshTriangles(i).p2.z, meshTriangles(i).p3.z})
        Next
    End Sub
    ''' <summary>
    ''' Stops at the first triangle whose withinTriangle accepts the point; an empty mesh gives
    ''' False.
    ''' </summary>
    Public Function pointOnSurface(ByVal xp As Double, ByRef yp As Double, ByRef zp As Double) As Boolean
        For j = 0 To meshTriangles.Count - 1
            If meshTriangles(j).withinTriangle(xp, yp, zp) Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Function pointInVolume(ByVal xp As Double, ByVal yp As Double, ByVal zp As Double)
        ' The ray origin lies below the minimum bounds by a fraction that differs per axis, so
        ' calculateMinMaxCord must have run first. For xmin = 10 the origin x is 6.3. A zero
        ' component is replaced by a fixed offset, because scaling zero leaves it at zero.
        Dim La0 As Double() = {Me.xmin - Math.Abs(Me.xmin) * 0.37, Me.ymin - Math.Abs(Me.ymin) * 0.53, Me.zmin - Math.Abs(Me.zmin) * 2.77}
        If La0(0) = 0 Then La0(0) = -(10.23)
        If La0(1) = 0 Then La0(1) = -(10.15)
        If La0(2) = 0 Then La0(2) = -(10.37)
        Dim Lab(2) As Double
        Lab(0) = xp - La0(0) : Lab(1) = yp - La0(1) : Lab(2) = zp - La0(2)
        Dim Intercounter As Integer = 0
        ' These are parallel lists: entry i of n1 and entry i of n2 are the two end points of an
        ' edge whose crossing has already been counted.
        Dim onEdgeInterface_n1 As New List(Of surfacePoint)
        Dim onEdgeInterface_n2 As New List(Of surfacePoint)
        Dim x(2) As Double

        For I = 0 To meshTriangles.Count - 1
            ' IntersectSurface replaces x with a new array, which reaches this loop only because x
            ' is passed ByRef.
            IntersectSurface(I, Lab, La0, x)
            ' Values of u, v and u + v inside [0, 1], within tolerance, mean the line meets the
            ' triangle itself, edges included.
            If (x(1) >= 0 - tol_RayCast And x(1) <= 1 + tol_RayCast) AndAlso (x(2) >= 0 - tol_RayCast And x(2) <= 1 + tol_RayCast) AndAlso
               (x(1) + x(2)) <= 1 + tol_RayCast Then
                ' A hit strictly between the origin and a point just short of the query point
                ' counts once. Hits with t <= 0 or beyond the query point are ignored.
                If x(0) > 0 And x(0) < (1 - tol_RayCast) Then
                    If Not OnEdgePreexistingInterfacePoint(x, meshTriangles(I), onEdgeInterface_n1, onEdgeInterface_n2) Then
                        Intercounter += 1
                    End If
                ElseIf Math.Abs(x(0) - 1) <= tol_RayCast Then
                    Return True
                End If
            End If
        Next
        ' Each crossing switches between outside and inside, so an odd count, such as 1 or 3,
        ' means the query point is inside.
        If Intercounter Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' An inclusive bounds check against the fields set by calculateMinMaxCord.
    ''' </summary>
    Public Function InExternalBox(ByVal xp As Double, ByVal yp As Double, ByVal zp As Double) As Boolean
        If xp >= Me.xmin AndAlso xp <= Me.xmax AndAlso
            yp >= Me.ymin AndAlso yp <= Me.ymax AndAlso
            zp >= Me.zmin AndAlso zp <= Me.zmax Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Runs the same ray test as pointInVolume, except that a point lying on the surface returns
    ''' False.
    ''' </summary>
    Public Function pointInVolumeExcludeSurface(ByVal xp As Double, ByVal yp As Double, ByVal zp As Double)
        Dim La0 As Double() = {Me.xmin - Math.Abs(Me.xmin) * 0.37, Me.ymin - Math.Abs(Me.ymin) * 0.53, Me.zmin - Math.Abs(Me.zmin) * 2.77}
        If La0(0) = 0 Then La0(0) = -(10.23)
        If La0(1) = 0 Then La0(1) = -(10.15)
        If La0(2) = 0 Then La0(2) = -(10.37)
        Dim Lab(2) As Double
        Lab(0) = xp - La0(0) : Lab(1) = yp - La0(1) : Lab(2) = zp - La0(2)
        Dim Intercounter As Integer = 0
        Dim onEdgeInterface_n1 As New List(Of surfacePoint)
        Dim onEdgeInterface_n2 As New List(Of surfacePoint)
        Dim x(2) As Double

        For I = 0 To meshTriangles.Count - 1
            IntersectSurface(I, Lab, La0, x)

            If (x(1) >= 0 - tol_RayCast And x(1) <= 1 + tol_RayCast) AndAlso (x(2) >= 0 - tol_RayCast And x(2) <= 1 + tol_RayCast) AndAlso
               (x(1) + x(2)) <= 1 + tol_RayCast Then
                If x(0) > 0 And x(0) < (1 - tol_RayCast) Then
                    If Not OnEdgePreexistingInterfacePoint(x, meshTriangles(I), onEdgeInterface_n1, onEdgeInterface_n2) Then
                        Intercounter += 1
                    End If
                ElseIf Math.Abs(x(0) - 1) <= tol_RayCast Then
                    Return False
                End If
            End If
        Next
        If Intercounter Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' A hit with u near 0 lies on edge p1-p3, v near 0 on edge p1-p2, and u + v near 1 on edge
    ''' p2-p3. The neighbouring triangle that shares the edge yields the same crossing. The first
    ''' sighting records the edge and returns False, and the second finds it in either direction and
    ''' returns True. Because u is tested first, a hit at vertex p1 (u = v = 0) is recorded as edge
    ''' p1-p3.
    ''' </summary>
    Public Function OnEdgePreexistingInterfacePoint(ByRef x() As Double, ByRef triangle As surfaceTriangle, ByRef oe_n1 As List(Of surfacePoint), ByRef oe_n2 As List(Of surfacePoint)) As Boolean
        If Math.Abs(x(1)) <= tol_RayCast Then
            If PreexistingEdgeNodesOnList(triangle.p1, triangle.p3, oe_n1, oe_n2) Then
                Return True
            ElseIf PreexistingEdgeNodesOnList(triangle.p3, triangle.p1, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p1)
            oe_n2.Add(triangle.p3)
        ElseIf Math.Abs(x(2)) <= tol_RayCast Then
            If PreexistingEdgeNodesOnList(triangle.p1, triangle.p2, oe_n1, oe_n2) Then
                Return True
            ElseIf PreexistingEdgeNodesOnList(triangle.p2, triangle.p1, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p1)
            oe_n2.Add(triangle.p2)
        ElseIf Math.Abs(x(1) + x(2) - 1) <= tol_RayCast Then
            If PreexistingEdgeNodesOnList(triangle.p2, triangle.p3, oe_n1, oe_n2) Then
                Return True
            ElseIf PreexistingEdgeNodesOnList(triangle.p3, triangle.p2, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p2)
            oe_n2.Add(triangle.p3)
        End If
        Return False

    End Function

    ''' <summary>
    ''' A match needs both end points at the same index, with exactly equal coordinates.
    ''' Neighbouring triangles must therefore carry identical vertex values, and callers try both
    ''' orders.
    ''' </summary>
    Public Function PreexistingEdgeNodesOnList(ByRef pi As surfacePoint, ByRef pj As surfacePoint, ByRef oe_n1 As List(Of surfacePoint), ByRef oe_n2 As List(Of surfacePoint)) As Boolean
        'Check to see if both pi and pj are on list

        Dim pixtrue As Boolean = False
        For i = 0 To oe_n1.Count - 1
            If (oe_n1(i).x = pi.x) AndAlso (oe_n1(i).y = pi.y) AndAlso (oe_n1(i).z = pi.z) Then
                If (oe_n2(i).x = pj.x) AndAlso (oe_n2(i).y = pj.y) AndAlso (oe_n2(i).z = pj.z) Then
                    pixtrue = True
                    Exit For
                End If
            End If
        Next
        Return pixtrue
    End Function
    ''' <summary>
    ''' Solves la + t*lab = p1 + u*(p2-p1) + v*(p3-p1) for x = (t, u, v). t = 0 at the ray origin
    ''' and t = 1 at the query point, and u, v place the hit within the triangle. A segment parallel
    ''' to the triangle's plane (zero determinant) sets x to NaNs, which fail every range test, so a
    ''' previous triangle's hit is not counted again.
    ''' </summary>
    Public Sub IntersectSurface(ByRef id As Integer, ByRef lab() As Double, ByRef la() As Double, ByRef x() As Double)
        Dim A(2, 2) As Double
        ' The columns of A are -lab, p2-p1 and p3-p1, and b = la - p1. This is the equation from
        ' the summary, rearranged into A*x = b.
        A(0, 0) = -lab(0) : A(1, 0) = -lab(1) : A(2, 0) = -lab(2)
        A(0, 1) = meshTriangles(id).p2.x - meshTriangles(id).p1.x : A(1, 1) = meshTriangles(id).p2.y - meshTriangles(id).p1.y : A(2, 1) = meshTriangles(id).p2.z - meshTriangles(id).p1.z
        A(0, 2) = meshTriangles(id).p3.x - meshTriangles(id).p1.x : A(1, 2) = meshTriangles(id).p3.y - meshTriangles(id).p1.y : A(2, 2) = meshTriangles(id).p3.z - meshTriangles(id).p1.z
        ' Only an exactly zero determinant is treated as parallel; a nearly parallel segment is
        ' still solved.
        If CDbl(det3x3(A)) <> 0 Then

            Dim b(2) As Double
            b(0) = la(0) - meshTriangles(id).p1.x : b(1) = la(1) - meshTriangles(id).p1.y : b(2) = la(2) - meshTriangles(id).p1.z
            x = solve3x3(A, b)
        Else
            x = {Double.NaN, Double.NaN, Double.NaN}
        End If
    End Sub
    ''' <summary>
    ''' Outside the bounding box the method returns without changing ztop or zbot.
    ''' </summary>
    Public Overridable Sub getTopBottomForXY(ByRef x As Double, ByRef y As Double, ByRef ztop As Double, ByRef zbot As Double)
        If x < Me.xmin Or x > Me.xmax Then
            Exit Sub
        End If
        If y < Me.ymin Or y > Me.ymax Then
            Exit Sub
        End If
        Dim allz As New List(Of Double)
        For i = 0 To meshTriangles.Count - 1
            ' Each triangle whose horizontal projection contains (x, y) gives the surface height
            ' there. A height within tolEle of one already kept, such as from two triangles
            ' sharing an edge, is dropped.
            If Me.meshTriangles(i).withinTriangleHor(x, y) Then
                Dim zval As Double = Me.meshTriangles(i).getZfromXY(x, y)
                Dim zvalAllow As Boolean = True
                For j = 0 To allz.Count - 1
                    If Math.Abs(allz(j) - zval) < Me.tolEle Then
                        zvalAllow = False
                    End If

                Next
                If zvalAllow Then
                    allz.Add(zval)
                End If
            End If

        Next

        ' Only exactly two distinct heights set the results; for example, 12.0 and 3.5 give ztop
        ' 12.0 and zbot 3.5. One height, or four from a column that crosses the volume twice,
        ' leaves both unchanged.
        If allz.Count = 2 Then
            ztop = Math.Max(allz(0), allz(1))
            zbot = Math.Min(allz(0), allz(1))
        End If
    End Sub
    Public Overridable Sub updateGraphics(ByRef color As Color)
        Dim Gr0 As New GraphicsObjectInt
        Dim triCount As Integer = meshTriangles.Count
        ' Vertices are not shared between triangles. Each triangle gets three vertices of three
        ' floats, hence 9 entries for positions, normals and colours and 3 indices; an empty mesh
        ' gives empty arrays.
        ReDim Gr0.vertices(9 * triCount - 1), Gr0.normals(9 * triCount - 1), Gr0.colors(9 * triCount - 1), Gr0.indices(3 * triCount - 1)
        Dim t1, t2, t3 As Single
        Dim n = 0
        For I = 0 To (Me.meshTriangles.Count() - 1)
            Gr0.vertices(9 * n) = Me.meshTriangles(I).p1.x
            Gr0.vertices(9 * n + 1) = Me.meshTriangles(I).p1.y
            Gr0.vertices(9 * n + 2) = Me.meshTriangles(I).p1.z
            Gr0.vertices(9 * n + 3) = Me.meshTriangles(I).p2.x
            Gr0.vertices(9 * n + 4) = Me.meshTriangles(I).p2.y
            Gr0.vertices(9 * n + 5) = Me.meshTriangles(I).p2.z
            Gr0.vertices(9 * n + 6) = Me.meshTriangles(I).p3.x
            Gr0.vertices(9 * n + 7) = Me.meshTriangles(I).p3.y
            Gr0.vertices(9 * n + 8) = Me.meshTriangles(I).p3.z
            ' The single face normal is copied to all three vertices, so shading is flat across
            ' each triangle.
            Me.meshTriangles(I).normal(t1, t2, t3)
            Gr0.normals(9 * n) = t1
            Gr0.normals(9 * n + 1) = t2
            Gr0.normals(9 * n + 2) = t3
            Gr0.normals(9 * n + 3) = t1
            Gr0.normals(9 * n + 4) = t2
            Gr0.normals(9 * n + 5) = t3
            Gr0.normals(9 * n + 6) = t1
            Gr0.normals(9 * n + 7) = t2
            Gr0.normals(9 * n + 8) = t3


            ' Colour bytes are scaled to the range 0 to 1, so 255 becomes 1.0.
            Gr0.colors(9 * n) = color.R / 255
            Gr0.colors(9 * n + 1) = color.G / 255
            Gr0.colors(9 * n + 2) = color.B / 255
            Gr0.colors(9 * n + 3) = color.R / 255
            Gr0.colors(9 * n + 4) = color.G / 255
            Gr0.colors(9 * n + 5) = color.B / 255
            Gr0.colors(9 * n + 6) = color.R / 255
            Gr0.colors(9 * n + 7) = color.G / 255
            Gr0.colors(9 * n + 8) = color.B / 255
            Gr0.indices(3 * n) = 3 * n

            Gr0.indices(3 * n + 1) = 3 * n + 1

            Gr0.indices(3 * n + 2) = 3 * n + 2
            n += 1
        Next

        ' The wire view reuses the same vertex array object. Each triangle gives three line
        ' segments, vertex 0-1, 1-2 and 2-0, hence six indices per triangle.
        Gr0.Wirevertices = Gr0.vertices
        ReDim Gr0.Wirecolors(9 * triCount - 1)
        ReDim Gr0.Wireindices(6 * triCount - 1)
        n = 0
        For I = 0 To (Me.meshTriangles.Count() - 1)
            Gr0.Wireindices(6 * n) = 3 * n

            Gr0.Wireindices(6 * n + 1) = 3 * n + 1
            Gr0.Wireindices(6 * n + 2) = 3 * n + 1

            Gr0.Wireindices(6 * n + 3) = 3 * n + 2
            Gr0.Wireindices(6 * n + 4) = 3 * n + 2
            Gr0.Wireindices(6 * n + 5) = 3 * n


            n += 1
        Next
        Me.graphics3D = Gr0
    End Sub
    ''' <summary>
    ''' updateGraphics must run first, since graphics3D is set only there.
    ''' </summary>
    Public Overridable Sub renderGraphics()
        Me.graphics3D.renderingStyle = RenderType.flat
        Me.graphics3D.drawGraphicsOpacity(0.5)
    End Sub
End Class
