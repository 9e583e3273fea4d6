' Draws chart axes and arrows onto a GDI+ Graphics surface. Each axis routine reads the range,
' scale, pen and tick options from a GraphSetting passed ByRef. It draws the axis line, then the
' title, then major ticks with numbers and minor ticks between them. Before numbering, a routine
' may widen the grid step and round the axis maximum up to a whole number of steps, writing the
' new step, maximum and scale back into the setting so code that draws with the same setting
' afterwards sees them. The two arrow routines stand alone and differ only in how the shaft end is
' given and where the head sits.
Imports System.Drawing.Imaging
Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting
Partial Module MODgraphs

    ''' <summary>
    ''' Horizontal axis whose title and numbers sit above Yo while the ticks point toward larger y.
    ''' Nothing is drawn when ReverseX is set; only the brush is released.
    ''' </summary>
    Public Sub DrawXAxis(ByRef g As Graphics, ByVal Xo As Double, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyFontTitle As Font, ByRef MyFont As Font, Optional ByVal iRound As Integer = 2, Optional ByVal HideStartEndNumbers As Boolean = False)
        Dim X1 As Integer, Y1 As Integer, X2 As Integer, Y2 As Integer
        Dim X, ScaleX, ScaleY As Double
        Dim MyBR As SolidBrush = New SolidBrush(Color.Black)
        Dim myPen As Pen
        Dim ixo, ixTemp As Integer, LL As Integer
        Dim tW As Integer
        Dim tH As Integer
        ' With no usable scale no position can be computed, so the brush is released here because
        ' the Dispose at the end is skipped by the early Return.
        If Double.IsNaN(MyG.ScaleX) Then MyBR.Dispose() : Return
        'Draws a horizitonal graph axis with ends at (Xo,yO) and (Xo+width,yo)
        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY
        myPen = MyG.XaxisPen
        If Not MyG.ReverseX Then
            X1 = Xo
            Y1 = Yo
            X2 = X1 + Math.Abs(MyG.Xmax - MyG.Xmin) * ScaleX
            Y2 = Yo

            ixo = Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY
            ixo = X1 + Math.Abs(MyG.Xmax - MyG.Xmin) * ScaleX

            g.DrawLine(myPen, X1, Y1, X2, Y2)
            tW = X2 - X1
            Try
                LL = g.MeasureString(MyG.Xtitle, MyFont).Width
                tH = g.MeasureString(MyG.Xtitle, MyFont).Height
                ' The fit test uses the width of the title in MyFont. If the title is wider than
                ' the axis, every space becomes a line break and the text block is raised by one
                ' more tH plus 4 px to make room for the extra lines.
                If LL > tW Then
                    Try
                        Dim mxTitle As String
                        mxTitle = MyG.Xtitle
                        mxTitle = mxTitle.Replace(" ", vbNewLine)
                        ' The title is centred by subtracting half its own measured width from the
                        ' axis midpoint.
                        g.DrawString(mxTitle, MyFontTitle, MyBR, (X1 + X2) / 2.0 - g.MeasureString(mxTitle, MyFontTitle).Width / 2, Y1 - 3 * tH - tH / 2 - 4)
                    Catch ex As Exception
                    End Try
                Else
                    g.DrawString(MyG.Xtitle, MyFontTitle, MyBR, (X1 + X2) / 2.0 - g.MeasureString(MyG.Xtitle, MyFontTitle).Width / 2, Y1 - 2 * tH - tH / 2)
                End If

            Catch ex As Exception
            End Try
            ixTemp = Xo
            ' Major ticks run TickSizeX pixels from the axis, and minor ticks (ixo) run half that
            ' length.
            Y2 = Yo + MyG.TickSizeX
            ixo = Yo + MyG.TickSizeX / 2
            'now draw the numbering
            Dim SMIN As Integer = g.MeasureString(MyG.Xmin.ToString, MyFont).Width
            Dim SMAX As Integer = g.MeasureString(MyG.Xmax.ToString, MyFont).Width
            ' The wider of the two end labels sets the smallest pixel gap allowed between
            ' neighbouring numbers.
            Dim MaxL As Integer = Math.Max(SMIN, SMAX)
            Dim DX As Integer = Math.Abs(MyG.MajorGridX * ScaleX)
            Dim DY As Integer = Math.Abs(MyG.MajorGridY * ScaleX)
            Dim I1 As Integer = 0
            ' Example: MaxL 30 and DX 10 become 20, then 40, so the loop stops after two passes
            ' with both grid steps multiplied by 4. The cap of three passes (a factor of 8 at
            ' most) also ends the loop when DX has rounded to 0, which doubling cannot raise.
            Do Until MaxL <= DX
                DX *= 2
                MyG.MajorGridX *= 2
                MyG.MinorGridX *= 2
                I1 += 1
                If I1 = 3 Then Exit Do
            Loop
            ' The end value is pushed out to the next whole number of grid steps from Xmin.
            ' Example: Xmin 0, Xmax 10 and MajorGridX 4 give 10/4 = 2.5, which is 0.5 short of 3, so 0.5
            ' * 4 = 2 is added and Xmax becomes 12. MyG is ByRef, so the caller sees this new
            ' Xmax, and the doubled grid steps as well; calling again works from the changed
            ' values.
            MyG.Xmax = (Math.Ceiling(Math.Round((MyG.Xmax - MyG.Xmin) / MyG.MajorGridX, 9)) - (MyG.Xmax - MyG.Xmin) / MyG.MajorGridX) * MyG.MajorGridX + MyG.Xmax
            If I1 > 0 Then
                ' The scale is recomputed from the fixed pixel width tW, so the axis keeps its
                ' drawn length while covering the new range. The pixel position of zero is then
                ' refreshed when CustomLocateZeroX is set.
                MyG.ScaleX = (tW) / (MyG.Xmax - MyG.Xmin)
                If MyG.CustomLocateZeroX Then MyG.CustomLocation.X = Xo + Math.Abs(MyG.Xmin) * MyG.ScaleX
                ScaleX = MyG.ScaleX
            End If
            ' tH now holds the label height plus 1, so numbers are drawn just clear of the axis
            ' line.
            tH = g.MeasureString(MyG.Xmax.ToString, MyFont).Height() + 1
            If HideStartEndNumbers = False Then
                ' The For bounds and step are read once at loop start. Each value maps to Xo + (X
                ' − Xmin)·ScaleX; for example Xo 40, Xmin 0, ScaleX 5 and X 4 give pixel 60.
                For X = MyG.Xmin To MyG.Xmax Step MyG.MajorGridX
                    ixTemp = Xo + (X - MyG.Xmin) * ScaleX
                    If MyG.UseMajorTickX Then g.DrawLine(myPen, ixTemp, Y1, ixTemp, Y2)
                    If MyG.UseMajorTickX Or MyG.UseMajorGridX Then
                        ' The value is rounded to iRound decimals and converted implicitly to
                        ' text; numbers start 5 px left of their tick.
                        Dim valuee As String = Math.Round(X, iRound)

                        g.DrawString(valuee, MyFont, MyBR, ixTemp - 5, Y1 - tH)
                    End If
                    ' Minor ticks fill only the space strictly between two majors. The X < Xmax
                    ' test stops them after the last major value.
                    If MyG.UseMinorTickX = True And X < MyG.Xmax Then
                        For xx = X + MyG.MinorGridX To X + MyG.MajorGridX - MyG.MinorGridX Step MyG.MinorGridX
                            ixTemp = Xo + (xx - MyG.Xmin) * ScaleX
                            g.DrawLine(myPen, ixTemp, Y1, ixTemp, ixo)
                        Next xx
                    End If
                Next X
            Else
                ' Starting one step in and stopping one step early leaves both ends without a tick
                ' or a number.
                For X = MyG.Xmin + MyG.MajorGridX To MyG.Xmax - MyG.MajorGridX Step MyG.MajorGridX
                    ixTemp = Xo + (X - MyG.Xmin) * ScaleX
                    If MyG.UseMajorTickX Then g.DrawLine(myPen, ixTemp, Y1, ixTemp, Y2)
                    If MyG.UseMajorTickX Or MyG.UseMajorGridX Then
                        Dim valuee As String = Math.Round(X, iRound)

                        g.DrawString(valuee, MyFont, MyBR, ixTemp - 5, Y1 - tH)
                    End If
                    If MyG.UseMinorTickX = True And X < MyG.Xmax Then
                        For xx = X + MyG.MinorGridX To X + MyG.MajorGridX - MyG.MinorGridX Step MyG.MinorGridX
                            ixTemp = Xo + (xx - MyG.Xmin) * ScaleX
                            g.DrawLine(myPen, ixTemp, Y1, ixTemp, ixo)
                        Next xx
                    End If
                Next X
            End If
            ' The baseline is drawn again from X1 to ixTemp, the last tick position the loops
            ' computed, or Xo if no loop ran.
            g.DrawLine(myPen, X1, Y1, ixTemp, Y1)
        End If

        MyBR.Dispose()
    End Sub

    ''' <summary>
    ''' Vertical axis running from Yo downward by (Ymax − Ymin)·ScaleY pixels. ReverseY decides
    ''' which end of the range sits at Yo.
    ''' </summary>
    Public Sub DrawYAxis(ByRef g As Graphics, ByVal Xo As Double, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByVal iRound As Integer)
        Dim X1 As Integer, Y1 As Integer, X2 As Integer, Y2 As Integer
        Dim X, ScaleY As Double
        Dim MyBR As SolidBrush = New SolidBrush(Color.Black)
        Dim myPen As Pen
        Dim ixo, YTemp As Integer, LL As Integer
        Dim tW As Integer
        'Draws a vertical graph axis with ends at (Xo,yO) and (Xo,yo+height)
        ScaleY = MyG.ScaleY
        myPen = MyG.XaxisPen

        ' In this branch Ymax maps to Yo at the top and Ymin to the bottom end.
        If MyG.ReverseY Then
            X1 = Xo
            Y1 = Yo

            X2 = Xo
            Y2 = Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY
            ixo = Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY
            X1 = Xo

            g.DrawLine(myPen, X1, Y1, X2, Y2)
            tW = Y2 - Y1


            Try
                LL = g.MeasureString(MyG.Ytitle, MyFont).Width
                ' The title is rotated, placed 20 px left of the axis and centred along its length
                ' by its measured width.
                DrawRotatedText(g, MyG.Ytitle, Math.PI / 2, Xo - 20, 0.5 * (Y2 + Y1) - g.MeasureString(MyG.Ytitle, MyFontTitle).Width / 2, MyFontTitle, MyBR)
            Catch ex As Exception
            End Try
            YTemp = Xo
            ' Ticks point to the right of the axis, with minor ticks half as long.
            X2 = Xo + MyG.TickSizeY
            ixo = Xo + MyG.TickSizeY / 2
            'now draw the numbering
            Dim SMIN As Integer = g.MeasureString(MyG.Ymin.ToString, MyFont).Height()
            Dim SMAX As Integer = g.MeasureString(MyG.Ymax.ToString, MyFont).Height()
            ' Label heights are compared with the pixel step here because numbers are stacked
            ' vertically.
            Dim MaxL As Integer = Math.Max(SMIN, SMAX)
            Dim DY As Integer = Math.Abs(MyG.MajorGridY * ScaleY)
            Dim I1 As Integer = 0
            Do Until MaxL <= DY
                DY *= 2
                MyG.MajorGridY *= 2
                MyG.MinorGridY *= 2
                I1 += 1
                If I1 = 3 Then Exit Do
            Loop
            MyG.Ymax = (Math.Ceiling(Math.Round((MyG.Ymax - MyG.Ymin) / MyG.MajorGridY, 9)) - (MyG.Ymax - MyG.Ymin) / MyG.MajorGridY) * MyG.MajorGridY + MyG.Ymax
            If I1 > 0 Then
                ' The scale is rebuilt from the fixed pixel height tW after Ymax has moved.
                MyG.ScaleY = (tW) / (MyG.Ymax - MyG.Ymin)
                If MyG.CustomLocateZeroX Then MyG.CustomLocation.X = Xo + Math.Abs(MyG.Xmin) * MyG.ScaleX
                ScaleY = MyG.ScaleY
            End If
            For X = MyG.Ymin To MyG.Ymax Step MyG.MajorGridY
                ' Example: Yo 50, Ymax 100, ScaleY 2 and X 25 give 50 + 75·2 = 200.
                YTemp = Yo + (MyG.Ymax - X) * ScaleY
                If MyG.UseMajorTickY Then g.DrawLine(myPen, X1, YTemp, X2, YTemp)
                If MyG.UseMajorTickY Or MyG.UseMajorGridY Then
                    Dim valuee As String = Math.Round(X, iRound)
                    ' Numbers are right-aligned 10 px left of the axis. Their width is measured
                    ' within a 50 px layout width.
                    g.DrawString(valuee, MyFont, MyBR, X1 - 10 - g.MeasureString(valuee, MyFont, 50).Width, YTemp - 5)
                End If
                If MyG.UseMinorTickY = True And X < MyG.Ymax Then
                    For xx = X + MyG.MinorGridY To X + MyG.MajorGridY - MyG.MinorGridY Step MyG.MinorGridY
                        YTemp = Yo + (MyG.Ymax - xx) * ScaleY
                        g.DrawLine(myPen, X1, YTemp, ixo, YTemp)
                    Next xx
                End If
            Next X


        Else
            ' In this branch Ymin maps to Yo and larger values lie further down the surface.
            X1 = Xo
            Y1 = Yo

            X2 = Xo
            Y2 = Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY
            ixo = Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY
            X1 = Xo

            g.DrawLine(myPen, X1, Y1, X2, Y2)
            tW = Y2 - Y1


            Try
                LL = g.MeasureString(MyG.Ytitle, MyFont).Width
                ' The title font is 3 points larger than MyFontTitle and is released once the text
                ' is drawn. The placement still uses the size measured with MyFontTitle.
                Dim sFnt As Font = New Font(MyFontTitle.FontFamily, MyFontTitle.Size + 3)
                Dim SS As SizeF = g.MeasureString(MyG.Ytitle, MyFontTitle)
                DrawRotatedText(g, MyG.Ytitle, 270.0, Xo - SS.Height, 0.5 * (Y2 + Y1) + SS.Width / 2, sFnt, MyBR)
                sFnt.Dispose()
            Catch ex As Exception
            End Try
            YTemp = Xo
            X2 = Xo + MyG.TickSizeY
            ixo = Xo + MyG.TickSizeY / 2
            'now draw the numbering
            Dim SMIN As Integer = g.MeasureString(MyG.Ymin.ToString, MyFont).Height()
            Dim SMAX As Integer = g.MeasureString(MyG.Ymax.ToString, MyFont).Height()
            Dim MaxL As Integer = Math.Max(SMIN, SMAX)
            Dim DY As Integer = Math.Abs(MyG.MajorGridY * ScaleY)
            Dim I1 As Integer = 0
            Do Until MaxL <= DY
                DY *= 2
                MyG.MajorGridY *= 2
                MyG.MinorGridY *= 2
                I1 += 1
                If I1 = 3 Then Exit Do
            Loop
            MyG.Ymax = (Math.Ceiling(Math.Round((MyG.Ymax - MyG.Ymin) / MyG.MajorGridY, 9)) - (MyG.Ymax - MyG.Ymin) / MyG.MajorGridY) * MyG.MajorGridY + MyG.Ymax
            If I1 > 0 Then
                MyG.ScaleY = (tW) / (MyG.Ymax - MyG.Ymin)
                If MyG.CustomLocateZeroX Then MyG.CustomLocation.X = Xo + Math.Abs(MyG.Xmin) * MyG.ScaleX
                ScaleY = MyG.ScaleY
            End If
            For X = MyG.Ymin To MyG.Ymax Step MyG.MajorGridY
                ' Example: Yo 50, Ymin 0, ScaleY 2 and X 25 give 50 + 25·2 = 100.
                YTemp = Yo + (X - MyG.Ymin) * ScaleY
                If MyG.UseMajorTickY Then g.DrawLine(myPen, X1, YTemp, X2, YTemp)
                If MyG.UseMajorTickY Or MyG.UseMajorGridY Then
                    Dim valuee As String = Math.Round(X, iRound)
                    Dim SS As SizeF = g.MeasureString(valuee, MyFont)

                    ' Each number ends a quarter of its text height to the left of the axis and is
                    ' raised 5 px to sit roughly level with its tick.
                    g.DrawString(valuee, MyFont, MyBR, X1 - SS.Height * 0.25 - SS.Width, YTemp - 5)
                End If
                If MyG.UseMinorTickY = True And X < MyG.Ymax Then
                    For xx = X + MyG.MinorGridY To X + MyG.MajorGridY - MyG.MinorGridY Step MyG.MinorGridY
                        YTemp = Yo + (xx - MyG.Ymin) * ScaleY
                        g.DrawLine(myPen, X1, YTemp, ixo, YTemp)
                    Next xx
                End If
            Next X
        End If


        MyBR.Dispose()
    End Sub

    ''' <summary>
    ''' Mirror of DrawXAxis for a bottom edge. The title and numbers go below Yo and the ticks point
    ''' toward smaller y. This routine has no NaN check and no option to hide the end numbers, and
    ''' it always rounds labels to 2 decimals.
    ''' </summary>
    Public Sub DrawXAxisBottom(ByRef g As Graphics, ByVal Xo As Double, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyFontTitle As Font, ByRef MyFont As Font)
        Dim X1 As Integer, Y1 As Integer, X2 As Integer, Y2 As Integer
        Dim X, ScaleX, ScaleY As Double
        Dim MyBR As SolidBrush = New SolidBrush(Color.Black)
        Dim myPen As Pen
        Dim ixo, ixTemp As Integer, LL As Integer
        Dim tW As Integer
        Dim tH As Integer
        'Draws a horizitonal graph axis with ends at (Xo,yO) and (Xo+width,yo)
        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY
        myPen = MyG.XaxisPen
        If Not MyG.ReverseX Then
            X1 = Xo
            Y1 = Yo
            X2 = X1 + Math.Abs(MyG.Xmax - MyG.Xmin) * ScaleX
            Y2 = Yo

            ixo = Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY
            ixo = X1 + Math.Abs(MyG.Xmax - MyG.Xmin) * ScaleX

            g.DrawLine(myPen, X1, Y1, X2, Y2)
            tW = X2 - X1
            Try
                LL = g.MeasureString(MyG.Xtitle, MyFont).Width
                tH = g.MeasureString(MyG.Xtitle, MyFont).Height
                If LL > tW Then
                    Try
                        Dim mxTitle As String
                        mxTitle = MyG.Xtitle
                        mxTitle = mxTitle.Replace(" ", vbNewLine)
                        g.DrawString(mxTitle, MyFontTitle, MyBR, (X1 + X2) / 2.0 - g.MeasureString(mxTitle, MyFontTitle).Width / 2, Y1 + tH + tH / 2 + 4)
                    Catch ex As Exception
                    End Try
                Else
                    g.DrawString(MyG.Xtitle, MyFontTitle, MyBR, (X1 + X2) / 2.0 - g.MeasureString(MyG.Xtitle, MyFontTitle).Width / 2, Y1 + tH + tH / 2)
                End If

            Catch ex As Exception
            End Try
            ixTemp = Xo
            ' Subtracting TickSizeX makes major ticks rise from the axis; minor ticks (ixo) rise
            ' half as far.
            Y2 = Yo - MyG.TickSizeX
            ixo = Yo - MyG.TickSizeX / 2
            'now draw the numbering
            Dim SMIN As Integer = g.MeasureString(MyG.Xmin.ToString, MyFont).Width
            Dim SMAX As Integer = g.MeasureString(MyG.Xmax.ToString, MyFont).Width
            Dim MaxL As Integer = Math.Max(SMIN, SMAX)
            Dim DX As Integer = Math.Abs(MyG.MajorGridX * ScaleX)
            Dim DY As Integer = Math.Abs(MyG.MajorGridY * ScaleX)
            Dim I1 As Integer = 0
            Do Until MaxL <= DX
                DX *= 2
                MyG.MajorGridX *= 2
                MyG.MinorGridX *= 2
                I1 += 1
                If I1 = 3 Then Exit Do
            Loop
            MyG.Xmax = (Math.Ceiling(Math.Round((MyG.Xmax - MyG.Xmin) / MyG.MajorGridX, 9)) - (MyG.Xmax - MyG.Xmin) / MyG.MajorGridX) * MyG.MajorGridX + MyG.Xmax
            If I1 > 0 Then
                MyG.ScaleX = (tW) / (MyG.Xmax - MyG.Xmin)
                If MyG.CustomLocateZeroX Then MyG.CustomLocation.X = Xo + Math.Abs(MyG.Xmin) * MyG.ScaleX
                ScaleX = MyG.ScaleX
            End If

            For X = MyG.Xmin To MyG.Xmax Step MyG.MajorGridX
                ixTemp = Xo + (X - MyG.Xmin) * ScaleX
                If MyG.UseMajorTickX Then g.DrawLine(myPen, ixTemp, Y1, ixTemp, Y2)
                If MyG.UseMajorTickX Or MyG.UseMajorGridX Then
                    Dim valuee As String = Math.Round(X, 2)

                    ' Numbers sit 5 px below the axis line.
                    g.DrawString(valuee, MyFont, MyBR, ixTemp - 5, Y1 + 5)
                End If
                If MyG.UseMinorTickX = True And X < MyG.Xmax Then
                    For xx = X + MyG.MinorGridX To X + MyG.MajorGridX - MyG.MinorGridX Step MyG.MinorGridX
                        ixTemp = Xo + (xx - MyG.Xmin) * ScaleX
                        g.DrawLine(myPen, ixTemp, Y1, ixTemp, ixo)
                    Next xx
                End If
            Next X
            ' As in DrawXAxis, the baseline is redrawn up to the last tick position computed.
            g.DrawLine(myPen, X1, Y1, ixTemp, Y1)
        End If

        MyBR.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a shaft from (x1, y1) to (x0, y0) with the head at (x0, y0); the optional label goes
    ''' beside (x1, y1). A zero-length arrow draws nothing. The pen is created and released here,
    ''' but the brush belongs to the caller.
    ''' </summary>
    Public Sub Draw_Arrow_FromTo(ByRef g As Graphics, ByRef x1 As Double, ByRef y1 As Double, ByRef x0 As Double, ByRef y0 As Double, ByRef VAL As String, ByRef ShowVAL As Boolean, ByRef MyCOL As Color, ByRef MyF As Font, ByRef MyBR As Brush)
        Dim ix0, iY0, ix1, iy1 As Integer
        Dim myPen As Pen = New Pen(MyCOL)
        Dim MyArrowSize As Double = 5
        If Math.Sqrt((x1 - x0) ^ 2 + (y1 - y0) ^ 2) > 0 Then

            ix1 = x1
            iy1 = y1
            iY0 = y0
            ix0 = x0
            g.DrawLine(myPen, ix1, iy1, ix0, iY0)
            ' Coordinates are rounded to whole pixels for the shaft, but the head is computed from
            ' the unrounded values.
            Dim TH0 As Double = FindAnglefromX(x0, y0, x1, y1)

            ' Each of the two barbs is 5 px long and turned 2π/3 (120°) either side of TH0.
            Dim THE1 As Double = TH0 + Math.PI * 2 / 3
            Dim iX1L As Integer = x0 + MyArrowSize * Math.Cos(THE1)
            Dim iY1L As Integer = y0 + MyArrowSize * Math.Sin(THE1)
            Dim THE2 As Double = TH0 - Math.PI * 2 / 3
            Dim iX2L As Integer = x0 + MyArrowSize * Math.Cos(THE2)
            Dim iY2L As Integer = y0 + MyArrowSize * Math.Sin(THE2)
            g.DrawLine(myPen, ix0, iY0, iX1L, iY1L)
            g.DrawLine(myPen, ix0, iY0, iX2L, iY2L)

            If ShowVAL Then
                g.DrawString(VAL, MyF, MyBR, ix1 + 3, iy1 - 12)
            End If
        End If

        myPen.Dispose()
    End Sub
    ''' <summary>
    ''' Draws an arrow of length L from (x0, y0) at angle THETArad, with the head and optional label
    ''' at the far end. The pen is supplied by the caller, and a black brush is made here for the
    ''' label.
    ''' </summary>
    Public Sub Draw_Arrow_From(ByRef g As Graphics, ByRef MyArrowSize As Integer, ByRef x0 As Double, ByRef y0 As Double, ByRef L As Double, ByRef THETArad As Double, ByRef VAL As String, ByRef ShowVAL As Boolean, ByRef MyPen As Pen, ByRef MyF As Font)
        Dim ix0, iY0, ix1, iy1 As Integer
        Dim x1, y1, THE1, THE2 As Double
        Dim iX1L, iY1L, iX2L, iY2L As Integer
        Dim MyBR As SolidBrush = New SolidBrush(Color.Black)
        x1 = x0 + L * Math.Cos(THETArad)
        ' Y is subtracted because screen y grows downward, so a positive angle points up. Example:
        ' L 10 and THETArad π/2 put the tip at (x0, y0 − 10).
        y1 = y0 - L * Math.Sin(THETArad)
        ' A zero or negative length draws nothing, even though the end point has already been
        ' computed.
        If L > 0 Then

            ix1 = x1
            iy1 = y1
            iY0 = y0
            ix0 = x0
            g.DrawLine(MyPen, ix1, iy1, ix0, iY0)
            ' The angle is taken with the end points in the opposite order to Draw_Arrow_FromTo,
            ' matching the head being drawn at (x1, y1) here.
            Dim TH0 As Double = FindAnglefromX(x1, y1, x0, y0)

            ' Each barb is MyArrowSize pixels long and turned 2π/3 either side of TH0 from the
            ' tip.
            THE1 = TH0 + Math.PI * 2 / 3
            iX1L = x1 + MyArrowSize * Math.Cos(THE1)
            iY1L = y1 + MyArrowSize * Math.Sin(THE1)
            THE2 = TH0 - Math.PI * 2 / 3
            iX2L = x1 + MyArrowSize * Math.Cos(THE2)
            iY2L = y1 + MyArrowSize * Math.Sin(THE2)
            g.DrawLine(MyPen, ix1, iy1, iX1L, iY1L)
            g.DrawLine(MyPen, ix1, iy1, iX2L, iY2L)
            If ShowVAL = True Then
                g.DrawString(VAL, MyF, MyBR, ix1 + 3, iy1 - 12)
            End If
        End If
        ' Only the brush made here is released; MyPen stays with the caller.
        MyBR.Dispose()
    End Sub

End Module
