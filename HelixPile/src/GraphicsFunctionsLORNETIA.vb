' Draws an indexed mesh with OpenGL from flat arrays. vertices holds one xyz position per vertex,
' colors holds one RGB triple per vertex, and indices picks vertices into quads or triangles as
' renderingStyle selects. The two classes differ only in index width: Short indices are read as
' unsigned shorts, and Integer indices are read as unsigned ints. Callers fill the public arrays
' before drawing. drawGraphics fills the faces, while drawWire draws line pairs from Wireindices
' and Wirecolors over a copy of the vertices nudged toward a camera object.
Imports System.Drawing.Imaging
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Public Class GraphicsObjectLORNETIA
    'this class contains the graphics object for representing a grid mesh
    Private Const Quadrendering = 0
    Private Const Trianglerendering = 1
    ''' <summary>
    ''' 0 draws quads with four indices per face and 1 draws triangles with three per face; any
    ''' other value makes drawGraphics draw nothing.
    ''' </summary>
    Public renderingStyle As Integer = Quadrendering
    Public vertices() As Single
    Public colors() As Single
    ''' <summary>
    ''' Passed to OpenGL as unsigned 16-bit values, so these indices can only address the vertices a
    ''' 16-bit index can reach.
    ''' </summary>
    Public indices() As Short

    Public Wirecolors() As Single
    ''' <summary>
    ''' Each consecutive pair of entries forms one line segment; Wirecolors must give an RGB triple
    ''' for every vertex, in step with vertices.
    ''' </summary>
    Public Wireindices() As Short

    Public Sub drawGraphics()
        'this is the main graphic routine

        If renderingStyle = Quadrendering Then

            ' Stride 0 means the xyz triples are tightly packed; indices.Count is the number of
            ' indices, not the number of faces.
            GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
            GL.ColorPointer(3, ColorPointerType.Float, 0, colors)
            GL.DrawElements(BeginMode.Quads, indices.Count, DrawElementsType.UnsignedShort, indices)

        ElseIf renderingStyle = Trianglerendering Then

            GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
            GL.ColorPointer(3, ColorPointerType.Float, 0, colors)
            GL.DrawElements(BeginMode.Triangles, indices.Count, DrawElementsType.UnsignedShort, indices)

        End If

    End Sub

    ''' <summary>
    ''' camera is untyped, so its x, y and z members are resolved at run time and must exist on
    ''' whatever object is passed.
    ''' </summary>
    Public Sub drawWire(ByVal camera)
        'this routine draws the wire of the triangle

        If IsNothing(Wireindices) Then
            Exit Sub
        End If
        ' The shifted positions go into a copy, so the vertices array used by drawGraphics is left
        ' unchanged.
        Dim TempVertices(0 To vertices.Count - 1) As Single
        Dim CentroidalDistance As Double = 0.4
        Dim ndistance As Double
        ' Every vertex moves 0.1% of the way toward the camera point; for example, vertex (0,0,0)
        ' with the camera at (10,0,0) becomes (0.01,0,0), which sets the lines just in front of
        ' the faces drawn at the same positions.
        For i = 0 To vertices.Count / 3 - 1
            ndistance = Math.Sqrt((camera.x - vertices(3 * i)) ^ 2 + (camera.y - vertices(3 * i + 1)) ^ 2 + (camera.z - vertices(3 * i + 2)) ^ 2)
            Dim multiplier As Double = CentroidalDistance / (ndistance)
            multiplier = 0.001
            TempVertices(3 * i) = vertices(3 * i) + multiplier * (camera.x - vertices(3 * i))
            TempVertices(3 * i + 1) = vertices(3 * i + 1) + multiplier * (camera.y - vertices(3 * i + 1))
            TempVertices(3 * i + 2) = vertices(3 * i + 2) + multiplier * (camera.z - vertices(3 * i + 2))
        Next

        GL.VertexPointer(3, VertexPointerType.Float, 0, TempVertices)
        GL.ColorPointer(3, ColorPointerType.Float, 0, Wirecolors)
        GL.DrawElements(BeginMode.Lines, Wireindices.Count, DrawElementsType.UnsignedShort, Wireindices)

    End Sub
End Class
Public Class GraphicsObjectIntLORNETIA
    'this class contains the graphics object for representing a grid mesh
    Private Const Quadrendering = 0
    Private Const Trianglerendering = 1
    Public renderingStyle As Integer = Quadrendering
    Public vertices() As Single
    Public colors() As Single
    ''' <summary>
    ''' These 32-bit indices, read as unsigned ints, can address more vertices than the 16-bit
    ''' indices of the Short version.
    ''' </summary>
    Public indices() As Integer ' Int32

    Public Wirecolors() As Single
    Public Wireindices() As Integer 'Int32

    Public Sub drawGraphics()
        'this is the main graphic routine

        If renderingStyle = Quadrendering Then

            GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
            GL.ColorPointer(3, ColorPointerType.Float, 0, colors)
            GL.DrawElements(BeginMode.Quads, indices.Count, DrawElementsType.UnsignedInt, indices)

        ElseIf renderingStyle = Trianglerendering Then

            GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
            GL.ColorPointer(3, ColorPointerType.Float, 0, colors)
            GL.DrawElements(BeginMode.Triangles, indices.Count, DrawElementsType.UnsignedInt, indices)

        End If

    End Sub

    Public Sub drawWire(ByVal camera)
        'this routine draws the wire of the triangle

        Dim TempVertices(0 To vertices.Count - 1) As Single
        ' This is the same 0.1% shift toward the camera as in the Short version, so the vertices
        ' array must hold whole xyz triples.
        For i = 0 To vertices.Count / 3 - 1
            Dim multiplier = 0.001
            TempVertices(3 * i) = vertices(3 * i) + multiplier * (camera.x - vertices(3 * i))
            TempVertices(3 * i + 1) = vertices(3 * i + 1) + multiplier * (camera.y - vertices(3 * i + 1))
            TempVertices(3 * i + 2) = vertices(3 * i + 2) + multiplier * (camera.z - vertices(3 * i + 2))
        Next

        GL.VertexPointer(3, VertexPointerType.Float, 0, TempVertices)
        GL.ColorPointer(3, ColorPointerType.Float, 0, Wirecolors)
        GL.DrawElements(BeginMode.Lines, Wireindices.Count, DrawElementsType.UnsignedInt, Wireindices)

    End Sub
End Class
