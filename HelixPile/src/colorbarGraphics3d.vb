' Draws a vertical colour legend of ten stacked segments in OpenGL, together with its labels. The
' constructor builds the text3D labels once. renderColorbar then draws the segments and rendertext
' draws the labels. Both step up from the same origin in cheight increments, so the labels line up
' with the segment boundaries.
Imports OpenTK.Graphics.OpenGL
Imports ETABSv1
Public Class colorbarGraphics3d

    Dim xo As Double
    Dim yo As Double
    Dim w As Double
    Dim h As Double
    Dim description As String
    Dim Valmin As Double
    Dim Valmax As Double
    Dim cwidth As Double = 30
    Dim cheight As Double = 20
    Dim textValues As New List(Of text3D)
    Dim font As font3D
    Public reversebarvalues As Boolean = False

    Public Sub New(ByRef font, description, minval, maxval, xo, yo, w, h)
        Me.description = description
        Me.xo = xo
        Me.yo = yo
        Me.w = w
        Me.h = h
        Me.font = font
        textValues.Clear()

        Dim yi As Double = yo
        For i = 1 To 11
            ' There are eleven labels, one per segment boundary. With min 0 and max 10 they read
            ' 0, 1, ..., 10, rounded to three decimals.
            Dim text As String = Math.Round((maxval - minval) * (i - 1) / 10 + minval, 3)
            ' Non-negative labels are shifted right by the width of glyph 13 and centred using
            ' cheightMax. Negative ones are centred using glyph 16's height.
            If text >= 0 Then
                textValues.Add(New text3D(font, Me.font.Cwidth(13) + xo + 0.05 * w + cwidth + 6, yi + 0.05 * w - font.cheightMax / 2, 0, text))
            Else
                textValues.Add(New text3D(font, xo + 0.05 * w + cwidth + 6, yi + 0.05 * w - font.cheight(16) / 2, 0, text))
            End If
            yi += cheight
        Next

        ' After the loop, yi sits one step above the top boundary, so subtracting cheight places
        ' the description just above the bar.
        textValues.Add(New text3D(font, xo + 0.05 * w, yi - cheight + 0.05 * w + 1.1 * font.cheightMax, 0, description))

    End Sub

    Public Sub renderColorbar()

        Dim yi As Double = yo
        For i = 1 To 10
            GL.Color3(0, 0, 0)
            GL.Begin(BeginMode.Lines)
            GL.Vertex3(xo + 0.05 * w, yi + 0.05 * w, 0)
            ' The line pairs trace the segment outline. The bottom and top edges run 3 units past
            ' the right side as tick marks.
            GL.Vertex3(xo + 0.05 * w + cwidth + 3, yi + 0.05 * w, 0)
            GL.Vertex3(xo + 0.05 * w + cwidth, yi + 0.05 * w, 0)
            GL.Vertex3(xo + 0.05 * w + cwidth, yi + 0.05 * w + cheight, 0)
            GL.Vertex3(xo + 0.05 * w + cwidth + 3, yi + 0.05 * w + cheight, 0)
            GL.Vertex3(xo + 0.05 * w, yi + 0.05 * w + cheight, 0)
            GL.Vertex3(xo + 0.05 * w, yi + 0.05 * w + cheight, 0)
            GL.Vertex3(xo + 0.05 * w, yi + 0.05 * w, 0)
            GL.End()
            ' Segment i takes the colour at (i-1)/9, so the first segment is blue and the tenth is
            ' red, or the other way round when reversebarvalues is set.
            Dim c As Color = getColor((i - 1) / 9, 0, 1, reversebarvalues)
            GL.Begin(BeginMode.Quads)
            GL.Color4(c.R / 255, c.G / 255, c.B / 255, 1.0)
            GL.Vertex3(xo + 0.05 * w, yi + 0.05 * w, 0)
            GL.Vertex3(xo + 0.05 * w + cwidth, yi + 0.05 * w, 0)
            GL.Vertex3(xo + 0.05 * w + cwidth, yi + 0.05 * w + cheight, 0)
            GL.Vertex3(xo + 0.05 * w, yi + 0.05 * w + cheight, 0)
            GL.End()
            yi += cheight
        Next

    End Sub

    Public Sub rendertext()
        For i = 0 To textValues.Count - 1
            textValues(i).drawGraphics(0, 0, 1, Color.Black)
        Next
    End Sub

End Class
