Partial Module MODgraphs
    ''' <summary>
    ''' Draw_NewSinglePointGraph whose extreme labels (when Show_MinMaxB) look only at points 0 to
    ''' MaxAboveI, e.g. the points above the excavation level; MaxAboveI below 0 takes every point.
    ''' The diagram itself is drawn in full; labels follow the sibling's style (the largest value
    ''' right of its point, the most negative left of it).
    ''' </summary>
    Public Sub Draw_NewSinglePointGraph_WithMaxAboveI(ByRef g As Graphics, ByVal MyN As Integer, ByRef VAL(,) As Double, ByRef Yval() As Double, ByRef DIV As Double,
                                                      ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings, ByRef SCLDraw As Double, ByRef Xplot As Double,
                                                      ByVal Xo As Double, ByVal Yo As Double, ByRef Show_MinMaxB As Boolean, ByRef UnitS As String, ByRef Type As Integer,
                                                      ByRef MyFillBrush As Brush, ByRef TurnValuesToPositive As Boolean, ByRef MyGS As GraphSetting, ByRef iRound As Integer,
                                                      ByRef MyFont As Font, ByVal MaxAboveI As Integer)
        Dim Ny As Integer = Yval.GetUpperBound(0)
        Dim skip(VAL.GetUpperBound(0), VAL.GetUpperBound(1)) As Boolean
        Draw_NewSinglePointGraph(g, MyN, VAL, Yval, DIV, MyG, MyDS, SCLDraw, Xplot, Xo, Yo, False, UnitS, Type, MyFillBrush, TurnValuesToPositive, MyGS, iRound, VAL, VAL, MyFont, False, skip)
        If Not Show_MinMaxB OrElse Not MyG.ReverseY OrElse DIV = 0 Then Return
        Dim last As Integer = If(MaxAboveI < 0, Ny, Math.Min(MaxAboveI, Ny))
        Dim iMax As Integer = -1, iMin As Integer = -1
        For yy As Integer = 0 To last
            If VAL(yy, MyN) > 0 AndAlso (iMax < 0 OrElse VAL(yy, MyN) > VAL(iMax, MyN)) Then iMax = yy
            If VAL(yy, MyN) < 0 AndAlso (iMin < 0 OrElse VAL(yy, MyN) < VAL(iMin, MyN)) Then iMin = yy
        Next
        Dim sx1 As Double = If(MyGS.CustomLocateZeroX, MyGS.CustomLocation.X, Xo + (Xplot - MyG.Xmin) * MyG.ScaleX)
        For Each k As Integer In {iMax, iMin}
            If k < 0 Then Continue For
            Dim v As Double = Math.Round(VAL(k, MyN) / DIV, iRound)
            Dim s As String = If(TurnValuesToPositive, Math.Abs(v), v) & " " & UnitS
            Dim x2 As Single = CSng(sx1 + VAL(k, MyN) / DIV * SCLDraw), y2 As Single = CSng(Yo + (MyG.Ymax - Yval(k)) * MyG.ScaleY - 7)
            Dim onRight As Boolean = (VAL(k, MyN) > 0) = (SCLDraw >= 0)
            g.DrawString(s, MyFont, Brushes.Black, If(onRight, x2 + 10, x2 - 5 - g.MeasureString(s, MyFont).Width), y2)
        Next
    End Sub
End Module
