' Draws line charts with GDI+ onto a supplied Graphics: a caption box, a data series, and axes
' with ticks, grid lines and labels. DrawGraphAxesGR and DrawDataSeriesGR read the same
' GraphSetting. When auto-scaling is on, each one recomputes pixels per unit from the plot size,
' using its own margins, and writes the result back into that setting, so whichever runs last
' decides the stored scale. Both map a value to a pixel as the origin plus the offset from the
' axis minimum (or maximum when reversed) times the scale, rounded to a whole pixel.
' DrawStringRectangle works on its own: it fits and aligns one string inside a rectangle.
Imports Microsoft.VisualBasic.Logging

Imports System.Reflection
Imports System.Runtime.CompilerServices

Imports DEEPEX.GraphicsModels
Imports ZedGraph

Imports DeepExLinkCsharp.EKTbase.RichTextControl
Imports DeepExLinkCsharp.MMCcpt

Imports DeepExLinkCsharp
Imports DeepExLinkCsharp.MMCcpt.ground

Partial Module MODgraphs
    ''' <summary>
    ''' Fits SS inside the box X,Y,W,H and aligns it. ALL_X and ALL_Y take -1 (left/top), 0 (centre)
    ''' or 1 (right/bottom). None of the ByRef arguments is assigned.
    ''' </summary>
    Public Sub DrawStringRectangle(ByRef g As Graphics, ByRef SS As String, ByRef X As Integer, ByRef Y As Integer, ByRef H As Integer, ByRef W As Integer, ByRef ALL_X As Integer, ByRef ALL_Y As Integer,
                                   ByRef DrawBox As Boolean, ByRef MyF As Font, ByRef MyB As Brush, ByRef MyP As Pen, ByRef FillBox As Boolean, ByRef MyFillBR As Brush)
        Dim Wstring As Integer
        Dim Lstring As Integer = SS.Length
        Dim XS, YS As Integer
        Dim FactorH As Double
        Dim Size As SizeF
        Dim Str As String = SS
        ' If measuring fails, a message box is shown and Size keeps its default. The loop below
        ' measures again anyway before the width is used.
        Try
            Size = g.MeasureString(Str, MyF)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Wstring = Size.Width

        ' Removes one character per pass until the measured width leaves at least 5 px of the box
        ' free. Left and centre alignment drop the last character. Right alignment drops the first
        ' character, so the visible end of the text is the part kept.
        Do
            If Wstring > W - 5 Then
                Select Case ALL_X
                    Case -1
                        Lstring = Lstring - 1
                        Str = Str.Substring(0, Lstring)
                    Case 0
                        Lstring = Lstring - 1
                        Str = Str.Substring(0, Lstring)
                    Case 1
                        Lstring = Lstring - 1
                        ' Lstring has already been decreased, so starting at index 1 with this
                        ' length takes everything except the first character.
                        Str = Str.Substring(1, Lstring)
                End Select
            End If
            Size = g.MeasureString(Str, MyF)
            Wstring = Size.Width
        Loop While Wstring > W - 5

        ' Horizontal placement keeps a 2 px margin for left and right alignment. Example: X=10,
        ' W=100 and a 40 px string centre to XS = 10 + 50 - 20 = 40.
        Select Case ALL_X
            Case -1
                XS = X + 2
            Case 0
                XS = X + W / 2 - Wstring / 2
            Case 1
                XS = X + W - Wstring - 2
        End Select


        ' Vertical placement uses the measured line height in the same way. Top and bottom
        ' alignment keep a 2 px margin, and centring puts half the height on each side of the box
        ' middle.
        FactorH = Size.Height
        Select Case ALL_Y
            Case -1
                YS = Y + 2
            Case 0
                YS = Y + H / 2 - FactorH / 2
            Case 1
                YS = Y + H - 2 - FactorH
        End Select

        ' The fill is painted before the text and the border after it, so the background never
        ' covers the string and the frame stays visible on top.
        If FillBox Then
            g.FillRectangle(MyFillBR, X, Y, W, H)
        End If
        g.DrawString(Str, MyF, MyB, XS, YS)
        If DrawBox Then
            g.DrawRectangle(MyP, X, Y, W, H)
        End If

    End Sub

    ''' <summary>
    ''' Plots points 0 to nData of Xval and Yval as a polyline, with optional marks and value
    ''' labels, so both arrays need at least nData + 1 elements. XSP and YSP are the pixel margins
    ''' used when auto-scaling.
    ''' </summary>
    Public Sub DrawDataSeriesGR(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer,
                              ByVal Xo As Double, ByVal Yo As Double, ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting,
                              ByRef Xval() As Double, ByRef Yval() As Double, ByVal nData As Integer, ByRef XSP As Integer,
                              ByRef YSP As Integer, ByRef MyFont As Font)

        Dim i, xS, yS, xE, yE As Integer
        Dim MyP As Pen
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim dirX, dirY As Integer
        Dim Xmin, Ymin As Double
        Dim str As String
        Dim SolidFont As New SolidBrush(Color.Black)
        ' On a log X axis, positions are measured from log10(Xmin) when Xmin is at least 10 and
        ' from 0 otherwise. For example, Xmin = 5 puts the value 1 at Xo.
        Dim X0LogX As Double = 0

        If MyG.Xmin >= 10 Then
            X0LogX = Math.Log(MyG.Xmin, 10)
        End If


        Try
            If MyG.UseAutoScaleX Then
                ' Pixels per unit across the free width. Example: MyWidth 600, Xo 60, XSP 40 and
                ' range 0 to 100 give 500 / 100 = 5 px per unit. In log mode it is pixels per
                ' decade: Xmin 10 and Xmax 1000 give 500 / (3 - 1) = 250.
                ScaleX = (MyWidth - Xo - XSP) / Math.Abs(MyG.Xmax - MyG.Xmin)
                If MyG.LogScaleX Then
                    ScaleX = (MyWidth - Xo - XSP) / (Math.Log(MyG.Xmax, 10) - X0LogX)
                End If

                MyG.ScaleX = ScaleX
            End If
            If MyG.UseAutoScaleY Then
                ' With ReverseY, Yo is the top of the plot and the scale is positive, so rows grow
                ' downward. Otherwise Yo is the bottom line and the scale is negative, so larger
                ' values move up. Example: Yo 400, YSP 50 and range 35 give -10 px per unit.
                If MyG.ReverseY Then
                    ScaleY = (MyHeight - Yo - YSP) / Math.Abs(MyG.Ymax - MyG.Ymin)
                Else
                    ScaleY = -(Yo - YSP) / Math.Abs(MyG.Ymax - MyG.Ymin)
                End If

                MyG.ScaleY = ScaleY
            End If

            ' A reversed axis measures from its maximum with direction -1, so the pixel is Xo +
            ' (Xmax - x) * ScaleX and Xmax lands on the origin.
            If MyG.ReverseX = False Then
                dirX = 1
                Xmin = MyG.Xmin
            Else
                dirX = -1
                Xmin = MyG.Xmax
            End If
            ' Together with the scale sign above, both Y modes put larger values higher on screen.
            ' ReverseY places Ymax at Yo, while the normal mode places Ymin at Yo.
            If MyG.ReverseY = False Then
                dirY = 1
                Ymin = MyG.Ymin
            Else
                dirY = -1
                Ymin = MyG.Ymax
            End If

            MyP = MyD.MyPen
            ' Point 0 is the start of the polyline. The loops below begin at index 1 and carry the
            ' previous end point forward as the next start.
            xS = Xo + (Xval(0) - Xmin) * dirX * ScaleX
            If MyG.LogScaleX Then
                xS = Xo + (Math.Log(Xval(0), 10) - X0LogX) * dirX * ScaleX
            End If

            yS = Yo + (Yval(0) - Ymin) * dirY * ScaleY
            ' The choice between these branches only changes how X is mapped. Y is linear in both.
            If MyG.LogScaleX = False Then
                ' MarkStyle 0 draws lines only, and a positive value also draws a mark at every
                ' point. A negative value draws no line, only the labels.
                If MyD.MarkStyle = 0 Then
                    For i = 1 To nData
                        xE = Xo + (Xval(i) - Xmin) * dirX * ScaleX
                        yE = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        g.DrawLine(MyP, xS, yS, xE, yE)
                        xS = xE
                        yS = yE
                    Next i
                End If


                If MyD.MarkStyle > 0 Then
                    ' The first point gets its mark here because the loop only marks end points.
                    DrawMarkGR(g, MyWidth, MyHeight, xS, yS, MyD)
                    For i = 1 To nData
                        xE = Xo + (Xval(i) - Xmin) * dirX * ScaleX
                        yE = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        g.DrawLine(MyP, xS, yS, xE, yE)
                        DrawMarkGR(g, MyWidth, MyHeight, xE, yE, MyD)
                        xS = xE
                        yS = yE
                    Next i
                End If

                ' Labels are rounded to 2 decimals and drawn 20 px left of and 15 px above each
                ' point. With both flags set, they show as "(x,y)".
                If MyD.ShowXvalues And MyD.ShowYvalues Then
                    For i = 0 To nData
                        xS = Xo + (Xval(i) - Xmin) * dirX * ScaleX
                        yS = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        str = "(" & Math.Round(Xval(i), 2) & "," & Math.Round(Yval(i), 2) & ")"
                        g.DrawString(str, MyFont, SolidFont, xS - 20, yS - 15)
                    Next i
                ElseIf MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        xS = Xo + (Xval(i) - Xmin) * dirX * ScaleX
                        yS = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        str = Math.Round(Yval(i), 2)
                        g.DrawString(str, MyFont, SolidFont, xS - 20, yS - 15)
                    Next i
                ElseIf MyD.ShowXvalues And MyD.ShowYvalues = False Then
                    For i = 0 To nData
                        xS = Xo + (Xval(i) - Xmin) * dirX * ScaleX
                        yS = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        str = Math.Round(Xval(i), 2).ToString
                        g.DrawString(str, MyFont, SolidFont, xS - 20, yS - 15)
                    Next i
                End If

            Else

                ' Same drawing as the linear branch, but with X taken as log10(x) relative to
                ' X0LogX. X values must be positive for the logarithm to give a finite position.
                If MyD.MarkStyle = 0 Then
                    For i = 1 To nData
                        xE = Xo + (Math.Log(Xval(i), 10) - X0LogX) * dirX * ScaleX
                        yE = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        g.DrawLine(MyP, xS, yS, xE, yE)
                        xS = xE
                        yS = yE
                    Next i
                End If


                If MyD.MarkStyle > 0 Then
                    DrawMarkGR(g, MyWidth, MyHeight, xS, yS, MyD)
                    For i = 1 To nData
                        xE = Xo + (Math.Log(Xval(i), 10) - X0LogX) * dirX * ScaleX
                        yE = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        g.DrawLine(MyP, xS, yS, xE, yE)
                        DrawMarkGR(g, MyWidth, MyHeight, xE, yE, MyD)
                        xS = xE
                        yS = yE
                    Next i
                End If

                If MyD.ShowXvalues And MyD.ShowYvalues Then
                    For i = 0 To nData
                        xS = Xo + (Math.Log(Xval(i), 10) - X0LogX) * dirX * ScaleX
                        yS = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        str = "(" & Math.Round(Xval(i), 2) & "," & Math.Round(Yval(i), 2) & ")"
                        g.DrawString(str, MyFont, SolidFont, xS - 20, yS - 15)
                    Next i
                ElseIf MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        xS = Xo + (Math.Log(Xval(i), 10) - X0LogX) * dirX * ScaleX
                        yS = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        str = Math.Round(Yval(i), 2)
                        g.DrawString(str, MyFont, SolidFont, xS - 20, yS - 15)
                    Next i
                ElseIf MyD.ShowXvalues And MyD.ShowYvalues = False Then
                    For i = 0 To nData
                        xS = Xo + (Math.Log(Xval(i), 10) - X0LogX) * dirX * ScaleX
                        yS = Yo + (Yval(i) - Ymin) * dirY * ScaleY
                        str = Math.Round(Xval(i), 2).ToString
                        g.DrawString(str, MyFont, SolidFont, xS - 20, yS - 15)
                    Next i
                End If

            End If
        Catch ex As Exception
        End Try
        ' Only the brush made here is disposed. The pens belong to the settings objects and are
        ' left alone.
        SolidFont.Dispose()

    End Sub


    ''' <summary>
    ''' Draws the X axis (only when not reversed) and the Y axis, with ticks, grid lines, tick
    ''' labels and titles. The auto-scale margins are fixed at 40 px on the right and 50 px
    ''' vertically, instead of the XSP and YSP used for the series.
    ''' </summary>
    Public Sub DrawGraphAxesGR(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer,
                           ByVal Xo As Double, ByVal Yo As Integer, ByRef MyG As GraphSetting,
                           ByRef MyFontTitle As Font, ByRef MyFont As Font)

        Dim xS, Ys, Xmed As Integer
        Dim Xe, Ye As Integer
        Dim yEnd As Integer
        Dim xm As Integer = 0
        Dim xM1 As Integer
        Dim ym, yM1 As Integer
        Dim MyP As Pen
        Dim MyPmajX As Pen
        Dim MyPminX As Pen
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        Dim StringRedaer As String
        Dim SolidFont As New SolidBrush(Color.Black)

        Dim lot As Integer

        Dim xTick As Double
        Dim y1 As Double
        Dim X1 As Integer
        Dim a As Integer
        Dim b As Integer


        If MyG.UseAutoScaleX Then
            ' Same formula as the series scale, but always linear and with a 40 px margin.
            ' Example: MyWidth 600, Xo 60 and range 100 give 5 px per unit.
            ScaleX = (MyWidth - Xo - 40) / Math.Abs(MyG.Xmax - MyG.Xmin)

            MyG.ScaleX = ScaleX
        Else
            ScaleX = MyG.ScaleX
        End If


        If MyG.UseAutoScaleY Then
            If MyG.ReverseY Then
                ScaleY = (MyHeight - Yo - 50) / Math.Abs(MyG.Ymax - MyG.Ymin)

            Else
                ' Not reversed, the scale is negative so the axis rises from the baseline Yo,
                ' leaving 50 px above the top. Reversed, it is positive and the axis runs downward
                ' from Yo.
                ScaleY = (0 - (Yo - 50)) / Math.Abs(MyG.Ymax - MyG.Ymin)

            End If

            MyG.ScaleY = ScaleY
        Else
            ScaleY = MyG.ScaleY

        End If

        'X axis
        MyP = MyG.XaxisPen
        MyPmajX = MyG.MajorGridPenX
        MyPminX = MyG.MinorGridPenX


        ' The X axis is drawn only when ReverseX is False, and its scale here is always linear.
        ' X1 is the right end of the X axis. The Y grid lines below stop at this point.
        X1 = Xo + Math.Abs(MyG.Xmax - MyG.Xmin) * ScaleX
        If MyG.ReverseX = False Then
            xS = Xo
            Ys = Yo
            Xe = xS + Math.Abs(MyG.Xmax - MyG.Xmin) * ScaleX
            Ye = Yo
            ' yEnd is the far end of the vertical grid lines: above Yo with a negative scale,
            ' below Yo with a positive one.
            yEnd = Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY

            g.DrawLine(MyP, xS, Ys, Xe, Ye)

            If MyG.ReverseY = False Then
                ' The title is roughly centred by allowing 3 px per character. It sits below the
                ' axis normally and above it when the plot area hangs below Yo.
                g.DrawString(MyG.Xtitle, MyFontTitle, SolidFont, (xS + Xe) / 2 - MyG.Xtitle.Length * 3, Ys + 20)
            Else
                g.DrawString(MyG.Xtitle, MyFontTitle, SolidFont, (xS + Xe) / 2 - MyG.Xtitle.Length * 3, Ys - 40)
            End If

            xm = Xo


            ' Ticks point into the plot area: downward when ReverseY is set, upward otherwise.
            If MyG.ReverseY Then
                Ye = Yo + MyG.TickSizeX
                yM1 = Yo + MyG.TickSizeXmin
            Else
                Ye = Yo - MyG.TickSizeX
                yM1 = Yo - MyG.TickSizeXmin
            End If

            ' Majors run from Xmin up to Xmax, inclusive when the floating steps land on it.
            ' Labels are drawn only when a tick or a grid line is drawn at that position.
            For xTick = MyG.Xmin To MyG.Xmax Step MyG.MajorGridX
                xm = Xo + (xTick - MyG.Xmin) * ScaleX
                If MyG.UseMajorTickX Then
                    g.DrawLine(MyP, xm, Ys, xm, Ye)
                End If
                If MyG.UseMajorGridX Then
                    g.DrawLine(MyPmajX, xm, Ys, xm, yEnd)
                End If

                If MyG.UseMajorTickX Or MyG.UseMajorGridX Then
                    StringRedaer = Math.Round(xTick, 2)

                    If MyG.ReverseY Then
                        g.DrawString(StringRedaer, MyFont, SolidFont, xm - 5, Ys - 20)
                    Else
                        g.DrawString(StringRedaer, MyFont, SolidFont, xm - 5, Ys + 10)
                    End If

                End If

                ' Minor marks fill the gap between one major and the next. They are skipped after
                ' a major at Xmax and clipped at Xmax. Example: range 0 to 25, major 10, minor 2:
                ' after 20 the loop gives 22, 24, 26 and 28, and only 22 and 24 are drawn.
                If MyG.UseMinorTickX And xTick < MyG.Xmax Then
                    For x As Double = xTick + MyG.MinorGridX To xTick + MyG.MajorGridX - MyG.MinorGridX Step MyG.MinorGridX
                        xm = Xo + (x - MyG.Xmin) * ScaleX
                        If x <= MyG.Xmax Then g.DrawLine(MyP, xm, Ys, xm, yM1)
                    Next
                End If

                If MyG.UseMinorGridX And xTick < MyG.Xmax Then
                    For x As Double = xTick + MyG.MinorGridX To xTick + MyG.MajorGridX - MyG.MinorGridX Step MyG.MinorGridX
                        xm = Xo + (x - MyG.Xmin) * ScaleX
                        If x <= MyG.Xmax Then g.DrawLine(MyPminX, xm, Ys, xm, yEnd)
                    Next
                End If

            Next

        End If

        'Y axis
        MyP = MyG.YaxisPen
        ' The pen variables are reused, so from here on they hold the Y grid pens despite their
        ' names.
        MyPmajX = MyG.MajorGridPenY
        MyPminX = MyG.MinorGridPenY

        If MyG.ReverseY Then
            xS = Xo
            Ys = Yo
            Xe = Xo
            Ye = Ys + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY


            g.DrawLine(MyP, xS, Ys, Xe, Ye)
            ' Xmed is the right end of the X range. A closing vertical line is drawn there with
            ' the axis pen when major Y grid lines are on.
            Xmed = Xo + (MyG.Xmax - MyG.Xmin) * ScaleX
            If MyG.UseMajorGridY Then
                g.DrawLine(MyP, Xmed, Ys, Xmed, Ye)

            End If

            ' A title with "(" after its first character is split before the bracket. For example,
            ' "Depth (m)" becomes "Depth " over "(m)". A bracket at index 0, or no bracket, leaves
            ' the title on one line.
            a = MyG.Ytitle.IndexOf("(")
            If a > 0 Then
                StringRedaer = MyG.Ytitle.Substring(0, a)
                StringRedaer = StringRedaer & Chr(13) & Chr(10)
                b = MyG.Ytitle.Length
                StringRedaer = StringRedaer & MyG.Ytitle.Substring(a, b - a)
            Else
                StringRedaer = MyG.Ytitle
            End If
            g.DrawString(StringRedaer, MyFontTitle, SolidFont, xS - 55, (Ys + Ye) / 2)

            Xe = Xo + MyG.TickSizeY
            xM1 = Xo + MyG.TickSizeYmin

            ' Majors step down from Ymax. In this mode ym = Yo + (Ymax - y1) * ScaleY, the same
            ' mapping the series uses, so Ymax sits at Yo.
            For y1 = MyG.Ymax To MyG.Ymin Step -MyG.MajorGridY
                ym = Yo + (MyG.Ymax - y1) * ScaleY
                If MyG.UseMajorTickY Then
                    g.DrawLine(MyP, xS, ym, Xe, ym)
                End If
                If MyG.UseMajorGridY Then
                    g.DrawLine(MyPmajX, xS, ym, X1, ym)
                End If

                If MyG.UseMajorTickY Or MyG.UseMajorGridY Then
                    StringRedaer = Math.Round(y1, 2)
                    ' Labels are right-aligned by allowing about 7 px per character plus 7. For
                    ' example, "12.5" is placed 35 px left of the axis, with at least 10 px. The
                    ' label is also raised 7 px to centre it on the tick.
                    lot = StringRedaer.Length * 7 + 7
                    lot = Math.Max(lot, 10)
                    g.DrawString(StringRedaer, MyFont, SolidFont, xS - lot, ym - 7)
                End If

                ' Minor marks lie between y1 and the next major below. They are skipped under a
                ' major at Ymin, and a mark exactly on Ymin is still drawn here.
                If MyG.UseMinorTickY And y1 > MyG.Ymin Then
                    For y As Double = y1 - MyG.MinorGridY To y1 - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        ym = Yo + (MyG.Ymax - y) * ScaleY
                        If y >= MyG.Ymin Then g.DrawLine(MyP, xS, ym, xM1, ym)
                    Next
                End If

                If MyG.UseMinorGridY And y1 > MyG.Ymin Then
                    For y As Double = y1 - MyG.MinorGridY To y1 - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        ym = Yo + (MyG.Ymax - y) * ScaleY
                        If y >= MyG.Ymin Then g.DrawLine(MyPminX, xS, ym, X1, ym)
                    Next
                End If

            Next

        End If


        ' The normal Y axis rises from Yo with the negative scale. Its grid lines still end at X1,
        ' even when the X axis itself was not drawn.
        If MyG.ReverseY = False Then

            xS = Xo
            Ys = Yo
            Xe = Xo


            Ye = Ys + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY

            g.DrawLine(MyP, xS, Ys, Xe, Ye)

            Xmed = Xo + (MyG.Xmax - MyG.Xmin) * ScaleX

            If MyG.UseMajorGridY Then
                g.DrawLine(MyP, Xmed, Ys, Xmed, Ye)
            End If
            a = MyG.Ytitle.IndexOf("(")
            If a > 0 Then
                StringRedaer = MyG.Ytitle.Substring(0, a)
                StringRedaer = StringRedaer & Chr(13) & Chr(10)
                b = MyG.Ytitle.Length
                StringRedaer = StringRedaer & MyG.Ytitle.Substring(a, b - a)
            Else
                StringRedaer = MyG.Ytitle
            End If

            g.DrawString(StringRedaer, MyFontTitle, SolidFont, xS - 55, (Ys + Ye) / 2)

            Xe = Xo + MyG.TickSizeY
            xM1 = Xo + MyG.TickSizeYmin

            For y1 = MyG.Ymax To MyG.Ymin Step -MyG.MajorGridY

                ' Here ym = Yo + (y1 - Ymin) * ScaleY, so Ymin sits at Yo and Ymax is at the top.
                ym = Yo + (y1 - MyG.Ymin) * ScaleY
                If MyG.UseMajorTickY Then
                    g.DrawLine(MyP, xS, ym, Xe, ym)
                End If
                If MyG.UseMajorGridY Then
                    g.DrawLine(MyPmajX, xS, ym, X1, ym)
                End If

                If MyG.UseMajorTickY Or MyG.UseMajorGridY Then


                    StringRedaer = Math.Round(y1, 2)

                    lot = StringRedaer.Length * 7 + 7


                    lot = Math.Max(lot, 10)
                    g.DrawString(StringRedaer, MyFont, SolidFont, xS - lot, ym - 7)
                End If

                If MyG.UseMinorTickY And y1 > MyG.Ymin Then

                    For y As Double = y1 - MyG.MinorGridY To y1 - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        ym = Yo + (y - MyG.Ymin) * ScaleY
                        ' Unlike the reversed case, a minor mark falling exactly on Ymin is not
                        ' drawn, because the test is strictly greater than.
                        If y > MyG.Ymin Then g.DrawLine(MyP, xS, ym, xM1, ym)
                    Next
                End If

                If MyG.UseMinorGridY And y1 > MyG.Ymin Then

                    For y As Double = y1 - MyG.MinorGridY To y1 - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        ym = Yo + (y - MyG.Ymin) * ScaleY
                        If y > MyG.Ymin Then g.DrawLine(MyPminX, xS, ym, X1, ym)
                    Next
                End If

            Next
        End If
        SolidFont.Dispose()

    End Sub
End Module
