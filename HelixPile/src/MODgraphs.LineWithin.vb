' Straight lines and tables of report graphs.
Partial Module MODgraphs
    ''' <summary>
    ''' Draws y = Intercept + Slope x (graph units; e.g. a failure envelope tau = c + sigma tan(phi)) with the series pen,
    ''' clipped to the axis ranges of MyG; pixels follow the axes drawn at (Xo, Yo): Xo + (x - Xmin) ScaleX and
    ''' Yo + (y - Ymin) ScaleY, measured from Xmax / Ymax instead when the axis is reversed.
    ''' </summary>
    Public Sub DrawLineWithinGraphLimits(ByRef g As Graphics, ByVal Width As Integer, ByVal Height As Integer, ByRef MyG As GraphSetting,
                                         ByVal Slope As Double, ByVal Intercept As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByVal MyDS As DataSeriesSettings)
        Dim x1 As Double = MyG.Xmin, x2 As Double = MyG.Xmax
        If Slope <> 0 Then
            ' x range in which the line stays between Ymin and Ymax
            Dim xa As Double = (MyG.Ymin - Intercept) / Slope, xb As Double = (MyG.Ymax - Intercept) / Slope
            x1 = Math.Max(x1, Math.Min(xa, xb)) : x2 = Math.Min(x2, Math.Max(xa, xb))
        ElseIf Intercept < MyG.Ymin OrElse Intercept > MyG.Ymax Then
            Exit Sub
        End If
        If x2 <= x1 Then Exit Sub
        Dim X0 As Double = If(MyG.ReverseX, MyG.Xmax, MyG.Xmin), sx As Double = If(MyG.ReverseX, -1, 1) * MyG.ScaleX
        Dim Y0 As Double = If(MyG.ReverseY, MyG.Ymax, MyG.Ymin), sy As Double = If(MyG.ReverseY, -1, 1) * MyG.ScaleY
        Dim P As Pen = If(MyDS.MyPen, Pens.Black)
        g.DrawLine(P, CSng(Xo + (x1 - X0) * sx), CSng(Yo + (Intercept + Slope * x1 - Y0) * sy),
                      CSng(Xo + (x2 - X0) * sx), CSng(Yo + (Intercept + Slope * x2 - Y0) * sy))
    End Sub

    ''' <summary>
    ''' Report table on a Graphics or a print page (DrawTableGR with Arial FontSize, header fill light grey) whose rows
    ''' 0..LastHeaderRow are headers; returns the height it took, so callers add it to their Y.
    ''' </summary>
    Public Function DrawTableP(ByRef target As Object, ByVal DrawLines As Boolean, ByVal FirstCol As Integer, ByVal LastRowHint As Integer, ByVal LastHeaderRow As Integer,
                               ByVal Xo As Integer, ByVal Yo As Integer, ByRef Cells(,) As String, ByVal ShowTitle As Boolean, ByVal Title As String, ByVal FontSize As Integer) As Integer
        Dim g As Graphics = TryCast(target, Graphics)
        If g Is Nothing AndAlso TypeOf target Is Printing.PrintPageEventArgs Then g = CType(target, Printing.PrintPageEventArgs).Graphics
        If g Is Nothing Then Return 0
        Dim f As New Font("Arial", Math.Max(FontSize, 6)), tf As New Font("Arial", Math.Max(FontSize, 6) + 1, FontStyle.Bold)
        Return DrawTableGR(g, DrawLines, FirstCol, LastRowHint, LastHeaderRow, Xo, Yo, Cells, ShowTitle, Title, FontSize, 0, tf, f, True, Color.LightGray) - Yo
    End Function
End Module
