' Turns each row string into one bitmap by parsing it as XML and laying its items out left to
' right with GDI+. Draw does both jobs: with paint False it only measures, so Measure calls it to
' size the bitmap, then produceMathReport calls it again to paint. A row that fails to parse is
' drawn as its raw text instead. Every pass uses the shared mathFont, and subscripts and
' superscripts use a smaller font derived from it.
Imports System.Drawing
Imports System.Xml
''' <summary>
''' Renders calculation rows of MyXML_Result (one "&lt;row&gt;&lt;c&gt;...&lt;/c&gt;&lt;/row&gt;"
''' string each) to images for the reports: x is plain text, s a subscript, e a superscript, and
''' f a fraction whose n (numerator) and d (denominator) hold the same items. One image per row.
''' </summary>
Public Module MathReport
    Public mathXml As New List(Of String)
    Private mathFont As New Font("Times New Roman", 12)

    Public Sub setMathFont(ByVal F As Font)
        If F IsNot Nothing Then mathFont = F
    End Sub

    ''' <summary>
    ''' New images are appended, so entries already in imgs are kept. imgs is ByRef so a list
    ''' created here reaches the caller.
    ''' </summary>
    Public Sub produceMathReport(ByRef rows As List(Of String), ByRef imgs As List(Of Image))
        If imgs Is Nothing Then imgs = New List(Of Image)
        If rows Is Nothing Then Exit Sub
        ' A 1x1 bitmap supplies a Graphics for measuring before each row's real bitmap size is
        ' known.
        Using probe As New Bitmap(1, 1), g0 As Graphics = Graphics.FromImage(probe)
            For Each r In rows
                Dim node As XmlNode = Nothing
                Try
                    Dim d As New XmlDocument
                    ' Bare ampersands in the text would otherwise make LoadXml throw.
                    d.LoadXml(r.Replace("&", "&amp;"))
                    node = d.DocumentElement
                Catch ex As Exception
                End Try
                ' If parsing failed, node is still Nothing, and both measuring and drawing use the
                ' raw string.
                Dim sz As SizeF = Measure(g0, node, r)
                ' Adds 4 px of margin on each side and 2 px above and below. For example, a width
                ' of 100.2 becomes 101 + 8 = 109 px.
                Dim bmp As New Bitmap(Math.Max(1, CInt(Math.Ceiling(sz.Width)) + 8), Math.Max(1, CInt(Math.Ceiling(sz.Height)) + 4))
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
                    If node Is Nothing Then
                        g.DrawString(r, mathFont, Brushes.Black, 4, 2)
                    Else
                        ' Centres one text line vertically. With a font height of 18, LineH is
                        ' 23.4; a row holding a fraction is 39.6 high, so y = 2 + 8.1.
                        Draw(g, node, 4, 2 + (sz.Height - LineH(g, node)) / 2, True)
                    End If
                End Using
                imgs.Add(bmp)
            Next
        End Using
    End Sub

    Private Function SmallFont() As Font
        ' Each call makes a new font, which the caller must dispose.
        Return New Font(mathFont.FontFamily, mathFont.Size * 0.7F, mathFont.Style)
    End Function

    Private Function Measure(ByVal g As Graphics, ByVal n As XmlNode, ByVal raw As String) As SizeF
        If n Is Nothing Then Return g.MeasureString(raw, mathFont)
        Return New SizeF(Draw(g, n, 0, 0, False), TotalH(g, n))
    End Function

    ''' <summary>Height of a line of items: a fraction is two lines high.</summary>
    Private Function TotalH(ByVal g As Graphics, ByVal n As XmlNode) As Single
        Dim h As Single = LineH(g, n)
        ' Any fraction, even a nested one, raises the height to 2.2 font heights. Extra fractions
        ' change nothing.
        For Each c As XmlNode In n.SelectNodes(".//f")
            h = Math.Max(h, 2.2F * mathFont.GetHeight(g))
        Next
        Return h
    End Function
    Private Function LineH(ByVal g As Graphics, ByVal n As XmlNode) As Single
        Return mathFont.GetHeight(g) * 1.3F
    End Function

    ''' <summary>Draws (or, with paint False, only measures) the items of n from x; returns the width.</summary>
    Private Function Draw(ByVal g As Graphics, ByVal n As XmlNode, ByVal x As Single, ByVal y As Single, ByVal paint As Boolean) As Single
        Dim x0 As Single = x
        Dim hF As Single = mathFont.GetHeight(g)
        For Each c As XmlNode In n.ChildNodes
            ' An item without a v attribute draws and measures an empty string.
            Dim v As String = If(c.Attributes IsNot Nothing AndAlso c.Attributes("v") IsNot Nothing, c.Attributes("v").Value, "")
            Select Case c.LocalName
                ' Container elements recurse at the current x, and the width they return advances
                ' x.
                Case "row", "c", "n", "d"
                    x += Draw(g, c, x, y, paint)
                Case "x"
                    If paint Then g.DrawString(v, mathFont, Brushes.Black, x, y)
                    ' Measuring and painting apply the same 0.92 factor, so the sizing pass and
                    ' the painting pass agree.
                    x += g.MeasureString(v, mathFont).Width * 0.92F
                Case "s", "e"
                    Using sf As Font = SmallFont()
                        ' A subscript drops 0.45 font heights and a superscript rises 0.2.
                        Dim dy As Single = If(c.LocalName = "s", hF * 0.45F, -hF * 0.2F)
                        If paint Then g.DrawString(v, sf, Brushes.Black, x, y + dy)
                        x += g.MeasureString(v, sf).Width * 0.92F
                    End Using
                Case "f"
                    Dim num As XmlNode = c.SelectSingleNode("n"), den As XmlNode = c.SelectSingleNode("d")
                    Dim wN As Single = If(num Is Nothing, 0, Draw(g, num, 0, 0, False))
                    Dim wD As Single = If(den Is Nothing, 0, Draw(g, den, 0, 0, False))
                    ' For example, wN 30 and wD 20 give w 34. The numerator starts at x+2, the
                    ' denominator at x+7, and x then advances by 36.
                    Dim w As Single = Math.Max(wN, wD) + 4
                    If paint Then
                        If num IsNot Nothing Then Draw(g, num, x + (w - wN) / 2, y - hF * 0.55F, True)
                        If den IsNot Nothing Then Draw(g, den, x + (w - wD) / 2, y + hF * 0.55F, True)
                        ' The bar lies on the denominator's top line, 0.55 font heights below y.
                        g.DrawLine(Pens.Black, x, y + hF * 0.55F, x + w, y + hF * 0.55F)
                    End If
                    x += w + 2
            End Select
        Next
        ' The width is relative to the starting x, so callers can add it to their own position.
        Return x - x0
    End Function
End Module
