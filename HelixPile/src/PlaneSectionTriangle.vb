''' <summary>
''' Holds one triangle of three surface points with an element id and three four-entry weight
''' arrays, and turns it into a GraphicsObjectInt for drawing. updateGraphics builds a flat triangle
''' in the color field's colour, while updateGraphicsPost builds a white triangle whose per-vertex
''' texture coordinates come from clamped values. Both also build a three-edge wireframe over the
''' same vertices. Each update replaces graphicsObject, so renderGraphics draws whatever the latest
''' update built, or the initial empty object if neither has run.
''' </summary>
Public Class PlaneSectionTriangle
    'a plane section triangle, built from a traingle cutting through some soil elements
    Public p1 As surfacePoint
    Public p2 As surfacePoint
    Public p3 As surfacePoint
    Public eleid As Integer

    Public w1(3) As Double
    Public w2(3) As Double
    Public w3(3) As Double

    ''' <summary>
    ''' Read only by updateGraphics; updateGraphicsPost ignores it.
    ''' </summary>
    Public color As Drawing.Color = Drawing.Color.White
    Public graphicsObject As New GraphicsObjectInt

    Sub New()

    End Sub
    ''' <summary>
    ''' The weight arrays are kept as the caller's own array references rather than copies, so later
    ''' changes the caller makes to them show up here.
    ''' </summary>
    Sub New(ByRef refeleid As Integer, ByRef p1 As surfacePoint, ByRef p2 As surfacePoint, ByRef p3 As surfacePoint, ByRef w1() As Double, ByRef w2() As Double, ByRef w3() As Double)
        eleid = refeleid
        Me.p1 = p1
        Me.p2 = p2
        Me.p3 = p3
        Me.w1 = w1
        Me.w2 = w2
        Me.w3 = w3


    End Sub
    Public Sub updateGraphics()
        graphicsObject = New GraphicsObjectInt
        graphicsObject.PlotGraphicsType = 0
        graphicsObject.renderingStyle = 1
        ' Vertices are stored flat as x, y, z for p1, p2 and p3 in that order, so nine entries
        ' make three points, and the three indices form one triangle.
        ReDim graphicsObject.vertices(0 To 8)
        ReDim graphicsObject.colors(0 To 8)
        ReDim graphicsObject.indices(0 To 2)

        graphicsObject.vertices(0) = p1.x
        graphicsObject.vertices(1) = p1.y
        graphicsObject.vertices(2) = p1.z
        graphicsObject.vertices(3) = p2.x
        graphicsObject.vertices(4) = p2.y
        graphicsObject.vertices(5) = p2.z
        graphicsObject.vertices(6) = p3.x
        graphicsObject.vertices(7) = p3.y
        graphicsObject.vertices(8) = p3.z

        ' Colour bytes are scaled into the 0 to 1 range, for example R 255 gives 1.0 and R 128
        ' gives about 0.502.
        graphicsObject.colors(0) = color.R / 255
        graphicsObject.colors(1) = color.G / 255
        graphicsObject.colors(2) = color.B / 255
        graphicsObject.colors(3) = color.R / 255
        graphicsObject.colors(4) = color.G / 255
        graphicsObject.colors(5) = color.B / 255
        graphicsObject.colors(6) = color.R / 255
        graphicsObject.colors(7) = color.G / 255
        graphicsObject.colors(8) = color.B / 255


        graphicsObject.indices(0) = 0
        graphicsObject.indices(1) = 1
        graphicsObject.indices(2) = 2

        'add marker geometries
        graphicsObject.Wirevertices = graphicsObject.vertices

        ' The wire colours stay at their default zeros, and the six indices below form three edges
        ' as the pairs 0-1, 1-2 and 2-0.
        ReDim graphicsObject.Wirecolors(0 To 8)
        ReDim graphicsObject.Wireindices(0 To (2 * 3 - 1))

        For i = 0 To 3
            graphicsObject.Wireindices(0) = 0
            graphicsObject.Wireindices(1) = 1

            graphicsObject.Wireindices(2) = 1
            graphicsObject.Wireindices(3) = 2

            graphicsObject.Wireindices(4) = 2
            graphicsObject.Wireindices(5) = 0

        Next


    End Sub
    Public Sub updateGraphicsPost(ByRef colorvalues() As Double)
        graphicsObject = New GraphicsObjectInt
        graphicsObject.PlotGraphicsType = 1
        graphicsObject.renderingStyle = 1
        ReDim graphicsObject.vertices(0 To 8)
        ReDim graphicsObject.colors(0 To 8)
        ReDim graphicsObject.indices(0 To 2)
        ' Each vertex gets two texture coordinates, so three vertices need six entries.
        ReDim graphicsObject.texcoords(0 To 5)

        graphicsObject.vertices(0) = p1.x
        graphicsObject.vertices(1) = p1.y
        graphicsObject.vertices(2) = p1.z
        graphicsObject.vertices(3) = p2.x
        graphicsObject.vertices(4) = p2.y
        graphicsObject.vertices(5) = p2.z
        graphicsObject.vertices(6) = p3.x
        graphicsObject.vertices(7) = p3.y
        graphicsObject.vertices(8) = p3.z


        ' The base colour is always white here, whatever the color field holds.
        Dim col As Color = Color.White
        graphicsObject.colors(0) = col.R / 255
        graphicsObject.colors(1) = col.G / 255
        graphicsObject.colors(2) = col.B / 255
        graphicsObject.colors(3) = col.R / 255
        graphicsObject.colors(4) = col.G / 255
        graphicsObject.colors(5) = col.B / 255
        graphicsObject.colors(6) = col.R / 255
        graphicsObject.colors(7) = col.G / 255
        graphicsObject.colors(8) = col.B / 255


        graphicsObject.indices(0) = 0
        graphicsObject.indices(1) = 1
        graphicsObject.indices(2) = 2

        ' colorvalues needs at least three entries, one per vertex. Each value is clamped to 0.01
        ' to 0.99, so 1.2 becomes 0.99, -0.3 becomes 0.01 and 0.5 stays 0.5. The second coordinate
        ' is fixed at 1.
        graphicsObject.texcoords(0) = Math.Min(Math.Max(colorvalues(0), 0.01), 0.99)
        graphicsObject.texcoords(1) = 1.0F
        graphicsObject.texcoords(2) = Math.Min(Math.Max(colorvalues(1), 0.01), 0.99)
        graphicsObject.texcoords(3) = 1.0F
        graphicsObject.texcoords(4) = Math.Min(Math.Max(colorvalues(2), 0.01), 0.99)
        graphicsObject.texcoords(5) = 1.0F


        'add marker geometries
        graphicsObject.Wirevertices = graphicsObject.vertices

        ' The wireframe reuses the triangle's vertices and has the same edge pairs as in
        ' updateGraphics.
        ReDim graphicsObject.Wirecolors(0 To 8)
        ReDim graphicsObject.Wireindices(0 To (2 * 3 - 1))

        For i = 0 To 3
            graphicsObject.Wireindices(0) = 0
            graphicsObject.Wireindices(1) = 1

            graphicsObject.Wireindices(2) = 1
            graphicsObject.Wireindices(3) = 2

            graphicsObject.Wireindices(4) = 2
            graphicsObject.Wireindices(5) = 0

        Next


    End Sub


    ''' <summary>
    ''' Draws whichever object the last update call built, so one of the update methods should run
    ''' first.
    ''' </summary>
    Public Sub renderGraphics()

        graphicsObject.drawgraphicsAuto()
    End Sub
End Class
