' Small drawing helpers the result and plan views call: arrows, leaders, rotated text, boxed text,
' transparency, a ratio legend, pen and font readers.
Imports System.Drawing.Drawing2D

Partial Module MODgraphs

    ''' <summary>Arrow from (x1, y1) to its head at (x0, y0); HeadW and HeadL size the head (0 gives 5 px).
    ''' The text goes beside the tail, as Draw_Arrow_FromTo does.</summary>
    Public Sub Draw_Arrow_FromToGR(ByRef g As Graphics, ByVal HeadW As Double, ByVal HeadL As Double, ByVal x1 As Double, ByVal y1 As Double,
                                   ByVal x0 As Double, ByVal y0 As Double, ByVal VAL As String, ByVal ShowVAL As Boolean, ByVal MyCOL As Color, ByVal MyF As Font)
        If Math.Sqrt((x1 - x0) ^ 2 + (y1 - y0) ^ 2) <= 0 Then Return
        If HeadW <= 0 Then HeadW = 5
        If HeadL <= 0 Then HeadL = 5
        Using p As New Pen(MyCOL), br As New SolidBrush(MyCOL)
            g.DrawLine(p, CSng(x1), CSng(y1), CSng(x0), CSng(y0))
            Dim th As Double = Math.Atan2(y0 - y1, x0 - x1)
            Dim bx As Double = x0 - HeadL * Math.Cos(th), by As Double = y0 - HeadL * Math.Sin(th)
            Dim nx As Double = -Math.Sin(th) * HeadW / 2, ny As Double = Math.Cos(th) * HeadW / 2
            g.FillPolygon(br, New PointF() {New PointF(CSng(x0), CSng(y0)), New PointF(CSng(bx + nx), CSng(by + ny)), New PointF(CSng(bx - nx), CSng(by - ny))})
            If ShowVAL AndAlso VAL <> "" Then g.DrawString(VAL, MyF, br, CSng(x1 + 3), CSng(y1 - 12))
        End Using
    End Sub

    ''' <summary>Leader starting at (x, y), its arrow MyOffset + MyLength away along THETA1 (y up).</summary>
    Public Sub DrawLeaderFrom(ByRef g As Graphics, xC As Double, yC As Double, MyLength As Double, THETA1 As Double, MyTick As Double, MyOffset As Double,
                              MyText As String, MyPen As Pen, ByRef MyFont As Font, Optional BackExtend As Double = 0)
        DrawLeaderFrom_AddToPath(g, xC, yC, MyLength, THETA1, MyTick, MyOffset, MyText, MyPen, MyFont, BackExtend, New GraphicsPath)
    End Sub

    ''' <summary>Leader whose arrow points at (x, y) (DrawLeader's geometry).</summary>
    Public Sub DrawLeaderTo(ByRef g As Graphics, x1 As Double, y1 As Double, MyLength As Double, THETA1 As Double, MyTick As Double, MyOffset As Double,
                            MyText As String, MyPen As Pen, ByRef MyFont As Font, Optional TurnToPositive As Boolean = False)
        DrawLeader(g, x1, y1, MyLength, THETA1, MyTick, MyOffset, MyText, MyPen, MyFont, TurnToPositive)
    End Sub

    ''' <summary>Text in black, rotated by AngleDeg (degrees, clockwise on screen) about (x, y).</summary>
    Public Sub RotateString(ByRef g As Graphics, ByVal S As String, ByVal AngleDeg As Double, ByVal x As Single, ByVal y As Single, ByVal F As Font)
        DrawRotatedText(g, S, AngleDeg, x, y, F, Brushes.Black)
    End Sub

    Public Sub DrawRotatedText(ByRef g As Graphics, ByVal S As String, ByVal AngleDeg As Double, ByVal x As Single, ByVal y As Single, ByVal F As Font, ByVal br As Brush)
        Dim st As GraphicsState = g.Save()
        g.TranslateTransform(x, y)
        g.RotateTransform(CSng(AngleDeg))
        g.DrawString(S, F, br, 0, 0)
        g.Restore(st)
    End Sub

    ''' <summary>The fill colour with alpha Level (0-255) when the model is drawn transparent.</summary>
    Public Function ReturnColor(ByVal Transparent As Boolean, ByVal Level As Double, ByVal C As Color) As Color
        If Not Transparent Then Return C
        Return Color.FromArgb(CInt(Math.Max(0, Math.Min(255, Level))), C)
    End Function

    ''' <summary>Text inside a framed box; Format is a StringFormat, anything else centres.</summary>
    Public Sub DrawRectTextBox(ByRef g As Graphics, ByVal S As String, ByVal F As Font, ByVal br As Brush, ByVal p As Pen, ByVal Format As Object,
                               ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
        Dim sf As StringFormat = TryCast(Format, StringFormat)
        If sf Is Nothing Then sf = New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        g.DrawRectangle(p, x, y, w, h)
        g.DrawString(S, F, br, New RectangleF(x, y, w, h), sf)
    End Sub

    ''' <summary>Vertical legend of NSteps bands from 0 to UpperLimit (blue low to red high), title above.</summary>
    Public Sub DrawShadeMeasureWithInterColorUpperLimit1(ByRef g As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal W As Integer, ByVal H As Integer,
                                                         ByVal UpperLimit As Double, ByVal Title As String, ByVal NSteps As Integer, ByVal F As Font)
        If NSteps < 1 Then NSteps = 8
        If UpperLimit <= 0 Then UpperLimit = 1
        Dim bh As Single = CSng(H / NSteps)
        g.DrawString(Title, F, Brushes.Black, X, Y - F.GetHeight(g) - 2)
        For i As Integer = 0 To NSteps - 1
            Dim v As Double = UpperLimit * (NSteps - i) / NSteps
            Using br As New SolidBrush(Color.FromArgb(125, interpolatedColor(v / UpperLimit)))
                g.FillRectangle(br, X, Y + bh * i, W, bh)
            End Using
            g.DrawRectangle(Pens.Black, X, Y + bh * i, W, bh)
            g.DrawString(Math.Round(v, 2).ToString(), F, Brushes.Black, X + W + 5, Y + bh * i - 5)
        Next
        g.DrawString("0", F, Brushes.Black, X + W + 5, Y + H - 5)
    End Sub

    ''' <summary>Legend of every series at (MyX0, MyY0) in the small font.</summary>
    Public Sub DrawLegendAtXY(ByRef g As Graphics, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyD() As DataSeriesSettings, ByVal MyX0 As Integer, ByVal MyY0 As Integer)
        If MyD Is Nothing Then Return
        Dim inc(MyD.GetUpperBound(0)) As Boolean
        For i As Integer = 0 To inc.GetUpperBound(0) : inc(i) = True : Next
        DrawLegendAtXY_Custom(g, Xo, Yo, MyG, MyD, MyX0, MyY0, inc, False, False, False, MyFontSmall)
    End Sub

    ''' <summary>Reads one pen row "ARGB[TAB width[TAB dash style]]" ending in CR LF at n, and moves n past it.</summary>
    Public Sub StringToPen(ByRef e As String, ByRef P As Pen, ByRef n As Integer)
        Dim p2 As Integer = e.IndexOf(vbCrLf, n)
        If p2 < 0 Then p2 = e.Length
        Dim f() As String = e.Substring(n, p2 - n).Split(CChar(vbTab))
        P = New Pen(Color.FromArgb(CInt(f(0))))
        If f.Length > 1 Then P.Width = CSng(f(1))
        If f.Length > 2 Then P.DashStyle = CType(CInt(f(2)), DashStyle)
        n = p2 + 2
    End Sub

    ''' <summary>Font from child elements (name/family, size, style or Bold/Italic/Underline); missing ones keep F's.</summary>
    Public Sub FontFromXML(ByRef F As Font, ByVal xl As Xml.XmlNodeList)
        Dim fam As String = If(F Is Nothing, "Calibri", F.FontFamily.Name)
        Dim sz As Single = If(F Is Nothing, 8, F.Size)
        Dim st As FontStyle = If(F Is Nothing, FontStyle.Regular, F.Style)
        For Each x As Xml.XmlNode In xl
            Dim t As String = x.InnerText
            Select Case x.Name.ToLower
                Case "name", "fontname", "family", "fontfamily" : fam = t
                Case "size", "fontsize", "sizeinpoints" : sz = CSng(Val(t))
                Case "style", "fontstyle"
                    Try
                        st = If(IsNumeric(t), CType(CInt(t), FontStyle), CType(System.Enum.Parse(GetType(FontStyle), t, True), FontStyle))
                    Catch ex As Exception
                    End Try
                Case "bold" : If CBool(t) Then st = st Or FontStyle.Bold
                Case "italic" : If CBool(t) Then st = st Or FontStyle.Italic
                Case "underline" : If CBool(t) Then st = st Or FontStyle.Underline
            End Select
        Next
        Try
            F = New Font(fam, If(sz > 0, sz, 8), st)
        Catch ex As Exception
        End Try
    End Sub
End Module
