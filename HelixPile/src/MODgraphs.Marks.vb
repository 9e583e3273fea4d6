Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Module MODgraphs
    ''' <summary>
    ''' Draws a point mark centred at X, Y. Styles: 0 none, 1 square, 2 circle, 3 triangle, 4 diamond,
    ''' 5 plus, 6 cross; higher styles repeat 1 to 6. The shape is filled with MyBrush when Filled and a
    ''' brush is given, outlined with MyPen (black by default), and added to GRP for hit detection.
    ''' </summary>
    Public Sub DrawSimpleMark(ByVal g As Graphics, ByVal X As Single, ByVal Y As Single, Optional ByVal MarkStyle As Integer = 1,
                              Optional ByVal Filled As Boolean = True, Optional ByVal MarkSize As Integer = 5, Optional ByVal MyPen As Pen = Nothing,
                              Optional ByVal MyBrush As Brush = Nothing, Optional ByVal GRP As GraphicsPath = Nothing)
        If MarkStyle <= 0 Then Exit Sub
        If MyPen Is Nothing Then MyPen = Pens.Black
        Dim h As Single = MarkSize / 2.0F
        Using P As New GraphicsPath
            Select Case (MarkStyle - 1) Mod 6 + 1
                Case 1 : P.AddRectangle(New RectangleF(X - h, Y - h, MarkSize, MarkSize))
                Case 2 : P.AddEllipse(X - h, Y - h, MarkSize, MarkSize)
                Case 3 : P.AddPolygon({New PointF(X, Y - h), New PointF(X + h, Y + h), New PointF(X - h, Y + h)})
                Case 4 : P.AddPolygon({New PointF(X, Y - h), New PointF(X + h, Y), New PointF(X, Y + h), New PointF(X - h, Y)})
                Case 5 : P.AddLine(X - h, Y, X + h, Y) : P.StartFigure() : P.AddLine(X, Y - h, X, Y + h)
                Case 6 : P.AddLine(X - h, Y - h, X + h, Y + h) : P.StartFigure() : P.AddLine(X - h, Y + h, X + h, Y - h)
            End Select
            If g IsNot Nothing Then
                If Filled AndAlso MyBrush IsNot Nothing Then g.FillPath(MyBrush, P)
                g.DrawPath(MyPen, P)
            End If
            If GRP IsNot Nothing Then GRP.AddPath(P, False)
        End Using
    End Sub

    ''' <summary>Draws the series' mark (style, pen, fill brush when UseBackColor) of size W at X, Y.</summary>
    Public Sub DrawMarkGR(ByVal g As Graphics, ByVal W As Integer, ByVal H As Integer, ByVal X As Single, ByVal Y As Single, ByVal DS As DataSeriesSettings)
        DrawSimpleMark(g, X, Y, DS.MarkStyle, DS.UseBackColor, Math.Max(W, H), DS.MyPen, DS.MyFillBrush)
    End Sub

    ''' <summary>Draws the series' mark at its own MarkSize.</summary>
    Public Sub DrawMark(ByVal g As Graphics, ByVal X As Single, ByVal Y As Single, ByVal DS As DataSeriesSettings)
        DrawMarkGR(g, DS.MarkSize, DS.MarkSize, X, Y, DS)
    End Sub
End Module
