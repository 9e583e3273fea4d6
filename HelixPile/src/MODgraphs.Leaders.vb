' Half-arrow leaders, angle arcs, centred rotated text, filled model outlines and text placed
' at graph coordinates.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Module MODgraphs
    ''' <summary>
    ''' A leader as DrawLeader lays it (head MyOffset back from (x1, y1) against THETA1, shaft
    ''' MyLength further), with a one-sided head: the barb on the left of the shaft when LeftBarb,
    ''' else on the right. Rows of these along a shaft show skin friction direction.
    ''' </summary>
    Public Sub DrawHalfLeader(ByRef g As Graphics, x1 As Double, y1 As Double, MyLength As Double, THETA1 As Double, MyTick As Double, MyOffset As Double,
                              MyText As String, MyPen As Pen, ByRef MyFont As Font, ByVal LeftBarb As Boolean)
        Dim xa As Double = x1 - MyOffset * Math.Cos(THETA1), ya As Double = y1 - MyOffset * Math.Sin(THETA1)
        Dim xb As Double = xa - MyLength * Math.Cos(THETA1), yb As Double = ya - MyLength * Math.Sin(THETA1)
        Dim s As Double = If(LeftBarb, 1, -1) * MyTick / 2
        Dim xt As Double = xa - MyTick / 2 * Math.Cos(THETA1) + s * Math.Sin(THETA1)
        Dim yt As Double = ya - MyTick / 2 * Math.Sin(THETA1) - s * Math.Cos(THETA1)
        g.DrawLine(MyPen, CSng(xa), CSng(ya), CSng(xb), CSng(yb))
        g.DrawLine(MyPen, CSng(xa), CSng(ya), CSng(xt), CSng(yt))
        If MyText IsNot Nothing AndAlso MyText.Trim <> "" Then
            Using br As New SolidBrush(MyPen.Color)
                g.DrawString(MyText, MyFont, br, CSng(xb + 2), CSng(yb - MyFont.GetHeight(g) / 2))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Arc of radius R about (xC, yC) from angle A0 to A1 (radians, screen sense: x right, y down)
    ''' with an arrowhead of size Tick at A1 and MyText beyond it.
    ''' </summary>
    Public Sub DrawLeaderAngle(ByRef g As Graphics, ByVal xC As Single, ByVal yC As Single, ByVal A0 As Double, ByVal A1 As Double, ByVal PenWidth As Single,
                               ByVal Tick As Double, ByVal R As Double, ByVal MyText As String, ByVal MyColor As Color, Optional ByVal MyFont As Font = Nothing)
        If R <= 0 Then Return
        Dim sweep As Double = (A1 - A0) * 180 / Math.PI
        Using p As New Pen(MyColor, PenWidth), br As New SolidBrush(MyColor)
            If Math.Abs(sweep) > 0.01 Then g.DrawArc(p, CSng(xC - R), CSng(yC - R), CSng(2 * R), CSng(2 * R), CSng(A0 * 180 / Math.PI), CSng(sweep))
            Dim xe As Double = xC + R * Math.Cos(A1), ye As Double = yC + R * Math.Sin(A1)
            Dim d As Double = If(sweep >= 0, 1, -1)
            Dim tx As Double = -Math.Sin(A1) * d, ty As Double = Math.Cos(A1) * d   ' direction of travel at A1
            Dim bx As Double = xe - Tick * tx, by As Double = ye - Tick * ty
            Dim nx As Double = -ty * Tick / 3, ny As Double = tx * Tick / 3
            g.FillPolygon(br, {New PointF(CSng(xe), CSng(ye)), New PointF(CSng(bx + nx), CSng(by + ny)), New PointF(CSng(bx - nx), CSng(by - ny))})
            If MyText <> "" Then
                If MyFont Is Nothing Then MyFont = MyFontSmall
                g.DrawString(MyText, MyFont, br, CSng(xC + (R + 4) * Math.Cos(A1)), CSng(yC + (R + 4) * Math.Sin(A1) - MyFont.GetHeight(g) / 2))
            End If
        End Using
    End Sub

    ''' <summary>Black text rotated AngleDeg (clockwise on screen) and centred on (x, y); on a white
    ''' box when WhiteBack.</summary>
    Public Sub RotateStringCentered(ByRef g As Graphics, ByVal S As String, ByVal AngleDeg As Double, ByVal x As Single, ByVal y As Single, ByVal F As Font,
                                    Optional ByVal WhiteBack As Boolean = False)
        Dim sz As SizeF = g.MeasureString(S, F)
        Dim st As GraphicsState = g.Save()
        g.TranslateTransform(x, y)
        g.RotateTransform(CSng(AngleDeg))
        If WhiteBack Then g.FillRectangle(Brushes.White, -sz.Width / 2, -sz.Height / 2, sz.Width, sz.Height)
        g.DrawString(S, F, Brushes.Black, -sz.Width / 2, -sz.Height / 2)
        g.Restore(st)
    End Sub

    ''' <summary>Fills (and outlines when a pen is given) the model polygon x(), y(): screen x = Xo +
    ''' (x - Xmin) ScaleX, y = Yo + (Ymax - y) ScaleY.</summary>
    Public Sub DrawFillPath(ByRef g As Graphics, ByRef x() As Double, ByRef y() As Double, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double,
                            ByVal B As Brush, Optional ByVal P As Pen = Nothing)
        If x Is Nothing OrElse x.Length < 2 Then Return
        Dim pts(x.GetUpperBound(0)) As PointF
        For i As Integer = 0 To pts.GetUpperBound(0)
            pts(i) = New PointF(CSng(Xo + (x(i) - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - y(i)) * MyG.ScaleY))
        Next
        If B IsNot Nothing Then g.FillPolygon(B, pts)
        If P IsNot Nothing Then g.DrawPolygon(P, pts)
    End Sub

    ''' <summary>Pixel of graph point (x, y) as DrawDataSeriesGR places it (reversed and log X axes).</summary>
    Private Function GraphPoint(ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByVal x As Double, ByVal y As Double) As PointF
        Dim px As Double
        If MyG.LogScaleX Then
            Dim x0 As Double = If(MyG.Xmin >= 10, Math.Log10(MyG.Xmin), 0)
            px = Xo + (Math.Log10(x) - x0) * If(MyG.ReverseX, -1, 1) * MyG.ScaleX
        Else
            px = Xo + (x - If(MyG.ReverseX, MyG.Xmax, MyG.Xmin)) * If(MyG.ReverseX, -1, 1) * MyG.ScaleX
        End If
        Dim py As Double = Yo + (y - If(MyG.ReverseY, MyG.Ymax, MyG.Ymin)) * If(MyG.ReverseY, -1, 1) * MyG.ScaleY
        Return New PointF(CSng(px), CSng(py))
    End Function

    ''' <summary>Text at graph point (x, y) moved dX, dY pixels and turned AngleDeg (clockwise).</summary>
    Public Sub DrawTextOnGraphCoordinates(ByRef g As Graphics, ByRef MyG As GraphSetting, ByVal x As Double, ByVal y As Double, ByVal Xo As Double, ByVal Yo As Double,
                                          ByVal dX As Double, ByVal dY As Double, ByVal S As String, ByVal AngleDeg As Double, ByVal F As Font)
        Dim p As PointF = GraphPoint(MyG, Xo, Yo, x, y)
        DrawRotatedText(g, S, AngleDeg, CSng(p.X + dX), CSng(p.Y + dY), F, Brushes.Black)
    End Sub

    ''' <summary>The series' mark at graph point (Px, Py).</summary>
    Public Sub DrawMarkAtXYGR(ByRef g As Graphics, ByVal MyWidth As Integer, ByVal MyHeight As Integer, ByVal Xo As Double, ByVal Yo As Double,
                              ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting, ByVal Px As Double, ByVal Py As Double, Optional ByVal MyFont As Font = Nothing)
        Dim p As PointF = GraphPoint(MyG, Xo, Yo, Px, Py)
        If Single.IsNaN(p.X) OrElse Single.IsNaN(p.Y) OrElse Single.IsInfinity(p.X) OrElse Single.IsInfinity(p.Y) Then Return
        DrawMarkGR(g, MyWidth, MyHeight, p.X, p.Y, MyD)
    End Sub

    ''' <summary>
    ''' A double-headed arrow spanning graph X values x1 to x2 (mapped as DrawRectBoxOnGraphScale
    ''' maps them) in a band of height H from pixel y, with S centred above it.
    ''' </summary>
    Public Sub DrawXaxisArrowsOnGraphScale(ByRef g As Graphics, ByVal S As String, ByVal MyFont As Font, ByVal MyB As Brush, ByVal MyPen As Pen, ByRef MyG As GraphSetting,
                                           ByVal Xo As Integer, ByVal y As Integer, ByVal x1 As Double, ByVal x2 As Double, ByVal H As Integer)
        Dim G1 As GraphSetting = MyG
        Dim f As Func(Of Double, Single) =
            Function(v As Double) As Single
                Dim d As Double
                If G1.LogScaleX Then
                    d = If(G1.ReverseX, Math.Log10(G1.Xmax) - Math.Log10(v), Math.Log10(v) - Math.Log10(G1.Xmin))
                Else
                    d = If(G1.ReverseX, G1.Xmax - v, v - G1.Xmin)
                End If
                Return CSng(Xo + d * G1.ScaleX)
            End Function
        Dim a As Single = Math.Min(f(x1), f(x2)), b As Single = Math.Max(f(x1), f(x2))
        Dim yl As Single = y + H * 0.75F, hd As Single = Math.Min(6, (b - a) / 3)
        g.DrawLine(MyPen, a, yl, b, yl)
        g.DrawLine(MyPen, a, yl, a + hd, yl - hd / 2) : g.DrawLine(MyPen, a, yl, a + hd, yl + hd / 2)
        g.DrawLine(MyPen, b, yl, b - hd, yl - hd / 2) : g.DrawLine(MyPen, b, yl, b - hd, yl + hd / 2)
        g.DrawLine(MyPen, a, y + H * 0.5F, a, y + H) : g.DrawLine(MyPen, b, y + H * 0.5F, b, y + H)
        Using sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Far}
            g.DrawString(S, MyFont, MyB, New RectangleF(a - 50, y - H, b - a + 100, H * 1.5F), sf)
        End Using
    End Sub
End Module
