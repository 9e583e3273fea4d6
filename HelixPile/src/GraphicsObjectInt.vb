' Holds one drawable shape as flat client-side arrays and draws it through OpenTK's fixed-function
' OpenGL calls. Create methods fill the face arrays (vertices, colors, indices), the wire arrays
' (Wirevertices, Wirecolors, Wireindices), or both, for one kind of shape, and several also switch
' renderingStyle between quads and triangles. The draw methods pass those arrays to
' GL.VertexPointer, GL.ColorPointer and GL.DrawElements as quads, triangles or lines. Several draw
' methods first widen the RGB colors to RGBA using an alpha given by the caller. A create method
' must run before a draw method, and the caller must have enabled the vertex and color client
' arrays. rotatePoint does not touch the arrays and rotates one point in place.
Imports OpenTK.Graphics.OpenGL

''' <summary>
''' Every array is flat: three Singles per vertex for positions and colors, two per vertex for
''' texcoords, and Integer indices that count vertices, not array offsets. A create call overwrites
''' only the arrays it touches, so arrays from an earlier call on the same object can remain.
''' </summary>
Public Class GraphicsObjectInt

    ''' Rendering style can be triangle or quad
    Public Const Quadrendering As Integer = 0
    Public Const Trianglerendering As Integer = 1
    ''' <summary>
    ''' Read by every face draw method: Quadrendering draws indices four at a time as GL quads and
    ''' Trianglerendering three at a time as triangles; any other value makes those methods draw
    ''' nothing. CreateMNQ and createBox leave it unchanged, so their quads depend on it still
    ''' holding this initial value.
    ''' </summary>
    Public renderingStyle As Integer = Quadrendering

    ''' <summary>
    ''' Positions as x, y, z triples; vertex k occupies entries 3k to 3k + 2.
    ''' </summary>
    Public vertices() As Single
    ''' <summary>
    ''' One red, green, blue triple per vertex, each from 0 to 1 after dividing the Drawing.Color
    ''' byte by 255, so a byte of 51 becomes 0.2.
    ''' </summary>
    Public colors() As Single
    ''' <summary>
    ''' Vertex numbers for the faces; its length is the element count passed to GL.DrawElements, and
    ''' when it is Nothing, drawGraphics, drawGraphicsOpacity and drawGraphicsTexture draw nothing.
    ''' </summary>
    Public indices() As Integer
    'triangles
    Public normals() As Single

    ''' define Wire represenation of the graphics object
    Public Wirecolors() As Single
    ''' <summary>
    ''' Drawn as GL lines, so each consecutive pair of entries is one segment.
    ''' </summary>
    Public Wireindices() As Integer
    ''' <summary>
    ''' Line endpoints in the same x, y, z layout as vertices; drawWire without arguments and
    ''' drawWireOpacity read them from here, while drawWire with a camera reads vertices instead.
    ''' </summary>
    Public Wirevertices() As Single


    ''' <summary>
    ''' Two Singles per vertex, handed to GL.TexCoordPointer only by drawGraphicsTexture; of the
    ''' create methods only createBox fills it.
    ''' </summary>
    Public texcoords() As Single   ''probably later
    ''' <summary>
    ''' drawgraphicsAuto acts only on 0, drawn untextured at full opacity, and 1, drawn textured;
    ''' any other value draws nothing.
    ''' </summary>
    Public PlotGraphicsType As Integer = 0    ''Phong, LightTexture, GouradTexture

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Bar
    ''' </summary>
    ''' <param name="n1"></param>
    ''' <param name="n2"></param>
    ''' <param name="n1f"></param>
    ''' <param name="n2f"></param>
    ''' <remarks></remarks>
    Public Sub CreateMNQ(ByRef n1() As Double, ByRef n2() As Double, ByRef n1f() As Double, ByRef n2f() As Double, ByRef color1 As Drawing.Color, ByRef color2 As Drawing.Color)

        ' Four vertices: 0 is n1, 1 is n2, 2 is n1f and 3 is n2f; each input array needs at least
        ' three entries, which are narrowed to Single.
        vertices = {CSng(n1(0)), CSng(n1(1)), CSng(n1(2)), CSng(n2(0)), CSng(n2(1)), CSng(n2(2)),
                    CSng(n1f(0)), CSng(n1f(1)), CSng(n1f(2)), CSng(n2f(0)), CSng(n2f(1)), CSng(n2f(2))}
        ' The vertices at n1 and n1f take color1 and those at n2 and n2f take color2, so with
        ' smooth shading the face blends from one color to the other going from the n1 end to the
        ' n2 end.
        colors = {CSng(color1.R / 255), CSng(color1.G / 255), CSng(color1.B / 255), CSng(color2.R / 255), CSng(color2.G / 255), CSng(color2.B / 255),
                  CSng(color1.R / 255), CSng(color1.G / 255), CSng(color1.B / 255), CSng(color2.R / 255), CSng(color2.G / 255), CSng(color2.B / 255)}
        ' Visits the corners as n1, n1f, n2f, n2. When n1f lies beside n1 and n2f beside n2, this
        ' order goes around the outline, whereas 0, 1, 2, 3 would cross over the face as a
        ' bow-tie.
        indices = {0, 2, 3, 1}

        Wirevertices = {CSng(n1(0)), CSng(n1(1)), CSng(n1(2)), CSng(n2(0)), CSng(n2(1)), CSng(n2(2)),
                    CSng(n1f(0)), CSng(n1f(1)), CSng(n1f(2)), CSng(n2f(0)), CSng(n2f(1)), CSng(n2f(2))}
        ' Twelve zeros make all four wire vertices black.
        Wirecolors = {0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F}
        ' Three segments: n1 to n1f, n2 to n2f and n1f to n2f. The n1 to n2 edge is not drawn.
        Wireindices = {0, 2, 1, 3, 2, 3}

    End Sub


    ''' <summary>
    ''' for projected tension truss
    ''' </summary>
    ''' <param name="n1"></param>
    ''' <param name="n2"></param>
    ''' <param name="nc"></param>
    ''' <param name="n1f"></param>
    ''' <param name="n2f"></param>
    ''' <remarks></remarks>
    Public Sub CreateMNQCross(ByRef n1() As Double, ByRef n2() As Double, ByRef nc() As Double, ByRef n1f() As Double, ByRef n2f() As Double, ByRef color1 As Drawing.Color, ByRef color2 As Drawing.Color)

        ' Switched because the indices below describe two triangles, which a quad draw would read
        ' wrongly.
        renderingStyle = Trianglerendering

        vertices = {CSng(n1(0)), CSng(n1(1)), CSng(n1(2)), CSng(n2(0)), CSng(n2(1)), CSng(n2(2)),
                    CSng(n1f(0)), CSng(n1f(1)), CSng(n1f(2)), CSng(n2f(0)), CSng(n2f(1)), CSng(n2f(2)), CSng(nc(0)), CSng(nc(1)), CSng(nc(2))}
        ' The color at nc is the average of both colors. The bytes are summed after CInt because
        ' Byte arithmetic would overflow on sums such as 200 + 100. Dividing by 510 equals
        ' averaging and then dividing by 255, so red values of 255 and 0 give 255 / 510 = 0.5.
        colors = {CSng(color1.R / 255), CSng(color1.G / 255), CSng(color1.B / 255), CSng(color2.R / 255), CSng(color2.G / 255), CSng(color2.B / 255),
                  CSng(color1.R / 255), CSng(color1.G / 255), CSng(color1.B / 255), CSng(color2.R / 255), CSng(color2.G / 255), CSng(color2.B / 255),
                  CSng((CInt(color1.R) + CInt(color2.R)) / 510), CSng((CInt(color1.G) + CInt(color2.G)) / 510), CSng((CInt(color1.B) + CInt(color2.B)) / 510)}
        ' Two triangles that meet only at nc: n1, nc, n1f and nc, n2, n2f.
        indices = {0, 4, 2, 4, 1, 3}
        'triangles

        Wirevertices = {CSng(n1(0)), CSng(n1(1)), CSng(n1(2)), CSng(n2(0)), CSng(n2(1)), CSng(n2(2)),
                    CSng(n1f(0)), CSng(n1f(1)), CSng(n1f(2)), CSng(n2f(0)), CSng(n2f(1)), CSng(n2f(2))}
        Wirecolors = {0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F, 0.0F}
        ' The wire draw methods read these as line pairs, giving the same three segments as in
        ' CreateMNQ; none of them reaches nc.
        Wireindices = {0, 2, 1, 3, 2, 3} 'triangles

    End Sub

    ''' <summary>
    ''' wire polyline
    ''' </summary>
    Public Sub createPolyLine(ByRef xp() As Double, ByRef yp() As Double, ByRef zp() As Double, ByRef color As Drawing.Color)
        ' Only the wire arrays are filled. vertices, colors and indices keep whatever an earlier
        ' call left, so the face draw methods show that older shape, or draw nothing while indices
        ' is Nothing.
        renderingStyle = Trianglerendering
        ' yp and zp need at least as many entries as xp, whose count N sets the number of points.
        ReDim Wirevertices(3 * xp.Count - 1)
        ReDim Wirecolors(3 * xp.Count - 1)
        ' N points give N - 1 segments and 2(N - 1) indices; three points give {0, 1, 1, 2}. One
        ' point gives an empty array, while an empty xp gives an upper bound of -3, which ReDim
        ' rejects with an exception.
        ReDim Wireindices(2 * (xp.Count - 1) - 1)
        For i As Integer = 0 To xp.Count - 1
            Wirevertices(3 * i + 0) = xp(i)
            Wirevertices(3 * i + 1) = yp(i)
            Wirevertices(3 * i + 2) = zp(i)
        Next
        ' Joins each point to the next; the last point starts no segment, so the line stays open.
        For i As Integer = 0 To xp.Count - 2
            Wireindices(2 * i + 0) = i
            Wireindices(2 * i + 1) = i + 1
        Next
        ' Every point gets the same color, scaled from bytes to the range 0 to 1.
        For i As Integer = 0 To xp.Count - 1
            Wirecolors(3 * i + 0) = color.R / 255
            Wirecolors(3 * i + 1) = color.G / 255
            Wirecolors(3 * i + 2) = color.B / 255
        Next
    End Sub

    ''' <summary>
    ''' Builds an axis-aligned cube of edge R centred on (x, y, z) as six quads, with its twelve
    ''' edges as wire lines. Corners 0 to 3 lie on the z - R/2 face and corners 4 to 7 on the z +
    ''' R/2 face. Each set of four goes around in the order (-x, -y), (+x, -y), (+x, +y), (-x, +y).
    ''' With x = y = z = 0 and R = 2, corner 0 is at (-1, -1, -1) and corner 6 at (1, 1, 1).
    ''' </summary>
    Public Sub createBox(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef R As Double)

        ReDim vertices(24 - 1)
        ReDim Wirevertices(24 - 1)
        ReDim colors(24 - 1)
        ReDim texcoords(16 - 1)

        vertices(0) = x - R / 2
        vertices(1) = y - R / 2
        vertices(2) = z - R / 2
        Wirevertices(0) = x - R / 2
        Wirevertices(1) = y - R / 2
        Wirevertices(2) = z - R / 2

        vertices(3) = x + R / 2
        vertices(4) = y - R / 2
        vertices(5) = z - R / 2
        Wirevertices(3) = x + R / 2
        Wirevertices(4) = y - R / 2
        Wirevertices(5) = z - R / 2

        vertices(6) = x + R / 2
        vertices(7) = y + R / 2
        vertices(8) = z - R / 2
        Wirevertices(6) = x + R / 2
        Wirevertices(7) = y + R / 2
        Wirevertices(8) = z - R / 2

        vertices(9) = x - R / 2
        vertices(10) = y + R / 2
        vertices(11) = z - R / 2
        Wirevertices(9) = x - R / 2
        Wirevertices(10) = y + R / 2
        Wirevertices(11) = z - R / 2

        vertices(12) = x - R / 2
        vertices(13) = y - R / 2
        vertices(14) = z + R / 2
        Wirevertices(12) = x - R / 2
        Wirevertices(13) = y - R / 2
        Wirevertices(14) = z + R / 2

        vertices(15) = x + R / 2
        vertices(16) = y - R / 2
        vertices(17) = z + R / 2
        Wirevertices(15) = x + R / 2
        Wirevertices(16) = y - R / 2
        Wirevertices(17) = z + R / 2

        vertices(18) = x + R / 2
        vertices(19) = y + R / 2
        vertices(20) = z + R / 2
        Wirevertices(18) = x + R / 2
        Wirevertices(19) = y + R / 2
        Wirevertices(20) = z + R / 2

        vertices(21) = x - R / 2
        vertices(22) = y + R / 2
        vertices(23) = z + R / 2
        Wirevertices(21) = x - R / 2
        Wirevertices(22) = y + R / 2
        Wirevertices(23) = z + R / 2

        Dim i As Integer, k As Integer, p As Integer
        Dim u As Double
        i = 0
        k = 0
        p = 0
        ' Gives all 8 corners the same SaddleBrown color and a texture pair whose first entry is
        ' clamped to between 0.01 and 0.99.
        For j As Integer = 0 To 7
            Dim mycolor = Drawing.Color.SaddleBrown
            colors(i) = mycolor.R / 255
            colors(i + 1) = mycolor.G / 255
            colors(i + 2) = mycolor.B / 255

            texcoords(k) = Math.Min(Math.Max(u, 0.01), 0.99)
            texcoords(k + 1) = 1.0

            i = i + 3
            k = k + 2
            p = p + 1
        Next


        ' 6 faces times 4 corners, read as quads because renderingStyle is not changed here.
        ReDim indices(24 - 1)
        i = 0
        ' Bottom face 0, 1, 2, 3 and top face 4, 5, 6, 7.
        indices(i) = 0
        indices(i + 1) = 1
        indices(i + 2) = 2
        indices(i + 3) = 3

        indices(i + 4) = 4
        indices(i + 5) = 5
        indices(i + 6) = 6
        indices(i + 7) = 7

        ' The four side faces follow, each pairing one bottom edge with the top edge above it. For
        ' example, 0, 1, 5, 4 joins bottom edge 0-1 to top edge 4-5 and goes around that face's
        ' outline.
        indices(i + 8) = 0
        indices(i + 9) = 1
        indices(i + 10) = 5
        indices(i + 11) = 4

        indices(i + 12) = 1
        indices(i + 13) = 2
        indices(i + 14) = 6
        indices(i + 15) = 5

        indices(i + 16) = 2
        indices(i + 17) = 3
        indices(i + 18) = 7
        indices(i + 19) = 6

        indices(i + 20) = 3
        indices(i + 21) = 0
        indices(i + 22) = 4
        indices(i + 23) = 7

        ' ReDim fills Wirecolors with zeros, so every cube edge is black.
        ReDim Wirecolors(24 - 1)
        ReDim Wireindices(24 - 1)
        i = 0
        ' Twelve edges as index pairs: four around the bottom, four around the top, then four
        ' verticals that join corner k to corner k + 4.
        Wireindices(i) = 0
        Wireindices(i + 1) = 1

        Wireindices(i + 2) = 1
        Wireindices(i + 3) = 2
        Wireindices(i + 4) = 2
        Wireindices(i + 5) = 3
        Wireindices(i + 6) = 3
        Wireindices(i + 7) = 0
        Wireindices(i + 8) = 4
        Wireindices(i + 9) = 5
        Wireindices(i + 10) = 5
        Wireindices(i + 11) = 6
        Wireindices(i + 12) = 6
        Wireindices(i + 13) = 7
        Wireindices(i + 14) = 7
        Wireindices(i + 15) = 4
        Wireindices(i + 16) = 0
        Wireindices(i + 17) = 4
        Wireindices(i + 18) = 1
        Wireindices(i + 19) = 5
        Wireindices(i + 20) = 2
        Wireindices(i + 21) = 6
        Wireindices(i + 22) = 3
        Wireindices(i + 23) = 7

    End Sub

    ''' <summary>
    ''' for arrow, LSoeft and LSource
    ''' </summary>
    ''' <param name="p">point</param>
    ''' <remarks></remarks>
    Public Sub createArrow(ByRef p() As Single, ByRef dir() As Single, ByRef t As Double, ByRef L As Double, ByRef color As Drawing.Color)

        ' Builds an arrow with its tip at p, pointing along dir. The tail is a distance L behind
        ' the tip, and the head is t long and made of two crossed triangles.
        renderingStyle = Trianglerendering
        ' Normalizes dir into the unit vector o; dir = (3, 0, 4) gives l0 = 5 and o = (0.6, 0,
        ' 0.8). A zero dir gives l0 = 0, and Double division then makes every vertex NaN instead
        ' of raising an error.
        Dim l0 As Double = Math.Sqrt(dir(0) ^ 2 + dir(1) ^ 2 + dir(2) ^ 2)
        Dim o() As Double = {dir(0) / l0, dir(1) / l0, dir(2) / l0}
        Dim Mv(2) As Double, Mw(2) As Double
        Dim r() As Double = {0.0, 0.0, 1.0}

        ' When o lies exactly on the z axis, r = (0, 0, 1) would have no part across o and Mv
        ' would be zero, so r switches to (-1, 0, 0).
        If (o(0) = 0 And o(1) = 0 And o(2) <> 0) Then r = {-1, 0, 0}
        ' Mv is r minus its part along o as given by dotproduct3D, and it is not rescaled. With o
        ' = (0.6, 0, 0.8), r·o = 0.8, so Mv = (-0.48, 0, 0.36), which has length 0.6 and so
        ' narrows the head.
        Mv(0) = r(0) - o(0) * LinearAlgebra3D.dotproduct3D(r, o)
        Mv(1) = r(1) - o(1) * LinearAlgebra3D.dotproduct3D(r, o)
        Mv(2) = r(2) - o(2) * LinearAlgebra3D.dotproduct3D(r, o)
        ' A second sideways vector, the crossproduct3D of Mv and o, spans the second head
        ' triangle.
        Mw = LinearAlgebra3D.crossproduct3D(Mv, o)

        ' Seven vertices: 0 is the tail at p - oL, 1 is the head base at p - ot, 2 and 4 lie t/2
        ' times Mv to either side of the base, 3 is the tip p, and 5 and 6 lie t/2 times Mw to
        ' either side. The next line makes Wirevertices refer to this same array rather than a
        ' copy.
        vertices = {CSng(p(0) - o(0) * L), CSng(p(1) - o(1) * L), CSng(p(2) - o(2) * L),
                    CSng(p(0) - o(0) * t), CSng(p(1) - o(1) * t), CSng(p(2) - o(2) * t),
                    CSng(p(0) - o(0) * t - Mv(0) * t / 2.0), CSng(p(1) - o(1) * t - Mv(1) * t / 2.0), CSng(p(2) - o(2) * t - Mv(2) * t / 2.0),
                    CSng(p(0)), CSng(p(1)), CSng(p(2)),
                    CSng(p(0) - o(0) * t + Mv(0) * t / 2.0), CSng(p(1) - o(1) * t + Mv(1) * t / 2.0), CSng(p(2) - o(2) * t + Mv(2) * t / 2.0),
                    CSng(p(0) - o(0) * t - Mw(0) * t / 2.0), CSng(p(1) - o(1) * t - Mw(1) * t / 2.0), CSng(p(2) - o(2) * t - Mw(2) * t / 2.0),
                    CSng(p(0) - o(0) * t + Mw(0) * t / 2.0), CSng(p(1) - o(1) * t + Mw(1) * t / 2.0), CSng(p(2) - o(2) * t + Mw(2) * t / 2.0)}
        'triangles
        Wirevertices = vertices
        ReDim colors(21 - 1)
        For i As Integer = 0 To 7 - 1
            colors(3 * i + 0) = color.R / 255
            colors(3 * i + 1) = color.G / 255
            colors(3 * i + 2) = color.B / 255
        Next
        ReDim Wirecolors(21 - 1)
        For i As Integer = 0 To 7 - 1
            Wirecolors(3 * i + 0) = color.R / 255
            Wirecolors(3 * i + 1) = color.G / 255
            Wirecolors(3 * i + 2) = color.B / 255
        Next
        ' Two triangles meeting at the tip: 2-3-4 across Mv and 5-3-6 across Mw. Vertices 0 and 1
        ' are used only by the wire indices, which add the shaft 0-1 and each triangle's outline.
        indices = {2, 3, 4, 5, 3, 6}
        'triangles


        Wireindices = {0, 1, 2, 3, 3, 4, 4, 2, 5, 3, 3, 6, 6, 5}

    End Sub


    ''' <summary>
    ''' Draws an 11-point arc whose chord runs from p - Mu L/2 to p + Mu L/2, rising L/3 along Mv at
    ''' its middle. An arrowhead sits at the arc's first point and points away along the arc.
    ''' </summary>
    Public Sub createArcMoment(ByRef p() As Single, ByRef dir() As Single, ByRef t As Double, ByRef L As Double, ByRef color As Drawing.Color)

        renderingStyle = Trianglerendering
        ' Same axis construction as createArrow, except that the crossproduct3D result Mu runs
        ' along the chord and Mv sets the arc's height.
        Dim l0 As Double = Math.Sqrt(dir(0) ^ 2 + dir(1) ^ 2 + dir(2) ^ 2)
        Dim o() As Double = {dir(0) / l0, dir(1) / l0, dir(2) / l0}
        Dim Mu(2) As Double, Mv(2) As Double, Mw(2) As Double, r() As Double = {0.0, 0.0, 1.0}
        If (o(0) = 0 And o(1) = 0 And o(2) <> 0) Then r = {-1, 0, 0}
        Mv(0) = r(0) - o(0) * LinearAlgebra3D.dotproduct3D(r, o)
        Mv(1) = r(1) - o(1) * LinearAlgebra3D.dotproduct3D(r, o)
        Mv(2) = r(2) - o(2) * LinearAlgebra3D.dotproduct3D(r, o)
        Mu = LinearAlgebra3D.crossproduct3D(Mv, o)

        ' Point i lies i/10 of the way along the chord and is lifted along Mv by 0, 0.31, 0.58,
        ' 0.81, 0.95, 1 and back down, times L/3. For example, point 5 sits at p + Mv L/3. The
        ' zero terms reduce the two ends to p ± Mu L/2.
        Wirevertices = {CSng(p(0) + Mu(0) * (0 * L - L / 2) + Mv(0) * (0 * L)), CSng(p(1) + Mu(1) * (0 * L - L / 2) + Mv(1) * (0 * L)), CSng(p(2) + Mu(2) * (0 * L - L / 2) + Mv(2) * (0 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.1 * L - L / 2) + Mv(0) * (0.31 * L / 3)), CSng(p(1) + Mu(1) * (0.1 * L - L / 2) + Mv(1) * (0.31 * L / 3)), CSng(p(2) + Mu(2) * (0.1 * L - L / 2) + Mv(2) * (0.31 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.2 * L - L / 2) + Mv(0) * (0.58 * L / 3)), CSng(p(1) + Mu(1) * (0.2 * L - L / 2) + Mv(1) * (0.58 * L / 3)), CSng(p(2) + Mu(2) * (0.2 * L - L / 2) + Mv(2) * (0.58 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.3 * L - L / 2) + Mv(0) * (0.81 * L / 3)), CSng(p(1) + Mu(1) * (0.3 * L - L / 2) + Mv(1) * (0.81 * L / 3)), CSng(p(2) + Mu(2) * (0.3 * L - L / 2) + Mv(2) * (0.81 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.4 * L - L / 2) + Mv(0) * (0.95 * L / 3)), CSng(p(1) + Mu(1) * (0.4 * L - L / 2) + Mv(1) * (0.95 * L / 3)), CSng(p(2) + Mu(2) * (0.4 * L - L / 2) + Mv(2) * (0.95 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.5 * L - L / 2) + Mv(0) * (1.0 * L / 3)), CSng(p(1) + Mu(1) * (0.5 * L - L / 2) + Mv(1) * (1.0 * L / 3)), CSng(p(2) + Mu(2) * (0.5 * L - L / 2) + Mv(2) * (1.0 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.6 * L - L / 2) + Mv(0) * (0.95 * L / 3)), CSng(p(1) + Mu(1) * (0.6 * L - L / 2) + Mv(1) * (0.95 * L / 3)), CSng(p(2) + Mu(2) * (0.6 * L - L / 2) + Mv(2) * (0.95 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.7 * L - L / 2) + Mv(0) * (0.81 * L / 3)), CSng(p(1) + Mu(1) * (0.7 * L - L / 2) + Mv(1) * (0.81 * L / 3)), CSng(p(2) + Mu(2) * (0.7 * L - L / 2) + Mv(2) * (0.81 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.8 * L - L / 2) + Mv(0) * (0.58 * L / 3)), CSng(p(1) + Mu(1) * (0.8 * L - L / 2) + Mv(1) * (0.58 * L / 3)), CSng(p(2) + Mu(2) * (0.8 * L - L / 2) + Mv(2) * (0.58 * L / 3)),
                        CSng(p(0) + Mu(0) * (0.9 * L - L / 2) + Mv(0) * (0.31 * L / 3)), CSng(p(1) + Mu(1) * (0.9 * L - L / 2) + Mv(1) * (0.31 * L / 3)), CSng(p(2) + Mu(2) * (0.9 * L - L / 2) + Mv(2) * (0.31 * L / 3)),
                        CSng(p(0) + Mu(0) * (1 * L - L / 2) + Mv(0) * (0 * L)), CSng(p(1) + Mu(1) * (1 * L - L / 2) + Mv(1) * (0 * L)), CSng(p(2) + Mu(2) * (1 * L - L / 2) + Mv(2) * (0 * L))}

        ReDim Wirecolors(33 - 1)
        For i As Integer = 0 To 11 - 1
            Wirecolors(3 * i + 0) = color.R / 255
            Wirecolors(3 * i + 1) = color.G / 255
            Wirecolors(3 * i + 2) = color.B / 255
        Next

        ' Ten segments, each joining one arc point to the next.
        Wireindices = {0, 1, 1, 2, 2, 3, 3, 4, 4, 5, 5, 6, 6, 7, 7, 8, 8, 9, 9, 10}
        ' p0 and p1 recompute the first two arc points in Double precision for the arrowhead.
        Dim p0() As Double = {p(0) + Mu(0) * (0 * L - L / 2) + Mv(0) * (0 * L),
                        p(1) + Mu(1) * (0 * L - L / 2) + Mv(1) * (0 * L),
                        p(2) + Mu(2) * (0 * L - L / 2) + Mv(2) * (0 * L / 3)}
        Dim p1() As Double = {p(0) + Mu(0) * (0.1 * L - L / 2) + Mv(0) * (0.31 * L / 3),
                         p(1) + Mu(1) * (0.1 * L - L / 2) + Mv(1) * (0.31 * L / 3),
                         p(2) + Mu(2) * (0.1 * L - L / 2) + Mv(2) * (0.31 * L / 3)}
        ' Points from the second arc point back to the first, so the head points off the arc's
        ' start. Because dir is ByRef, this also makes the caller's array variable refer to this
        ' new three-element array.
        dir = {p0(0) - p1(0), p0(1) - p1(1), p0(2) - p1(2)}
        ' Length of the first arc segment; when L is zero this is zero and o becomes NaN.
        l0 = Math.Sqrt((p0(0) - p1(0)) ^ 2 + (p0(1) - p1(1)) ^ 2 + (p0(2) - p1(2)) ^ 2) ' length of directional vector
        o = {dir(0) / l0, dir(1) / l0, dir(2) / l0}
        r = {0.0, 0.0, 1.0}
        ' Rebuilds Mv and Mw around the new direction in the same way as createArrow.
        If (o(0) = 0 And o(1) = 0 And o(2) <> 0) Then r = {-1, 0, 0}
        Mv(0) = r(0) - o(0) * LinearAlgebra3D.dotproduct3D(r, o)
        Mv(1) = r(1) - o(1) * LinearAlgebra3D.dotproduct3D(r, o)
        Mv(2) = r(2) - o(2) * LinearAlgebra3D.dotproduct3D(r, o)
        Mw = LinearAlgebra3D.crossproduct3D(Mv, o)

        ' Same seven-vertex arrowhead layout as createArrow, with p0 as the tip. Wirevertices
        ' still holds the arc, so wire draws show the arc and face draws show only the head.
        vertices = {CSng(p0(0) - o(0) * L), CSng(p0(1) - o(1) * L), CSng(p0(2) - o(2) * L),
                     CSng(p0(0) - o(0) * t), CSng(p0(1) - o(1) * t), CSng(p0(2) - o(2) * t),
                     CSng(p0(0) - o(0) * t - Mv(0) * t / 2.0), CSng(p0(1) - o(1) * t - Mv(1) * t / 2.0), CSng(p0(2) - o(2) * t - Mv(2) * t / 2.0),
                     CSng(p0(0)), CSng(p0(1)), CSng(p0(2)),
                     CSng(p0(0) - o(0) * t + Mv(0) * t / 2.0), CSng(p0(1) - o(1) * t + Mv(1) * t / 2.0), CSng(p0(2) - o(2) * t + Mv(2) * t / 2.0),
                     CSng(p0(0) - o(0) * t - Mw(0) * t / 2.0), CSng(p0(1) - o(1) * t - Mw(1) * t / 2.0), CSng(p0(2) - o(2) * t - Mw(2) * t / 2.0),
                     CSng(p0(0) - o(0) * t + Mw(0) * t / 2.0), CSng(p0(1) - o(1) * t + Mw(1) * t / 2.0), CSng(p0(2) - o(2) * t + Mw(2) * t / 2.0)}
        'triangles
        ReDim colors(21 - 1)
        For i As Integer = 0 To 7 - 1
            colors(3 * i + 0) = color.R / 255
            colors(3 * i + 1) = color.G / 255
            colors(3 * i + 2) = color.B / 255
        Next
        ' Only the two head triangles are drawn as faces; vertices 0 and 1 are not referenced
        ' here.
        indices = {2, 3, 4, 5, 3, 6} 'triangles
    End Sub
    ''' <summary>
    ''' create lines shape
    ''' </summary>
    ''' <param name="xp"></param>
    ''' <param name="yp"></param>
    ''' <param name="zp"></param>
    ''' <param name="color"></param>
    ''' <remarks></remarks>
    Public Sub createPerimeter(ByRef xp() As Double, ByRef yp() As Double, ByRef zp() As Double, ByRef color As Drawing.Color)

        ' Like createPolyLine, but closed: an extra segment joins the last point back to the
        ' first.
        renderingStyle = Trianglerendering
        ReDim Wirevertices(3 * xp.Count - 1)
        ReDim Wirecolors(3 * xp.Count - 1)
        ' N points give N segments and so 2N indices.
        ReDim Wireindices(2 * xp.Count - 1)
        For i As Integer = 0 To xp.Count - 1
            Wirevertices(3 * i + 0) = xp(i)
            Wirevertices(3 * i + 1) = yp(i)
            Wirevertices(3 * i + 2) = zp(i)
        Next
        For i As Integer = 0 To xp.Count - 2
            Wireindices(2 * i + 0) = i
            Wireindices(2 * i + 1) = i + 1
        Next
        ' The closing pair is (N - 1, 0). For N = 4 the indices are {0, 1, 1, 2, 2, 3, 3, 0}, and
        ' for N = 1 they are {0, 0}. An empty xp makes this index -2, which throws.
        Wireindices(2 * xp.Count - 2) = xp.Count - 1
        Wireindices(2 * xp.Count - 1) = 0

        For i As Integer = 0 To xp.Count - 1
            Wirecolors(3 * i + 0) = color.R / 255
            Wirecolors(3 * i + 1) = color.G / 255
            Wirecolors(3 * i + 2) = color.B / 255
        Next

    End Sub


    ''' <summary>
    ''' Draws the face arrays without changing any client state, so the caller must already have
    ''' enabled the vertex and color arrays.
    ''' </summary>
    Public Sub drawGraphics()

        ' On an object given only wire data by createPolyLine or createPerimeter, indices stays
        ' Nothing and this call draws nothing.
        If Not IsNothing(indices) Then

            If (renderingStyle = Quadrendering) Then
                GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
                GL.ColorPointer(3, ColorPointerType.Float, 0, colors)
                ' The count is the number of indices. Every index must be lower than the number of
                ' vertices held in both vertices and colors.
                GL.DrawElements(BeginMode.Quads, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)
            ElseIf (renderingStyle = Trianglerendering) Then
                GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
                GL.ColorPointer(3, ColorPointerType.Float, 0, colors)
                GL.DrawElements(BeginMode.Triangles, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Lit version of drawGraphics that adds per-vertex normals. indices, vertices, colors and
    ''' normals are all used directly, so each must be set before calling, with one normal triple
    ''' per vertex.
    ''' </summary>
    Public Sub drawGraphicsLight()

        ' The normal array is enabled only for this draw and disabled again at the end, so later
        ' unlit draws do not read normals.
        GL.EnableClientState(OpenTK.Graphics.OpenGL.ArrayCap.NormalArray)

        If (renderingStyle = Quadrendering) Then

            GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
            GL.ColorPointer(3, ColorPointerType.Float, 0, colors)
            GL.NormalPointer(NormalPointerType.Float, 0, normals)

            GL.DrawElements(BeginMode.Quads, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)

        ElseIf (renderingStyle = Trianglerendering) Then

            GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
            GL.ColorPointer(3, ColorPointerType.Float, 0, colors)
            GL.NormalPointer(NormalPointerType.Float, 0, normals)

            GL.DrawElements(BeginMode.Triangles, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)

        End If
        GL.DisableClientState(ArrayCap.NormalArray)
    End Sub
    ''' <summary>
    ''' draw object with transparency specified by a
    ''' </summary>
    ''' <param name="a"></param>
    ''' <remarks></remarks>
    Public Sub drawGraphicsLightOpacity(ByVal a)

        ' Lit draw like drawGraphicsLight, with the alpha a attached to every vertex color.
        GL.EnableClientState(OpenTK.Graphics.OpenGL.ArrayCap.NormalArray)

        ' RGB triples become RGBA quadruples, so the length grows by a third: 12 entries for 4
        ' vertices become 16. The division returns a Double, which VB converts to the array bound.
        Dim colors2(((colors.GetUpperBound(0) + 1) * 4 / 3) - 1) As Single
        Dim count As Integer = 0
        For i As Integer = 0 To (colors.GetUpperBound(0) + 1) / 3 - 1
            colors2(count) = colors(3 * i)
            colors2(count + 1) = colors(3 * i + 1)
            colors2(count + 2) = colors(3 * i + 2)
            ' a has no declared type, so it arrives as Object and is converted to Single here; a
            ' value of 1 is fully opaque.
            colors2(count + 3) = a
            count = count + 4
        Next

        If (renderingStyle = Quadrendering) Then

            GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
            GL.ColorPointer(4, ColorPointerType.Float, 0, colors2)
            GL.NormalPointer(NormalPointerType.Float, 0, normals)

            GL.DrawElements(BeginMode.Quads, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)

        ElseIf (renderingStyle = Trianglerendering) Then

            GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
            GL.ColorPointer(4, ColorPointerType.Float, 0, colors2)
            GL.NormalPointer(NormalPointerType.Float, 0, normals)

            GL.DrawElements(BeginMode.Triangles, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)

        End If
        GL.DisableClientState(ArrayCap.NormalArray)
    End Sub

    ''' <summary>
    ''' Chooses the draw path from PlotGraphicsType, always with alpha 1.
    ''' </summary>
    Public Sub drawgraphicsAuto()
        If PlotGraphicsType = 0 Then
            drawGraphicsOpacity(1)
        ElseIf PlotGraphicsType = 1 Then
            ' The texture coordinate array is enabled only around the textured draw, so other
            ' draws do not read texcoords.
            GL.EnableClientState(ArrayCap.TextureCoordArray)
            drawGraphicsTexture(1)
            GL.DisableClientState(ArrayCap.TextureCoordArray)
        End If
    End Sub

    ''' <summary>
    ''' Unlit draw of the faces with alpha a, using the same RGB-to-RGBA widening as
    ''' drawGraphicsLightOpacity.
    ''' </summary>
    Public Sub drawGraphicsOpacity(ByVal a)

        ' Returns before colors is read when no face indices exist.
        If Not IsNothing(indices) Then

            Dim colors2(((colors.GetUpperBound(0) + 1) * 4 / 3) - 1) As Single
            Dim count As Integer = 0
            For i As Integer = 0 To (colors.GetUpperBound(0) + 1) / 3 - 1
                colors2(count) = colors(3 * i)
                colors2(count + 1) = colors(3 * i + 1)
                colors2(count + 2) = colors(3 * i + 2)
                colors2(count + 3) = a
                count = count + 4
            Next

            If (renderingStyle = Quadrendering) Then
                GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
                GL.ColorPointer(4, ColorPointerType.Float, 0, colors2)
                GL.DrawElements(BeginMode.Quads, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)
            ElseIf (renderingStyle = Trianglerendering) Then
                GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
                GL.ColorPointer(4, ColorPointerType.Float, 0, colors2)
                GL.DrawElements(BeginMode.Triangles, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)
            End If

        End If

    End Sub
    ''' <summary>
    ''' do not call drawGraphicsTexture if texcoords is not nothing as it is not initialized
    ''' </summary>
    ''' <param name="a">transparency</param>
    ''' <remarks></remarks>
    Public Sub drawGraphicsTexture(ByVal a)

        ' Unlit, textured form of drawGraphicsOpacity. Texture coordinates are used only if the
        ' caller has enabled the texture coordinate array, as drawgraphicsAuto does.
        If Not IsNothing(indices) Then

            Dim colors2(((colors.GetUpperBound(0) + 1) * 4 / 3) - 1) As Single
            Dim count As Integer = 0
            For i As Integer = 0 To (colors.GetUpperBound(0) + 1) / 3 - 1
                colors2(count) = colors(3 * i)
                colors2(count + 1) = colors(3 * i + 1)
                colors2(count + 2) = colors(3 * i + 2)
                colors2(count + 3) = a
                count = count + 4
            Next

            ' Texturing is enabled only for this draw and disabled again after it.
            GL.Enable(EnableCap.Texture2D)
            GL.BindTexture(TextureTarget.Texture2D, 2)


            If (renderingStyle = Quadrendering) Then

                GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
                GL.ColorPointer(4, ColorPointerType.Float, 0, colors2)

                If Not IsNothing(texcoords) Then
                    GL.TexCoordPointer(2, TexCoordPointerType.Float, 0, texcoords)
                End If

                GL.DrawElements(BeginMode.Quads, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)
            ElseIf (renderingStyle = Trianglerendering) Then

                GL.VertexPointer(3, VertexPointerType.Float, 0, vertices)
                GL.ColorPointer(4, ColorPointerType.Float, 0, colors2)

                If Not IsNothing(texcoords) Then
                    GL.TexCoordPointer(2, TexCoordPointerType.Float, 0, texcoords)
                End If

                GL.DrawElements(BeginMode.Triangles, indices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, indices)
            End If

            GL.Disable(EnableCap.Texture2D)
        End If

    End Sub



    ''' <summary>
    ''' draw vertices in 1 phase mode
    ''' </summary>
    ''' <param name="camera"></param>
    ''' <remarks></remarks>
    Public Sub drawWire(ByVal camera)
        ' some strange bug makes the edges and faces coincide
        ' dirty trick just shift camera.xc closer
        If Not IsNothing(Wireindices) Then
            ' Builds a copy of the face vertices, each moved 0.1% of the way toward the camera
            ' position, which is read late-bound from camera.x, camera.y and camera.z. A vertex x
            ' of 10 with camera.x at 110 becomes 10 + 0.001 × 100 = 10.1.
            Dim Wirevertices2(vertices.GetUpperBound(0)) As Single
            ' Wireindices must refer to vertex numbers within vertices here, because the shifted
            ' copy is made from vertices rather than Wirevertices.
            For i As Integer = 0 To (vertices.GetUpperBound(0) + 1) / 3 - 1
                Wirevertices2(3 * i) = vertices(3 * i) + 0.001 * (camera.x - vertices(3 * i))
                Wirevertices2(3 * i + 1) = vertices(3 * i + 1) + 0.001 * (camera.y - vertices(3 * i + 1))
                Wirevertices2(3 * i + 2) = vertices(3 * i + 2) + 0.001 * (camera.z - vertices(3 * i + 2))
            Next

            ' The shifted copy is used for this draw only; the stored arrays stay unchanged.
            GL.VertexPointer(3, VertexPointerType.Float, 0, Wirevertices2)
            GL.ColorPointer(3, ColorPointerType.Float, 0, Wirecolors)
            GL.DrawElements(BeginMode.Lines, Wireindices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, Wireindices)
        End If
    End Sub
    ''' <summary>
    ''' draw vertices in 1 phase mode
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub drawWire()

        ' Draws the stored wire arrays as they are; the vertex and color client arrays must
        ' already be enabled.
        If Not IsNothing(Wireindices) Then
            GL.VertexPointer(3, VertexPointerType.Float, 0, Wirevertices)
            GL.ColorPointer(3, ColorPointerType.Float, 0, Wirecolors)
            GL.DrawElements(BeginMode.Lines, Wireindices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, Wireindices)
        End If

    End Sub

    ''' <summary>
    ''' Wire draw with alpha a. Each Wirecolors triple is widened to RGBA, so the 33 entries for the
    ''' arc's 11 points become 44.
    ''' </summary>
    Public Sub drawWireOpacity(ByVal a)

        If Not IsNothing(Wireindices) Then

            Dim Wirecolors2(((Wirecolors.GetUpperBound(0) + 1) * 4 / 3) - 1) As Single
            Dim count As Integer = 0
            For i As Integer = 0 To (Wirecolors.GetUpperBound(0) + 1) / 3 - 1
                Wirecolors2(count) = Wirecolors(3 * i)
                Wirecolors2(count + 1) = Wirecolors(3 * i + 1)
                Wirecolors2(count + 2) = Wirecolors(3 * i + 2)
                Wirecolors2(count + 3) = a
                count = count + 4
            Next

            GL.VertexPointer(3, VertexPointerType.Float, 0, Wirevertices)
            GL.ColorPointer(4, ColorPointerType.Float, 0, Wirecolors2)
            GL.DrawElements(BeginMode.Lines, Wireindices.GetUpperBound(0) + 1, DrawElementsType.UnsignedInt, Wireindices)

        End If

    End Sub

    ''' <summary>
    ''' rotate point around x,y and t
    ''' uses x,y, as well as thetax and thetay
    ''' </summary>
    Public Sub rotatePoint(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByVal xc As Double, ByVal yc As Double, ByVal zc As Double, ByVal thetax As Double, ByRef thetay As Double, ByRef thetaz As Double)

        ' first translate to center
        x = x - xc
        ' Moves the point so that (xc, yc, zc) becomes the origin. x, y and z are ByRef, so the
        ' caller's variables receive the rotated point.
        y = y - yc
        z = z - zc

        ' Rotations run about z, then x, then y, and changing this order changes the result when
        ' several angles are nonzero. A zero angle skips its step.
        If (thetaz <> 0) Then
            ' Results pass through Single locals, so each rotated coordinate keeps only Single
            ' precision. thetaz = π/2 turns (1, 0, 0) into about (0, 1, 0).
            Dim xt As Single = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            Dim yt As Single = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = xt
            y = yt
        End If
        If (thetax <> 0) Then
            Dim yt As Single = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            Dim zt As Single = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = zt
            y = yt
        End If
        If (thetay <> 0) Then
            ' With thetay = π/2, (1, 0, 0) becomes about (0, 0, -1), because z' = z cos - x sin.
            Dim zt As Single = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            Dim xt As Single = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = xt
            z = zt
        End If
        ' translate back to original position
        x = x + xc
        ' Moving the point back makes the rotation turn about the centre rather than the origin.
        y = y + yc
        z = z + zc
    End Sub


End Class
