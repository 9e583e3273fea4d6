''' <summary>
''' Draws the pile's result diagrams in 2D with GDI+ and drives the pile's 3D rendering.
''' Draw_Along_Points and its _Perp variant trace a closed GraphicsPath through two values per
''' station (VALI, VALJ) over the StressPoint coordinates, fill it with a see-through brush, outline
''' it, and can then pass the same arguments to the matching PlotValuesLocalMaximaMin routine, which
''' writes numeric labels at peaks, ends and jumps. All four share one model-to-pixel mapping:
''' GraphSetting origin, Xmin/Ymax and scales, plus a baseline pushed by Offset along an angle a
''' quarter turn from what FindAnglefromX returns for the last and first stations. For 3D,
''' graphicObjects is cleared and rebuilt for the helical or non-helical shape, then drawn, and
''' getDispScale gives a factor that normalises displacements.
''' </summary>
Module MOD_PileClass
    Partial Public Class Pile

        ''' <summary>
        ''' Ordinates here go straight along screen X, whatever the pile's tilt; only the Offset
        ''' shift follows angle A. Each station adds two points, VALI(i) then VALJ(i), at the same
        ''' Y, so a jump between the two ends of a station shows as a horizontal step.
        ''' </summary>
        Public Sub Draw_Along_Points_Perp(ByRef g As Graphics, ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As MODgraphs.GraphSetting,
                       ByVal SCLDraw As Double,
                       ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                       ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByVal MyUnit As String,
                        ByRef OptTypeValSwitch As Boolean,
                        ByRef Show_MinMaxB As Boolean)

            Dim i As Integer, k As Integer, X1 As Integer, Y1 As Integer, X2 As Integer, Y2 As Integer
            Dim myZToUnit As Double, myXToUnit As Double
            Dim MyFont As Font
            Dim i1 As Integer, i2 As Integer, i3 As Integer, i4 As Integer
            Dim x(4) As Integer, y(4) As Integer
            Dim myBrush As New SolidBrush(Color.Black)
            MyFont = New Font("Arial", 8, FontStyle.Regular)
            Dim MyBrushSmall As New SolidBrush(Color.Black)
            ' ScaleY and ScaleX turn model Z and X lengths into pixels; ordinate values use
            ' SCLDraw instead, so diagram size does not depend on the plot scale.
            myZToUnit = MyG.ScaleY
            myXToUnit = MyG.ScaleX
            Dim gPath As New Drawing2D.GraphicsPath

            Try
                ' The station count comes from VALI's upper bound, so W.X, W.Z and VALJ need at
                ' least as many entries; a shorter array throws, and the Catch below drops the
                ' rest of the drawing.
                i2 = VALI.GetUpperBound(0)
                Dim A As Double

                ' The angle uses the last and first stations only, so a single A serves every
                ' station; adding π/2 turns it a quarter turn before its sine and cosine place the
                ' Offset shift.
                A = FindAnglefromX(W.X(i2), W.Z(i2), W.X(0), W.Z(0))
                A += Math.PI / 2

                i1 = 0
                ' Screen Y grows downward, so Ymax - Z puts deeper points lower: with Yo=10,
                ' Ymax=0, Z=-5 and ScaleY=4, Y is 10+20=30 before the Offset term. The Double is
                ' rounded when it is stored in the Integer.
                Y1 = Yo + (MyG.Ymax - W.Z(i1)) * myZToUnit + Offset * Math.Sin(A) * myZToUnit
                X1 = Xo + (W.X(i1) - MyG.Xmin) * myXToUnit - Offset * Math.Cos(A) * myXToUnit
                Dim i12 As Integer

                For i = 0 To i2
                    Y2 = Yo + (MyG.Ymax - W.Z(i)) * myZToUnit + Offset * Math.Sin(A) * myZToUnit
                    X2 = Xo + (W.X(i) - MyG.Xmin) * myXToUnit - VALI(i) * SCLDraw - Offset * myXToUnit * Math.Cos(A)
                    gPath.AddLine(X1, Y1, X2, Y2)

                    ' k uses the same Y as Y2, so the line from the VALI point to the VALJ point
                    ' is horizontal.
                    k = Yo + (MyG.Ymax - W.Z(i)) * myZToUnit + Offset * Math.Sin(A) * myZToUnit
                    i4 = Xo + (W.X(i) - MyG.Xmin) * myXToUnit - VALJ(i) * SCLDraw - Offset * myXToUnit * Math.Cos(A)
                    gPath.AddLine(X2, Y2, i4, k)
                    ' The VALJ point becomes the start of the next segment, so the
                    ' station-to-station line runs from VALJ(i) to VALI(i+1).
                    X1 = i4
                    Y1 = k
                Next i


                ' The path returns to the baseline at the last station, so the area between the
                ' diagram and the baseline is closed for filling.
                i = i2
                Y1 = Yo + (MyG.Ymax - W.Z(i)) * myZToUnit + Offset * Math.Sin(A) * myZToUnit
                X1 = Xo + (W.X(i) - MyG.Xmin) * myXToUnit - Offset * Math.Cos(A) * myXToUnit
                gPath.AddLine(X2, Y2, X1, Y1)
                gPath.CloseFigure()
                Dim TR As Integer
                ' ReturnColor never gets a level below 25, whatever ShowTransparentLevel holds.
                TR = Math.Max(ShowTransparentLevel, 25)
                myBrush.Color = MODgraphs.ReturnColor(ShowTransparentModel, TR, MyFillBrush.Color)

                ' Filling comes before the outline so the pen line stays visible over the
                ' translucent fill.
                g.FillPath(myBrush, gPath)
                g.DrawPath(MyPen, gPath)
            Catch ex As Exception

            End Try
            ' These Dispose calls come after the Try block, so they still run when an exception
            ' cut the drawing short.
            gPath.Dispose()
            MyBrushSmall.Dispose()
            myBrush.Dispose()
            MyFont.Dispose()
            ' Labels come after the fill so that the text sits on top of the shape.
            If Show_MinMaxB Then
                PlotValuesLocalMaximaMin_Perp(g, W, MyG, SCLDraw,
                                      Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)

                Exit Sub

            End If


        End Sub

        ''' <summary>
        ''' Unlike the _Perp variant, each ordinate is pushed along angle A: X drops by
        ''' V·SCLDraw·cos A and Y rises by V·SCLDraw·sin A, so the diagram stands off the pile line
        ''' at that angle. OptFill chooses between a filled area closed on the baseline and an open,
        ''' outlined polyline.
        ''' </summary>
        Public Sub Draw_Along_Points(ByRef g As Graphics, ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As MODgraphs.GraphSetting,
                      ByVal SCLDraw As Double,
                      ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                      ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByVal MyUnit As String,
                       ByRef OptTypeValSwitch As Boolean,
                     ByRef Show_MinMaxB As Boolean, ByVal OptFill As Boolean)

            Dim i As Integer, k As Integer, X1 As Integer, Y1 As Integer, X2 As Integer, Y2 As Integer
            Dim myZToUnit As Double, myXtoUnit As Double
            Dim MyFont As Font
            Dim i1 As Integer, i2 As Integer, i3 As Integer, i4 As Integer
            Dim x(4) As Integer, y(4) As Integer
            Dim myBrush As New SolidBrush(Color.Black)
            MyFont = New Font("Arial", 8, FontStyle.Regular)
            Dim MyBrushSmall As New SolidBrush(Color.Black)
            myZToUnit = MyG.ScaleY
            myXtoUnit = MyG.ScaleX
            Dim gPath As New Drawing2D.GraphicsPath

            Try
                i2 = VALI.GetUpperBound(0)
                Dim Ang As Double

                Ang = FindAnglefromX(W.X(i2), W.Z(i2), W.X(0), W.Z(0))
                Ang += Math.PI / 2

                ' With filling on, the path starts on the baseline at station 0 so that the closed
                ' figure includes the baseline edge.
                If OptFill Then
                    i1 = 0
                    Y1 = Yo + (MyG.Ymax - W.Z(i1)) * myZToUnit + Offset * Math.Sin(Ang) * myZToUnit
                    X1 = Xo + (W.X(i1) - MyG.Xmin) * myXtoUnit - Offset * Math.Cos(Ang) * myXtoUnit
                Else
                    ' Without filling, the start point is the VALI point of station 1, not a
                    ' baseline point, so the path never touches the baseline.
                    i1 = 1
                    Y1 = Yo + (MyG.Ymax - W.Z(i1)) * myZToUnit + VALI(i1) * SCLDraw * Math.Sin(Ang) + Offset * Math.Sin(Ang) * myZToUnit
                    X1 = Xo + (W.X(i1) - MyG.Xmin) * myXtoUnit - VALI(i1) * SCLDraw * Math.Cos(Ang) - Offset * Math.Cos(Ang) * myXtoUnit
                End If

                Dim i12 As Integer

                For i = 0 To i2
                    ' Example: if A were π, sin A = 0 and cos A = -1, so VALI=2 with SCLDraw=10
                    ' moves the point 20 pixels to the right and 0 vertically.
                    Y2 = Yo + (MyG.Ymax - W.Z(i)) * myZToUnit + VALI(i) * SCLDraw * Math.Sin(Ang) + Offset * Math.Sin(Ang) * myZToUnit
                    X2 = Xo + (W.X(i) - MyG.Xmin) * myXtoUnit - VALI(i) * SCLDraw * Math.Cos(Ang) - Offset * Math.Cos(Ang) * myXtoUnit
                    gPath.AddLine(X1, Y1, X2, Y2)

                    ' VALI(i) and VALJ(i) are pushed from the same station point, so a change
                    ' between them shows as a step along direction A.
                    k = Yo + (MyG.Ymax - W.Z(i)) * myZToUnit + VALJ(i) * SCLDraw * Math.Sin(Ang) + Offset * Math.Sin(Ang) * myZToUnit
                    i4 = Xo + (W.X(i) - MyG.Xmin) * myXtoUnit - VALJ(i) * SCLDraw * Math.Cos(Ang) - Offset * Math.Cos(Ang) * myXtoUnit
                    gPath.AddLine(X2, Y2, i4, k)
                    X1 = i4
                    Y1 = k
                Next i

                ' The closing line back to the baseline at the last station is added only when
                ' filling; the open polyline ends at the last VALJ point.
                If OptFill Then
                    i = i2
                    Y1 = Yo + (MyG.Ymax - W.Z(i)) * myZToUnit + Offset * Math.Sin(Ang) * myZToUnit
                    X1 = Xo + (W.X(i) - MyG.Xmin) * myXtoUnit - Offset * Math.Cos(Ang) * myXtoUnit
                    gPath.AddLine(X2, Y2, X1, Y1)
                End If

                If OptFill Then gPath.CloseFigure()

                If OptFill Then

                    Dim TR As Integer
                    TR = Math.Max(ShowTransparentLevel, 25)
                    myBrush.Color = MODgraphs.ReturnColor(ShowTransparentModel, TR, MyFillBrush.Color)
                    g.FillPath(myBrush, gPath)
                End If
                ' The outline is always stroked, so the open polyline is still visible when
                ' nothing is filled.
                g.DrawPath(MyPen, gPath)

            Catch ex As Exception

            End Try
            gPath.Dispose()
            MyBrushSmall.Dispose()
            myBrush.Dispose()
            MyFont.Dispose()

            If Show_MinMaxB Then
                PlotValuesLocalMaximaMin(g, W, MyG, SCLDraw,
                                      Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)


                Exit Sub

            End If
        End Sub


        ''' <summary>
        ''' PlotValuesLocalMaximaMin
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="W"></param>
        ''' <param name="MyG"></param>
        ''' <param name="SCLDraw"></param>
        ''' <param name="Xo"></param>
        ''' <param name="Yo"></param>
        ''' <param name="MyFillBrush"></param>
        ''' <param name="MyPen"></param>
        ''' <param name="Offset"></param>
        ''' <param name="VALI"></param>
        ''' <param name="VALJ"></param>
        ''' <param name="MyUnit"></param>
        ''' <remarks>Disegna max e min dei diagrammi</remarks>
        Public Shared Sub PlotValuesLocalMaximaMin_Perp(ByRef g As Graphics, ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As MODgraphs.GraphSetting,
                             ByVal SCLDraw As Double,
                             ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                             ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByRef MyUnit As String,
                              ByRef OptTypeValSwitch As Boolean)

            Dim i As Integer, kmax As Integer, X1 As Integer, Y1 As Integer
            Dim MyStrToShow As String
            Dim myminZtoUnit As Double, myminXtoUnit As Double
            Dim i2 As Integer
            Dim found As Boolean

            myminZtoUnit = MyG.ScaleY
            myminXtoUnit = MyG.ScaleX
            Try
                ' kmax comes from W.Z, not from VALI, so VALI and VALJ need at least kmax+1
                ' entries. With fewer than three stations the peak loop does not run.
                kmax = W.Z.GetUpperBound(0)
                Dim A As Double 'angolo misurato col pt1
                A = FindAnglefromX(W.X(kmax), W.Z(kmax), W.X(0), W.Z(0))
                A += Math.PI / 2

                If Not OptTypeValSwitch Then
                    For i = 1 To kmax - 1
                        ' Station i is a local peak when |VALI(i)| is strictly larger than both
                        ' neighbours; at i=1 it must also beat |VALJ(0)|. Example: VALI = {0, 3,
                        ' 5, 2} labels only station 2 with 5. A plateau of equal values is never
                        ' labelled.
                        If (Math.Abs(VALI(i)) > Math.Abs(VALI(i - 1))) And
                            Math.Abs(VALI(i)) > Math.Abs(VALI(i + 1)) AndAlso (Not i = 1 Or
                            Math.Abs(VALI(i)) > Math.Abs(VALJ(i - 1))) Then

                            Y1 = Yo + (MyG.Ymax - W.Z(i)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                            ' As in Draw_Along_Points_Perp, the label sits at the ordinate's tip
                            ' shifted only in screen X, so it lands on the drawn diagram.
                            X1 = Xo + (W.X(i) - MyG.Xmin) * myminXtoUnit - VALI(i) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)

                            ' Math.Round to iR decimals then string concatenation: 12.346 with
                            ' iR=2 becomes "12.35" followed by MyUnit.
                            MyStrToShow = Math.Round(VALI(i), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If
                    Next i

                    If Not found Then
                        i2 = 0
                        Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                        X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)

                        ' The top-end value is labelled only if it is non-zero and at least as
                        ' large in magnitude as VALI(1), so a smaller end value next to a bigger
                        ' first interior value gets no label.
                        If VALJ(i2) <> 0.0# And Math.Abs(VALJ(0)) >= Math.Abs(VALI(1)) Then
                            MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If


                        i2 = kmax
                        Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                        X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)
                        ' The bottom-end VALJ is labelled whenever it is non-zero.
                        If VALJ(i2) <> 0.0# Then
                            MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If

                    Else ' found - trovato valore di azzeramento
                        ' This branch checks VALI(0) for zero but writes VALJ(0), the value the
                        ' diagram starts from.
                        If VALI(0) <> 0 Then
                            i2 = 0
                            Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                            X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)

                            MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If


                        i2 = kmax
                        Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                        X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)
                        If VALJ(i2) <> 0.0# Then
                            MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If
                    End If

                Else ' caso in cui entrambi i valori di estremità
                    'sono diagrammati e rappresentati
                    i2 = 0
                    ' In this mode every discontinuity gets a label: the start value VALJ(0), both
                    ' sides of each interior station where VALI and VALJ differ, and the end value
                    ' VALI(kmax). Zero ends are labelled here too.
                    Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                    X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)

                    MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                    g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)

                    For i = 1 To kmax - 1

                        ' The comparison is exact, so values that differ only by rounding noise
                        ' still produce two labels, which may overlap.
                        If VALI(i) <> VALJ(i) Then
                            Y1 = Yo + (MyG.Ymax - W.Z(i)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                            X1 = Xo + (W.X(i) - MyG.Xmin) * myminXtoUnit - VALI(i) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)

                            MyStrToShow = Math.Round(VALI(i), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)

                            Y1 = Yo + (MyG.Ymax - W.Z(i)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                            X1 = Xo + (W.X(i) - MyG.Xmin) * myminXtoUnit - VALJ(i) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)

                            MyStrToShow = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If

                    Next i

                    i2 = kmax
                    Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + Offset * Math.Sin(A) * myminZtoUnit
                    ' The last station is labelled with VALI, unlike the other branch, which uses
                    ' VALJ at kmax.
                    X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALI(i2) * SCLDraw - Offset * myminXtoUnit * Math.Cos(A)

                    MyStrToShow = Math.Round(VALI(i2), iR) & MyUnit
                    g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)

                End If


            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' The layout matches PlotValuesLocalMaximaMin_Perp, but positions follow angle A as in
        ''' Draw_Along_Points, and the found flag decides whether the fallback search for a largest
        ''' interior value runs.
        ''' </summary>
        Public Sub PlotValuesLocalMaximaMin(ByRef g As Graphics, ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As MODgraphs.GraphSetting,
                                 ByVal SCLDraw As Double,
                                 ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                                 ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByRef MyUnit As String,
                                 ByRef OptTypeValSwitch As Boolean)

            Dim i As Integer, kmax As Integer, X1 As Integer, Y1 As Integer
            Dim MyStrToShow As String
            Dim MyMaxNow As Double, MyMaxZnow As Double
            Dim myXoff As Integer
            Dim myminZtoUnit As Double, myminXtoUnit As Double
            Dim i2 As Integer
            Dim found As Boolean


            myminZtoUnit = MyG.ScaleY
            myminXtoUnit = MyG.ScaleX
            Try
                kmax = W.Z.GetUpperBound(0)
                Dim A As Double 'angolo misurato col pt1
                A = FindAnglefromX(W.X(kmax), W.Z(kmax), W.X(0), W.Z(0))
                A += Math.PI / 2
                If Not OptTypeValSwitch Then
                    For i = 1 To kmax - 1
                        ' The peak test uses VALI only; the i=1 comparison with VALJ(0) is handled
                        ' below by swapping which value is shown instead of skipping the label.
                        If (Math.Abs(VALI(i)) > Math.Abs(VALI(i - 1))) And
                           Math.Abs(VALI(i)) > Math.Abs(VALI(i + 1)) Then
                            i2 = 0
                            ' trovo se ha il massimo
                            myXoff = 0
                            MyMaxNow = VALI(i)
                            MyMaxZnow = W.Z(i)
                            ' se è un picco in uscita allora si esclude dalla ricerca dicentro
                            ' provo a fare il confronto in valore assoluto
                            If i = 1 Then
                                ' If the top value VALJ(0) is bigger in magnitude than the first
                                ' interior peak, the label shows VALJ(0) at Z(0) instead, while X
                                ' is still computed from station 1.
                                If Math.Abs(VALJ(0)) > Math.Abs(MyMaxNow) Then
                                    MyMaxNow = VALJ(0)
                                    MyMaxZnow = W.Z(0)
                                    ' myXoff is subtracted from Y below, raising that swapped
                                    ' label 20 pixels so it does not sit on the diagram's top
                                    ' edge.
                                    myXoff = 20
                                End If
                            End If
                            Y1 = Yo + (MyG.Ymax - MyMaxZnow) * myminZtoUnit - myXoff +
                                 MyMaxNow * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                            X1 = Xo + (W.X(i) - MyG.Xmin) * myminXtoUnit - MyMaxNow * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit
                            MyStrToShow = Math.Round(MyMaxNow, iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                            ' One detected peak is enough to skip the fallback search for the
                            ' largest interior value.
                            found = True
                        End If
                    Next i


                    Dim MinNow As Double


                    ' With no interior peak, labels go on the two ends plus the single interior
                    ' station whose |VALJ| is strictly larger than both end magnitudes.
                    If Not found Then
                        i2 = 0
                        Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + VALJ(i2) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                        X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit

                        If VALJ(i2) <> 0.0# Then
                            MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If

                        ' MinNow is first the larger end magnitude; an interior station must beat
                        ' it to be labelled.
                        MinNow = Math.Abs(VALJ(i2))

                        i2 = kmax
                        Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + VALJ(i2) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                        X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit
                        If VALJ(i2) <> 0.0# Then
                            MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If

                        MinNow = Math.Max(Math.Abs(VALJ(i2)), MinNow)
                        Dim iImax As Integer = -1
                        For i = 1 To kmax - 1
                            ' Strict greater-than keeps the first of equal maxima: for VALJ = {1,
                            ' 4, 6, 6, 2}, MinNow starts at 2, then becomes 4 at station 1 and 6
                            ' at station 2, and station 3 does not replace it.
                            If Math.Abs(VALJ(i)) > MinNow Then
                                iImax = i
                                MinNow = Math.Abs(VALJ(i))
                            End If
                        Next i
                        ' iImax stays at -1 when no interior value beats the ends, so no extra
                        ' label is drawn.
                        If iImax > 0 Then
                            i2 = iImax
                            Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + VALJ(i2) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                            X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit
                            If VALJ(i2) <> 0.0# Then
                                MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                                g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                            End If
                        End If

                    Else ' found - trovato valore di azzeramento
                        ' After peaks were found, only the end values are added; interior stations
                        ' already have their peak labels.
                        If VALI(0) <> 0 Then
                            i2 = 0
                            Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + VALJ(i2) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                            X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit

                            MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If


                        i2 = kmax
                        Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + VALJ(i2) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                        X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit
                        If VALJ(i2) <> 0.0# Then
                            MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If
                    End If

                Else ' caso in cui entrambi i valori di estremità
                    'sono diagrammati e rappresentati
                    i2 = 0
                    ' Both-ends mode: labels go at the start, at each interior jump and at the
                    ' end, with positions pushed along A like the diagram points.
                    Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + VALJ(i2) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                    X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALJ(i2) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit

                    MyStrToShow = Math.Round(VALJ(i2), iR) & MyUnit
                    g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)

                    For i = 1 To kmax - 1

                        ' Exact inequality decides when a station counts as a jump; equal values
                        ' get no interior label.
                        If VALI(i) <> VALJ(i) Then
                            Y1 = Yo + (MyG.Ymax - W.Z(i)) * myminZtoUnit + VALI(i) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                            X1 = Xo + (W.X(i) - MyG.Xmin) * myminXtoUnit - VALI(i) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit

                            MyStrToShow = Math.Round(VALI(i), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)

                            Y1 = Yo + (MyG.Ymax - W.Z(i)) * myminZtoUnit + VALJ(i) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                            X1 = Xo + (W.X(i) - MyG.Xmin) * myminXtoUnit - VALJ(i) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit

                            MyStrToShow = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)
                        End If

                    Next i

                    i2 = kmax
                    Y1 = Yo + (MyG.Ymax - W.Z(i2)) * myminZtoUnit + VALI(i2) * SCLDraw * Math.Sin(A) + Offset * Math.Sin(A) * myminZtoUnit
                    X1 = Xo + (W.X(i2) - MyG.Xmin) * myminXtoUnit - VALI(i2) * SCLDraw * Math.Cos(A) - Offset * Math.Cos(A) * myminXtoUnit

                    MyStrToShow = Math.Round(VALI(i2), iR) & MyUnit
                    g.DrawString(MyStrToShow, MyFontSmall, Brushes.Black, X1, Y1)

                End If


            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Fills every result record with synthetic curves: a full sine period of amplitude 40 for
        ''' the moment, a shear falling linearly from n/2 to -n/2 and DX falling from 2 to 0, where
        ''' n is the upper bound. Top and bottom values are equal, so no jumps appear.
        ''' </summary>
        Public Sub PassSampleDataToMomentShearDX(ByRef W As MOD_HelicalPileResults.StressPoint)

            Dim i As Integer
            For i = 0 To W.PYpileRES.GetUpperBound(0)
                ' Example with upper bound 4: at i=1 the moment is 40·sin(π/2)=40, the shear is
                ' 2-1=1 and DX is 2-0.5=1.5. With a single record the ratio is 0/0.
                W.PYpileRES(i).MTOP_XX = 40 * Math.Sin(i / W.PYpileRES.GetUpperBound(0) * 2 * Math.PI)
                W.PYpileRES(i).MBOT_XX = W.PYpileRES(i).MTOP_XX
                W.PYpileRES(i).VTOP_XX = W.PYpileRES.GetUpperBound(0) / 2 - i
                W.PYpileRES(i).VBOT_XX = W.PYpileRES(i).VTOP_XX
                W.PYpileRES(i).DX = (2 - 2 * i / W.PYpileRES.GetUpperBound(0))
            Next i
        End Sub
        ''' <summary>
        ''' Draws every soil object as a wireframe, then textured when its design section is
        ''' calculated and it has texture coordinates; otherwise it is drawn with opacity 1.
        ''' </summary>
        Public Sub renderSoilFemGraphics(ByVal currentDS As Object)

            ' An empty list returns at once, before DesignSections is looked up.
            If graphicObjects3dSoil.Count = 0 Then Exit Sub
            For i = 0 To graphicObjects3dSoil.Count - 1
                graphicObjects3dSoil(i).drawWire()
                If DesignSections(currentDS).IsCalculated And Not IsNothing(graphicObjects3dSoil(i).texcoords) Then
                    ' The texture-coordinate array state is switched on only around the textured
                    ' draw and off again right after, so later non-textured draws do not read
                    ' texture coordinates.
                    OpenTK.Graphics.OpenGL.GL.EnableClientState(OpenTK.Graphics.OpenGL.ArrayCap.TextureCoordArray)
                    graphicObjects3dSoil(i).drawGraphicsTexture(1)
                    OpenTK.Graphics.OpenGL.GL.DisableClientState(OpenTK.Graphics.OpenGL.ArrayCap.TextureCoordArray)
                Else
                    graphicObjects3dSoil(i).drawGraphicsOpacity(1)
                End If
            Next i
            Exit Sub
        End Sub
        ''' <summary>
        ''' Returns the reciprocal of the largest absolute DX, DY or DZ over all result records of
        ''' the given stage, so multiplying displacements by it scales the biggest one to 1.
        ''' Example: a largest component of 0.02 gives 50.
        ''' </summary>
        Public Function getDispScale(ByVal stg As Object)

            Dim max As Double = 0

            For i = 0 To Me.MyRes.StressPoints(stg).PYpileRES.GetUpperBound(0)
                max = System.Math.Max(max, System.Math.Abs(Me.MyRes.StressPoints(stg).PYpileRES(i).DX))
                max = System.Math.Max(max, System.Math.Abs(Me.MyRes.StressPoints(stg).PYpileRES(i).DY))
                max = System.Math.Max(max, System.Math.Abs(Me.MyRes.StressPoints(stg).PYpileRES(i).DZ))
            Next

            ' When every displacement is zero, 0 is returned instead of dividing by zero, so
            ' scaled displacements stay zero.
            If max = 0 Then
                Return 0
            Else
                Return 1 / max
            End If

        End Function
        ''' <summary>
        ''' For each object the wireframe is drawn first and the main graphics after it.
        ''' </summary>
        Public Sub renderGraphics3D()
            For i = 0 To graphicObjects.Count - 1
                graphicObjects(i).drawWire()
                graphicObjects(i).drawGraphics()
            Next i
        End Sub

        ''' <summary>
        ''' The previous objects are dropped before the deformed shape is rebuilt by the helical or
        ''' non-helical builder for stage istg, at the given centre and displacement scale.
        ''' </summary>
        Public Sub updateGraphics3Ddeformed(ByVal xc, ByVal yc, ByVal zc, ByVal scale, ByVal istg)

            graphicObjects.Clear()
            If IsHelical() Then
                Call update3DhelicalDeformed(xc, yc, zc, scale, istg)
            Else
                Call update3dnonhelicaldeformed(xc, yc, zc, scale, istg)
            End If

        End Sub

        ''' <summary>
        ''' Like updateGraphics3Ddeformed but for the undeformed shape: the list is cleared and
        ''' rebuilt with wireOffset passed to the chosen builder.
        ''' </summary>
        Public Sub updateGraphics3D(ByVal xc, ByVal yc, ByVal zc, ByVal wireOffset)

            graphicObjects.Clear()
            If IsHelical() Then
                Call update3Dhelical(xc, yc, zc, wireOffset)
            Else
                Call update3dNonhelical(xc, yc, zc, wireOffset)
            End If

        End Sub

    End Class
End Module
