' Frame, grid and labels of a graph whose X axis is logarithmic (base 10).
Partial Module MODgraphs
    ''' <summary>
    ''' Draws the axes of a log-X graph with its top-left corner at (Xo, Yo) and returns the scales
    ''' DrawDataSeriesGR uses for it: ScaleX pixels per decade from log10(Xmin) (0 when Xmin is
    ''' below 10) to log10(Xmax) over MyWidth - Xo - XSP, and ScaleY over MyHeight - Yo - YSP (Y
    ''' grows down from Ymax when ReverseY, else up from Ymin). Auto-scaled values are also stored
    ''' in MyG. Decades get major grid lines and labels, 2 to 9 minor lines; Y uses MajorGridY and
    ''' MinorGridY.
    ''' </summary>
    Public Sub DrawAxes_Xlog(ByRef g As Graphics, ByRef ScaleX As Double, ByRef ScaleY As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting,
                             ByVal MyWidth As Integer, ByVal MyHeight As Integer, ByVal XSP As Integer, ByVal YSP As Integer)
        If MyG.Xmax <= 0 OrElse MyG.Ymax = MyG.Ymin Then Return
        Dim x0 As Double = If(MyG.Xmin >= 10, Math.Log10(MyG.Xmin), 0)
        Dim xFrom As Double = Math.Max(MyG.Xmin, 10 ^ x0)
        If MyG.UseAutoScaleX OrElse ScaleX <= 0 Then ScaleX = (MyWidth - Xo - XSP) / (Math.Log10(MyG.Xmax) - x0) : MyG.ScaleX = ScaleX
        If MyG.UseAutoScaleY OrElse ScaleY = 0 Then
            ScaleY = If(MyG.ReverseY, (MyHeight - Yo - YSP) / Math.Abs(MyG.Ymax - MyG.Ymin), -(Yo - YSP) / Math.Abs(MyG.Ymax - MyG.Ymin))
            MyG.ScaleY = ScaleY
        End If
        Dim G1 As GraphSetting = MyG, sx As Double = ScaleX, sy As Double = ScaleY
        Dim px As Func(Of Double, Single) = Function(v As Double) CSng(Xo + (Math.Log10(v) - x0) * sx)
        Dim py As Func(Of Double, Single) = Function(v As Double) CSng(If(G1.ReverseY, Yo + (G1.Ymax - v) * sy, Yo + (v - G1.Ymin) * sy))
        Dim xL As Single = px(xFrom), xR As Single = px(MyG.Xmax), yT As Single = py(MyG.Ymax), yB As Single = py(MyG.Ymin)
        Dim f As Font = MyFontSmall
        ' X: decades and their 2..9 subdivisions
        For d As Integer = CInt(Math.Floor(Math.Log10(xFrom))) To CInt(Math.Ceiling(Math.Log10(MyG.Xmax)))
            For k As Integer = 1 To 9
                Dim v As Double = k * 10 ^ d
                If v < xFrom * 0.999999 OrElse v > MyG.Xmax * 1.000001 Then Continue For
                Dim x As Single = px(v)
                If k = 1 Then
                    If MyG.UseMajorGridX Then g.DrawLine(If(MyG.MajorGridPenX, Pens.Black), x, yT, x, yB)
                    Dim s As String = v.ToString("0.###E+0")
                    If d >= 0 AndAlso d <= 6 Then s = v.ToString("0")
                    g.DrawString(s, f, Brushes.Black, x - g.MeasureString(s, f).Width / 2, Math.Max(yT, yB) + 3)
                ElseIf MyG.UseMinorGridX Then
                    g.DrawLine(If(MyG.MinorGridPenX, Pens.Gray), x, yT, x, yB)
                End If
            Next
        Next
        ' Y: minor then major lines with labels
        If MyG.UseMinorGridY AndAlso MyG.MinorGridY > 0 Then
            For v As Double = MyG.Ymin To MyG.Ymax + MyG.MinorGridY / 1000 Step MyG.MinorGridY
                g.DrawLine(If(MyG.MinorGridPenY, Pens.Gray), xL, py(v), xR, py(v))
            Next
        End If
        If MyG.MajorGridY > 0 Then
            For v As Double = MyG.Ymin To MyG.Ymax + MyG.MajorGridY / 1000 Step MyG.MajorGridY
                If MyG.UseMajorGridY Then g.DrawLine(If(MyG.MajorGridPenY, Pens.Black), xL, py(v), xR, py(v))
                Dim s As String = Math.Round(v, 3).ToString
                g.DrawString(s, f, Brushes.Black, xL - g.MeasureString(s, f).Width - 4, py(v) - f.GetHeight(g) / 2)
            Next
        End If
        ' frame and titles
        g.DrawLine(If(MyG.XaxisPen, Pens.Black), xL, Math.Max(yT, yB), xR, Math.Max(yT, yB))
        g.DrawLine(If(MyG.YaxisPen, Pens.Black), xL, yT, xL, yB)
        g.DrawRectangle(Pens.Black, xL, Math.Min(yT, yB), xR - xL, Math.Abs(yB - yT))
        If MyG.Xtitle <> "" Then g.DrawString(MyG.Xtitle, MyFontMedium, Brushes.Black, (xL + xR) / 2 - g.MeasureString(MyG.Xtitle, MyFontMedium).Width / 2, Math.Max(yT, yB) + f.GetHeight(g) + 6)
        If MyG.Ytitle <> "" Then RotateStringCentered(g, MyG.Ytitle, -90, xL - 45, (yT + yB) / 2, MyFontMedium)
    End Sub
End Module
