' Draws one data series as a horizontal profile. Each VAL entry is divided by DIV, scaled by
' SCLDraw, and plotted as a pixel offset from a vertical baseline, at the height given by the
' matching Yval entry. The method first finds the largest positive and most negative values, then
' builds a polyline path and optionally fills the area between it and the baseline. It then
' overlays arrows, markers and value labels in that order, so later items paint over earlier ones.
' The two halves of the If differ only in how Yval maps to a pixel row.
Imports System.Windows.Forms.DataVisualization.Charting
Imports HelixPile.MODgraphs


Partial Module MODgraphs

    ''' <summary>
    ''' Yval sets the point count through its upper bound, so VAL needs at least as many entries.
    ''' The min/max scan runs before the Try, so a shorter VAL raises out of the method. Type is
    ''' recomputed from FillSeries and UseLine before use, and because it is ByRef the caller sees
    ''' the recomputed value.
    ''' </summary>
    Sub Draw_NewSingleArrayGraph(ByRef g As Graphics, ByRef VAL() As Double, ByRef Yval() As Double, ByRef DIV As Double, ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings, ByRef SCLDraw As Double, ByRef Xplot As Double, Xo As Double, Yo As Double, ByRef Show_MinMaxB As Boolean, ByRef UnitS As String, ByRef Type As Integer, ByRef MyFillBrush As Brush, ByRef TurnValuesToPositive As Boolean, ByRef MyGS As GraphSetting, ByRef iRound As Integer, ByRef MyFont As Font)

        Dim xp, yp, xp1, yp1, yf, Xbase As Integer
        Dim myPen As New Pen(Color.Black)
        ' Pen is a reference type, so MyPen1 is the series' own pen. Raising its width to at least
        ' 1 pixel therefore changes MyDS.MyPen for this drawing and any later one.
        Dim MyPen1 As Pen = MyDS.MyPen
        MyPen1.Width = Math.Max(MyPen1.Width, 1)

        Dim Mybrush As New SolidBrush(Color.Black)
        Dim i, j, ib, Nmin, iskip As Integer
        Dim MyBrushG As New SolidBrush(Color.Black)
        Dim xx As Double

        Dim SXo As Double = MyG.ScaleX
        Dim SYo As Double = MyG.ScaleY
        Dim ImaxY As Integer
        Dim ImaxVal As Integer

        Dim MaxVAL As Double
        Dim MinVAL As Double
        Dim Xtext As String
        Dim StrVal As String

        ' The baseline is drawn with this one-pixel pen in the series fore colour and the series
        ' dash style, so it stays thin whatever width the series line has.
        Dim MyGraphPen As New Pen(MyDS.ForeColor)
        MyGraphPen.Width = 1
        MyGraphPen.DashStyle = MyDS.MyPen.DashStyle
        Dim MyPath As New Drawing2D.GraphicsPath
        Dim MyPath_Filled As New Drawing2D.GraphicsPath
        Dim MyPathMino As New Drawing2D.GraphicsPath


        ' Here a row is Yo + (Ymax - Yval) * SYo. For example, Yo = 50, Ymax = 10, Yval = 4 and
        ' SYo = 20 give row 170, so larger Yval values sit higher on screen when SYo is positive.
        If MyG.ReverseY = True Then


            ib = Yval.GetUpperBound(0)
            ' Both extremes start at 0, so ImaxVal moves only if some value is above zero and
            ' ImaxY only if some value is below zero; otherwise each stays at index 0. For VAL =
            ' {0, 5, -3, 8}, ImaxVal becomes 3 and ImaxY becomes 2.
            If Show_MinMaxB Then
                MaxVAL = 0
                MinVAL = 0
                ImaxVal = 0
                ImaxY = 0
                For i = 0 To ib
                    If VAL(i) > MaxVAL Then
                        MaxVAL = VAL(i)
                        ImaxVal = i
                    End If
                    If VAL(i) < MinVAL Then
                        MinVAL = VAL(i)
                        ImaxY = i
                    End If
                Next
            End If

            MaxVAL /= DIV
            MinVAL /= DIV


            ' Xbase is the pixel column of Xplot on the graph's X scale: Xo = 40, Xplot = 2, Xmin
            ' = 0 and SXo = 30 give 100. A custom zero location replaces it with a fixed column.
            ' Assigning to the Integer variables rounds every coordinate to whole pixels.
            Xbase = Xo + (Xplot - MyG.Xmin) * SXo
            If MyGS.CustomLocateZeroX = True Then Xbase = MyGS.CustomLocation.X
            MyPath.Reset()
            ' Points 0 and 1 are read directly, so a series with a single entry raises on Yval(1).
            ' The empty Catch then ends drawing for this branch with nothing shown.
            Try
                xp = Xbase
                yp = yf

                i = 0
                yp = Yo + (MyG.Ymax - Yval(i)) * SYo
                ' The horizontal offset is VAL / DIV * SCLDraw pixels from the baseline. With
                ' Xbase = 200, VAL = 50, DIV = 10 and SCLDraw = 4, the point lands at column 220.
                ' A negative SCLDraw mirrors the profile to the left.
                xp = Xbase + VAL(i) / DIV * SCLDraw

                i = 1
                yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                xp1 = Xbase + VAL(i) / DIV * SCLDraw
                MyPath.AddLine(xp, yp, xp1, yp1)

                ' The loop starts at 1 with xp and yp still holding point 0. After it, they hold
                ' the last point, which the fill cases use as the starting corner of the closing
                ' edges.
                For i = 1 To ib
                    yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                    xp1 = Xbase + VAL(i) / DIV * SCLDraw
                    MyPath.AddLine(xp, yp, xp1, yp1)
                    xp = xp1
                    yp = yp1
                Next
                ' FillSeries chooses between outline only (0) and a fill. UseLine then chooses
                ' between fill only (1) and fill plus outline (2), so the Type the caller passed
                ' does not select the case.
                If MyDS.FillSeries = False Then Type = 0
                If (MyDS.FillSeries = True) Then
                    If MyDS.UseLine = True Then Type = 2
                    If MyDS.UseLine = False Then Type = 1
                End If

                Select Case Type
                    ' Only the outline is stroked, and only when UseLine is set.
                    Case 0
                        i = ib
                        yp = Yo + (MyG.Ymax - Yval(i)) * SYo
                        xp = Xbase
                        i = 0
                        yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                        xp1 = Xbase
                        If MyDS.UseLine = True Then g.DrawPath(MyDS.MyPen, MyPath)
                    Case 1
                        ' MyPath_Filled now refers to MyPath itself, so the closing edges are
                        ' added to the outline path. No outline is stroked from it afterwards in
                        ' this case.
                        MyPath_Filled.Dispose()
                        MyPath_Filled = MyPath
                        i = ib
                        yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                        xp1 = Xbase
                        ' The added edges run from the last point across to the baseline at the
                        ' last row, then along the baseline to the first point's row. CloseFigure
                        ' joins that back to point 0, so the area between curve and baseline is
                        ' filled.
                        MyPath_Filled.AddLine(xp, yp, xp1, yp1)
                        xp = xp1
                        yp = yp1
                        i = 0
                        yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                        xp1 = Xbase
                        MyPath_Filled.AddLine(xp, yp, xp1, yp1)
                        MyPath_Filled.CloseFigure()
                        g.FillPath(MyFillBrush, MyPath_Filled)
                        ' After the second edge, xp and yp hold the baseline at the last row and
                        ' xp1 and yp1 hold it at the first row, so only the baseline segment is
                        ' drawn with the thin pen.
                        g.DrawLine(MyGraphPen, xp, yp, xp1, yp1)
                    Case 2
                        ' The outline is copied into a separate path, starting its own figure
                        ' because connect is False. The closing edges therefore reach only the
                        ' filled shape, and MyPath is stroked without them, on top of the fill.
                        MyPath_Filled.AddPath(MyPath, False)
                        i = ib
                        yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                        xp1 = Xbase
                        MyPath_Filled.AddLine(xp, yp, xp1, yp1)
                        xp = xp1
                        yp = yp1
                        i = 0
                        yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                        xp1 = Xbase
                        MyPath_Filled.AddLine(xp, yp, xp1, yp1)
                        MyPath_Filled.CloseFigure()
                        g.FillPath(MyFillBrush, MyPath_Filled)
                        g.DrawPath(MyDS.MyPen, MyPath)
                        g.DrawLine(MyGraphPen, xp, yp, xp1, yp1)
                    Case 3
                        'Nothing (do not draw line or fill)
                End Select

                If MyDS.ShowArrows = True Then
                    ' Spacing aims at about one arrow per 30 pixels of vertical extent. D0 = 300
                    ' and ib = 100 give 10 arrows, a step of CInt(100 / 10) = 10, and indices 0,
                    ' 10, …, 100. D0 below 45 pixels yields one arrow wanted, so the step equals
                    ' ib and only the two end points get arrows.
                    Dim D0 As Double = Math.Abs((Yval(0) - Yval(ib)) * SYo)
                    iskip = Math.Max(CInt(D0 / 30), 1)
                    iskip = CInt(ib / CDbl(iskip))
                    ' This keeps the step at least 1 when more arrows are wanted than ib allows.
                    ' For example, ib = 2 with 10 wanted gives CInt(0.2) = 0.
                    iskip = Math.Max(iskip, 1)

                    ' The inward loop walks down from the last point and passes the data point as
                    ' the first coordinate pair and the baseline as the second; the outward loop
                    ' walks up and swaps the pairs. Offsets of 12 pixels or less get no arrow. The
                    ' far end is reached only when ib is a multiple of the step.
                    If MyDS.ArrowsPointOut = False Then
                        For i = ib To 0 Step -iskip
                            If Math.Abs(VAL(i) / DIV * SCLDraw) > 12 Then
                                yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                                xp1 = Xbase + VAL(i) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, xp1, yp1, Xbase, yp1, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next
                    Else
                        For i = 0 To ib Step iskip
                            If Math.Abs(VAL(i) / DIV * SCLDraw) > 12 Then
                                yp1 = Yo + (MyG.Ymax - Yval(i)) * SYo
                                xp1 = Xbase + VAL(i) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, Xbase, yp1, xp1, yp1, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next
                    End If
                End If

                ' A marker goes on every data point, after the fill and arrows, so markers sit on
                ' top.
                If MyDS.MarkStyle > 0 Then
                    For i = 0 To ib
                        xp = Xbase + VAL(i) / DIV * SCLDraw
                        yp = Yo + (MyG.Ymax - Yval(i)) * SYo
                        DrawMarkGR(g, MyDS.MarkSize, MyDS.MarkSize, xp, yp, MyDS)
                    Next
                End If

                ' Label text is the value divided by DIV, rounded to iRound decimals by
                ' Math.Round's default round-half-to-even rule, then a space and UnitS. The number
                ' is formatted with the current culture.
                If Show_MinMaxB = True Then
                    StrVal = UnitS
                    yp = Yo + (MyG.Ymax - Yval(ImaxY)) * SYo
                    xp = Xbase + VAL(ImaxY) / DIV * SCLDraw
                    ' The minimum is labelled only when it is negative. Its text is right-aligned
                    ' 5 pixels left of the point by subtracting the measured width, and at index 0
                    ' it is raised a further 7 pixels. TurnValuesToPositive removes the sign from
                    ' the text only.
                    If VAL(ImaxY) < 0 Then
                        Xtext = Math.Round(VAL(ImaxY) / DIV, iRound) & " " & StrVal
                        If ImaxY = 0 Then yp -= 7
                        If TurnValuesToPositive = True Then Xtext = Math.Abs(Math.Round(VAL(ImaxY) / DIV, iRound)) & " " & StrVal
                        xx = g.MeasureString(Xtext, MyFont).Width
                        g.DrawString(Xtext, MyFont, MyBrushG, xp - 5 - xx, yp - 7)
                    End If

                    yp = Yo + (MyG.Ymax - Yval(ImaxVal)) * SYo
                    xp = Xbase + VAL(ImaxVal) / DIV * SCLDraw
                    If VAL(ImaxVal) > 0 Then
                        If ImaxVal = 0 Then yp -= 7
                        ' The positive maximum is labelled 10 pixels to the right when SCLDraw is
                        ' not negative, and right-aligned to the left when it is. The negative
                        ' minimum above is always placed to the left.
                        If SCLDraw >= 0 Then
                            g.DrawString(Math.Round(VAL(ImaxVal) / DIV, iRound) & " " & StrVal, MyFont, MyBrushG, xp + 10, yp - 7)
                        Else
                            Xtext = Math.Round(VAL(ImaxVal) / DIV, iRound) & " " & StrVal
                            xx = g.MeasureString(Xtext, MyFont).Width
                            g.DrawString(Xtext, MyFont, MyBrushG, xp - 5 - xx, yp - 7)
                        End If
                    End If
                    ' Neighbours with equal heights but different values mark a jump at one
                    ' height, and both sides are labelled: the first 15 pixels above the row, the
                    ' second 3 pixels below and 3 pixels further right. Zero values and indices
                    ' already labelled as extremes are skipped. Since ImaxY stays 0 when nothing
                    ' is negative, index 0 is then never labelled here.
                    Nmin = ib - 1
                    For i = 0 To Nmin
                        j = i + 1
                        If Math.Round(Yval(i), 5) = Math.Round(Yval(j), 5) Then
                            If VAL(i) <> VAL(j) Then
                                yp = Yo + (MyG.Ymax - Yval(i)) * SYo
                                xp = Xbase + VAL(i) / DIV * SCLDraw
                                If VAL(i) <> 0 And i <> ImaxVal And i <> ImaxY Then
                                    Xtext = Math.Round(VAL(i) / DIV, iRound) & " " & StrVal
                                    If TurnValuesToPositive = True Then Xtext = Math.Abs(Math.Round(VAL(i) / DIV, iRound)) & " " & StrVal
                                    xx = g.MeasureString(Xtext, MyFont).Width
                                    ' Setting xx to -10 turns xp - 5 - xx into xp + 5, so positive
                                    ' values are written right of the point and negative ones end
                                    ' 5 pixels left of it. For example, Yval = {0, 2, 2, 5} and
                                    ' VAL = {0, 10, 6, 20} give ImaxVal 3, so 10 is written above
                                    ' at xp + 5 and 6 below at its own xp + 8.
                                    If VAL(i) > 0 Then xx = -10
                                    g.DrawString(Xtext, MyFont, MyBrushG, xp - 5 - xx, yp - 15)
                                End If

                                yp = Yo + (MyG.Ymax - Yval(j)) * SYo
                                xp = Xbase + VAL(j) / DIV * SCLDraw + 3
                                If VAL(j) <> 0 And j <> ImaxVal And j <> ImaxY Then
                                    Xtext = Math.Round(VAL(j) / DIV, iRound) & " " & StrVal
                                    If TurnValuesToPositive = True Then Xtext = Math.Abs(Math.Round(VAL(j) / DIV, iRound)) & " " & StrVal
                                    xx = g.MeasureString(Xtext, MyFont).Width
                                    If VAL(j) > 0 Then xx = -10
                                    g.DrawString(Xtext, MyFont, MyBrushG, xp - 5 - xx, yp + 3)
                                End If
                            End If
                        End If
                    Next
                End If

            Catch exc As Exception
            End Try


        Else
            ' This branch repeats the steps above, but rows are measured from Ymin: Yo + (Yval -
            ' Ymin) * SYo. So Yo = 50, Ymin = 0, Yval = 4 and SYo = 20 give row 130, and larger
            ' Yval values sit lower on screen when SYo is positive.
            ib = Yval.GetUpperBound(0)
            If Show_MinMaxB Then
                MaxVAL = 0
                MinVAL = 0
                ImaxVal = 0
                ImaxY = 0
                For i = 0 To ib
                    If VAL(i) > MaxVAL Then
                        MaxVAL = VAL(i)
                        ImaxVal = i
                    End If
                    If VAL(i) < MinVAL Then
                        MinVAL = VAL(i)
                        ImaxY = i
                    End If
                Next
            End If

            MaxVAL /= DIV
            MinVAL /= DIV

            Xbase = Xo + (Xplot - MyG.Xmin) * SXo
            If MyGS.CustomLocateZeroX = True Then Xbase = MyGS.CustomLocation.X
            MyPath.Reset()
            Try
                xp = Xbase
                yp = yf

                i = 0
                yp = Yo + (Yval(i) - MyG.Ymin) * SYo
                xp = Xbase + VAL(i) / DIV * SCLDraw

                i = 1
                yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                xp1 = Xbase + VAL(i) / DIV * SCLDraw
                MyPath.AddLine(xp, yp, xp1, yp1)

                For i = 1 To ib
                    yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                    xp1 = Xbase + VAL(i) / DIV * SCLDraw
                    MyPath.AddLine(xp, yp, xp1, yp1)
                    xp = xp1
                    yp = yp1
                Next
                If MyDS.FillSeries = False Then Type = 0
                If (MyDS.FillSeries = True) Then
                    If MyDS.UseLine = True Then Type = 2
                    If MyDS.UseLine = False Then Type = 1
                End If

                Select Case Type
                    Case 0
                        i = ib
                        yp = Yo + (Yval(i) - MyG.Ymin) * SYo
                        xp = Xbase
                        i = 0
                        yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                        xp1 = Xbase
                        If MyDS.UseLine = True Then g.DrawPath(MyDS.MyPen, MyPath)
                    ' As in the other branch, the outline path itself receives the closing edges,
                    ' so this case strokes only the baseline afterwards.
                    Case 1
                        MyPath_Filled.Dispose()
                        MyPath_Filled = MyPath
                        i = ib
                        yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                        xp1 = Xbase
                        MyPath_Filled.AddLine(xp, yp, xp1, yp1)
                        xp = xp1
                        yp = yp1
                        i = 0
                        yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                        xp1 = Xbase
                        MyPath_Filled.AddLine(xp, yp, xp1, yp1)
                        MyPath_Filled.CloseFigure()
                        g.FillPath(MyFillBrush, MyPath_Filled)
                        g.DrawLine(MyGraphPen, xp, yp, xp1, yp1)
                    Case 2
                        MyPath_Filled.AddPath(MyPath, False)
                        i = ib
                        yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                        xp1 = Xbase
                        MyPath_Filled.AddLine(xp, yp, xp1, yp1)
                        xp = xp1
                        yp = yp1
                        i = 0
                        yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                        xp1 = Xbase
                        MyPath_Filled.AddLine(xp, yp, xp1, yp1)
                        MyPath_Filled.CloseFigure()
                        g.FillPath(MyFillBrush, MyPath_Filled)
                        g.DrawPath(MyDS.MyPen, MyPath)
                        g.DrawLine(MyGraphPen, xp, yp, xp1, yp1)
                    Case 3
                        'Nothing (do not draw line or fill)
                End Select


                ' Arrow count, step and the 12-pixel cut-off follow the same arithmetic as the
                ' ReverseY branch; only the row formula differs.
                If MyDS.ShowArrows = True Then
                    Dim D0 As Double = Math.Abs((Yval(0) - Yval(ib)) * SYo)
                    iskip = Math.Max(CInt(D0 / 30), 1)
                    iskip = CInt(ib / CDbl(iskip))
                    iskip = Math.Max(iskip, 1)

                    If MyDS.ArrowsPointOut = False Then
                        For i = ib To 0 Step -iskip
                            If Math.Abs(VAL(i) / DIV * SCLDraw) > 12 Then
                                yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                                xp1 = Xbase + VAL(i) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, xp1, yp1, Xbase, yp1, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next
                    Else
                        For i = 0 To ib Step iskip
                            If Math.Abs(VAL(i) / DIV * SCLDraw) > 12 Then
                                yp1 = Yo + (Yval(i) - MyG.Ymin) * SYo
                                xp1 = Xbase + VAL(i) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, Xbase, yp1, xp1, yp1, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next
                    End If
                End If

                If MyDS.MarkStyle > 0 Then
                    For i = 0 To ib
                        xp = Xbase + VAL(i) / DIV * SCLDraw
                        yp = Yo + (Yval(i) - MyG.Ymin) * SYo
                        DrawMarkGR(g, MyDS.MarkSize, MyDS.MarkSize, xp, yp, MyDS)
                    Next
                End If

                If Show_MinMaxB = True Then
                    StrVal = UnitS
                    yp = Yo + (Yval(ImaxY) - MyG.Ymin) * SYo
                    xp = Xbase + VAL(ImaxY) / DIV * SCLDraw
                    If VAL(ImaxY) < 0 Then
                        Xtext = Math.Round(VAL(ImaxY) / DIV, iRound) & " " & StrVal
                        If ImaxY = 0 Then yp -= 7
                        If TurnValuesToPositive = True Then Xtext = Math.Abs(Math.Round(VAL(ImaxY) / DIV, iRound)) & " " & StrVal
                        xx = g.MeasureString(Xtext, MyFont).Width
                        g.DrawString(Xtext, MyFont, MyBrushG, xp - 5 - xx, yp - 7)
                    End If

                    yp = Yo + (Yval(ImaxVal) - MyG.Ymin) * SYo
                    xp = Xbase + VAL(ImaxVal) / DIV * SCLDraw
                    If VAL(ImaxVal) > 0 Then
                        If ImaxVal = 0 Then yp -= 7
                        If SCLDraw >= 0 Then
                            g.DrawString(Math.Round(VAL(ImaxVal) / DIV, iRound) & " " & StrVal, MyFont, MyBrushG, xp + 10, yp - 7)
                        Else
                            Xtext = Math.Round(VAL(ImaxVal) / DIV, iRound) & " " & StrVal
                            xx = g.MeasureString(Xtext, MyFont).Width
                            g.DrawString(Xtext, MyFont, MyBrushG, xp - 5 - xx, yp - 7)
                        End If
                    End If
                    Nmin = ib - 1
                    For i = 0 To Nmin
                        j = i + 1
                        ' Heights are compared after rounding to 5 decimals, so Yval entries that
                        ' differ only by floating-point noise still count as one level and produce
                        ' a jump label.
                        If Math.Round(Yval(i), 5) = Math.Round(Yval(j), 5) Then
                            If VAL(i) <> VAL(j) Then
                                yp = Yo + (Yval(i) - MyG.Ymin) * SYo
                                xp = Xbase + VAL(i) / DIV * SCLDraw
                                If VAL(i) <> 0 And i <> ImaxVal And i <> ImaxY Then
                                    Xtext = Math.Round(VAL(i) / DIV, iRound) & " " & StrVal
                                    If TurnValuesToPositive = True Then Xtext = Math.Abs(Math.Round(VAL(i) / DIV, iRound)) & " " & StrVal
                                    xx = g.MeasureString(Xtext, MyFont).Width
                                    If VAL(i) > 0 Then xx = -10
                                    g.DrawString(Xtext, MyFont, MyBrushG, xp - 5 - xx, yp - 15)
                                End If

                                yp = Yo + (Yval(j) - MyG.Ymin) * SYo
                                xp = Xbase + VAL(j) / DIV * SCLDraw + 3
                                If VAL(j) <> 0 And j <> ImaxVal And j <> ImaxY Then
                                    Xtext = Math.Round(VAL(j) / DIV, iRound) & " " & StrVal
                                    If TurnValuesToPositive = True Then Xtext = Math.Abs(Math.Round(VAL(j) / DIV, iRound)) & " " & StrVal
                                    xx = g.MeasureString(Xtext, MyFont).Width
                                    If VAL(j) > 0 Then xx = -10
                                    g.DrawString(Xtext, MyFont, MyBrushG, xp - 5 - xx, yp + 3)
                                End If
                            End If
                        End If
                    Next
                End If

            Catch exc As Exception
            End Try

        End If

        ' Disposal runs after either branch even when the Try swallowed an exception. After case
        ' 1, MyPath and MyPath_Filled are the same object, and a second Dispose on a GraphicsPath
        ' does nothing. MyFillBrush, MyFont and the series pen belong to the caller and are left
        ' alive.
        myPen.Dispose()
        Mybrush.Dispose()
        MyBrushG.Dispose()
        MyGraphPen.Dispose()
        MyPath.Dispose()
        MyPath_Filled.Dispose()
        MyPathMino.Dispose()

    End Sub


End Module
