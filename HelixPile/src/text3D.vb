' Holds a string as glyph indices of a font3D and draws it as textured OpenGL quads at a stored
' position.
Imports OpenTK.Graphics.OpenGL

Public Class text3D

    Public word As String

    Public x3d As Double
    Public y3d As Double
    Public z3d As Double
    Private listofchars As New List(Of Integer)
    Private font As font3D

    Public Sub New(ByRef font As font3D, x3d As Double, y3d As Double, z3d As Double, word As String)
        Me.font = font
        Me.word = word
        listofchars.Clear()
        For Each c As Char In word
            ' Each character is looked up in font.Dict once, so drawing works only with these
            ' precomputed indices.
            listofchars.Add(font.Dict(c))
        Next
        Me.x3d = x3d
        Me.y3d = y3d
        Me.z3d = z3d
    End Sub

    Public Sub drawGraphics(ByVal xo,
                            ByVal yo,
                            ByVal lettersize,
                            ByVal color)

        xo += x3d
        yo += y3d

        ' The texture bind has to happen before Begin, because OpenGL does not accept it inside a
        ' Begin/End block.
        GL.BindTexture(TextureTarget.Texture2D, 0)
        GL.Begin(BeginMode.Quads)
        GL.Color4(color.R / 255, color.G / 255, color.B / 255, 1.0)
        Dim cwidth = 0.0
        Dim cheight = 0.0
        For Each c As Integer In listofchars
            cwidth = font.Cwidth(c) * lettersize
            cheight = font.Cheight(c) * lettersize
            Dim yt = 0
            ' Glyph 13 is lifted by half of glyph 16's height minus 2.
            If c = 13 Then
                yt = font.Cheight(16) / 2 - 2
            End If
            ' Glyph sizes are divided by 256 to get atlas coordinates. The top edge uses z 1 and
            ' the bottom edge z 0.
            GL.TexCoord2(font.xi(c), font.yi(c) + font.Cheight(c) / 256)
            GL.Vertex3(xo, yo + yt, 0)
            GL.TexCoord2(font.xi(c) + font.Cwidth(c) / 256, font.yi(c) + font.Cheight(c) / 256)
            GL.Vertex3(xo + cwidth, yo + yt, 0)
            GL.TexCoord2(font.xi(c) + font.Cwidth(c) / 256, font.yi(c))
            GL.Vertex3(xo + cwidth, yo + cheight + yt, 1)
            GL.TexCoord2(font.xi(c), font.yi(c))
            GL.Vertex3(xo, yo + cheight + yt, 1)
            ' The pen advances by the scaled glyph width, so glyphs sit edge to edge.
            xo += cwidth
        Next
        GL.End()

    End Sub


End Class
