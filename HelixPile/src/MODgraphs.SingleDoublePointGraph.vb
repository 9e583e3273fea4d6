' Draws vertical profile graphs: each row of a value table is plotted horizontally from a baseline
' column at the row's Y position, either as one value per row (Draw_NewSinglePointGraph) or as a
' pair of values per row (Draw_NewDoublePointGraph). Both methods work in the same order: find the
' extreme rows, build a GraphicsPath through the points, outline or fill it against the baseline,
' then add arrows, point marks and value labels. Every pixel position uses the same mapping, x = X
' + value / DIV * SCLDraw and y = Yo + (Ymax - Yval) * Ysc, reading column MyN of the value
' arrays. Nothing is drawn unless MyG.ReverseY is True, and each method disposes the GDI objects
' it creates before returning.
Partial Module MODgraphs

    ''' <summary>
    ''' Plots column MyN of VAL against the Y positions in Yval, with one row per Yval entry. Type
    ''' is ByRef and is rewritten from MyDS before drawing, so the caller sees the mode that was
    ''' used. VALminR and VALmaxR are read only in mode 3, to scale each segment's colour.
    ''' </summary>
    Public Sub Draw_NewSinglePointGraph(ByRef g As Graphics, MyN As Integer, ByRef VAL(,) As Double, ByRef Yval() As Double, ByRef DIV As Double, ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings, ByRef SCLDraw As Double, ByRef Xplot As Double, Xo As Double, Yo As Double, ByRef Show_MinMaxB As Boolean, ByRef UnitS As String, ByRef Type As Integer, ByRef MyFillBrush As Brush, ByRef TurnValuesToPositive As Boolean, ByRef MyGS As GraphSetting, ByRef iRound As Integer, ByRef VALminR(,) As Double, ByRef VALmaxR(,) As Double, ByRef MyFont As Font, ByRef ShowOnlyNegativePositiveChangesB As Boolean)

        Dim i As Integer, j As Integer, k As Integer, a As Integer, b As Integer
        Dim n3 As Integer, n As Integer, n2 As Integer, X As Integer, Y As Integer, Y2 As Integer
        Dim MyPen As Pen = New Pen(Color.Black)
        Dim MyBrush As Brush = New SolidBrush(Color.Black)
        Dim MyBrush2 As SolidBrush = New SolidBrush(Color.Black)
        Dim W As Double
        Dim Xsc As Double = MyG.ScaleX
        Dim Ysc As Double = MyG.ScaleY
        Dim l As Double, cmax As Integer, cmin As Integer
        Dim MaxV As Double, MinV As Double
        Dim ST As String, myst As String
        'draw series
        Dim Pen1 As Pen = New Pen(MyDS.ForeColor)
        Pen1.Width = 1.0!
        Dim GrPath As Drawing.Drawing2D.GraphicsPath = New Drawing.Drawing2D.GraphicsPath
        Dim GraphPath As Drawing.Drawing2D.GraphicsPath = New Drawing.Drawing2D.GraphicsPath
        Dim Gpath As Drawing.Drawing2D.GraphicsPath = New Drawing.Drawing2D.GraphicsPath

        ' When ReverseY is False, only the disposal at the end runs.
        If MyG.ReverseY = True Then
            ' n is the last row index. Yval sets the row count, so VAL must have at least n + 1
            ' rows in column MyN.
            n = Yval.GetUpperBound(0)

            ' MaxV and MinV start at 0, so cmax stays 0 when no value is positive and cmin stays 0
            ' when none is negative. The labels below test the sign of the row they point to and
            ' skip that case. On ties, the first row found is kept.
            If Show_MinMaxB = True Then
                MaxV = 0.0#
                MinV = 0.0#
                cmin = 0
                cmax = 0
                For a = 0 To n
                    If VAL(a, MyN) > MaxV Then
                        MaxV = VAL(a, MyN)
                        cmax = a
                    End If
                    If VAL(a, MyN) < MinV Then
                        MinV = VAL(a, MyN)
                        cmin = a
                    End If
                Next a
            End If

            ' Baseline column in pixels, e.g. Xo = 50, Xplot = 2, Xmin = 0, Xsc = 20 gives X = 90.
            ' A custom zero location on MyGS overrides it.
            X = Xo + (Xplot - MyG.Xmin) * Xsc
            If MyGS.CustomLocateZeroX = True Then
                X = MyGS.CustomLocation.X
            End If

            GrPath.Reset()

            ' Any exception in the drawing stops all remaining drawing silently. For example, with
            ' a single row, reading Yval(1) throws before anything is drawn. The disposal after
            ' End Try still runs.
            Try


                Dim x1 As Integer = X
                Dim y1 As Integer
                a = 0
                ' The assignment to an Integer rounds each pixel value. Example: Yo = 40, Ymax =
                ' 10, Yval = 7.5, Ysc = 8 gives y1 = 60. With VAL = 150, DIV = 10, SCLDraw = 2 and
                ' X = 90, x1 = 120.
                y1 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                x1 = X + VAL(a, MyN) / DIV * SCLDraw

                a = 1
                Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                n2 = X + VAL(a, MyN) / DIV * SCLDraw
                GrPath.AddLine(x1, y1, n2, Y2)

                ' x1 and y1 still hold row 0 on the first pass. At the end of the loop they hold
                ' the last row's point, which the fill cases use to close the shape.
                For a = 1 To n
                    Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                    n2 = X + VAL(a, MyN) / DIV * SCLDraw
                    GrPath.AddLine(x1, y1, n2, Y2)
                    x1 = n2
                    y1 = Y2
                Next a


                ' Mode 3 is kept only when filling is on and the caller passed 3. Otherwise
                ' UseLine chooses between fill with outline (2) and plain fill (1).
                If MyDS.FillSeries = False Then
                    Type = 0
                ElseIf Not Type = 3 Then
                    If MyDS.UseLine = True Then
                        Type = 2
                    Else
                        Type = 1
                    End If
                End If

                Select Case Type
                    Case 0 ' no fill
                        ' The baseline is drawn as a vertical line at X, from the last row's Y to
                        ' row 0's Y, and the curve is drawn with the series pen on top.
                        a = n
                        y1 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        x1 = X
                        a = 0
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        g.DrawLine(Pen1, x1, y1, n2, Y2)
                        g.DrawPath(MyDS.MyPen, GrPath)
                    Case 1 'true fill
                        ' GraphPath is replaced by GrPath itself, so the closing lines are added
                        ' to the curve path. Both variables then refer to one object at the final
                        ' Dispose calls.
                        GraphPath.Dispose()
                        GraphPath = GrPath
                        ' The polygon is closed from the last point straight to the baseline at
                        ' the last row's Y, then along the baseline back to row 0's Y. That makes
                        ' the filled area lie between the curve and X.
                        a = n
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        GraphPath.AddLine(x1, y1, n2, Y2)
                        x1 = n2
                        y1 = Y2
                        a = 0
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        GraphPath.AddLine(x1, y1, n2, Y2)
                        GraphPath.CloseFigure()
                        g.FillPath(MyFillBrush, GraphPath)
                        g.DrawLine(Pen1, x1, y1, n2, Y2)
                    Case 2 'line and fill
                        ' The curve is copied into GraphPath, so closing and filling it leaves
                        ' GrPath open. GrPath can then be stroked on top of the fill without the
                        ' baseline segments.
                        GraphPath.AddPath(GrPath, False)
                        a = n
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        GraphPath.AddLine(x1, y1, n2, Y2)
                        x1 = n2
                        y1 = Y2
                        a = 0
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        GraphPath.AddLine(x1, y1, n2, Y2)
                        GraphPath.CloseFigure()
                        g.FillPath(MyFillBrush, GraphPath)
                        g.DrawPath(MyDS.MyPen, GrPath)
                        g.DrawLine(Pen1, x1, y1, n2, Y2)
                    Case 3

                        ' Colour-spectrum mode: each pair of neighbouring rows becomes its own
                        ' quadrilateral, filled with a colour taken from how large the value is
                        ' relative to its reference.
                        Dim MyFillBrushColT As SolidBrush = New SolidBrush(Color.Blue)

                        For a = 1 To n
                            ' W is the ratio of the value to its row's reference: VALmaxR for
                            ' values of zero or above, VALminR for negative ones. For example, VAL
                            ' = 5 with VALmaxR = 10 gives 0.5. A zero reference is routed through
                            ' the Catch. There W becomes 0 if the value is also 0, and 10
                            ' otherwise.
                            W = 10.0#
                            Try
                                If VAL(a, MyN) >= 0 Then
                                    If VALmaxR(a, MyN) = 0 Then
                                        Throw New Exception
                                    Else
                                        W = System.Math.Abs(VAL(a, MyN) / VALmaxR(a, MyN))
                                    End If
                                Else
                                    If VALminR(a, MyN) = 0 Then
                                        Throw New Exception
                                    Else
                                        W = System.Math.Abs(VAL(a, MyN) / VALminR(a, MyN))
                                    End If
                                End If
                            Catch ex As Exception
                                If VAL(a, MyN) = 0 Then
                                    W = 0
                                Else
                                    W = 10.0#
                                End If
                            End Try

                            Gpath.Reset()

                            ' The shape runs from the baseline at row a-1 out to point a-1, across
                            ' to point a, and back to the baseline at row a. CloseFigure supplies
                            ' the edge back along X.
                            y1 = Yo + (MyG.Ymax - Yval(a - 1)) * Ysc
                            Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                            x1 = X + VAL(a - 1, MyN) / DIV * SCLDraw
                            n2 = X + VAL(a, MyN) / DIV * SCLDraw

                            Gpath.AddLine(X, y1, x1, y1)
                            Gpath.AddLine(x1, y1, n2, Y2)
                            Gpath.AddLine(n2, Y2, X, Y2)
                            Gpath.CloseFigure()

                            ' The colour depends only on row a's ratio, so the segment from a-1 to
                            ' a takes the colour of its lower row. Row 0 never sets a colour
                            ' because the loop starts at 1.
                            MyFillBrushColT.Color = interpolatedColor(W)

                            g.FillPath(MyFillBrushColT, Gpath)
                        Next a
                        MyFillBrushColT.Dispose()

                End Select

                'show arrows
                If (MyDS.ShowArrows = True) Then

                    ' l is the curve's height in pixels. The first k is roughly one arrow per 30
                    ' pixels, at least 1, and the second turns that into a row step. Example: l =
                    ' 300 and n = 100 give k = 10, then a step of 10 rows. A short curve with l =
                    ' 20 gives k = 1, so the step is n and only the end rows are visited.
                    l = Math.Abs((Yval(0) - Yval(n)) * Ysc)
                    k = l / 30
                    If k < 1 Then k = 1
                    k = n / k
                    If k < 1 Then k = 1

                    ' Inward arrows run from the curve to the baseline, starting at the last row.
                    ' Outward arrows run from the baseline to the curve, starting at row 0. Points
                    ' where |VAL / DIV * SCLDraw| is 12 or less get no arrow.
                    If MyDS.ArrowsPointOut = False Then
                        For a = n To 0 Step -k
                            If System.Math.Abs(VAL(a, MyN) / DIV * SCLDraw) > 12 Then
                                Y = Yo + (MyG.Ymax - Yval(a)) * Ysc
                                n2 = X + VAL(a, MyN) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, n2, Y, X, Y, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next a
                    Else
                        For a = 0 To n Step k
                            If System.Math.Abs(VAL(a, MyN) / DIV * SCLDraw) > 12 Then
                                Y = Yo + (MyG.Ymax - Yval(a)) * Ysc
                                n2 = X + VAL(a, MyN) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, X, Y, n2, Y, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next a
                    End If
                End If

                ' A mark is drawn at every row's point, including zero values. Its size comes from
                ' MyDS.MarkSize for both width and height.
                If MyDS.MarkStyle > 0 Then
                    For a = 0 To n
                        n2 = X + VAL(a, MyN) / DIV * SCLDraw
                        n3 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        DrawMarkGR(g, MyDS.MarkSize, MyDS.MarkSize, n2, n3, MyDS)
                    Next a
                End If


                ' Labels are built as the value divided by DIV, rounded to iRound decimals,
                ' followed by a space and UnitS.
                If Show_MinMaxB = True Then
                    myst = UnitS

                    Y = Yo + (MyG.Ymax - Yval(cmin)) * Ysc
                    n2 = X + VAL(cmin, MyN) / DIV * SCLDraw
                    ' The minimum label is drawn only for a negative minimum. Its right edge sits
                    ' 5 pixels left of the point, measured with the font, and it is raised 7
                    ' pixels to centre on the row.
                    If VAL(cmin, MyN) < 0 Then
                        ST = (Math.Round((VAL(cmin, MyN) / DIV), iRound) & " " & myst)
                        If TurnValuesToPositive = True Then
                            ST = (Math.Abs(Math.Round((VAL(cmin, MyN) / DIV), iRound)) & " " & myst)
                        End If

                        W = g.MeasureString(ST, MyFont).Width

                        g.DrawString(ST, MyFont, MyBrush2, n2 - 5 - W, Y - 7)
                    End If

                    Y = Yo + (MyG.Ymax - Yval(cmax)) * Ysc
                    n2 = X + VAL(cmax, MyN) / DIV * SCLDraw
                    If VAL(cmax, MyN) > 0 Then
                        ' With a non-negative scale the positive maximum lies right of the
                        ' baseline, so its label starts 10 pixels right of the point. With a
                        ' negative scale the point lies left of X, so the label is right-aligned
                        ' to its left. TurnValuesToPositive is not applied here because the value
                        ' is already positive.
                        If SCLDraw >= 0 Then
                            g.DrawString((Math.Round((VAL(cmax, MyN) / DIV), iRound) & " " & myst), MyFont, MyBrush2, n2 + 10, Y - 7)
                        Else
                            ST = (Math.Round((VAL(cmax, MyN) / DIV), iRound) & " " & myst)
                            W = g.MeasureString(ST, MyFont).Width
                            g.DrawString(ST, MyFont, MyBrush2, n2 - 5 - W, Y - 7)
                        End If

                    End If

                    ' Neighbouring rows with the same Y (compared to 5 decimals) but different
                    ' values form a horizontal step in the curve. Both ends of the step are
                    ' labelled: row a above the line (Y - 15) and row b below it (Y + 3).
                    For a = 0 To n - 1
                        b = a + 1

                        If System.Math.Round(Yval(a), 5) = System.Math.Round(Yval(b), 5) Then
                            If VAL(a, MyN) <> VAL(b, MyN) Then
                                ' With ShowOnlyNegativePositiveChangesB set, only steps that cross
                                ' zero are labelled. For example, 4 to -2 is labelled, while 4 to
                                ' 2 or -1 to -3 is skipped.
                                If ShowOnlyNegativePositiveChangesB = False OrElse Not ((VAL(a, MyN) >= 0 And VAL(b, MyN) >= 0) OrElse (VAL(a, MyN) < 0 And VAL(b, MyN) < 0)) Then
                                    Y = Yo + (MyG.Ymax - Yval(a)) * Ysc
                                    n2 = X + VAL(a, MyN) / DIV * SCLDraw

                                    ' Zero values and rows that already carry the min or max label
                                    ' are skipped, which avoids drawing the same text twice.
                                    If Not VAL(a, MyN) = 0 And Not a = cmax And Not a = cmin Then
                                        ST = (Math.Round((VAL(a, MyN) / DIV), iRound) & " " & myst)
                                        If TurnValuesToPositive = True Then
                                            ST = (Math.Abs(Math.Round((VAL(a, MyN) / DIV), iRound)) & " " & myst)
                                        End If
                                        W = g.MeasureString(ST, MyFont).Width
                                        ' Setting W to -10 turns n2 - 5 - W into n2 + 5, so
                                        ' positive labels start just right of the point. Negative
                                        ' labels keep the measured width and end 5 pixels left of
                                        ' it.
                                        If VAL(a, MyN) > 0 Then W = -10

                                        g.DrawString(ST, MyFont, MyBrush2, n2 - 5 - W, Y - 15)
                                    End If

                                    Y = Yo + (MyG.Ymax - Yval(b)) * Ysc
                                    ' Row b's x carries an extra 3 pixels, which moves its label
                                    ' slightly right of row a's.
                                    n2 = X + VAL(b, MyN) / DIV * SCLDraw + 3

                                    If Not VAL(b, MyN) = 0 And Not b = cmax And Not b = cmin Then
                                        ST = (Math.Round((VAL(b, MyN) / DIV), iRound) & " " & myst)
                                        If TurnValuesToPositive = True Then
                                            ST = (Math.Abs(Math.Round((VAL(b, MyN) / DIV), iRound)) & " " & myst)
                                        End If
                                        W = g.MeasureString(ST, MyFont).Width
                                        If VAL(b, MyN) > 0 Then W = -10

                                        g.DrawString(ST, MyFont, MyBrush2, n2 - 5 - W, Y + 3)
                                    End If
                                End If
                            End If
                        End If
                    Next a
                End If

            Catch ex As Exception
            End Try
        End If

        ' Only objects created here are disposed. MyDS.MyPen, MyFillBrush and MyFont belong to the
        ' caller and stay usable.
        MyPen.Dispose()
        MyBrush.Dispose()
        MyBrush2.Dispose()
        Pen1.Dispose()
        GrPath.Dispose()
        GraphPath.Dispose()
        Gpath.Dispose()

    End Sub

    ''' <summary>
    ''' Same layout as the single-point graph, but each row has two values, VAL1 and VAL2, at the
    ''' same Y. The outline runs across each row from the VAL1 point to the VAL2 point, then down to
    ''' the next row's VAL1 point. Arrows, marks and step labels use VAL1 only.
    ''' </summary>
    Public Sub Draw_NewDoublePointGraph(ByRef g As Graphics, MyN As Integer, ByRef VAL1(,) As Double, ByRef VAL2(,) As Double, ByRef Yval() As Double, ByRef DIV As Double, ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings, ByRef SCLDraw As Double, ByRef Xplot As Double, Xo As Double, Yo As Double, ByRef Show_MinMaxB As Boolean, ByRef UnitS As String, ByRef Type As Integer, ByRef MyFillBrush As Brush, ByRef TurnValuesToPositive As Boolean, ByRef MyGS As GraphSetting, ByRef iRound As Integer, ByRef MyFont As Font)

        Dim i As Integer, j As Integer, k As Integer, a As Integer, b As Integer
        Dim n3 As Integer, n As Integer, n2 As Integer, X As Integer, Y As Integer, Y2 As Integer, n4 As Integer
        Dim MyPen As Pen = New Pen(Color.Black)
        Dim MyBrush As Brush = New SolidBrush(Color.Black)
        Dim MyBrush2 As SolidBrush = New SolidBrush(Color.Black)
        Dim l As Double
        Dim Xsc As Double = MyG.ScaleX
        Dim Ysc As Double = MyG.ScaleY
        Dim cmax As Integer, cmin As Integer
        Dim MaxV As Double, MinV As Double
        Dim ST As String, myst As String
        'draw series
        Dim Pen1 As Pen = New Pen(MyDS.ForeColor)
        Pen1.Width = 1.0!
        Dim GrPath As Drawing.Drawing2D.GraphicsPath = New Drawing.Drawing2D.GraphicsPath
        Dim GraphPath As Drawing.Drawing2D.GraphicsPath = New Drawing.Drawing2D.GraphicsPath
        Dim Gpath As Drawing.Drawing2D.GraphicsPath = New Drawing.Drawing2D.GraphicsPath
        'divide values
        If MyG.ReverseY = True Then
            n = Yval.GetUpperBound(0)

            ' Min and max are searched over both VAL1 and VAL2, starting from 0, so each index may
            ' come from either series. The labels below show those extreme values.
            If Show_MinMaxB = True Then
                MaxV = 0.0#
                MinV = 0.0#
                cmin = 0
                cmax = 0
                For a = 0 To n
                    If VAL1(a, MyN) > MaxV Then
                        MaxV = VAL1(a, MyN)
                        cmax = a
                    End If
                    If VAL1(a, MyN) < MinV Then
                        MinV = VAL1(a, MyN)
                        cmin = a
                    End If

                    If VAL2(a, MyN) > MaxV Then
                        MaxV = VAL2(a, MyN)
                        cmax = a
                    End If
                    If VAL2(a, MyN) < MinV Then
                        MinV = VAL2(a, MyN)
                        cmin = a
                    End If
                Next a
            End If

            ' MinV and MaxV are scaled here, so the min and max labels below use them directly
            ' instead of indexing one series. This keeps the label at the right value whichever
            ' array held the extreme.
            MaxV = MaxV / DIV
            MinV = MinV / DIV

            X = Xo + (Xplot - MyG.Xmin) * Xsc
            If MyGS.CustomLocateZeroX = True Then
                X = MyGS.CustomLocation.X
            End If

            GrPath.Reset()

            Try


                ' At each row, a horizontal segment joins the VAL1 point to the VAL2 point. x1
                ' then moves to VAL2, so the next segment starts from VAL2 and runs to the
                ' following row's VAL1. Example: rows with (2, 5) then (6, 6) trace 2→5 on row 0,
                ' then 5→6 down to row 1.
                Dim x1 As Integer = X
                Dim y1 As Integer
                a = 0
                y1 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                x1 = X + VAL1(a, MyN) / DIV * SCLDraw
                n4 = X + VAL2(a, MyN) / DIV * SCLDraw
                GrPath.AddLine(x1, y1, n4, y1)
                x1 = n4
                For a = 1 To n
                    Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                    n2 = X + VAL1(a, MyN) / DIV * SCLDraw
                    n4 = X + VAL2(a, MyN) / DIV * SCLDraw
                    GrPath.AddLine(x1, y1, n2, Y2)
                    GrPath.AddLine(n2, Y2, n4, Y2)
                    x1 = n4
                    y1 = Y2
                Next a


                ' Unlike the single-point method, Type is always replaced here, so the result is
                ' only 0, 1 or 2.
                If MyDS.FillSeries = False Then
                    Type = 0
                ElseIf MyDS.UseLine = True Then
                    Type = 2
                Else
                    Type = 1
                End If

                Select Case Type
                    Case 0 ' no fill
                        a = n
                        y1 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        x1 = X
                        a = 0
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        g.DrawLine(Pen1, x1, y1, n2, Y2)
                        g.DrawPath(MyDS.MyPen, GrPath)
                    ' The fill cases close the stepped outline to the baseline exactly as in the
                    ' single-point method, starting from the last row's VAL2 point left in x1 and
                    ' y1.
                    Case 1 'true fill
                        GraphPath.Dispose()
                        GraphPath = GrPath
                        a = n
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        GraphPath.AddLine(x1, y1, n2, Y2)
                        x1 = n2
                        y1 = Y2
                        a = 0
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        GraphPath.AddLine(x1, y1, n2, Y2)
                        GraphPath.CloseFigure()
                        g.FillPath(MyFillBrush, GraphPath)
                        g.DrawLine(Pen1, x1, y1, n2, Y2)
                    Case 2 'line and fill
                        GraphPath.AddPath(GrPath, False)
                        a = n
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        GraphPath.AddLine(x1, y1, n2, Y2)
                        x1 = n2
                        y1 = Y2
                        a = 0
                        Y2 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        n2 = X
                        GraphPath.AddLine(x1, y1, n2, Y2)
                        GraphPath.CloseFigure()
                        g.FillPath(MyFillBrush, GraphPath)
                        g.DrawPath(MyDS.MyPen, GrPath)
                        g.DrawLine(Pen1, x1, y1, n2, Y2)
                    Case 3 'color spectrum
                End Select

                'show arrows
                If (MyDS.ShowArrows = True) Then

                    ' The arrow step is computed as in the single-point method, and arrows point
                    ' to or from the VAL1 values only.
                    l = Math.Abs((Yval(0) - Yval(n)) * Ysc)
                    k = l / 30
                    If k < 1 Then k = 1
                    k = n / k
                    If k < 1 Then k = 1

                    If MyDS.ArrowsPointOut = False Then
                        For a = n To 0 Step -k
                            If System.Math.Abs(VAL1(a, MyN) / DIV * SCLDraw) > 12 Then
                                Y = Yo + (MyG.Ymax - Yval(a)) * Ysc
                                n2 = X + VAL1(a, MyN) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, n2, Y, X, Y, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next a
                    Else
                        For a = 0 To n Step k
                            If System.Math.Abs(VAL1(a, MyN) / DIV * SCLDraw) > 12 Then
                                Y = Yo + (MyG.Ymax - Yval(a)) * Ysc
                                n2 = X + VAL1(a, MyN) / DIV * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, X, Y, n2, Y, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next a
                    End If


                End If

                If MyDS.MarkStyle > 0 Then
                    For a = 0 To n
                        n2 = X + VAL1(a, MyN) / DIV * SCLDraw
                        n3 = Yo + (MyG.Ymax - Yval(a)) * Ysc
                        DrawMarkGR(g, MyDS.MarkSize, MyDS.MarkSize, n2, n3, MyDS)
                    Next a
                End If


                ' The extreme rows were searched from 0, so MinV < 0 and MaxV > 0 guard against
                ' labelling an extreme that does not exist.
                If Show_MinMaxB = True Then
                    myst = UnitS

                    Y = Yo + (MyG.Ymax - Yval(cmin)) * Ysc
                    n2 = X + MinV * SCLDraw
                    If MinV < 0 Then
                        ST = (Math.Round(MinV, iRound) & " " & myst)
                        ' When the extreme is on row 0, its label is raised another 7 pixels, for
                        ' 14 in total, so it sits higher at the top row.
                        If cmin = 0 Then
                            Y = Y - 7
                        End If
                        If TurnValuesToPositive = True Then
                            ST = (Math.Abs(Math.Round(MinV, iRound)) & " " & myst)
                        End If

                        l = g.MeasureString(ST, MyFont).Width

                        g.DrawString(ST, MyFont, MyBrush2, n2 - 5 - l, Y - 7)
                    End If

                    Y = Yo + (MyG.Ymax - Yval(cmax)) * Ysc
                    n2 = X + MaxV * SCLDraw
                    If MaxV > 0 Then
                        If cmax = 0 Then
                            Y = Y - 7
                        End If
                        If SCLDraw >= 0 Then
                            g.DrawString((Math.Round(MaxV, iRound) & " " & myst), MyFont, MyBrush2, n2 + 10, Y - 7)
                        Else
                            ST = (Math.Round(MaxV, iRound) & " " & myst)

                            l = g.MeasureString(ST, MyFont).Width

                            g.DrawString(ST, MyFont, MyBrush2, n2 - 5 - l, Y - 7)
                        End If
                    End If

                    ' Step labels compare and show VAL1 only. There is no sign-change filter here,
                    ' so every VAL1 change between rows with equal Y is labelled.
                    For a = 0 To n - 1
                        b = a + 1
                        If System.Math.Round(Yval(a), 5) = System.Math.Round(Yval(b), 5) Then
                            If VAL1(a, MyN) <> VAL1(b, MyN) Then

                                Y = Yo + (MyG.Ymax - Yval(a)) * Ysc
                                n2 = X + VAL1(a, MyN) / DIV * SCLDraw

                                If Not VAL1(a, MyN) = 0 And Not a = cmax And Not a = cmin Then
                                    ST = (Math.Round((VAL1(a, MyN) / DIV), iRound) & " " & myst)
                                    If TurnValuesToPositive = True Then
                                        ST = (Math.Abs(Math.Round((VAL1(a, MyN) / DIV), iRound)) & " " & myst)
                                    End If
                                    l = g.MeasureString(ST, MyFont).Width
                                    If VAL1(a, MyN) > 0 Then l = -10

                                    g.DrawString(ST, MyFont, MyBrush2, n2 - 5 - l, Y - 15)
                                End If

                                Y = Yo + (MyG.Ymax - Yval(b)) * Ysc
                                n2 = X + VAL1(b, MyN) / DIV * SCLDraw + 3

                                If Not VAL1(b, MyN) = 0 And Not b = cmax And Not b = cmin Then
                                    ST = (Math.Round((VAL1(b, MyN) / DIV), iRound) & " " & myst)
                                    If TurnValuesToPositive = True Then
                                        ST = (Math.Abs(Math.Round((VAL1(b, MyN) / DIV), iRound)) & " " & myst)
                                    End If
                                    l = g.MeasureString(ST, MyFont).Width
                                    If VAL1(b, MyN) > 0 Then l = -10

                                    g.DrawString(ST, MyFont, MyBrush2, n2 - 5 - l, Y + 3)
                                End If
                            End If
                        End If
                    Next a
                End If

            Catch ex As Exception
            End Try
        End If

        ' Disposal matches the single-point method. In mode 1, GraphPath and GrPath are the same
        ' object.
        MyPen.Dispose()
        MyBrush.Dispose()
        MyBrush2.Dispose()
        Pen1.Dispose()
        GrPath.Dispose()
        GraphPath.Dispose()
        Gpath.Dispose()

    End Sub

End Module
