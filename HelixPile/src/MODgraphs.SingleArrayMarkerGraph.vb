' Draws depth profiles on a GDI+ Graphics surface, placing each value horizontally from a zero
' axis X0 and each depth vertically by the graph's Y scale. Draw_NewSingleArrayMarkerGraph draws
' only markers for a one-dimensional value array, and can label its extreme values and the jumps
' where two neighbouring points share a depth. Draw_NewSinglePointGraph reads one column of a
' two-dimensional array, traces it as a path, and can fill or colour-shade the area against the
' axis, add arrows and markers, and label values the same way. Both work out X0 first and draw
' labels last, so text lies over the shapes. Each routine disposes only the pens, brushes and
' paths it creates itself.
Partial Module MODgraphs
    ''' <summary>
    ''' Point i pairs VAL(i) with Yval(i), so VAL needs at least as many entries as Yval, whose
    ''' upper bound limits every loop. Screen Y is mapped from MyG.Ymax when MyG.ReverseY is set and
    ''' from MyG.Ymin otherwise.
    ''' </summary>
    Public Sub Draw_NewSingleArrayMarkerGraph(ByRef g As Graphics, ByRef VAL() As Double, ByRef Yval() As Double, ByRef DIV As Double,
                                       ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings, ByRef SCLDraw As Double, ByRef Xplot As Double, Xo As Double, Yo As Double,
                                    ByRef Show_MinMaxB As Boolean, ByRef UnitS As String, ByRef MyFillBrush As System.Drawing.Brush, ByRef TurnValuesToPositive As Boolean,
                                    ByRef MyGS As GraphSetting, ByRef iRound As Integer, ByRef MyFont As Font, ByRef MyMarkStyle As Integer, ByRef MyMarkSize As Integer)
        Dim BlackPen = New Pen(Color.Black)
        Dim MyPen = MyDS.MyPen
        ' A width below 1 is raised to 1, e.g. 0 or 0.5 becomes 1.
        MyPen.Width = Math.Max(MyPen.Width, 1)
        Dim BlackBrush = New SolidBrush(Color.Black)
        Dim i As Integer, LimMaxY As Integer, LimMinY As Integer, s As Integer, s2 As Single, sAUX As String, sUnit As String
        Dim indexmax As Integer, valmax As Double, indexmin As Integer, valmin As Double
        Dim PtColorB, BlackFont As SolidBrush
        BlackFont = New SolidBrush(Color.Black)
        Dim MyLen As Double, X0 As Integer
        Dim scalX As Double = MyG.ScaleX
        Dim scalY As Double = MyG.ScaleY
        Dim vQa, vQ1, vQ2, vQ3, vQ4 As Integer
        Dim PtPen = New Pen(MyDS.ForeColor)
        PtPen.Width = 1
        PtPen.DashStyle = MyDS.MyPen.DashStyle
        ' Here screen Y is Yo + (Ymax - Yval) * scalY, e.g. Yo 40, Ymax 20, Yval 15 and scalY 10
        ' give 90.
        If MyG.ReverseY Then
            LimMinY = Yval.GetUpperBound(0)
            If Show_MinMaxB Then
                ' The search starts from 0 rather than the first value, so indexmax only moves for
                ' a positive value and indexmin only for a negative one. Ties keep the earliest
                ' index, and with no positive value indexmax stays 0.
                valmax = 0 : valmin = 0 : indexmin = 0 : indexmax = 0
                For i = 0 To LimMinY
                    If VAL(i) > valmax Then valmax = VAL(i) : indexmax = i
                    If VAL(i) < valmin Then valmin = VAL(i) : indexmin = i
                Next
            End If
            valmax /= DIV : valmin /= DIV
            ' X0 is the pixel column of the zero axis, e.g. Xo 50, Xplot 3, Xmin 1 and scalX 20
            ' give 90. Assigning to an Integer rounds to the nearest pixel, as it does for every
            ' vQ coordinate below.
            X0 = Xo + (Xplot - MyG.Xmin) * scalX
            If MyGS.CustomLocateZeroX Then X0 = MyGS.CustomLocation.X
            ' Any exception inside this block stops the rest of the drawing without being
            ' reported.
            Try
                vQ1 = X0 : vQ2 = s
                If MyDS.MarkStyle > 0 Then
                    For i = 0 To LimMinY
                        ' Example: X0 100, VAL 250, DIV 10 and SCLDraw 2 put the marker at 150; a
                        ' negative SCLDraw mirrors values to the left of the axis.
                        vQ1 = X0 + VAL(i) / DIV * SCLDraw
                        vQ2 = Yo + (MyG.Ymax - Yval(i)) * scalY
                        ' Marker width and height both come from MyMarkSize.
                        DrawMarkGR(g, MyMarkSize, MyMarkSize, vQ1, vQ2, MyDS)
                    Next
                End If
                If Show_MinMaxB Then
                    sUnit = UnitS
                    vQ4 = Yo + (MyG.Ymax - Yval(indexmin)) * scalY
                    vQ3 = X0 + VAL(indexmin) / DIV * SCLDraw
                    ' The minimum is labelled only when it is negative. The text is measured so
                    ' that its right edge ends 5 px left of the point.
                    If VAL(indexmin) < 0 Then
                        sAUX = Math.Round(VAL(indexmin) / DIV, iRound) & " " & sUnit
                        ' At the first point the label's top moves from 7 px to 14 px above the
                        ' point.
                        If indexmin = 0 Then vQ4 -= 7
                        ' Drops the minus sign, e.g. -12.346 with iRound 2 shows 12.35 followed by
                        ' the unit.
                        If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(indexmin) / DIV, iRound)) & " " & sUnit
                        MyLen = g.MeasureString(sAUX, MyFont).Width
                        g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 7)
                    End If

                    vQ4 = Yo + (MyG.Ymax - Yval(indexmax)) * scalY
                    vQ3 = X0 + VAL(indexmax) / DIV * SCLDraw
                    ' The maximum is labelled only when it is positive, normally 10 px right of
                    ' the point. With a negative SCLDraw the point lies left of the axis, so the
                    ' text is measured and set to its left like the minimum.
                    If VAL(indexmax) > 0 Then
                        If indexmax = 0 Then vQ4 -= 7
                        If SCLDraw < 0 Then
                            sAUX = Math.Round(VAL(indexmax) / DIV, iRound) & " " & sUnit
                            MyLen = g.MeasureString(sAUX, MyFont).Width
                            g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 7)
                        Else
                            g.DrawString(Math.Round(VAL(indexmax) / DIV, iRound) & " " & sUnit, MyFont, BlackFont, vQ3 + 10, vQ4 - 7)
                        End If
                    End If
                    ' Finds neighbours at the same depth (equal after rounding to 5 decimals) with
                    ' different values, which is a jump in the profile. Example: Yval 3.0, 3.0
                    ' with VAL 10, 40 labels 10 with its top 15 px above the depth and 40 with its
                    ' top 3 px below, so the two texts do not overlap.
                    For i = 0 To LimMinY - 1
                        vQa = i + 1
                        If Math.Round(Yval(i), 5) = Math.Round(Yval(vQa), 5) AndAlso VAL(i) <> VAL(vQa) Then
                            vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY
                            vQ3 = X0 + VAL(i) / DIV * SCLDraw
                            ' Zero values are skipped, as are the points already labelled as
                            ' minimum or maximum, so no value is labelled twice.
                            If VAL(i) <> 0 And Not i = indexmax And Not i = indexmin Then
                                sAUX = Math.Round(VAL(i) / DIV, iRound) & " " & sUnit
                                If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(i) / DIV, iRound)) & " " & sUnit
                                MyLen = g.MeasureString(sAUX, MyFont).Width
                                ' For a positive value, MyLen -10 turns the x into vQ3 + 5,
                                ' putting the text right of the point. A negative value's text
                                ' ends 5 px left of it.
                                If VAL(i) > 0 Then MyLen = -10
                                g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 15)
                            End If
                            vQ4 = Yo + (MyG.Ymax - Yval(vQa)) * scalY
                            ' The lower point is shifted 3 px further right, so positive text
                            ' there starts at vQ3 + 8.
                            vQ3 = X0 + VAL(vQa) / DIV * SCLDraw + 3
                            If VAL(vQa) <> 0 And Not vQa = indexmax And Not vQa = indexmin Then
                                sAUX = Math.Round(VAL(vQa) / DIV, iRound) & " " & sUnit
                                If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(vQa) / DIV, iRound)) & " " & sUnit
                                MyLen = g.MeasureString(sAUX, MyFont).Width
                                If VAL(vQa) > 0 Then MyLen = -10
                                g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 + 3)
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        Else
            ' Repeats the steps above, with depth mapped as Yo + (Yval - Ymin) * scalY, e.g. Yo
            ' 40, Ymin 0, Yval 15 and scalY 10 give 190. Here the extreme search also sits inside
            ' the Try.
            Try
                LimMinY = Yval.GetUpperBound(0)
                If Show_MinMaxB Then
                    valmax = 0 : valmin = 0 : indexmin = 0 : indexmax = 0
                    For i = 0 To LimMinY
                        If VAL(i) > valmax Then valmax = VAL(i) : indexmax = i
                        If VAL(i) < valmin Then valmin = VAL(i) : indexmin = i
                    Next
                End If
                valmax /= DIV : valmin /= DIV
                X0 = Xo + (Xplot - MyG.Xmin) * scalX
                If MyGS.CustomLocateZeroX Then X0 = MyGS.CustomLocation.X
                If MyDS.MarkStyle > 0 Then
                    For i = 0 To LimMinY
                        vQ1 = X0 + VAL(i) / DIV * SCLDraw
                        vQ2 = Yo + (Yval(i) - MyG.Ymin) * scalY
                        DrawMarkGR(g, MyMarkSize, MyMarkSize, vQ1, vQ2, MyDS)
                    Next
                End If
                If Show_MinMaxB Then
                    sUnit = UnitS
                    vQ4 = Yo + (Yval(indexmin) - MyG.Ymin) * scalY
                    vQ3 = X0 + VAL(indexmin) / DIV * SCLDraw
                    If VAL(indexmin) < 0 Then
                        sAUX = Math.Round(VAL(indexmin) / DIV, iRound) & " " & sUnit
                        If indexmin = 0 Then vQ4 -= 7
                        If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(indexmin) / DIV, iRound)) & " " & sUnit
                        MyLen = g.MeasureString(sAUX, MyFont).Width
                        g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 7)
                    End If

                    vQ4 = Yo + (Yval(indexmax) - MyG.Ymin) * scalY
                    vQ3 = X0 + VAL(indexmax) / DIV * SCLDraw
                    If VAL(indexmax) > 0 Then
                        If indexmax = 0 Then vQ4 -= 7
                        If SCLDraw < 0 Then
                            sAUX = Math.Round(VAL(indexmax) / DIV, iRound) & " " & sUnit
                            MyLen = g.MeasureString(sAUX, MyFont).Width
                            g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 7)
                        Else
                            g.DrawString(Math.Round(VAL(indexmax) / DIV, iRound) & " " & sUnit, MyFont, BlackFont, vQ3 + 10, vQ4 - 7)
                        End If
                    End If
                    For i = 0 To LimMinY - 1
                        vQa = i + 1
                        If Math.Round(Yval(i), 5) = Math.Round(Yval(vQa), 5) AndAlso VAL(i) <> VAL(vQa) Then
                            vQ4 = Yo + (Yval(i) - MyG.Ymin) * scalY
                            vQ3 = X0 + VAL(i) / DIV * SCLDraw
                            If VAL(i) <> 0 And Not i = indexmax And Not i = indexmin Then
                                sAUX = Math.Round(VAL(i) / DIV, iRound) & " " & sUnit
                                If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(i) / DIV, iRound)) & " " & sUnit
                                MyLen = g.MeasureString(sAUX, MyFont).Width
                                If VAL(i) > 0 Then MyLen = -10
                                g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 15)
                            End If
                            vQ4 = Yo + (Yval(vQa) - MyG.Ymin) * scalY
                            vQ3 = X0 + VAL(vQa) / DIV * SCLDraw + 3
                            If VAL(vQa) <> 0 And Not vQa = indexmax And Not vQa = indexmin Then
                                sAUX = Math.Round(VAL(vQa) / DIV, iRound) & " " & sUnit
                                If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(vQa) / DIV, iRound)) & " " & sUnit
                                MyLen = g.MeasureString(sAUX, MyFont).Width
                                If VAL(vQa) > 0 Then MyLen = -10
                                g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 + 3)
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End If
        ' MyPen, MyFont and MyFillBrush come from the caller and are left undisposed.
        BlackPen.Dispose() : BlackBrush.Dispose() : BlackFont.Dispose() : PtPen.Dispose()
    End Sub


    ''' <summary>
    ''' Draws column MyN of VAL, and only when MyG.ReverseY is True; otherwise nothing is drawn and
    ''' the local objects are just released. Type is ByRef and is overwritten below, so the caller
    ''' sees the fill mode chosen. Yval(1) is read, so at least two points are needed; with one
    ''' point the exception ends drawing inside the Try.
    ''' </summary>
    Public Sub Draw_NewSinglePointGraph(ByRef g As Graphics, MyN As Integer, ByRef VAL(,) As Double, ByRef Yval() As Double, ByRef DIV As Double,
                                       ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings, ByRef SCLDraw As Double, ByRef Xplot As Double, Xo As Double, Yo As Double,
                                    ByRef Show_MinMaxB As Boolean, ByRef UnitS As String, ByRef Type As Integer, ByRef MyFillBrush As System.Drawing.Brush, ByRef TurnValuesToPositive As Boolean,
                                      ByRef MyGS As GraphSetting, ByRef iRound As Integer, ByRef VALminR(,) As Double, ByRef VALmaxR(,) As Double, ByRef MyFont As Font)
        Dim BlackPen = New Pen(Color.Black)
        Dim BlackBrush = New SolidBrush(Color.Black)
        Dim i As Integer, c As Integer, LimMaxY As Integer, LimMinY As Integer, x As Integer, s As Integer, s2 As Single, sAUX As String, sUnit As String
        Dim indexmax As Integer, valmax As Double, indexmin As Integer, valmin As Double
        Dim PtColorB, BlackFont As SolidBrush
        BlackFont = New SolidBrush(Color.Black)
        Dim MyLen As Double, X0 As Integer, ValMaxGraph As Double
        Dim scalX As Double = MyG.ScaleX
        Dim scalY As Double = MyG.ScaleY
        Dim vQa, vQ1, vQ2, vQ3, vQ4 As Integer
        Dim PtPen = New Pen(MyDS.ForeColor)
        PtPen.Width = 1
        ' GP holds the curve, GPF the closed fill area, and GPFCLR one shaded band at a time in
        ' mode 3.
        Dim GP As New Drawing2D.GraphicsPath
        Dim GPF As New Drawing2D.GraphicsPath
        Dim GPFCLR As New Drawing2D.GraphicsPath
        If MyG.ReverseY Then
            LimMinY = Yval.GetUpperBound(0)
            If Show_MinMaxB Then
                valmax = 0 : valmin = 0 : indexmin = 0 : indexmax = 0
                For i = 0 To LimMinY
                    If VAL(i, MyN) > valmax Then valmax = VAL(i, MyN) : indexmax = i
                    If VAL(i, MyN) < valmin Then valmin = VAL(i, MyN) : indexmin = i
                Next
            End If
            X0 = Xo + (Xplot - MyG.Xmin) * scalX
            If MyGS.CustomLocateZeroX Then X0 = MyGS.CustomLocation.X
            GP.Reset()
            Try
                vQ1 = X0 : vQ2 = s
                i = 0
                ' After the loop, vQ1 and vQ2 hold the last point, and the fill cases start their
                ' closing edge from it.
                vQ2 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ1 = X0 + VAL(i, MyN) / DIV * SCLDraw
                i = 1
                vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ3 = X0 + VAL(i, MyN) / DIV * SCLDraw
                GP.AddLine(vQ1, vQ2, vQ3, vQ4)
                For i = 1 To LimMinY
                    vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ3 = X0 + VAL(i, MyN) / DIV * SCLDraw
                    GP.AddLine(vQ1, vQ2, vQ3, vQ4)
                    vQ1 = vQ3 : vQ2 = vQ4
                Next
                ' The mode is 0 when FillSeries is off. A caller's 3 is kept when FillSeries is
                ' on; otherwise the mode is 2 with UseLine and 1 without. So the Select below
                ' always takes one of its four cases.
                If Not MyDS.FillSeries Then
                    Type = 0
                Else
                    If Type <> 3 Then
                        If MyDS.UseLine Then Type = 2 Else Type = 1
                    End If
                End If
                Select Case Type
                    Case 0
                        ' Draws the axis segment from the deepest to the first depth with a 1 px
                        ' series-colour pen, then the curve with the series pen.
                        i = LimMinY
                        vQ2 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ1 = X0
                        i = 0
                        vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ3 = X0
                        g.DrawLine(PtPen, vQ1, vQ2, vQ3, vQ4)
                        g.DrawPath(MyDS.MyPen, GP)
                    Case 1
                        ' GPF becomes GP itself, so the closing edges are appended to the curve
                        ' path. This mode fills without stroking the curve outline.
                        GPF.Dispose()
                        GPF = GP
                        i = LimMinY
                        vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ3 = X0
                        ' The closing edge runs from the last point to the axis at the last depth,
                        ' then up the axis to the first depth. CloseFigure joins back to point 0.
                        GPF.AddLine(vQ1, vQ2, vQ3, vQ4)
                        vQ1 = vQ3 : vQ2 = vQ4
                        i = 0
                        vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ3 = X0
                        GPF.AddLine(vQ1, vQ2, vQ3, vQ4)
                        GPF.CloseFigure()
                        g.FillPath(MyFillBrush, GPF)
                        g.DrawLine(PtPen, vQ1, vQ2, vQ3, vQ4)
                    Case 2
                        ' Copies the curve into GPF unconnected, so GP stays open and can be
                        ' stroked after the fill with the line on top.
                        GPF.AddPath(GP, False)
                        i = LimMinY
                        vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ3 = X0
                        GPF.AddLine(vQ1, vQ2, vQ3, vQ4)
                        vQ1 = vQ3 : vQ2 = vQ4
                        i = 0
                        vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY : vQ3 = X0
                        GPF.AddLine(vQ1, vQ2, vQ3, vQ4)
                        GPF.CloseFigure()
                        g.FillPath(MyFillBrush, GPF)
                        g.DrawPath(MyDS.MyPen, GP)
                        g.DrawLine(PtPen, vQ1, vQ2, vQ3, vQ4)
                    Case 3
                        Dim percStr As Double
                        Dim colorStrsolid = New SolidBrush(Color.Blue)
                        ' Each interval from point i-1 to i becomes a band between the axis and
                        ' the curve, coloured from the value at its deeper end i. percStr is the
                        ' ratio of the value to VALmaxR for non-negative values or to VALminR for
                        ' negative ones, e.g. VAL 50 with VALmaxR 200 gives 0.25.
                        For i = 1 To LimMinY
                            percStr = 10
                            Try
                                If VAL(i, MyN) >= 0 Then
                                    If VALmaxR(i, MyN) = 0 Then Throw New Exception
                                    percStr = Math.Abs(VAL(i, MyN) / VALmaxR(i, MyN))
                                Else
                                    If VALminR(i, MyN) = 0 Then Throw New Exception
                                    percStr = Math.Abs(VAL(i, MyN) / VALminR(i, MyN))
                                End If
                            Catch ex As Exception
                                ' A zero reference throws to here: a zero value gives 0, and any
                                ' other value gives 10, the same as the default.
                                If VAL(i, MyN) = 0 Then
                                    percStr = 0
                                Else
                                    percStr = 10
                                End If
                            End Try
                            GPFCLR.Reset()
                            vQ2 = Yo + (MyG.Ymax - Yval(i - 1)) * scalY : vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY
                            vQ1 = X0 + VAL(i - 1, MyN) / DIV * SCLDraw : vQ3 = X0 + VAL(i, MyN) / DIV * SCLDraw
                            ' The band runs from the axis at the upper depth to point i-1, then to
                            ' point i, then to the axis at the lower depth, and is closed along
                            ' the axis.
                            GPFCLR.AddLine(X0, vQ2, vQ1, vQ2) : GPFCLR.AddLine(vQ1, vQ2, vQ3, vQ4) : GPFCLR.AddLine(vQ3, vQ4, X0, vQ4)
                            GPFCLR.CloseFigure()
                            ' One brush is recoloured for every band and disposed after the loop.
                            colorStrsolid.Color = interpolatedColor(percStr)
                            g.FillPath(colorStrsolid, GPFCLR)
                        Next
                        colorStrsolid.Dispose()
                End Select
                If MyDS.ShowArrows Then
                    ' The depth span in pixels sets the arrow count, one per 30 px, and vQa
                    ' becomes the index step, e.g. a 300 px span gives 10 arrows and 100 intervals
                    ' give a step of 10. A span under 45 px keeps vQa at 1, so the step becomes
                    ' LimMinY.
                    MyLen = Math.Abs((Yval(0) - Yval(LimMinY)) * scalY)
                    vQa = Math.Max(MyLen / 30, 1)
                    vQa = LimMinY / vQa
                    If vQa < 1 Then vQa = 1
                    If Not MyDS.ArrowsPointOut Then
                        ' Inward arrows start at the deepest index LimMinY and step upward, so the
                        ' deepest point is always a candidate. Each runs horizontally from the
                        ' curve point to the axis.
                        For i = LimMinY To 0 Step -vQa
                            ' Arrows are left out where |VAL / DIV * SCLDraw| is 12 or less.
                            If Math.Abs(VAL(i, MyN) / DIV * SCLDraw) > 12 Then
                                vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY
                                vQ3 = X0 + VAL(i, MyN) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, vQ3, vQ4, X0, vQ4, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next
                    Else
                        ' Outward arrows start at index 0 and run from the axis to the curve
                        ' point.
                        For i = 0 To LimMinY Step vQa
                            If Math.Abs(VAL(i, MyN) / DIV * SCLDraw) > 12 Then
                                vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY
                                vQ3 = X0 + VAL(i, MyN) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, X0, vQ4, vQ3, vQ4, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next
                    End If
                End If
                If MyDS.MarkStyle > 0 Then
                    For i = 0 To LimMinY
                        vQ1 = X0 + VAL(i, MyN) / DIV * SCLDraw
                        vQ2 = Yo + (MyG.Ymax - Yval(i)) * scalY
                        ' Here the marker size comes from MyDS.MarkSize rather than from a
                        ' parameter.
                        DrawMarkGR(g, MyDS.MarkSize, MyDS.MarkSize, vQ1, vQ2, MyDS)
                    Next
                End If
                ' Labels as in Draw_NewSingleArrayMarkerGraph, except that a label at index 0 is
                ' not raised further.
                If Show_MinMaxB Then
                    sUnit = UnitS
                    vQ4 = Yo + (MyG.Ymax - Yval(indexmin)) * scalY
                    vQ3 = X0 + VAL(indexmin, MyN) / DIV * SCLDraw
                    If VAL(indexmin, MyN) < 0 Then
                        sAUX = Math.Round(VAL(indexmin, MyN) / DIV, iRound) & " " & sUnit
                        '22.8.2023:
                        If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(indexmin, MyN) / DIV, iRound)) & " " & sUnit
                        MyLen = g.MeasureString(sAUX, MyFont).Width
                        g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 7)
                    End If

                    vQ4 = Yo + (MyG.Ymax - Yval(indexmax)) * scalY
                    vQ3 = X0 + VAL(indexmax, MyN) / DIV * SCLDraw
                    If VAL(indexmax, MyN) > 0 Then
                        If SCLDraw < 0 Then
                            sAUX = Math.Round(VAL(indexmax, MyN) / DIV, iRound) & " " & sUnit
                            MyLen = g.MeasureString(sAUX, MyFont).Width
                            g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 7)
                        Else
                            g.DrawString(Math.Round(VAL(indexmax, MyN) / DIV, iRound) & " " & sUnit, MyFont, BlackFont, vQ3 + 10, vQ4 - 7)
                        End If
                    End If
                    ' Jump labels follow the same placement as the first routine, reading column
                    ' MyN.
                    For i = 0 To LimMinY - 1
                        vQa = i + 1
                        If Math.Round(Yval(i), 5) = Math.Round(Yval(vQa), 5) AndAlso VAL(i, MyN) <> VAL(vQa, MyN) Then
                            vQ4 = Yo + (MyG.Ymax - Yval(i)) * scalY
                            vQ3 = X0 + VAL(i, MyN) / DIV * SCLDraw
                            If VAL(i, MyN) <> 0 And Not i = indexmax And Not i = indexmin Then
                                sAUX = Math.Round(VAL(i, MyN) / DIV, iRound) & " " & sUnit
                                '22.8.2023:
                                If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(i, MyN) / DIV, iRound)) & " " & sUnit
                                MyLen = g.MeasureString(sAUX, MyFont).Width
                                If VAL(i, MyN) > 0 Then MyLen = -10
                                g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 - 15)
                            End If
                            vQ4 = Yo + (MyG.Ymax - Yval(vQa)) * scalY
                            vQ3 = X0 + VAL(vQa, MyN) / DIV * SCLDraw + 3
                            If VAL(vQa, MyN) <> 0 And Not vQa = indexmax And Not vQa = indexmin Then
                                sAUX = Math.Round(VAL(vQa, MyN) / DIV, iRound) & " " & sUnit
                                '22.8.2023:
                                If TurnValuesToPositive Then sAUX = Math.Abs(Math.Round(VAL(vQa, MyN) / DIV, iRound)) & " " & sUnit
                                MyLen = g.MeasureString(sAUX, MyFont).Width
                                If VAL(vQa, MyN) > 0 Then MyLen = -10
                                g.DrawString(sAUX, MyFont, BlackFont, vQ3 - 5 - MyLen, vQ4 + 3)
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End If
        ' After mode 1, GPF and GP name the same object, so it is disposed through both names; the
        ' original GPF was already disposed in that case.
        GP.Dispose() : GPF.Dispose() : GPFCLR.Dispose()
        BlackPen.Dispose() : BlackBrush.Dispose() : BlackFont.Dispose() : PtPen.Dispose()
    End Sub



End Module
