' Draws a data series and a pair of graph axes onto a caller's Graphics, using the scales, ranges
' and flags held in a GraphSetting. Both routines turn a value into a pixel the same way: an
' origin pixel, plus the value's distance from the axis minimum, times the scale. With ReverseY,
' both measure y from Ymax instead. So a curve drawn by DrawDataSeries lands on the grid drawn by
' DrawGraphAxes when both get the same Xo, Yo and GraphSetting. Neither routine clears the
' surface, and each creates and disposes only its own black text brush.
Partial Module MODgraphs

    ''' <summary>
    ''' Draws the curve as straight segments, optionally with marks and value labels. The segments
    ''' start at PT(0) and run through PT(iStart) to PT(nData). With iStart = 1 the first segment is
    ''' PT(0) to PT(1); with iStart = 0 the first segment has zero length. Labels always cover PT(0)
    ''' to PT(nData), whatever iStart is. PT must hold at least one point, and nData must not exceed
    ''' its upper bound, or the index fails and the catch ends drawing early.
    ''' </summary>
    Sub DrawDataSeries(ByRef g As Graphics, ByVal Xo As Double, ByVal Yo As Double, ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting, ByRef PT() As Dpoint, nData1 As Integer, ByRef MyFont As System.Drawing.Font, ByRef iStart As Integer, ByRef UseTransparentB As Boolean, ByRef Transparent1 As Integer)
        Dim i As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim kx As Double = MyG.ScaleX
        Dim ky As Double = MyG.ScaleY
        Dim nData As Integer
        Dim iXorigin As Integer
        Dim jYorigin As Integer
        Dim dXorigin As Double
        Dim dYorigin As Double
        Dim sTemp As String
        Dim SolidBrush1 As New SolidBrush(Drawing.Color.Black)
        Dim XminLog As Double
        Dim MyPen As Pen    'the pen used for the curve and marks
        Dim PenColor0 As Color
        Dim PenChanged As Boolean
        ' A negative nData1 means every point is drawn: for PT(0 To 9), nData becomes 9.
        nData = nData1
        If nData < 0 Then
            nData = PT.GetUpperBound(0)
        End If

        ' XminLog is log10 of Xmin only when Xmin is at least 10. For smaller Xmin it stays 0, so
        ' log positions are then measured from x = 1. Example: Xmin = 100 gives XminLog = 2, so x
        ' = 1000 lands at Xo + 1 * kx.
        If MyG.Xmin >= 10.0# Then
            XminLog = Math.Log(MyG.Xmin, 10)
        End If
        Try


            ' Chooses the reference value and direction for each axis. Normally x is measured from
            ' Xmin: Xo = 50, kx = 4, Xmin = 0 puts x = 15 at 50 + 15 * 4 = 110. With ReverseX, x
            ' is measured from Xmax with the sign flipped: Xmax = 20 puts x = 20 at 50 and x = 15
            ' at 50 + (15 - 20) * -1 * 4 = 70.
            If Not MyG.ReverseX Then
                iXorigin = 1
                dXorigin = MyG.Xmin
            Else
                iXorigin = -1
                dXorigin = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                jYorigin = 1
                dYorigin = MyG.Ymin
            Else
                jYorigin = -1
                dYorigin = MyG.Ymax
            End If
            MyPen = MyD.MyPen ' color of the curve
            If UseTransparentB = True Then
                ' MyPen refers to the same Pen object as MyD.MyPen, so its original color is put
                ' back after drawing. Transparent1 must be 0 to 255; anything else
                ' makes FromArgb throw, and the catch below ends the call with nothing drawn.
                PenColor0 = MyPen.Color
                PenChanged = True
                MyPen.Color = Color.FromArgb(Transparent1, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
            End If

            ' The starting pixel always comes from PT(0), so PT(0) is the first vertex even when
            ' iStart is larger. The linear position is computed first and then replaced when the x
            ' scale is logarithmic.
            X1 = CInt(Xo + ((PT(0).X - dXorigin) * iXorigin * kx))
            If MyG.LogScaleX = True Then
                X1 = CInt(Xo + ((Math.Log(PT(0).X, 10) - XminLog) * iXorigin * kx))

            End If
            ' y uses the same form as x. The sign of ky, taken from the settings, decides whether
            ' a larger y moves down or up the bitmap.
            Y1 = CInt(Yo + ((PT(0).Y - dYorigin) * jYorigin * ky))
            ' Only x can be logarithmic; y is always linear. The two branches differ only in how
            ' the x pixel is computed.
            If MyG.LogScaleX = False Then
                ' MarkStyle 0 draws plain segments, and a positive value draws segments plus a
                ' mark at every vertex. A negative value matches neither branch, so no curve is
                ' drawn and only the labels below appear.
                If MyD.MarkStyle = 0 Then
                    For i = iStart To nData
                        ' draw the lines with no marks

                        X2 = CInt(Xo + ((PT(i).X - dXorigin) * iXorigin * kx))
                        Y2 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        ' Each segment runs from the previous vertex to this one; X1 and Y1 then
                        ' carry this endpoint into the next pass.
                        g.DrawLine(MyPen, X1, Y1, X2, Y2)
                        X1 = X2
                        Y1 = Y2

                    Next i
                End If

                If MyD.MarkStyle > 0 Then
                    ' The first vertex gets its mark here because the loop only marks segment
                    ' endpoints.
                    DrawMark(g, X1, Y1, MyD)
                    For i = iStart To nData 'draw the line and the mark
                        X2 = CInt(Xo + ((PT(i).X - dXorigin) * iXorigin * kx))
                        Y2 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        g.DrawLine(MyPen, X1, Y1, X2, Y2)
                        DrawMark(g, X2, Y2, MyD)
                        X1 = X2
                        Y1 = Y2

                    Next i
                End If
                ' Labels go 20 px left of and 15 px above each point, for every point from 0 to
                ' nData. With neither ShowXvalues nor ShowYvalues set, no label is drawn. Values
                ' are rounded to two decimals, so x = 3.14159, y = 2 reads (3.14,2).
                If MyD.ShowXvalues = True And MyD.ShowYvalues = True Then
                    'Show the value of x and values of y
                    For i = 0 To nData
                        X1 = CInt(Xo + ((PT(i).X - dXorigin) * iXorigin * kx))
                        Y1 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        sTemp = "(" & Math.Round(PT(i).X, 2) & "," & Math.Round(PT(i).Y, 2) & ")"
                        g.DrawString(sTemp, MyFont, SolidBrush1, X1 - 20, Y1 - 15)
                    Next
                ElseIf MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                    'don't show x values, just show the values of y
                    For i = 0 To nData
                        X1 = CInt(Xo + ((PT(i).X - dXorigin) * iXorigin * kx))
                        Y1 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        sTemp = Math.Round(PT(i).Y, 2)
                        g.DrawString(sTemp, MyFont, SolidBrush1, X1 - 20, Y1 - 15)
                    Next
                ElseIf MyD.ShowXvalues = True And MyD.ShowYvalues = False Then
                    'don't show y values, just show the values of x
                    For i = 0 To nData
                        X1 = CInt(Xo + ((PT(i).X - dXorigin) * iXorigin * kx))
                        Y1 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        sTemp = Math.Round(PT(i).X, 2).ToString()
                        g.DrawString(sTemp, MyFont, SolidBrush1, X1 - 20, Y1 - 15)
                    Next
                End If
            Else

                'logarithmic x scale
                If MyD.MarkStyle = 0 Then
                    ' Same walk as the linear branch, but each vertex's x is placed by log10(x) -
                    ' XminLog, so every PT(i).X in range must be positive.
                    For i = iStart To nData
                        ' draw the lines with no marks

                        X2 = CInt(Xo + ((Math.Log(PT(i).X, 10) - XminLog) * iXorigin * kx))

                        Y2 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        g.DrawLine(MyPen, X1, Y1, X2, Y2)
                        X1 = X2
                        Y1 = Y2

                    Next
                End If

                If MyD.MarkStyle > 0 Then
                    DrawMark(g, X1, Y1, MyD)
                    For i = iStart To nData
                        ' draw the lines with the marks
                        X2 = CInt(Xo + ((Math.Log(PT(i).X, 10) - XminLog) * iXorigin * kx))
                        Y2 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        g.DrawLine(MyPen, X1, Y1, X2, Y2)
                        DrawMark(g, X2, Y2, MyD)
                        X1 = X2
                        Y1 = Y2

                    Next
                End If
                If MyD.ShowXvalues = True And MyD.ShowYvalues = True Then
                    'Show the value of x and values of y
                    For i = 0 To nData
                        X1 = CInt(Xo + ((Math.Log(PT(i).X, 10) - XminLog) * iXorigin * kx))
                        Y1 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        sTemp = "(" & Math.Round(PT(i).X, 2) & "," & Math.Round(PT(i).Y, 2) & ")"
                        g.DrawString(sTemp, MyFont, SolidBrush1, X1 - 20, Y1 - 15)
                    Next
                ElseIf MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                    'don't show x values, just show the values of y
                    For i = 0 To nData
                        X1 = CInt(Xo + ((Math.Log(PT(i).X, 10) - XminLog) * iXorigin * kx))
                        Y1 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        sTemp = Math.Round(PT(i).Y, 2)
                        g.DrawString(sTemp, MyFont, SolidBrush1, X1 - 20, Y1 - 15)
                    Next
                ElseIf MyD.ShowXvalues = True And MyD.ShowYvalues = False Then
                    'don't show y values, just show the values of x
                    For i = 0 To nData
                        X1 = CInt(Xo + ((Math.Log(PT(i).X, 10) - XminLog) * iXorigin * kx))
                        Y1 = CInt(Yo + ((PT(i).Y - dYorigin) * jYorigin * ky))
                        sTemp = Math.Round(PT(i).X, 2).ToString()
                        g.DrawString(sTemp, MyFont, SolidBrush1, X1 - 20, Y1 - 15)
                    Next
                End If
            End If

        Catch ex As Exception

        End Try
        ' The catch swallows any error, so this restore runs after both complete and interrupted
        ' drawing.
        If PenChanged Then
            MyPen.Color = PenColor0
        End If
        SolidBrush1.Dispose()

    End Sub


    ''' <summary>
    ''' Draws the x axis with its ticks, value labels, title and vertical gridlines, then the y axis
    ''' with the same parts and horizontal gridlines. Xo and Yo are the pixel column and row of the
    ''' axis origin. The y part is drawn by one of two branches, which differ in which end of the y
    ''' range sits at Yo.
    ''' </summary>
    Sub DrawGraphAxes(ByRef g As Graphics, ByVal Xo As Double, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyFontTitle As Font, ByRef MyFont As Font)
        Dim i As Integer
        Dim j As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim k As Double = MyG.ScaleX
        Dim m As Double = MyG.ScaleY
        Dim MyPen As Pen           'Pen for the axis
        Dim MyPenMajor As Pen      'major grid pen
        Dim MyPenMinor As Pen      'minor grid pen
        Dim SolidBrush1 As New System.Drawing.SolidBrush(Drawing.Color.Black)
        Dim titleX As String        'title of the x axis
        Dim titleY As String        'title of the y axis
        Dim Xminor As Integer        'short end x for a minor tick
        Dim Yminor As Integer        'short end y for a minor tick
        Dim XwidthY As Integer       'horizontal width of the Y value text measured in pixels
        Dim tickLength As Integer
        Dim j1 As Integer
        Dim XminorMajor As Integer, YminorMajor As Integer

        MyPen = MyG.XaxisPen
        MyPenMajor = MyG.MajorGridPenX
        MyPenMinor = MyG.MinorGridPenX
        ' XminorMajor is the right end of the horizontal y gridlines drawn later.
        XminorMajor = CInt(Xo + (Math.Abs(MyG.Xmax - MyG.Xmin) * k))
        ' When ReverseX is set, none of the x axis, its ticks, labels, title or vertical gridlines
        ' is drawn.
        If Not MyG.ReverseX Then
            'draw the xaxes
            X1 = CInt(Xo)
            Y1 = Yo
            ' The axis length uses the absolute range, so Xmin = 2, Xmax = 12 and k = 20 give a
            ' 200 px line starting at Xo.
            X2 = CInt(X1 + (Math.Abs(MyG.Xmax - MyG.Xmin) * k))
            Y2 = Yo
            ' Far end of the vertical gridlines.
            YminorMajor = CInt(Yo + (Math.Abs(MyG.Ymax - MyG.Ymin) * m))
            g.DrawLine(MyPen, X1, Y1, X2, Y2)
            'Show the title of x axis
            If Not MyG.ReverseY Then
                ' The title is roughly centred by shifting it left 3 px per character. It sits 20
                ' px below the axis, or 40 px above it when ReverseY is set.
                g.DrawString(MyG.Xtitle, MyFontTitle, SolidBrush1, ((X1 + X2) / 2) - (MyG.Xtitle.Length * 3), Y1 + 20)
            Else
                g.DrawString(MyG.Xtitle, MyFontTitle, SolidBrush1, ((X1 + X2) / 2) - (MyG.Xtitle.Length * 3), Y1 - 40)
            End If

            j = CInt(Xo)
            'major or minor tick
            If MyG.ReverseY Then
                Y2 = Yo + MyG.TickSizeX
                Yminor = CInt(Yo + MyG.TickSizeXmin)
            Else
                Y2 = Yo - MyG.TickSizeX
                Yminor = Yo - MyG.TickSizeXmin
            End If

            ' Major marks step from Xmin toward Xmax by MajorGridX, which must be greater than
            ' zero: a zero step never ends the loop, and a negative one draws nothing. Example: Xo
            ' = 60, k = 20, Xmin = 0, Xmax = 10 and MajorGridX = 2.5 put marks at 60, 110, 160,
            ' 210 and 260.
            For k1 As Double = MyG.Xmin To MyG.Xmax Step MyG.MajorGridX
                j = CInt(Xo + ((k1 - MyG.Xmin) * k))
                If MyG.UseMajorTickX Then
                    g.DrawLine(MyPen, j, Y1, j, Y2)
                End If
                If MyG.UseMajorGridX Then
                    g.DrawLine(MyPenMajor, j, Y1, j, YminorMajor)
                End If
                'draw text
                If MyG.UseMajorTickX Or MyG.UseMajorGridX Then
                    'Show X values
                    titleX = Math.Round(k1, 2)
                    ' A value label is drawn at each major position when either its tick or its
                    ' gridline is on. It sits 5 px left of the position, above the axis for
                    ' reversed y and below it otherwise.
                    If MyG.ReverseY Then
                        g.DrawString(titleX, MyFont, SolidBrush1, j - 5, Y1 - 20)
                    Else
                        g.DrawString(titleX, MyFont, SolidBrush1, j - 5, Y1 + 10)
                    End If
                End If
                ' Minor marks fill the gap after each major mark, from one minor step past it to
                ' one minor step short of the next major. With MajorGridX = 2.5 and MinorGridX =
                ' 0.5, the gap after 0 gets 0.5, 1.0, 1.5 and 2.0. A major at Xmax gets none, and
                ' the k2 <= Xmax test stops minors past the end when the range is not a whole
                ' number of major steps.
                If MyG.UseMinorTickX And k1 < MyG.Xmax Then
                    For k2 As Double = k1 + MyG.MinorGridX To k1 + MyG.MajorGridX - MyG.MinorGridX Step MyG.MinorGridX
                        j = CInt((Xo + ((k2 - MyG.Xmin) * k)))

                        If k2 <= MyG.Xmax Then
                            g.DrawLine(MyPen, j, Y1, j, Yminor)
                        End If
                    Next k2
                End If
                ' Minor gridlines use the same positions as minor ticks, but run the full plot
                ' height to YminorMajor with the minor pen.
                If MyG.UseMinorGridX And k1 < MyG.Xmax Then
                    For k2 As Double = k1 + MyG.MinorGridX To k1 + MyG.MajorGridX - MyG.MinorGridX Step MyG.MinorGridX
                        j = CInt((Xo + ((k2 - MyG.Xmin) * k)))

                        If k2 <= MyG.Xmax Then
                            g.DrawLine(MyPenMinor, j, Y1, j, YminorMajor)
                        End If
                    Next k2
                End If
            Next k1

        End If
        ' draw the y axes
        MyPen = MyG.YaxisPen
        MyPenMajor = MyG.MajorGridPenY
        MyPenMinor = MyG.MinorGridPenY
        ' With ReverseY, Ymax sits at Yo and values move away from it by (Ymax - y) * m, matching
        ' how DrawDataSeries places reversed y.
        If MyG.ReverseY Then
            X1 = CInt(Xo)
            Y1 = Yo
            X2 = CInt(Xo)
            Y2 = CInt(Y1 + (Math.Abs(MyG.Ymax - MyG.Ymin) * m))
            g.DrawLine(MyPen, X1, Y1, X2, Y2)
            ' Xminor briefly holds the plot's right edge for the closing line, then is reused
            ' below as the end of a minor tick.
            Xminor = CInt(Xo + ((MyG.Xmax - MyG.Xmin) * k))
            If MyG.UseMajorGridY Then
                'draw an extra line that will form the top or right of the box
                g.DrawLine(MyPen, Xminor, Y1, Xminor, Y2)
            End If

            'use a \r\n in the titleY so that text is centered at the point of insertion
            i = MyG.Ytitle.IndexOf("(")
            ' A title with "(" after its first character is broken before it onto a second line,
            ' so "Depth (m)" becomes "Depth " over "(m)". A "(" in first position, or none at all,
            ' leaves the title on one line.
            If i > 0 Then
                titleY = MyG.Ytitle.Substring(0, i) & vbCrLf
                j1 = MyG.Ytitle.Length
                titleY = titleY & MyG.Ytitle.Substring(i, j1 - i)
            Else
                titleY = MyG.Ytitle
            End If
            ' The title sits 55 px left of the axis, at the vertical middle of the axis line.
            g.DrawString(titleY, MyFontTitle, SolidBrush1, X1 - 55, (Y1 + Y2) / 2)

            X2 = CInt(Xo + MyG.TickSizeY)
            Xminor = CInt(Xo + MyG.TickSizeYmin) 'short end x for a minor tick
            ' Major marks run from Ymax down toward Ymin by MajorGridY, which must be greater than
            ' zero for the same reason as on x.
            For k1 As Double = MyG.Ymax To MyG.Ymin Step -MyG.MajorGridY
                j = CInt(Y1 + ((MyG.Ymax - k1) * m))
                If MyG.UseMajorTickY Then
                    g.DrawLine(MyPen, X1, j, X2, j)
                End If
                If MyG.UseMajorGridY Then
                    g.DrawLine(MyPenMajor, X1, j, XminorMajor, j)
                End If
                If MyG.UseMajorTickY Or MyG.UseMajorGridY Then

                    titleX = Math.Round(k1, 2)
                    ' Labels are right-aligned against the axis by their measured width plus 5 px,
                    ' with at least 10 px so short labels stay clear of it. titleX is reused here
                    ' for the y value text.
                    tickLength = CInt((g.MeasureString(titleX, MyFont).ToPointF.X + 5))
                    tickLength = Math.Max(tickLength, 10)

                    g.DrawString(titleX, MyFont, SolidBrush1, X1 - tickLength, j - 7)
                End If
                ' Minor marks fill downward from each major mark toward the next lower one. Values
                ' at or below Ymin are skipped, so nothing is drawn past the bottom of the range,
                ' and a major at Ymin gets none.
                If MyG.UseMinorTickY And k1 > MyG.Ymin Then
                    For k2 As Double = k1 - MyG.MinorGridY To k1 - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        If k2 > MyG.Ymin Then
                            j = CInt((Y1 + ((MyG.Ymax - k2) * m)))
                            g.DrawLine(MyPen, X1, j, Xminor, j)
                        End If
                    Next k2
                End If
                If MyG.UseMinorGridY And k1 > MyG.Ymin Then
                    For k2 As Double = k1 - MyG.MinorGridY To k1 - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        If k2 > MyG.Ymin Then
                            j = CInt((Y1 + ((MyG.Ymax - k2) * m)))
                            g.DrawLine(MyPenMinor, X1, j, XminorMajor, j)
                        End If
                    Next k2
                End If
            Next k1

        End If
        ' Without ReverseY, Ymin sits at Yo and values move away from it by (y - Ymin) * m. The
        ' loop still starts at Ymax, so when the range is not a whole number of steps, the lowest
        ' major mark falls short of Ymin.
        If Not MyG.ReverseY Then
            X1 = CInt(Xo)
            Y1 = Yo
            X2 = CInt(Xo)
            Y2 = CInt(Y1 + (Math.Abs(MyG.Ymax - MyG.Ymin) * m))
            g.DrawLine(MyPen, X1, Y1, X2, Y2)
            Xminor = CInt(Xo + ((MyG.Xmax - MyG.Xmin) * k))
            If MyG.UseMajorGridY Then
                'draw an extra line that will form the top or right of the box
                g.DrawLine(MyPen, Xminor, Y1, Xminor, Y2)
            End If

            'use a \r\n in the titleY so that text is centered at the point of insertion
            i = MyG.Ytitle.IndexOf("(")
            If i > 0 Then
                titleY = MyG.Ytitle.Substring(0, i) & vbCrLf
                j1 = MyG.Ytitle.Length
                titleY = titleY & MyG.Ytitle.Substring(i, j1 - i)
            Else
                titleY = MyG.Ytitle
            End If
            g.DrawString(titleY, MyFontTitle, SolidBrush1, X1 - 55, (Y1 + Y2) / 2)
            X2 = CInt(Xo + MyG.TickSizeY)
            Xminor = CInt(Xo + MyG.TickSizeYmin) 'short end x for a minor tick

            For k1 As Double = MyG.Ymax To MyG.Ymin Step -MyG.MajorGridY
                j = CInt(Y1 + ((k1 - MyG.Ymin) * m))

                If MyG.UseMajorTickY Then
                    g.DrawLine(MyPen, X1, j, X2, j)
                End If
                If MyG.UseMajorGridY Then
                    g.DrawLine(MyPenMajor, X1, j, XminorMajor, j)
                End If
                If MyG.UseMajorTickY Or MyG.UseMajorGridY Then
                    'Show Y values
                    titleY = CStr(Math.Round(k1, 2))
                    titleY = Math.Round(k1, 2)
                    ' Unlike the reversed branch, this label offset has no 10 px minimum.
                    XwidthY = CInt(g.MeasureString(titleY, MyFont).ToPointF.X + 5)
                    g.DrawString(titleY, MyFont, SolidBrush1, X1 - XwidthY, j - 7)
                End If
                If MyG.UseMinorTickY And k1 > MyG.Ymin Then
                    For k2 As Double = k1 - MyG.MinorGridY To k1 - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        If k2 > MyG.Ymin Then
                            j = CInt((Y1 + ((k2 - MyG.Ymin) * m)))

                            g.DrawLine(MyPen, X1, j, Xminor, j)
                        End If
                    Next k2
                End If
                If MyG.UseMinorGridY And k1 > MyG.Ymin Then
                    For k2 As Double = k1 - MyG.MinorGridY To k1 - MyG.MajorGridY + MyG.MinorGridY Step -MyG.MinorGridY
                        If k2 > MyG.Ymin Then
                            j = CInt((Y1 + ((k2 - MyG.Ymin) * m)))

                            g.DrawLine(MyPenMinor, X1, j, XminorMajor, j)
                        End If
                    Next k2
                End If
            Next k1
        End If
        SolidBrush1.Dispose()
    End Sub


End Module
