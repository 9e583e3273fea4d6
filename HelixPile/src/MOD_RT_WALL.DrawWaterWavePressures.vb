' Draws the water and wave pressure diagrams of an RT wall onto a Graphics surface. For each line
' in R.RL, the value at each point is scaled by SCLDraw and pushed back from the point along the
' angle from B_RT_Wall. The tips are joined into a polyline, and labelled arrows are drawn at the
' first point, every tenth point and the last point. Draw_MinMaxVals_RT_wall then writes the
' extreme, start and end values at the same tips. The water and wave routines differ in the array
' read (up or uWave), the arrow colour, and whether the min/max labels depend on ReverseY;
' Draw_WaterPressuresRTLine draws a single line with drawing objects owned by the caller.
Imports DeepExCloud
Imports HelixPile.MOD_WallResults
Imports HelixPile.MODgraphs

Partial Module MOD_RT_WALL

#Region "SLOPE DRAWING"

    ''' <summary>
    ''' Draws the up values at column MyN for every line, but only when MyG.ReverseY is True; an
    ''' exception inside the drawing loop is swallowed, so lines after the failing one are not
    ''' drawn.
    ''' </summary>
    Sub Draw_WaterStresses_RT_Wall(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef R As RT_Wall, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef Winst As WallInstance, ByRef MyI As ProjectInformation)
        Dim i As Integer, j As Integer, iRL As Integer
        Dim MyPen As New Pen(Color.Black)
        MyPen.Width = 1
        Dim x As Integer, y As Integer, x0 As Integer, y0 As Integer, xg As Integer, yg As Integer, Ntick As Integer, k As Integer
        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
        Dim MyBrushF As New SolidBrush(Color.Blue)
        Dim MyBrushText As New SolidBrush(Color.Black)
        Dim m As Double
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim PHI As Double
        Dim N As Integer
        Dim BETA_LINE() As Double

        Ntick = 10

        ' One angle per line is computed up front, so BETA_LINE has the same bounds as R.RL and
        ' each line's diagram uses a single direction.
        ReDim BETA_LINE(R.RL.GetUpperBound(0))
        For iRL = 0 To R.RL.GetUpperBound(0)
            BETA_LINE(iRL) = B_RT_Wall(R, iRL)
        Next

        If MyG.ReverseY = True Then
            ' The xg, yg, x0 and y0 set here are overwritten at the first point of each line
            ' before anything is drawn with them.
            yg = Yo + (MyG.Ymax - Winst.Top) * ScaleY
            xg = Xo + (MyWW.RES.x - MyG.Xmin) * ScaleX

            Try
                x0 = xg
                y0 = yg

                For iRL = 0 To R.RL.GetUpperBound(0)
                    If R.RL(iRL).xp IsNot Nothing Then
                        j = 0
                        PHI = BETA_LINE(iRL)
                        ' m is the value in pixels, and the tip sits m back from the point along
                        ' (cos PHI, sin PHI). Example: up = 2, SCLDraw = 10 and PHI = 0 give m =
                        ' 20, so the tip lies 20 pixels left of the point at the same height.
                        m = R.RL(iRL).up(j, MyN) * SCLDraw
                        ' Screen y is measured down from MyG.Ymax, so a higher world y lands
                        ' higher on screen; the Double result is rounded to a whole pixel when
                        ' stored in the Integer.
                        y0 = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY - m * Math.Sin(PHI)
                        x0 = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX - m * Math.Cos(PHI)
                        N = 0
                        xg = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX
                        yg = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY

                        ' The arrow runs from the offset tip back to the point on the line, and
                        ' its label is the value rounded to three decimals.
                        Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(R.RL(iRL).up(j, MyN), 3), False, Color.Blue, MyFont, MyBrushText)


                        ' Each step joins the previous tip to this one and then makes this tip the
                        ' new start; N counts points since the last arrow.
                        For j = 1 To R.RL(iRL).np
                            m = R.RL(iRL).up(j, MyN) * SCLDraw
                            N = N + 1

                            y = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY - m * Math.Sin(PHI)
                            x = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX - m * Math.Cos(PHI)
                            g.DrawLine(MyPen, x0, y0, x, y)

                            x0 = x
                            y0 = y

                            ' With Ntick = 10 and np = 25, loop arrows fall at j = 10 and 20, in
                            ' addition to those at 0 and 25.
                            If N = Ntick Then
                                xg = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX
                                yg = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY

                                Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(R.RL(iRL).up(j, MyN), 3), False, Color.Blue, MyFont, MyBrushText)

                                N = 0
                            End If

                        Next

                        ' After the loop, x0 and y0 hold the tip of point np, so the closing arrow
                        ' goes from that tip to its base point; when np is a multiple of 10, this
                        ' repeats the arrow already drawn in the loop.
                        j = R.RL(iRL).np
                        xg = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX
                        yg = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY
                        Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(R.RL(iRL).up(j, MyN), 3), False, Color.Blue, MyFont, MyBrushText)
                    End If

                Next

            Catch ex As Exception

            End Try

            ' The labels have their own Try, so a failure while drawing the diagrams does not stop
            ' them.
            If Show_MinMax Then

                Try
                    For iRL = 0 To R.RL.GetUpperBound(0)
                        Draw_MinMaxVals_RT_wall(g, MyN, R, R.RL(iRL), R.RL(iRL).up, MyG, SCLDraw, Xo, Yo, True, iRL, MyI)
                    Next
                Catch ex As Exception

                End Try
            End If

        End If

        ' These objects are created in this method, so they are released here.
        MyPen.Dispose()
        MyFont.Dispose()
        MyBrushF.Dispose()
        MyBrushText.Dispose()
    End Sub
    ''' <summary>
    ''' Draws one line as one pass of the loop in Draw_WaterStresses_RT_Wall does, but takes the
    ''' angle, scales and drawing objects from the caller, leaves disposal to the caller and uses
    ''' MyBrushF for arrow text; without a Try, exceptions reach the caller.
    ''' </summary>
    Sub Draw_WaterPressuresRTLine(ByRef RL As RT_Line, ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef SCLX As Double, ByRef SCLY As Double, ByRef SCLDraw As Double, ByRef MyPen As Pen, ByRef MyFont As Font, ByRef MyBrushF As Brush, ByRef Xo As Integer, ByRef Yo As Integer, ByRef BETA_LINE As Double)

        Dim j As Integer
        Dim x As Integer, y As Integer, x0 As Integer, y0 As Integer, xg As Integer, yg As Integer, Ntick As Integer, N As Integer
        Dim m As Double
        Dim PHI As Double

        PHI = BETA_LINE
        Ntick = 10

        If RL.xp IsNot Nothing Then

            j = 0
            m = RL.up(j, MyN) * SCLDraw

            ' Tip placement is the point's screen position minus m times (cos, sin) of the given
            ' angle, matching the multi-line routines.
            y0 = Yo + (MyG.Ymax - RL.yp(j)) * SCLY - m * Math.Sin(PHI)
            x0 = Xo + (RL.xp(j) - MyG.Xmin) * SCLX - m * Math.Cos(PHI)
            N = 0
            xg = Xo + (RL.xp(j) - MyG.Xmin) * SCLX
            yg = Yo + (MyG.Ymax - RL.yp(j)) * SCLY

            Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(RL.up(j, MyN), 3), False, Color.Blue, MyFont, MyBrushF)


            For j = 1 To RL.np
                m = RL.up(j, MyN) * SCLDraw
                N = N + 1

                y = Yo + (MyG.Ymax - RL.yp(j)) * SCLY - m * Math.Sin(PHI)
                x = Xo + (RL.xp(j) - MyG.Xmin) * SCLX - m * Math.Cos(PHI)
                g.DrawLine(MyPen, x0, y0, x, y)

                x0 = x
                y0 = y

                If N = Ntick Then
                    xg = Xo + (RL.xp(j) - MyG.Xmin) * SCLX
                    yg = Yo + (MyG.Ymax - RL.yp(j)) * SCLY

                    Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(RL.up(j, MyN), 3), False, Color.Blue, MyFont, MyBrushF)

                    N = 0
                End If

            Next

            ' x0 and y0 now hold the tip of point np, so the final arrow joins that tip to its
            ' base point.
            j = RL.np
            xg = Xo + (RL.xp(j) - MyG.Xmin) * SCLX
            yg = Yo + (MyG.Ymax - RL.yp(j)) * SCLY
            Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(RL.up(j, MyN), 3), False, Color.Blue, MyFont, MyBrushF)

        End If


    End Sub

    ''' <summary>
    ''' Does the same drawing as Draw_WaterStresses_RT_Wall, but reads uWave and draws in SlateBlue;
    ''' the diagrams still need MyG.ReverseY True.
    ''' </summary>
    Sub Draw_WavePressures_RT_Wall(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef R As RT_Wall, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef Winst As WallInstance, ByRef MyI As ProjectInformation)
        Dim i As Integer, j As Integer, iRL As Integer
        Dim MyPen As New Pen(Color.Black)
        MyPen.Width = 1
        Dim x As Integer, y As Integer, x0 As Integer, y0 As Integer, xg As Integer, yg As Integer, Ntick As Integer, k As Integer
        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
        Dim MyBrushF As New SolidBrush(Color.AliceBlue)
        Dim MyBrushText As New SolidBrush(Color.Black)
        Dim m As Double
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim PHI As Double
        Dim N As Integer
        Dim BETA_LINE() As Double

        Ntick = 10

        ReDim BETA_LINE(R.RL.GetUpperBound(0))
        For iRL = 0 To R.RL.GetUpperBound(0)
            BETA_LINE(iRL) = B_RT_Wall(R, iRL)
        Next

        If MyG.ReverseY = True Then
            yg = Yo + (MyG.Ymax - Winst.Top) * ScaleY
            xg = Xo + (MyWW.RES.x - MyG.Xmin) * ScaleX

            Try
                x0 = xg
                y0 = yg

                For iRL = 0 To R.RL.GetUpperBound(0)
                    If R.RL(iRL).xp IsNot Nothing Then
                        j = 0
                        PHI = BETA_LINE(iRL)
                        m = R.RL(iRL).uWave(j, MyN) * SCLDraw
                        y0 = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY - m * Math.Sin(PHI)
                        x0 = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX - m * Math.Cos(PHI)
                        N = 0
                        xg = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX
                        yg = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY

                        Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(R.RL(iRL).uWave(j, MyN), 3), False, Color.SlateBlue, MyFont, MyBrushText)


                        For j = 1 To R.RL(iRL).np
                            m = R.RL(iRL).uWave(j, MyN) * SCLDraw
                            N = N + 1

                            y = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY - m * Math.Sin(PHI)
                            x = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX - m * Math.Cos(PHI)
                            g.DrawLine(MyPen, x0, y0, x, y)

                            x0 = x
                            y0 = y

                            If N = Ntick Then
                                xg = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX
                                yg = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY

                                Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(R.RL(iRL).uWave(j, MyN), 3), False, Color.SlateBlue, MyFont, MyBrushText)

                                N = 0
                            End If

                        Next

                        j = R.RL(iRL).np
                        xg = Xo + (R.RL(iRL).xp(j) - MyG.Xmin) * ScaleX
                        yg = Yo + (MyG.Ymax - R.RL(iRL).yp(j)) * ScaleY
                        Draw_Arrow_FromTo(g, x0, y0, xg, yg, Math.Round(R.RL(iRL).uWave(j, MyN), 3), False, Color.SlateBlue, MyFont, MyBrushText)
                    End If

                Next

            Catch ex As Exception

            End Try
        End If

        ' This test sits outside the ReverseY test, so the labels are written even when the
        ' diagrams are not drawn.
        If Show_MinMax Then

            Try
                For iRL = 0 To R.RL.GetUpperBound(0)
                    Draw_MinMaxVals_RT_wall(g, MyN, R, R.RL(iRL), R.RL(iRL).uWave, MyG, SCLDraw, Xo, Yo, True, iRL, MyI)
                Next
            Catch ex As Exception

            End Try
        End If

        MyPen.Dispose()
        MyFont.Dispose()
        MyBrushF.Dispose()
        MyBrushText.Dispose()
    End Sub

    ''' <summary>
    ''' Writes value labels for one line at the same offset tips as the diagrams, rotated by the
    ''' line's angle and rounded to MyI.RoundF decimals; any exception is swallowed.
    ''' </summary>
    Sub Draw_MinMaxVals_RT_wall(ByRef g As Graphics, ByRef MyN As Integer, ByRef R As RT_Wall, ByRef RL As RT_Line, ByRef val(,) As Double, ByRef MyG As GraphSetting, ByRef SCLdraw As Double, Xo As Double, Yo As Double, showStartEnd As Boolean, ByRef iRL As Integer, ByRef MyI As ProjectInformation)
        Try

            If RL.xp Is Nothing Then Exit Sub
            ' NN comes from the upper bound of xp, so val needs at least NN + 1 rows for the scan
            ' below.
            Dim NN As Integer = RL.xp.GetUpperBound(0)

            Dim iImin As Integer = -1
            Dim iImax As Integer = -1

            ' Both start at zero, so a minimum is recorded only if some value is negative and a
            ' maximum only if some value is positive; the strict tests keep the first index among
            ' equal values. Example: values 0, -1.5, 3, 3, 2 give Xmin = -1.5 at index 1 and Xmax
            ' = 3 at index 2.
            Dim Xmin As Double
            Dim Xmax As Double
            For k As Integer = 0 To NN
                If val(k, MyN) < Xmin Then
                    Xmin = val(k, MyN)
                    iImin = k
                End If
                If val(k, MyN) > Xmax Then
                    iImax = k
                    Xmax = val(k, MyN)
                End If
            Next

            ' This is the same angle the diagram routines use for this line, so the labels sit on
            ' the diagram's tips.
            Dim B As Double = B_RT_Wall(R, iRL)

            Dim y As Integer
            Dim x As Integer
            Dim i As Integer
            ' iImin stays -1 when no value is below zero, and then no minimum label is written;
            ' iImax works the same way for positive values.
            If iImin >= 0 Then
                i = iImin
                y = Yo + (MyG.Ymax - RL.yp(i)) * MyG.ScaleY - Xmin * SCLdraw * Math.Sin(B)
                x = Xo + (RL.xp(i) - MyG.Xmin) * MyG.ScaleX - Xmin * SCLdraw * Math.Cos(B)
                RotateString(g, Math.Round(Xmin, MyI.RoundF), B, x, y, MyFontSmall)
            End If

            If iImax >= 0 Then
                i = iImax
                y = Yo + (MyG.Ymax - RL.yp(i)) * MyG.ScaleY - Xmax * SCLdraw * Math.Sin(B)
                x = Xo + (RL.xp(i) - MyG.Xmin) * MyG.ScaleX - Xmax * SCLdraw * Math.Cos(B)
                RotateString(g, Math.Round(Xmax, MyI.RoundF), B, x, y, MyFontSmall)
            End If

            ' A start or end label is written only for a non-zero value at a point that is not
            ' already the min or max. In the example above, the start value 0 is skipped, and the
            ' end value 2 at index 4 is labelled.
            If showStartEnd Then

                'show for start
                If val(0, MyN) <> 0 Then
                    ' Skipped when the first point already carries the min or max label, so the
                    ' same value is not written twice.
                    If iImin <> 0 And iImax <> 0 Then
                        i = 0
                        y = Yo + (MyG.Ymax - RL.yp(i)) * MyG.ScaleY - val(0, MyN) * SCLdraw * Math.Sin(B)
                        x = Xo + (RL.xp(i) - MyG.Xmin) * MyG.ScaleX - val(0, MyN) * SCLdraw * Math.Cos(B)
                        RotateString(g, Math.Round(val(0, MyN), MyI.RoundF), B, x, y, MyFontSmall)
                    End If
                End If
                'show for end 
                If val(NN, MyN) <> 0 Then
                    ' The last point gets the same duplicate check against the min and max
                    ' indexes.
                    If iImin <> NN And iImax <> NN Then
                        i = NN
                        y = Yo + (MyG.Ymax - RL.yp(i)) * MyG.ScaleY - val(i, MyN) * SCLdraw * Math.Sin(B)
                        x = Xo + (RL.xp(i) - MyG.Xmin) * MyG.ScaleX - val(i, MyN) * SCLdraw * Math.Cos(B)
                        RotateString(g, Math.Round(val(i, MyN), MyI.RoundF), B, x, y, MyFontSmall)
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Module
