' Builds a triangulated surface and answers point queries against it. The surface comes either
' from meshing supplied planar polygons or from meshing a flat rectangle and draping its vertices
' onto a terrain model. Both constructors mesh at once, filling meshTriangles through Gmsh3D files
' in GMSH3Ddirectory. pointaboveSurface, IntersectSurface, OnEdgePreexistingInterfacePoint and
' PreexistingEdgeNodesOnList together form a ray-crossing parity test over meshTriangles. CalcZmax
' and CalcZmin read ConformingPolygonPlanes instead, which the terrain path rebuilds from the
' draped triangles.
Option Strict Off
Option Explicit On

Public Class ConformingPolySurface

    ''' <summary>
    ''' Tolerance on the ray parameter and the barycentric coordinates in the crossing test. A hit
    ''' within it of an edge, or of the query point, counts as lying on it.
    ''' </summary>
    Dim tol_RayCast As Double = 0.00000001
    Public xmin As Double
    Public xmax As Double
    Public ymin As Double
    Public ymax As Double
    Public zmin As Double
    ''' <summary>
    ''' Polygons defining the surface. The terrain constructor replaces them with one three-vertex
    ''' perimeter per mesh triangle.
    ''' </summary>
    Public ConformingPolygonPlanes As New List(Of FEperimeter3D)
    ''' <summary>
    ''' Triangles read by every point query. Each mesh generator clears and refills this list.
    ''' </summary>
    Public meshTriangles As New List(Of surfaceTriangle)

    ''' <summary>
    ''' The polygon list is stored by reference, not copied, and meshing runs before the constructor
    ''' returns.
    ''' </summary>
    Public Sub New(ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zmin As Double, ByRef ConformingPolygonPlanes As List(Of FEperimeter3D))
        Me.ConformingPolygonPlanes = ConformingPolygonPlanes
        Me.xmin = xmin
        Me.xmax = xmax
        Me.ymin = ymin
        Me.ymax = ymax
        Me.zmin = zmin
        generateLocationMesh()
    End Sub
    Friend Sub New(ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zmin As Double, ByRef topopoints As List(Of Node3D), ByRef naturalsurface As Surface3D)
        Me.ConformingPolygonPlanes = ConformingPolygonPlanes
        Me.xmin = xmin
        Me.xmax = xmax
        Me.ymin = ymin
        Me.ymax = ymax
        Me.zmin = zmin
        generateLocationMeshTopoPoints(topopoints, naturalsurface)
    End Sub
    ''' <summary>
    ''' The .geo file must be written, meshed and read back in this order, all in the same
    ''' directory.
    ''' </summary>
    Public Sub generateLocationMesh()
        meshTriangles.Clear()
        Dim mesh3d As New Gmsh3D
        mesh3d.IgnoreBox = True
        mesh3d.lsoil = 10000
        For i = 0 To ConformingPolygonPlanes.Count - 1
            ConformingPolygonPlanes(i).addMesh(mesh3d)
        Next
        mesh3d.outMesh(GMSH3Ddirectory & "\MeshInput.geo")
        mesh3d.rungmsh2D(GMSH3Ddirectory)
        mesh3d.ReadMesh(GMSH3Ddirectory)
        ' Every surfaceTriangle gets id 0, so triangles are told apart only by list position.
        For i = 0 To mesh3d.TriangleLinearElements.Count - 1
            Dim p1 = New surfacePoint(0, mesh3d.TriangleLinearElements(i).N1.x, mesh3d.TriangleLinearElements(i).N1.y, mesh3d.TriangleLinearElements(i).N1.z)
            Dim p2 = New surfacePoint(0, mesh3d.TriangleLinearElements(i).N2.x, mesh3d.TriangleLinearElements(i).N2.y, mesh3d.TriangleLinearElements(i).N2.z)
            Dim p3 = New surfacePoint(0, mesh3d.TriangleLinearElements(i).N3.x, mesh3d.TriangleLinearElements(i).N3.y, mesh3d.TriangleLinearElements(i).N3.z)
            meshTriangles.Add(New surfaceTriangle(0, p1, p2, p3))
        Next

    End Sub
    ''' <summary>
    ''' Meshes the plan rectangle flat at the height of the first topopoints node, so that list must
    ''' not be empty. It then lifts each vertex to terrain elevation. lsoil is a fifth of the
    ''' shorter side: a 100 by 50 extent gives 10.
    ''' </summary>
    Friend Sub generateLocationMeshTopoPoints(ByRef topopoints As List(Of Node3D), ByRef naturalsurface As Surface3D)
        meshTriangles.Clear()
        Dim mesh3d As New Gmsh3D
        mesh3d.IgnoreBox = True
        mesh3d.lsoil = Math.Min((xmax - xmin) / 5, (ymax - ymin) / 5)
        Dim zmin As Double = topopoints(0).Z
        mesh3d.addplanarSurfaceMultiPoints({xmin, xmax, xmax, xmin}, {ymin, ymin, ymax, ymax}, {zmin, zmin, zmin, zmin})
        mesh3d.AllPointsInSurfaces = True

        mesh3d.outMesh(GMSH3Ddirectory & "\MeshInput.geo")
        mesh3d.rungmsh2D(GMSH3Ddirectory)
        mesh3d.ReadMesh(GMSH3Ddirectory)

        ' The terrain model's triangles are copied into a temporary FEsurface3D so that its
        ' elevation lookup can drape the mesh.
        Dim defaultsurface As New FEsurface3D
        Dim topoDtm As ValriLix.Dtm.sDtm = naturalsurface.getDtm
        For Each elem In topoDtm.triangleList
            Dim p1 = New surfacePoint(0, topoDtm.GetPoint(elem.v0).x, topoDtm.GetPoint(elem.v0).y, topoDtm.GetPoint(elem.v0).z)
            Dim p2 = New surfacePoint(0, topoDtm.GetPoint(elem.v1).x, topoDtm.GetPoint(elem.v1).y, topoDtm.GetPoint(elem.v1).z)
            Dim p3 = New surfacePoint(0, topoDtm.GetPoint(elem.v2).x, topoDtm.GetPoint(elem.v2).y, topoDtm.GetPoint(elem.v2).z)
            defaultsurface.meshTriangles.Add(New surfaceTriangle(0, p1, p2, p3))
        Next
        ' Fallback elevation for the lookup: the first Zuser value when Zuser is set, otherwise
        ' naturalsurface.Z.
        Dim defaultz As Double = naturalsurface.Z
        If naturalsurface.Zuser IsNot Nothing Then defaultz = naturalsurface.Zuser(0)
        For i = 0 To mesh3d.TriangleLinearElements.Count - 1
            Dim p1 = New surfacePoint(0, mesh3d.TriangleLinearElements(i).N1.x, mesh3d.TriangleLinearElements(i).N1.y, mesh3d.TriangleLinearElements(i).N1.z)
            Dim p2 = New surfacePoint(0, mesh3d.TriangleLinearElements(i).N2.x, mesh3d.TriangleLinearElements(i).N2.y, mesh3d.TriangleLinearElements(i).N2.z)
            Dim p3 = New surfacePoint(0, mesh3d.TriangleLinearElements(i).N3.x, mesh3d.TriangleLinearElements(i).N3.y, mesh3d.TriangleLinearElements(i).N3.z)
            ' Only z changes, so the draped mesh keeps the flat mesh's plan layout.
            p1.z = defaultsurface.SurfaceElevationAtHorPoint(p1.x, p1.y, defaultz)
            p2.z = defaultsurface.SurfaceElevationAtHorPoint(p2.x, p2.y, defaultz)
            p3.z = defaultsurface.SurfaceElevationAtHorPoint(p3.x, p3.y, defaultz)
            meshTriangles.Add(New surfaceTriangle(0, p1, p2, p3))
        Next
        ' Rebuilt after draping so that CalcZmax, CalcZmin and addMesh see terrain elevations.
        ConformingPolygonPlanes.Clear()
        For Each triangle In meshTriangles
            ConformingPolygonPlanes.Add(New FEperimeter3D({triangle.p1.x, triangle.p2.x, triangle.p3.x},
                                                          {triangle.p1.y, triangle.p2.y, triangle.p3.y},
                                                          {triangle.p1.z, triangle.p2.z, triangle.p3.z}))
        Next
    End Sub
    ''' <summary>
    ''' With no polygons, the sentinel -1e10 is returned.
    ''' </summary>
    Public Function CalcZmax() As Double
        Dim Zmax = -10000000000.0
        For i = 0 To ConformingPolygonPlanes.Count - 1
            For nprim = 0 To ConformingPolygonPlanes(i).zi.GetUpperBound(0)
                Zmax = Math.Max(Zmax, ConformingPolygonPlanes(i).zi(nprim))
            Next
        Next
        Return Zmax
    End Function
    Public Function CalcZmin() As Double
        Dim Zmin = 10000000000.0
        For i = 0 To ConformingPolygonPlanes.Count - 1
            For nprim = 0 To ConformingPolygonPlanes(i).zi.GetUpperBound(0)
                Zmin = Math.Min(Zmin, ConformingPolygonPlanes(i).zi(nprim))
            Next
        Next
        Return Zmin
    End Function
    ''' <summary>
    ''' Adds interior plan-grid points at height zREF, skipping any within DX1/5 of a node in L. The
    ''' parameters shadow the class extents. The division counts are CInt-rounded, so spacing is
    ''' span/N: a span of 10 with DX1 3 gives Nx 3, points at +3.33 and +6.67, and a skip radius of
    ''' 0.6.
    ''' </summary>
    Friend Sub AddInternalGridPointsToMesh(ByRef mesh3d As Gmsh3D, ByRef L As List(Of Node3D), ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef DX1 As Double, ByRef zREF As Double)
        Dim Ny As Integer = CInt((ymax - ymin) / DX1)
        Dim Nx As Integer = CInt((xmax - xmin) / DX1)
        Dim DX2 As Double = DX1 / 5
        ' Boundary grid lines are never added, and an N below 2 adds no points.
        For j = 1 To Nx - 1
            For i = 1 To Ny - 1
                Dim pi As New Node3D With {.X = xmin + (xmax - xmin) * j / Nx, .Y = ymin + (ymax - ymin) * i / Ny, .Z = zREF}
                Dim over As Boolean = False
                For q = 0 To L.Count - 1
                    If Node_DistancePlan(pi, L(q)) <= DX2 Then
                        over = True
                        Exit For
                    End If
                Next
                If Not over Then
                    mesh3d.addgetPointInVolume(pi.X, pi.Y, pi.Z)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Counts the surface crossings of a segment from a reference point to the query point; an odd
    ''' count means above. The reference point is offset from the plan centre by the 0.49/0.51
    ''' weights and sits 0.15 below zmin. If that height is exactly zero, it is moved to -10.37.
    ''' </summary>
    Public Function pointaboveSurface(ByVal xp As Double, ByVal yp As Double, ByVal zp As Double)
        Dim xc As Double() = {xmin * 0.51 + xmax * 0.49, ymin * 0.51 + ymax * 0.49, zmin - 0.15}
        If xc(2) = 0 Then xc(2) = -10.37
        Dim xpoint As Double() = {xp, yp, zp}
        ' Along xc + t*xdir, t = 0 is the reference point and t = 1 is the query point.
        Dim xdir As Double() = {xpoint(0) - xc(0), xpoint(1) - xc(1), xpoint(2) - xc(2)}
        '''cast ray into z -   ray enters into the triangle one times if within polygon - or overlaps with one exit edge
        Dim crossings As Integer = 0
        ''''avoid counting when ray passes through an edge of a triangle!
        Dim oe_n1 As New List(Of surfacePoint)
        Dim oe_n2 As New List(Of surfacePoint)
        For i = 0 To meshTriangles.Count - 1
            ' If the system is singular, sol stays all zero and fails the t > 0 test below.
            ' Parallel or degenerate triangles therefore add nothing.
            Dim sol As Double() = New Double(2) {}
            IntersectSurface(i, xdir, xc, sol)

            ' sol(1) and sol(2) are barycentric coordinates along p1->p2 and p1->p3. With the sum
            ' test, they accept hits inside the triangle or within tolerance of its edges.
            If sol(1) >= 0 - tol_RayCast And sol(1) <= 1 + tol_RayCast Then
                If sol(2) >= 0 - tol_RayCast And sol(2) <= 1 + tol_RayCast Then
                    If sol(1) + sol(2) <= 1 + tol_RayCast Then
                        If sol(0) > 0 And sol(0) < 1 - tol_RayCast Then
                            If Not OnEdgePreexistingInterfacePoint(sol, meshTriangles(i), oe_n1, oe_n2) Then
                                crossings = crossings + 1
                            End If
                        ElseIf Math.Abs(sol(0) - 1) <= tol_RayCast Then
                            Return False
                        End If
                    End If
                End If
            End If
        Next
        If crossings Mod 2 = 0 Then
            '''outside of polygon
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Maps a hit to an edge: u near 0 is edge p1-p3, v near 0 is edge p1-p2, and u+v near 1 is
    ''' edge p2-p3. If that edge is already recorded in either direction, returns True so the hit is
    ''' skipped. Otherwise records it and returns False. Only the first matching test applies, so a
    ''' hit near a vertex is treated as being on one edge. Interior hits record nothing.
    ''' </summary>
    Public Function OnEdgePreexistingInterfacePoint(ByRef x As Double(), ByRef triangle As surfaceTriangle, ByRef oe_n1 As List(Of surfacePoint), ByRef oe_n2 As List(Of surfacePoint)) As Boolean
        If Math.Abs(x(1)) <= tol_RayCast Then
            If PreexistingEdgeNodesOnList(triangle.p1, triangle.p3, oe_n1, oe_n2) Then
                Return True
            End If
            If PreexistingEdgeNodesOnList(triangle.p3, triangle.p1, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p1)
            oe_n2.Add(triangle.p3)
        ElseIf Math.Abs(x(2)) <= tol_RayCast Then
            If PreexistingEdgeNodesOnList(triangle.p1, triangle.p2, oe_n1, oe_n2) Then
                Return True
            End If
            If PreexistingEdgeNodesOnList(triangle.p2, triangle.p1, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p1)
            oe_n2.Add(triangle.p2)
        ElseIf Math.Abs(x(1) + x(2) - 1) <= tol_RayCast Then
            If PreexistingEdgeNodesOnList(triangle.p2, triangle.p3, oe_n1, oe_n2) Then
                Return True
            End If
            If PreexistingEdgeNodesOnList(triangle.p3, triangle.p2, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p2)
            oe_n2.Add(triangle.p3)
        End If
        Return False
    End Function
    ''' <summary>
    ''' oe_n1 and oe_n2 are parallel lists that form one edge per index. Vertices match only on
    ''' exact coordinate equality.
    ''' </summary>
    Public Function PreexistingEdgeNodesOnList(ByRef pi As surfacePoint, ByRef pj As surfacePoint, ByRef oe_n1 As List(Of surfacePoint), ByRef oe_n2 As List(Of surfacePoint)) As Boolean
        For k = 0 To oe_n1.Count - 1
            If oe_n1(k).x = pi.x AndAlso oe_n1(k).y = pi.y AndAlso oe_n1(k).z = pi.z Then
                If oe_n2(k).x = pj.x AndAlso oe_n2(k).y = pj.y AndAlso oe_n2(k).z = pj.z Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Solves p1 + u(p2-p1) + v(p3-p1) = la + t*lab as a 3x3 system with columns -lab, p2-p1 and
    ''' p3-p1, giving x = (t, u, v). When the determinant is exactly zero, x is left unchanged.
    ''' </summary>
    Public Sub IntersectSurface(ByRef id As Integer, ByRef lab As Double(), ByRef la As Double(), ByRef x As Double())
        '''intersect surface
        Dim a As Double(,) = New Double(2, 2) {}
        a(0, 0) = -lab(0)
        a(1, 0) = -lab(1)
        a(2, 0) = -lab(2)
        a(0, 1) = meshTriangles(id).p2.x - meshTriangles(id).p1.x
        a(1, 1) = meshTriangles(id).p2.y - meshTriangles(id).p1.y
        a(2, 1) = meshTriangles(id).p2.z - meshTriangles(id).p1.z
        a(0, 2) = meshTriangles(id).p3.x - meshTriangles(id).p1.x
        a(1, 2) = meshTriangles(id).p3.y - meshTriangles(id).p1.y
        a(2, 2) = meshTriangles(id).p3.z - meshTriangles(id).p1.z
        If (det3x3(a) <> 0.0) Then
            Dim b As Double() = New Double(2) {}
            b(0) = la(0) - meshTriangles(id).p1.x
            b(1) = la(1) - meshTriangles(id).p1.y
            b(2) = la(2) - meshTriangles(id).p1.z
            x = solve3x3(a, b)
        End If
    End Sub
    ''' <summary>
    ''' An empty mesh gives False.
    ''' </summary>
    Public Function pointOnSurface(ByVal xo As Double, ByVal yo As Double, ByVal zo As Double) As Boolean
        For i = 0 To meshTriangles.Count - 1
            If meshTriangles(i).withinTriangle(xo, yo, zo) Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Sub addMesh(ByRef mesh3d As Gmsh3D)
        For i = 0 To ConformingPolygonPlanes.Count - 1
            ConformingPolygonPlanes(i).addMesh(mesh3d)
        Next
    End Sub
    Public Sub addMeshBoundaries(ByRef mesh3d As Gmsh3D)

    End Sub
End Class
