''' <summary>
''' Keeps a planar polygon, given as parallel coordinate arrays with one activity flag per stage,
''' and turns it into a list of surface triangles when it is built. Those triangles answer
''' point-in-polygon queries and supply the geometry for the preprocessor graphic. addMesh hands the
''' raw polygon, not the triangles, to a shared Gmsh3D model. updateGraphics_Pre must run before
''' renderGraphics_Pre, because rendering uses the graphic object that the update builds.
''' </summary>
Public Class FEslabHole3D
    Public xp(), yp(), zp() As Double
    Public isactive() As Boolean
    Private meshTriangles As New List(Of surfaceTriangle)
    Private graphicObjects3D_pre As GraphicsObjectInt
    ''' <summary>
    ''' Meshing goes through files in GMSH3Ddirectory (FEplaneContractionSoil3D.AddGmshTriangles):
    ''' the geometry is written, gmsh is run and the result is read back.
    ''' </summary>
    Public Sub New(ByRef xp() As Double, ByRef yp() As Double, ByRef zp() As Double, isactive() As Boolean)
        ' Arrays are reference types, so these fields share the caller's arrays and later edits by
        ' the caller show here, while the triangles reflect the values at construction only.
        Me.isactive = isactive
        Me.xp = xp
        Me.yp = yp
        Me.zp = zp
        FEplaneContractionSoil3D.AddGmshTriangles(xp, yp, zp, meshTriangles)

    End Sub
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        mesh3d.addplanarSurfaceMultiPoints(xp, yp, zp)
    End Sub

    ''' <summary>
    ''' Returns True at the first triangle that contains the point and False otherwise, including
    ''' when triangulation produced no triangles.
    ''' </summary>
    Public Function InPolygon(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double) As Boolean
        For i = 0 To meshTriangles.Count - 1
            If meshTriangles(i).withinTriangle(xc, yc, zc) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub updateGraphics_Pre(ByRef stg As Integer)
        Dim Graphics3D As New GraphicsObjectInt
        Dim nt As Integer = meshTriangles.Count
        ' Each triangle has three vertices of three floats each, so vertices, normals and colours
        ' take 9 slots per triangle and indices take 3. For example, 4 triangles give slots 0..35
        ' and 0..11. With no triangles, ReDim to -1 gives empty arrays.
        ReDim Graphics3D.vertices(9 * nt - 1)
        ReDim Graphics3D.normals(9 * nt - 1)
        ReDim Graphics3D.colors(9 * nt - 1)
        ReDim Graphics3D.indices(3 * nt - 1)
        Dim Colour As Color = System.Drawing.Color.SlateGray
        ' stg indexes isactive directly, so it must lie within that array's bounds. A stage
        ' flagged active is drawn IndianRed and any other stage SlateGray.
        If isactive(stg) Then
            Colour = System.Drawing.Color.IndianRed
        End If
        Dim c As Integer = 0
        Dim xc, yc, zc As Single

        For i = 0 To meshTriangles.Count - 1
            Graphics3D.vertices(9 * c) = meshTriangles(i).p1.x : Graphics3D.vertices(9 * c + 1) = meshTriangles(i).p1.y : Graphics3D.vertices(9 * c + 2) = meshTriangles(i).p1.z
            Graphics3D.vertices(9 * c + 3) = meshTriangles(i).p2.x : Graphics3D.vertices(9 * c + 4) = meshTriangles(i).p2.y : Graphics3D.vertices(9 * c + 5) = meshTriangles(i).p2.z
            Graphics3D.vertices(9 * c + 6) = meshTriangles(i).p3.x : Graphics3D.vertices(9 * c + 7) = meshTriangles(i).p3.y : Graphics3D.vertices(9 * c + 8) = meshTriangles(i).p3.z

            ' normal fills xc, yc, zc, and the same vector is written to all three vertices, so
            ' each triangle is shaded flat.
            meshTriangles(i).normal(xc, yc, zc)
            Graphics3D.normals(9 * c) = xc : Graphics3D.normals(9 * c + 1) = yc : Graphics3D.normals(9 * c + 2) = zc
            Graphics3D.normals(9 * c + 3) = xc : Graphics3D.normals(9 * c + 4) = yc : Graphics3D.normals(9 * c + 5) = zc
            Graphics3D.normals(9 * c + 6) = xc : Graphics3D.normals(9 * c + 7) = yc : Graphics3D.normals(9 * c + 8) = zc

            ' Color channels are bytes from 0 to 255 and are scaled to 0..1. For example,
            ' IndianRed's red of 205 gives about 0.80.
            Graphics3D.colors(9 * c) = Colour.R / 255 : Graphics3D.colors(9 * c + 1) = Colour.G / 255 : Graphics3D.colors(9 * c + 2) = Colour.B / 255
            Graphics3D.colors(9 * c + 3) = Colour.R / 255 : Graphics3D.colors(9 * c + 4) = Colour.G / 255 : Graphics3D.colors(9 * c + 5) = Colour.B / 255
            Graphics3D.colors(9 * c + 6) = Colour.R / 255 : Graphics3D.colors(9 * c + 7) = Colour.G / 255 : Graphics3D.colors(9 * c + 8) = Colour.B / 255

            ' Triangles share no vertices, so the indices run straight through 0, 1, 2, 3 and so
            ' on.
            Graphics3D.indices(3 * c) = 3 * c
            Graphics3D.indices(3 * c + 1) = 3 * c + 1
            Graphics3D.indices(3 * c + 2) = 3 * c + 2
            c += 1
        Next

        graphicObjects3D_pre = Graphics3D
    End Sub
    Public Sub renderGraphics_Pre()
        ' graphicObjects3D_pre is Nothing until updateGraphics_Pre has run at least once.
        graphicObjects3D_pre.renderingStyle = 1
        graphicObjects3D_pre.drawGraphicsLight()
    End Sub
End Class
