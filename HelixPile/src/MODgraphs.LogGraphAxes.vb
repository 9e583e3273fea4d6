' Draws the axes, ticks, grid lines and labels of a graph whose X axis is base-10 logarithmic and
' whose Y axis is linear, and places labelled boxes on that same X scale. DrawLogGraphAxesGR reads
' ranges, pens, flags and scales from a GraphSetting. When auto-scaling is on, it writes the
' computed ScaleX and ScaleY back into that setting. DrawRectBoxOnGraphScale reads MyG.ScaleX
' instead of computing it, so it belongs after the axes are drawn with the same GraphSetting and
' origin Xo. Both routines map an X value to pixels the same way: decades from Xmin times ScaleX,
' or decades from Xmax when ReverseX is set, which puts Xmax at the origin.
Imports System.Text.Json
Imports ClassJsonFile
Imports MathNet.Numerics

Partial Module MODgraphs

    ''' <summary>
    ''' Xo is the pixel column of the Y axis and Yo the pixel row of the X axis. Xmin and Xmax must
    ''' be positive because every X position passes through Math.Log10. A non-empty secondXaxisVals
    ''' adds an extra row of labels at chosen X values.
    ''' </summary>
    Public Sub DrawLogGraphAxesGR(ByRef g As System.Drawing.Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer,
                                  ByVal Xo As Double, ByVal Yo As Integer, ByRef MyG As GraphSetting,
                                  ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef secondXaxisVals As List(Of XtextVal))
        Dim a As Pen
        Dim b As Pen
        Dim c As Pen
        Dim Xmax, Xmin As Double
        Dim x1, x2, y1, y2, y As Integer
        Dim xAxisEnd, xLine, xPos, yMinor As Integer
        Dim ScaleX, ScaleY As Double
        Dim temps As String
        Dim xi, yi, s, dy As Double
        Dim Hstring, ypos As Integer
        Dim myBrush As SolidBrush
        Dim cornerX As Integer

        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY
        myBrush = New SolidBrush(Color.Black)
        ' Released at the end of this routine.

        If MyG.UseAutoScaleX Then
            ' Fits the whole decade span into the width right of the origin, less a 40 px margin.
            ' Example: width 800, Xo 60, Xmin 1, Xmax 1000 gives 3 decades and (800-60-40)/3 ≈
            ' 233.3 px per decade. Storing it in MyG lets box drawing reuse the same scale.
            ScaleX = (MyWidth - Xo - 40) / Math.Abs(Math.Log10(MyG.Xmax) - Math.Log10(MyG.Xmin))
            MyG.ScaleX = ScaleX
        Else
            ScaleX = MyG.ScaleX
        End If

        If MyG.UseAutoScaleY Then
            ' With ReverseY the scale is positive, so values grow downward from Yo toward a 50 px
            ' bottom margin. Otherwise it is negative, so values grow upward from Yo to 50 px
            ' below the top. Example: Yo 450 and a Y range of 10 give ScaleY = -400/10 = -40.
            If MyG.ReverseY Then
                ScaleY = (MyHeight - Yo - 50) / (Math.Abs(MyG.Ymax - MyG.Ymin))
            Else
                ScaleY = (-(Yo - 50)) / (Math.Abs(MyG.Ymax - MyG.Ymin))
            End If
            MyG.ScaleY = ScaleY
        Else
            ScaleY = MyG.ScaleY
        End If

        a = MyG.XaxisPen
        b = MyG.MajorGridPenX
        c = MyG.MinorGridPenX

        Xmax = Math.Log10(MyG.Xmax)
        Xmin = Math.Log10(MyG.Xmin)

        If (Not MyG.ReverseX) Then
            ' os X sa kresli normalne = zlava doprava

            x1 = CInt(Xo)
            y1 = Yo
            x2 = CInt(x1 + Math.Abs(Math.Log10(MyG.Xmax) - Math.Log10(MyG.Xmin)) * ScaleX)
            y2 = Yo
            ' y is the pixel row at the far end of the Y range. In the example above it is 450 +
            ' 10 * -40 = 50. Vertical grid lines run from the axis row y1 to y.
            y = CInt(Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY)
            xAxisEnd = CInt(x1 + Math.Abs(Math.Log10(MyG.Xmax) - Math.Log10(MyG.Xmin)) * ScaleX)

            g.DrawLine(a, x1, y1, x2, y2)

            ' kresli texty osi

            If (Not MyG.ReverseY) Then
                ' os Y je normalna zhora dole
                If MyG.XAxisLocationBottom Then
                    g.DrawString(MyG.Xtitle, MyFontTitle, myBrush, CSng(((x1 + x2) / 2) - MyG.Xtitle.Length * 3), CInt(y1 + 20))
                Else
                    g.DrawString(MyG.Xtitle, MyFontTitle, myBrush, CSng(((x1 + x2) / 2) - MyG.Xtitle.Length * 3), CInt(y1 + 20))
                End If
            Else
                ' os y je reverzna
                If MyG.XAxisLocationBottom Then
                    g.DrawString(MyG.Xtitle, MyFontTitle, myBrush, CSng(((x1 + x2) / 2) - MyG.Xtitle.Length * 3), CInt(y + 20))
                Else
                    g.DrawString(MyG.Xtitle, MyFontTitle, myBrush, CSng(((x1 + x2) / 2) - MyG.Xtitle.Length * 3), CInt(y1 - 40))
                End If
            End If

            ' kresli major tick aj grid - Xok
            xPos = CInt(Xo)
            ' y2 is the end row of a major X tick and yMinor that of a minor tick. In the normal Y
            ' case both point up from the axis into the plot.
            If MyG.ReverseY Then
                If MyG.XAxisLocationBottom Then
                    y2 = y - MyG.TickSizeX
                    yMinor = CInt(y - MyG.TickSizeX / 2)
                Else
                    y2 = Yo + MyG.TickSizeX
                    yMinor = CInt(Yo + MyG.TickSizeX / 2)
                End If
            Else
                y2 = Yo - MyG.TickSizeX
                yMinor = Yo - MyG.TickSizeXmin
            End If

            ' Steps one decade at a time from log10(Xmin). If Xmin is not a power of ten, majors
            ' fall at Xmin times powers of ten: Xmin 2 gives 2, 20, 200.
            For s = Math.Log10(MyG.Xmin) To Math.Log10(MyG.Xmax) Step 1
                ' kreslim velky tick a Grid
                xPos = CInt(Xo + (s - Math.Log10(MyG.Xmin)) * ScaleX)
                If MyG.UseMajorTickX Then g.DrawLine(a, xPos, y1, xPos, y2)
                If MyG.UseMajorGridX Then g.DrawLine(b, xPos, y1, xPos, y)
                xi = 10 ^ s
                If MyG.UseMajorTickX Or MyG.UseMajorGridX Then
                    ' The label is the plain decimal text of 10^s, shifted 5 px left so it sits
                    ' roughly under its tick.
                    temps = CStr(xi)
                    If MyG.ReverseY Then
                        If MyG.XAxisLocationBottom Then
                            g.DrawString(temps, MyFont, myBrush, CInt(xPos - 5), CInt(y + 5))
                        Else
                            g.DrawString(temps, MyFont, myBrush, CInt(xPos - 5), CInt(y1 - 20))
                        End If
                    Else
                        g.DrawString(temps, MyFont, myBrush, CInt(xPos - 5), CInt(y1 + 10))
                    End If
                    If MyG.UseMajorTickX Then g.DrawLine(a, xPos, y1, xPos, y2)
                    If MyG.UseMajorGridX And Not xi >= MyG.Xmax Then
                        ' jedine ak nie je xi=MyG.Xmax
                        If xi <= MyG.Xmax Then g.DrawLine(c, xPos, y1, xPos, y)
                    End If
                End If
                ' Minor marks fill the decade above xi at 2xi through 9xi, so xi 10 gives 20, 30 …
                ' 90. None are drawn from a major at or past Xmax, and any beyond Xmax are
                ' dropped.
                If MyG.UseMinorTickX And Not xi >= MyG.Xmax Then
                    ' vykreslovat tickm medzi stupňami iba ak to stupen nie je nasledny vacsi
                    ' kreslim male tickm
                    For dy = xi + xi To 10 ^ (s + 1) - xi Step xi
                        xPos = CInt(Xo + (Math.Log10(dy) - Math.Log10(MyG.Xmin)) * ScaleX)
                        If dy <= MyG.Xmax Then g.DrawLine(a, xPos, y1, xPos, yMinor)
                    Next
                End If
                If MyG.UseMinorGridX And Not xi >= MyG.Xmax Then
                    ' kreslim male grid
                    For dy = xi + xi To 10 ^ (s + 1) - xi Step xi
                        xPos = CInt(Xo + (Math.Log10(dy) - Math.Log10(MyG.Xmin)) * ScaleX)
                        If dy <= MyG.Xmax Then g.DrawLine(c, xPos, y1, xPos, y)
                    Next dy
                End If

            Next

            ' Only entries inside [Xmin, Xmax] get a short tick and a label centred on their
            ' position in MyFontSmall. By default they sit at the far row y; XAxisLocationBottom
            ' moves the text to 20 px above the axis row.
            If Not secondXaxisVals Is Nothing AndAlso secondXaxisVals.Count > 0 Then
                Dim y2_minor = y + 10
                Dim y1_minor = y
                Dim y1_label = y + 5
                If MyG.XAxisLocationBottom Then
                    y2_minor = y1 - 20
                    y1_minor = y1
                    y1_label = y1 - 5
                End If
                For Each aXtext In secondXaxisVals
                    If aXtext.x >= MyG.Xmin And aXtext.x <= MyG.Xmax Then
                        xPos = CInt(Xo + (Math.Log10(aXtext.x) - Math.Log10(MyG.Xmin)) * ScaleX)
                        g.DrawLine(c, xPos, CInt(y1_minor), xPos, CInt(y1_label))
                        ' Shifts left by half the measured text width so the string is centred on
                        ' the tick.
                        xPos = CInt(xPos - g.MeasureString(aXtext.val, MyFontSmall).Width / 2)
                        g.DrawString(aXtext.val, MyFontSmall, Brushes.Black, xPos, CInt(y2_minor))
                    End If
                Next
            End If

        Else
            ScaleX = ScaleX * 1

            ' os X sa kresli reverzne = sprava dolava

            x1 = CInt(Xo)
            y1 = Yo
            x2 = CInt(x1 + Math.Abs(Math.Log10(MyG.Xmax) - Math.Log10(MyG.Xmin)) * ScaleX)
            y2 = Yo
            y = CInt(Yo + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY)
            xAxisEnd = CInt(x1 + Math.Abs(Math.Log10(MyG.Xmax) - Math.Log10(MyG.Xmin)) * ScaleX)

            g.DrawLine(a, x1, y1, x2, y2)

            ' kresli texty osi

            If (Not MyG.ReverseY) Then
                ' os Y je normalna zhora dole
                If MyG.XAxisLocationBottom Then
                    g.DrawString(MyG.Xtitle, MyFontTitle, myBrush, CSng(((x1 + x2) / 2) - MyG.Xtitle.Length * 3), CInt(y1 + 20))
                Else
                    g.DrawString(MyG.Xtitle, MyFontTitle, myBrush, CSng(((x1 + x2) / 2) - MyG.Xtitle.Length * 3), CInt(y1 + 20))
                End If
            Else
                ' os y je reverzna
                If MyG.XAxisLocationBottom Then
                    g.DrawString(MyG.Xtitle, MyFontTitle, myBrush, CSng(((x1 + x2) / 2) - MyG.Xtitle.Length * 3), CInt(y + 20))
                Else
                    g.DrawString(MyG.Xtitle, MyFontTitle, myBrush, CSng(((x1 + x2) / 2) - MyG.Xtitle.Length * 3), CInt(y1 - 40))
                End If

            End If

            ' kresli major tick aj grid - Xok
            xPos = CInt(Xo)
            If MyG.ReverseY Then
                If MyG.XAxisLocationBottom Then
                    y2 = y - MyG.TickSizeX
                    yMinor = CInt(y - MyG.TickSizeX / 2)
                Else
                    y2 = Yo + MyG.TickSizeX
                    yMinor = CInt(Yo + MyG.TickSizeX / 2)
                End If
            Else
                y2 = Yo - MyG.TickSizeX
                yMinor = Yo - MyG.TickSizeXmin
            End If

            ' Reversed X puts Xmax at Xo and steps decades down from log10(Xmax), so a column
            ' moves right as its value gets smaller.
            For s = Math.Log10(MyG.Xmax) To Math.Log10(MyG.Xmin) Step -1
                ' kreslim velky tick a Grid
                xPos = CInt(Xo + (Math.Log10(MyG.Xmax) - s) * ScaleX)
                If MyG.UseMajorTickX Then g.DrawLine(a, xPos, y1, xPos, y2)
                If MyG.UseMajorGridX Then g.DrawLine(b, xPos, y1, xPos, y)
                xi = 10 ^ s
                If MyG.UseMajorTickX Or MyG.UseMajorGridX Then
                    temps = CStr(xi)
                    If MyG.ReverseY Then
                        If MyG.XAxisLocationBottom Then
                            g.DrawString(temps, MyFont, myBrush, CInt(xPos - 5), CInt(y + 5))
                        Else
                            g.DrawString(temps, MyFont, myBrush, CInt(xPos - 5), CInt(y1 - 20))
                        End If
                    Else
                        g.DrawString(temps, MyFont, myBrush, CInt(xPos - 5), CInt(y1 + 10))
                    End If
                    If MyG.UseMajorTickX Then g.DrawLine(a, xPos, y1, xPos, y2)
                    If MyG.UseMajorGridX And Not xi >= MyG.Xmax Then
                        ' jedine ak nie je xi=MyG.Xmax
                        If xi <= MyG.Xmax Then g.DrawLine(c, xPos, y1, xPos, y)
                    End If
                End If
                ' Here minor ticks fill the decade below xi, so xi 100 gives 20, 30 … 90, and they
                ' are skipped at or below Xmin. The minor grid further down still uses the decade
                ' above, as in the normal branch.
                If MyG.UseMinorTickX And Not xi <= MyG.Xmin Then
                    ' vykreslovat tickm medzi stupňami iba ak to stupen nie je nasledny vacsi
                    ' kreslim male tickm
                    For dy = 2 * 10 ^ (s - 1) To xi - 10 ^ (s - 1) Step 10 ^ (s - 1)
                        xPos = CInt(Xo + (Math.Log10(MyG.Xmax) - Math.Log10(dy)) * ScaleX)
                        If dy >= MyG.Xmin Then g.DrawLine(a, xPos, y1, xPos, yMinor)
                    Next
                End If
                If MyG.UseMinorGridX And Not xi >= MyG.Xmax Then
                    ' kreslim male grid
                    For dy = xi + xi To 10 ^ (s + 1) - xi Step xi
                        xPos = CInt(Xo + (Math.Log10(MyG.Xmax) - Math.Log10(dy)) * ScaleX)
                        If dy <= MyG.Xmax Then g.DrawLine(c, xPos, y1, xPos, y)
                    Next
                End If
            Next

            If Not secondXaxisVals Is Nothing AndAlso secondXaxisVals.Count > 0 Then
                Dim y2_minor = y + 10
                Dim y1_minor = y
                Dim y1_label = y + 5
                If MyG.XAxisLocationBottom Then
                    y2_minor = y1 - 20
                    y1_minor = y1
                    y1_label = y1 - 5
                End If
                For Each aXtext In secondXaxisVals
                    If aXtext.x >= MyG.Xmin And aXtext.x <= MyG.Xmax Then
                        ' Same placement as the normal branch, but measured from Xmax to match the
                        ' reversed axis.
                        xPos = CInt(Xo + (Math.Log10(MyG.Xmax) - Math.Log10(aXtext.x)) * ScaleX)
                        g.DrawLine(c, xPos, CInt(y1_minor), xPos, CInt(y1_label))
                        xPos = CInt(xPos - g.MeasureString(aXtext.val, MyFontSmall).Width / 2)
                        g.DrawString(aXtext.val, MyFontSmall, Brushes.Black, xPos, CInt(y2_minor))
                    End If
                Next
            End If

        End If

        ' The Y axis uses its own pens, shares the origin column Xo and runs its grid to xAxisEnd,
        ' which the X branch computed.
        a = MyG.YaxisPen
        b = MyG.MajorGridPenY
        c = MyG.MinorGridPenY

        If MyG.ReverseY Then
            ' vykreslujem Y os reverzne
            x1 = CInt(Xo)
            y1 = Yo
            x2 = CInt(Xo)
            y2 = CInt(y1 + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY)
            g.DrawLine(a, x1, y1, x2, y2)

            ' kresli Grid
            xLine = xAxisEnd
            If MyG.UseMajorGridY Then
                ' With the major grid on, the axis pen draws a closing vertical line at the right
                ' end of the X axis.
                g.DrawLine(a, xLine, y1, xLine, y2)
            End If

            ' kresli titulok
            temps = MyG.Ytitle
            Hstring = CInt(g.MeasureString(temps, MyFontTitle).Width)
            RotateStringCentered(g, temps, -90, x1 - 30, CInt((y1 + y2) / 2), MyFontTitle, False)

            ' kresli major tick
            x2 = CInt(Xo + MyG.TickSizeY)
            xLine = CInt(Xo + MyG.TickSizeYmin)

            ' MajorGridY must be positive, because a zero step never ends this For loop. Marks
            ' start at Ymax and stop at the last step not below Ymin, so Ymin is marked only when
            ' the range is a whole number of steps.
            For yi = MyG.Ymax To MyG.Ymin Step -MyG.MajorGridY
                ' Reversed Y puts Ymax at Yo and grows downward, because ScaleY is positive here.
                ypos = CInt(y1 + (MyG.Ymax - yi) * ScaleY)
                If MyG.UseMajorTickY Then
                    g.DrawLine(a, x1, ypos, x2, ypos)
                End If
                If MyG.UseMajorGridY Then
                    g.DrawLine(b, x1, ypos, xAxisEnd, ypos)
                End If

                If MyG.UseMajorTickY Or MyG.UseMajorGridY Then
                    temps = CStr(Math.Round(yi, 2))
                    ' Estimates label width at 7 px per character plus 7, at least 10, to
                    ' right-align the label left of the axis. For example, "12.5" starts 35 px
                    ' left of x1.
                    cornerX = (temps.Length) * 7 + 7
                    cornerX = Math.Max(cornerX, 10)
                    g.DrawString(temps, MyFont, myBrush, CInt(x1 - cornerX), CInt(ypos - 7))
                End If

                ' Minor marks fill the gap below each major, excluding both ends. MajorGridY 10
                ' and MinorGridY 2 at yi 50 give 48, 46, 44, 42. The major at Ymin gets none,
                ' since no range lies below it.
                If MyG.UseMinorTickY And Not yi <= MyG.Ymin Then
                    ' vykreslovat tickm medzi stupňami iba ak to stupen nie je nasledny vacsi
                    ' kreslim male tickm
                    For dy = yi - MyG.MinorGridY To yi - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        ypos = CInt(y1 + (MyG.Ymax - dy) * ScaleY)
                        g.DrawLine(a, x1, ypos, xLine, ypos)
                    Next
                End If

                If MyG.UseMinorGridY And Not yi <= MyG.Ymin Then
                    ' kreslim male grid
                    For dy = yi - MyG.MinorGridY To yi - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        ypos = CInt(y1 + (MyG.Ymax - dy) * ScaleY)
                        g.DrawLine(c, x1, ypos, xAxisEnd, ypos)
                    Next
                End If
            Next
        End If

        If Not MyG.ReverseY Then

            ' vykreslujem Y os normalne
            x1 = CInt(Xo)
            y1 = Yo
            x2 = CInt(Xo)
            y2 = CInt(y1 + Math.Abs(MyG.Ymax - MyG.Ymin) * ScaleY)
            g.DrawLine(a, x1, y1, x2, y2)

            ' kresli Grid
            xLine = xAxisEnd
            If MyG.UseMajorGridY Then
                g.DrawLine(a, xLine, y1, xLine, y2)
            End If

            ' kresli titulok
            temps = MyG.Ytitle
            ' The title is drawn with a different rotation helper and angle than in the reversed Y
            ' branch.
            DrawRotatedText(g, temps, Math.PI / 2, x1 - 30, CInt((y1 + y2) / 2), MyFontTitle, myBrush)

            ' kresli major tick
            x2 = CInt(Xo + MyG.TickSizeY)
            xLine = CInt(Xo + MyG.TickSizeYmin)

            For yi = MyG.Ymax To MyG.Ymin Step -MyG.MajorGridY
                ' Normal Y puts Ymin at Yo, and the negative ScaleY lifts larger values. With Yo
                ' 450, ScaleY -40, Ymin 0 and yi 5, ypos is 450 - 200 = 250.
                ypos = CInt(y1 + (yi - MyG.Ymin) * ScaleY)
                If MyG.UseMajorTickY Then
                    g.DrawLine(a, x1, ypos, x2, ypos)
                End If
                If MyG.UseMajorGridY Then
                    g.DrawLine(b, x1, ypos, xAxisEnd, ypos)
                End If
                If MyG.UseMajorTickY Or MyG.UseMajorGridY Then
                    temps = CStr(Math.Round(yi, 2))
                    ' funguje jedine s Arial 8
                    cornerX = (temps.Length) * 7 + 7
                    cornerX = Math.Max(cornerX, 10)
                    g.DrawString(temps, MyFont, myBrush, CInt(x1 - cornerX), CInt(ypos - 7))
                End If

                If MyG.UseMinorTickY And Not yi <= MyG.Ymin Then
                    ' vykreslovat tickm medzi stupňami iba ak to stupen nie je nasledny vacsi
                    ' kreslim male tickm
                    For dy = yi - MyG.MinorGridY To yi - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        ypos = CInt(y1 + (dy - MyG.Ymin) * ScaleY)
                        ' Minor marks at or below Ymin are skipped. This matters when the last
                        ' major step does not land exactly on Ymin.
                        If dy > MyG.Ymin Then g.DrawLine(a, x1, ypos, xLine, ypos)
                    Next
                End If

                If MyG.UseMinorGridY And Not yi <= MyG.Ymin Then
                    ' kreslim male grid
                    For dy = yi - MyG.MinorGridY To yi - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        ypos = CInt(y1 + (dy - MyG.Ymin) * ScaleY)
                        If dy > MyG.Ymin Then g.DrawLine(c, x1, ypos, xAxisEnd, ypos)
                    Next
                End If

            Next

        End If

        ' Only the brush created in this routine is disposed; the pens are read from MyG and left
        ' alone.
        myBrush.Dispose()

    End Sub


    ''' <summary>
    ''' Draws a box from data value x1 to x2, starting at pixel row y and H pixels tall, with temps
    ''' centred inside. It repeats the axis routine's four X mappings (log or linear, normal or
    ''' reversed) using the stored MyG.ScaleX.
    ''' </summary>
    Public Sub DrawRectBoxOnGraphScale(ByRef g As System.Drawing.Graphics, ByRef temps As String,
                                       ByRef MyFont As Font, ByRef MyB As System.Drawing.Brush,
                                       ByRef MyPen As Pen, ByRef MyG As GraphSetting,
                                       ByRef Xo As Integer, ByRef y As Integer, ByRef x1 As Double, ByRef x2 As Double,
                                       ByRef H As Integer)

        Dim x1pix, x2pix As Integer
        If MyG.LogScaleX Then
            ' logaritmicka normalna os (zlava doprava) alebo reverzna os(sprava dolava)
            If Not MyG.ReverseX Then
                ' Example with Xo 60, Xmin 1 and ScaleX ≈ 233.3: x1 10 maps to 293 and x2 100 maps
                ' to 527.
                x1pix = CInt(Xo + (Math.Log10(x1) - Math.Log10(MyG.Xmin)) * MyG.ScaleX)
                x2pix = CInt(Xo + (Math.Log10(x2) - Math.Log10(MyG.Xmin)) * MyG.ScaleX)
            Else
                x1pix = CInt(Xo + (Math.Log10(MyG.Xmax) - Math.Log10(x1)) * MyG.ScaleX)
                x2pix = CInt(Xo + (Math.Log10(MyG.Xmax) - Math.Log10(x2)) * MyG.ScaleX)
            End If
        Else
            If Not MyG.ReverseX Then
                ' The linear case measures raw distance from Xmin, or from Xmax when reversed. In
                ' this case ScaleX means pixels per unit, not per decade.
                x1pix = CInt(Xo + (x1 - MyG.Xmin) * MyG.ScaleX)
                x2pix = CInt(Xo + (x2 - MyG.Xmin) * MyG.ScaleX)
            Else
                x1pix = CInt(Xo + (MyG.Xmax - x1) * MyG.ScaleX)
                x2pix = CInt(Xo + (MyG.Xmax - x2) * MyG.ScaleX)
            End If
        End If

        Dim myrectF As New RectangleF

        ' The text area is inset 1 px on every side so the string clears the border. Abs keeps the
        ' width positive when the reversed axis puts x2pix left of x1pix. In the example above,
        ' the text box is 232 px wide starting at 294.
        myrectF.X = x1pix + 1
        myrectF.Y = y + 1
        myrectF.Width = Math.Abs(x2pix - x1pix) - 2
        myrectF.Height = H - 2

        ' Centring on both axes keeps the label in the middle of the box regardless of its length.
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        g.DrawString(temps, MyFont, MyB, myrectF, sf)

        Dim myr As Rectangle

        ' The outline uses the un-inset size, so it encloses the text area with a 1 px gap.
        myr.X = x1pix
        myr.Y = y
        myr.Width = Math.Abs(x2pix - x1pix)
        myr.Height = H
        g.DrawRectangle(MyPen, myr)

    End Sub


End Module
