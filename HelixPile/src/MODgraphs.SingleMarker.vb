Imports System.Drawing.Drawing2D

Partial Module MODgraphs
    ''' <summary>
    ''' Marks one point (VAL, Yval) of a curve plotted as Draw_NewSingleArrayGraph plots it (X0 + VAL/DIV*SCLDraw, Y from
    ''' the graph's Y range), with dashed guide lines to the zero line and to the top/bottom axis, and with ShowLabel the
    ''' text MyLabel followed by the two values (iRound decimals, units UnitS and UnitY) beside the mark.
    ''' LabelSide 0 writes the text right of the mark, otherwise left of it.
    ''' </summary>
    Public Sub Draw_NewSingleMarker(ByRef g As Graphics, ByVal VAL As Double, ByVal Yval As Double, ByVal DIV As Double,
                                    ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings, ByVal SCLDraw As Double, ByVal Xplot As Double, ByVal Xo As Double, ByVal Yo As Double,
                                    ByVal TurnValuesToPositive As Boolean, ByVal UnitS As String, ByVal LabelSide As Integer, ByVal UnitY As String,
                                    ByRef MyGS As GraphSetting, ByVal iRound As Integer, ByRef MyFont As Font, ByVal ShowLabel As Boolean, Optional ByVal MyLabel As String = "")
        Try
            If DIV = 0 Then DIV = 1
            Dim X0 As Double = Xo + (Xplot - MyG.Xmin) * MyG.ScaleX
            If MyGS.CustomLocateZeroX Then X0 = MyGS.CustomLocation.X
            Dim x As Single = CSng(X0 + VAL / DIV * SCLDraw)
            Dim y, yAxis As Single
            If MyG.ReverseY Then
                y = CSng(Yo + (MyG.Ymax - Yval) * MyG.ScaleY) : yAxis = CSng(Yo)
            Else
                y = CSng(Yo + (Yval - MyG.Ymin) * MyG.ScaleY) : yAxis = CSng(Yo)
            End If
            Using P As New Pen(MyDS.ForeColor, 1)
                P.DashStyle = DashStyle.Dash
                g.DrawLine(P, CSng(X0), y, x, y)
                g.DrawLine(P, x, yAxis, x, y)
            End Using
            DrawMarkGR(g, Math.Max(MyDS.MarkSize, 5), Math.Max(MyDS.MarkSize, 5), x, y, MyDS)
            If Not ShowLabel Then Exit Sub
            Dim v As Double = Math.Round(VAL / DIV, iRound)
            If TurnValuesToPositive Then v = Math.Abs(v)
            Dim s As String = MyLabel & v & " " & UnitS & ", " & Math.Round(Yval, iRound) & " " & UnitY
            Dim sz As SizeF = g.MeasureString(s, MyFont)
            Using B As New SolidBrush(MyDS.ForeColor)
                g.DrawString(s, MyFont, B, If(LabelSide = 0, x + 5, x - 5 - sz.Width), y - sz.Height / 2)
            End Using
        Catch ex As Exception
        End Try
    End Sub
End Module
