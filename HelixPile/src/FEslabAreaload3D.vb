' Spreads a per-stage surface load over slab triangle elements: either every slab element, or only
' those whose centroid lies inside a planar polygon. The first constructor selects whole-slab mode
' and takes its triangles from the caller. The second builds a plane from the first three
' perimeter points and triangulates the polygon itself. FindSlabElements chooses the elements
' once, and after that record and recordOpensees pass the stage's six load components to each
' element that is active in that stage. updateGraphics builds arrows and two polygon outlines,
' which renderGraphics then draws.
Imports DeepExLinkCsharp
Public Class FEslabAreaload3D
    ''' <summary>
    ''' Every load array is indexed by stage.
    ''' </summary>
    Public qx(), qy(), qz(), mx(), my(), mz() As Double
    ''' <summary>
    ''' Chooses which branch FindSlabElements takes.
    ''' </summary>
    Public onWholeSlab As Boolean = True
    Public xp(), yp(), zp() As Double
    Public Plane As FEplane3D
    Public meshTriangles As List(Of surfaceTriangle) = New List(Of surfaceTriangle)
    Public isActive As Boolean()
    Public loadElements As List(Of FElinearTriangle3D) = New List(Of FElinearTriangle3D)
    Public loadElementFaces As List(Of Integer) = New List(Of Integer)
    Public MeshRefinement As Double
    'graphicPoints 
    Private graphicObjects3D As List(Of GraphicsObjectInt)
    Public Sub New(ByRef perimeter As List(Of FEnode3D), ByRef qx() As Double, ByRef qy() As Double, ByRef qz() As Double, ByRef mx() As Double, ByRef my() As Double, ByRef mz() As Double, ByRef isActive As Boolean(), ByRef meshTriangles As List(Of surfaceTriangle), ByRef meshrefinement As Double)
        graphicObjects3D = New List(Of GraphicsObjectInt)
        ' Plane stays unset in this mode, and the whole-slab branch never reads it.
        onWholeSlab = True
        Me.MeshRefinement = meshrefinement
        Me.isActive = isActive
        Me.qx = qx
        Me.qy = qy
        Me.qz = qz
        Me.mx = mx
        Me.my = my
        Me.mz = mz
        ' Copies the perimeter nodes into parallel coordinate arrays, which the triangulation and
        ' the graphics use.
        ReDim xp(perimeter.Count - 1)
        ReDim yp(perimeter.Count - 1)
        ReDim zp(perimeter.Count - 1)
        For i As Integer = 0 To perimeter.Count - 1
            xp(i) = perimeter(i).x : yp(i) = perimeter(i).y : zp(i) = perimeter(i).z
        Next
        Me.meshTriangles = meshTriangles
    End Sub
    Public Sub New(ByRef perimeter As List(Of FEnode3D), ByRef qx() As Double, ByRef qy() As Double, ByRef qz() As Double, ByRef mx() As Double, ByRef my() As Double, ByRef mz() As Double, ByRef isActive As Boolean(), ByRef meshrefinement As Double)
        graphicObjects3D = New List(Of GraphicsObjectInt)
        onWholeSlab = False
        Me.MeshRefinement = meshrefinement
        Me.qx = qx
        Me.qy = qy
        Me.qz = qz
        Me.mx = mx
        Me.my = my
        Me.mz = mz
        Me.isActive = isActive
        ReDim xp(perimeter.Count - 1)
        ReDim yp(perimeter.Count - 1)
        ReDim zp(perimeter.Count - 1)
        For i As Integer = 0 To perimeter.Count - 1
            xp(i) = perimeter(i).x : yp(i) = perimeter(i).y : zp(i) = perimeter(i).z
        Next
        ' Needs at least three perimeter points; the plane passes through the first three of them.
        Plane = New FEplane3D(xp(0), yp(0), zp(0), xp(1), yp(1), zp(1), xp(2), yp(2), zp(2))
        createLocTriangles()

    End Sub
    Public Sub createLocTriangles()
        ' Clearing first makes a repeated call replace the triangles instead of adding to them.
        meshTriangles.Clear()

        ' With four points, the polygon is split along diagonal 0-2 into triangles 0-1-2 and
        ' 0-2-3. With three, it is used as one triangle. Any other count goes to the mesher.
        If xp.GetUpperBound(0) = 3 Then
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(1), yp(1), zp(1)), New surfacePoint(0, xp(2), yp(2), zp(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(2), yp(2), zp(2)), New surfacePoint(0, xp(3), yp(3), zp(3))))
            Exit Sub
        ElseIf xp.GetUpperBound(0) = 2 Then
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(1), yp(1), zp(1)), New surfacePoint(0, xp(2), yp(2), zp(2))))
            Exit Sub
        End If
        ' Writes the polygon as a geometry file into GMSH3Ddirectory, runs the mesher there at
        ' linear order, and reads the resulting triangles back as surface triangles.
        Dim g As Gmsh3D = New Gmsh3D
        g.addplanarSurfaceMultiPoints(xp, yp, zp)
        g.outMesh2Dsurfaces(GMSH3Ddirectory & "\MeshInput.geo")
        g.meshorder = 1
        g.rungmsh3D(GMSH3Ddirectory)
        g.ReadMesh(GMSH3Ddirectory)
        For i = 0 To g.TriangleLinearElements.Count - 1
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, g.TriangleLinearElements(i).N1.x, g.TriangleLinearElements(i).N1.y, g.TriangleLinearElements(i).N1.z), New surfacePoint(0, g.TriangleLinearElements(i).N2.x, g.TriangleLinearElements(i).N2.y, g.TriangleLinearElements(i).N2.z), New surfacePoint(0, g.TriangleLinearElements(i).N3.x, g.TriangleLinearElements(i).N3.y, g.TriangleLinearElements(i).N3.z)))
        Next
    End Sub
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)

    End Sub
    'public functions
    Public Sub FindSlabElements(ByRef slabelements As List(Of FElinearTriangle3D))
        ' loadElements is never cleared, so each call appends again.
        If onWholeSlab Then
            For i As Integer = 0 To slabelements.Count - 1
                loadElements.Add(slabelements(i))
            Next
        Else
            For i As Integer = 0 To slabelements.Count - 1
                ' An element is chosen by its centroid, which must lie on the plane and inside one
                ' of the polygon's triangles.
                If Plane.IsInPlane(slabelements(i).xc, slabelements(i).yc, slabelements(i).zc) AndAlso withinperimeter(slabelements(i).xc, slabelements(i).yc, slabelements(i).zc) Then loadElements.Add(slabelements(i))
            Next
        End If

    End Sub
    Public Function withinperimeter(ByVal xo As Double, ByVal yo As Double, ByVal zo As Double) As Boolean
        For i As Integer = 0 To meshTriangles.Count - 1
            ' The first triangle that contains the point decides. An empty triangle list returns
            ' False.
            If meshTriangles(i).withinTriangle(xo, yo, zo) Then Return True
        Next
        Return False
    End Function
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If disablestruct = True Or Not isActive(stg) Then Exit Sub
        For i = 0 To loadElements.Count - 1
            ' Both this load and the element itself must be active in the stage.
            If loadElements(i).Active(stg) Then
                loadElements(i).recordAreaLoad(outputfile, qx(stg), qy(stg), qz(stg), mx(stg), my(stg), mz(stg))
            End If
        Next
    End Sub
    Public Sub recordOpensees(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If disablestruct = True Or Not isActive(stg) Then Exit Sub
        For i = 0 To loadElements.Count - 1
            If loadElements(i).Active(stg) Then
                ' Passes the same stage values as record, but through the element's OpenSees
                ' writer.
                loadElements(i).recordAreaLoadOpensees(outputfile, qx(stg), qy(stg), qz(stg), mx(stg), my(stg), mz(stg))
            End If
        Next
    End Sub
    Public Sub updateGraphics(ByRef Arrow_t As Double, ByRef scale_trap As Double, ByRef stg As Integer, ByRef color As Color)
        If isActive(stg) = False Then color = Color.DarkSlateGray
        graphicObjects3D.Clear()
        'arrows
        For i = 0 To xp.Count - 1
            Dim gr As GraphicsObjectInt = New GraphicsObjectInt
            gr.createArrow({xp(i), yp(i), 0.1 + zp(i)}, {qx(stg), qy(stg), qz(stg)}, Arrow_t, scale_trap * Math.Sqrt(Math.Pow(qx(stg), 2) +
                    Math.Pow(qy(stg), 2) + Math.Pow(qz(stg), 2)), color)
            graphicObjects3D.Add(gr)
        Next

        Dim gr2 As GraphicsObjectInt = New GraphicsObjectInt
        Dim Lverts(xp.Count - 1) As Double
        Dim Kverts(xp.Count - 1) As Double
        Dim Hverts(xp.Count - 1) As Double
        For i = 0 To xp.Count - 1
            ' Builds an outline through the perimeter, shifted against the load by scale_trap.
            Lverts(i) = xp(i) - qx(stg) * scale_trap
            Kverts(i) = yp(i) - qy(stg) * scale_trap
            Hverts(i) = zp(i) + 0.1 - qz(stg) * scale_trap
        Next
        gr2.createPerimeter(Lverts, Kverts, Hverts, color)
        graphicObjects3D.Add(gr2)

        Dim gr3 As GraphicsObjectInt = New GraphicsObjectInt
        Dim Hverts2(xp.Count - 1) As Double
        For i = 0 To xp.Count - 1
            ' This outline traces the slab perimeter itself, raised by the same 0.1 as the arrows.
            Hverts2(i) = zp(i) + 0.1
        Next
        gr3.createPerimeter(xp, yp, Hverts2, color)
        graphicObjects3D.Add(gr3)
    End Sub
    Public Sub renderGraphics()
        For i = 0 To graphicObjects3D.Count - 1
            graphicObjects3D(i).drawWire()
            graphicObjects3D(i).drawGraphics()
        Next
    End Sub
    Public Function getMaxLoad() As Double
        Dim ql As Double = 0
        ' Forces and moments across all stages feed one maximum, and both loops use qz's bound.
        For i = 0 To UBound(qz)
            ql = Math.Max(ql, Math.Sqrt(Math.Pow(qx(i), 2) + Math.Pow(qy(i), 2) + Math.Pow(qz(i), 2)))
        Next
        For i = 0 To UBound(qz)
            ql = Math.Max(ql, Math.Sqrt(Math.Pow(mx(i), 2) + Math.Pow(my(i), 2) + Math.Pow(mz(i), 2)))
        Next
        Return ql
    End Function
End Class
