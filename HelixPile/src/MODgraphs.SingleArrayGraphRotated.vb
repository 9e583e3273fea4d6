' Draws one data series as a profile along a vertical depth axis. Each depth in Yval maps to a
' pixel row, and each value maps to a horizontal offset from a vertical zero baseline.
' Draw_NewSinglePointGraph takes column MyN of a 2-D table, honours per-point exclusions and
' offers a colour-per-segment mode; Draw_NewSingleArrayGraphRotated takes a 1-D array. Both run
' the same sequence: find the extreme values, build the profile path, outline or fill it against
' the baseline, then add arrows, markers and value labels on top. Nothing is drawn unless
' MyG.ReverseY is True, and the pens, brushes and paths created locally are disposed at the end.
Imports System.Drawing.Drawing2D

Partial Module MODgraphs

    ''' <summary>
    ''' Row yy of VAL, VALminR, VALmaxR and DoNotInclude belongs to depth Yval(yy). Yval needs at
    ''' least two entries, because points 0 and 1 are read before the loop. Type is ByRef and is
    ''' overwritten with the drawing mode actually used.
    ''' </summary>
    Public Sub Draw_NewSinglePointGraph(ByRef g As Graphics, ByVal MyN As Integer, ByRef VAL(,) As Double, ByRef Yval() As Double,
                                        ByRef DIV As Double, ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings,
                                        ByRef SCLDraw As Double, ByRef Xplot As Double, ByVal Xo As Double, ByVal Yo As Double,
                                        ByRef Show_MinMaxB As Boolean, ByRef UnitS As String,
                                        ByRef Type As Integer, ByRef MyFillBrush As Brush, ByRef TurnValuesToPositive As Boolean,
                                        ByRef MyGS As GraphSetting, ByRef iRound As Integer,
                                        ByRef VALminR(,) As Double, ByRef VALmaxR(,) As Double, ByRef MyFont As Font, ByRef ShowOnlyNegativePositiveChangesB As Boolean,
                                        ByVal DoNotInclude(,) As Boolean)
        Dim MyPEN1 As Pen = New Pen(Color.Black)
        Dim SolidBrush1 As SolidBrush = New SolidBrush(Color.Black)
        Dim SolidBrush2 As SolidBrush = New SolidBrush(Color.Black)
        Dim MsgSTR As String
        Dim lookX As Double = MyG.ScaleX
        Dim lookY As Double = MyG.ScaleY
        Dim yy As Integer
        Dim i, i1, i2, y1, y2, sx1, sx2, Ny, i3, Skip As Integer
        Dim X1, X2 As Integer
        Dim B1 As Double
        Dim STRSizeX As Double
        Dim MaxNN As Integer
        Dim MinNN As Integer
        Dim MaxV As Double
        Dim MinV As Double
        Dim STRV As String
        Dim UnitSt As String
        ' This ForeColor pen, one pixel wide, strokes only the baseline; the profile curve uses
        ' MyDS.MyPen.
        Dim MyPEN As Pen = New Pen(MyDS.ForeColor)
        MyPEN.Width = 1
        Dim MyPath As GraphicsPath = New GraphicsPath
        Dim MyPath2 As GraphicsPath = New GraphicsPath
        Dim MyPATH3 As GraphicsPath = New GraphicsPath

        ' Any other layout skips all drawing and goes straight to disposal.
        If MyG.ReverseY = True Then
            Ny = Yval.GetUpperBound(0)

            ' The scan starts from zero, so MinNN ends at the index of the largest positive value
            ' and MaxNN at the most negative one. Either index stays 0 when no value crosses zero
            ' in that direction, and the later sign tests then skip that label. Strict comparisons
            ' keep the first index on ties.
            If Show_MinMaxB Then
                MaxV = 0
                MinV = 0
                MaxNN = 0
                MinNN = 0
                For yy = 0 To Ny
                    If VAL(yy, MyN) > MaxV Then
                        MaxV = VAL(yy, MyN)
                        MinNN = yy
                    End If
                    If VAL(yy, MyN) < MinV Then
                        MinV = VAL(yy, MyN)
                        MaxNN = yy
                    End If
                Next yy
            End If
            ' sx1 is the pixel column of the zero baseline. For example, Xo=50, Xplot=0, Xmin=-10
            ' and ScaleX=4 give 90. CustomLocateZeroX replaces it with a fixed column.
            sx1 = Xo + ((Xplot - MyG.Xmin) * lookX)
            If MyGS.CustomLocateZeroX Then sx1 = MyGS.CustomLocation.X
            MyPath.Reset()
            ' Every drawing layer sits inside this Try. An index past the end of VAL or Yval, or
            ' an infinite or NaN coordinate from DIV=0 that overflows the Integer conversion, ends
            ' the remaining drawing without reaching the caller.
            Try
                X1 = sx1 : y1 = sx2
                yy = 0
                ' Points map as Y = Yo + (Ymax - Yval) * ScaleY and X = sx1 + VAL / DIV * SCLDraw,
                ' rounded to whole pixels. For example, VAL=20, DIV=10 and SCLDraw=15 put the
                ' point 30 pixels from sx1, at column 120.
                y1 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                X1 = sx1 + (VAL(yy, MyN) / DIV) * SCLDraw
                yy = 1
                Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                X2 = sx1 + (VAL(yy, MyN) / DIV) * SCLDraw
                If DoNotInclude(yy, MyN) = False Then MyPath.AddLine(X1, y1, X2, Y2)
                ' An excluded point is pulled onto the baseline, so the curve dips to sx1 at that
                ' depth and the next segment starts from there. If point 3 is excluded, the
                ' segments run 2 to (sx1, y3), then (sx1, y3) to 4. After the loop, X1 and y1 hold
                ' point Ny, which the fill cases close from.
                For yy = 1 To Ny
                    Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                    X2 = sx1 + (VAL(yy, MyN) / DIV) * SCLDraw
                    If DoNotInclude(yy, MyN) = False Then
                        MyPath.AddLine(X1, y1, X2, Y2)
                    Else
                        X2 = sx1
                        MyPath.AddLine(X1, y1, X2, Y2)
                    End If
                    X1 = X2 : y1 = Y2
                Next yy
                ' Without fill the mode is 0, an outline only. With fill, a caller-supplied 3 is
                ' kept; otherwise UseLine selects 2 (fill plus outline) or 1 (fill only).
                If MyDS.FillSeries = False Then
                    Type = 0
                Else
                    If Type = 3 Then
                    ElseIf MyDS.UseLine Then
                        Type = 2
                    Else
                        Type = 1
                    End If
                End If
                Select Case Type
                    Case 0
                        ' Mode 0 strokes the baseline from the deepest row to the first row at
                        ' sx1, then the open curve.
                        yy = Ny
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        yy = 0
                        y1 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X1 = sx1
                        g.DrawLine(MyPEN, X2, Y2, X1, y1)
                        g.DrawPath(MyDS.MyPen, MyPath)
                    Case 1
                        ' MyPath2 becomes the same object as MyPath, so the closing segments below
                        ' extend the curve path itself, and no curve outline is stroked
                        ' afterwards.
                        MyPath2.Dispose()
                        MyPath2 = MyPath
                        ' The closure runs from the last point to the baseline at depth Ny, then
                        ' to the baseline at depth 0, and CloseFigure returns to point 0. This
                        ' encloses the area between the curve and the baseline.
                        yy = Ny
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        MyPath2.AddLine(X1, y1, X2, Y2)
                        X1 = X2 : y1 = Y2
                        yy = 0
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        MyPath2.AddLine(X1, y1, X2, Y2)
                        MyPath2.CloseFigure()
                        g.FillPath(MyFillBrush, MyPath2)
                        ' Here X1, y1 is the baseline at Ny and X2, Y2 the baseline at depth 0, so
                        ' only the baseline is stroked.
                        g.DrawLine(MyPEN, X1, y1, X2, Y2)
                    Case 2
                        ' AddPath copies the curve into MyPath2 without connecting it. MyPath
                        ' stays open for the outline while the copy is closed for the fill.
                        MyPath2.AddPath(MyPath, False)
                        yy = Ny
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        MyPath2.AddLine(X1, y1, X2, Y2)
                        X1 = X2 : y1 = Y2
                        yy = 0
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        MyPath2.AddLine(X1, y1, X2, Y2)
                        MyPath2.CloseFigure()
                        g.FillPath(MyFillBrush, MyPath2)
                        g.DrawPath(MyDS.MyPen, MyPath)
                        g.DrawLine(MyPEN, X1, y1, X2, Y2)
                    Case 3
                        ' Mode 3 fills one trapezoid per segment, bounded by the baseline and
                        ' points yy-1 and yy, each in its own colour.
                        Dim MyColorBrush As SolidBrush = New SolidBrush(Color.Blue)
                        Dim BB As Double
                        For yy = 1 To Ny
                            ' BB is the absolute value divided by the row's reference value:
                            ' VALmaxR for non-negative values and VALminR for negative ones. For
                            ' example, VAL=5 with VALmaxR=20 gives 0.25. A zero reference throws
                            ' into the Catch, which sets BB to 0 for a zero value and to 10
                            ' otherwise.
                            BB = 10
                            Try
                                If VAL(yy, MyN) >= 0 Then
                                    If VALmaxR(yy, MyN) = 0 Then Throw New Exception
                                    BB = Math.Abs(VAL(yy, MyN) / VALmaxR(yy, MyN))
                                Else
                                    If VALminR(yy, MyN) = 0 Then Throw New Exception
                                    BB = Math.Abs(VAL(yy, MyN) / VALminR(yy, MyN))
                                End If
                            Catch ex As Exception
                                If VAL(yy, MyN) = 0 Then
                                    BB = 0
                                Else
                                    BB = 10
                                End If
                            End Try
                            ' The path is reset on every pass, so an excluded segment leaves it
                            ' empty and FillPath paints nothing for that segment.
                            MyPATH3.Reset()
                            y1 = Yo + (MyG.Ymax - Yval(yy - 1)) * lookY
                            Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                            X1 = sx1 + (VAL(yy - 1, MyN) / DIV) * SCLDraw
                            X2 = sx1 + (VAL(yy, MyN) / DIV) * SCLDraw
                            If DoNotInclude(yy, MyN) = False Then
                                MyPATH3.AddLine(sx1, y1, X1, y1)
                                MyPATH3.AddLine(X1, y1, X2, Y2)
                                MyPATH3.AddLine(X2, Y2, sx1, Y2)
                                MyPATH3.CloseFigure()
                            End If
                            MyColorBrush.Color = ModMain.interpolatedColor(BB)
                            g.FillPath(MyColorBrush, MyPATH3)
                        Next yy
                        MyColorBrush.Dispose()
                    Case Else
                End Select

                If (MyDS.ShowArrows = True) Then
                    ' lookX is reused from here on. It now holds the pixel length of the whole
                    ' depth span, measured with ScaleY, and no longer the scale.
                    lookX = Math.Abs((Yval(0) - Yval(Ny)) * lookY)
                    Skip = Math.Max(lookX / 30, 1)

                    ' Skip ends up as the point step for arrows spaced about 30 pixels apart. For
                    ' example, a 600 pixel span gives 20, and with Ny = 100 every fifth point gets
                    ' an arrow. A span under 45 pixels leaves the previous Skip at 1, so the
                    ' step becomes Ny.
                    Skip = (Ny / Skip)
                    ' This keeps the step at least 1 when Ny is small against the spacing. For
                    ' example, Ny=2 and Skip=20 give 0.1, which converts to 0 and is raised to 1.
                    Skip = Math.Max(Skip, 1)
                    ' Inward arrows run from the curve point to the baseline, with indices
                    ' stepping down from Ny. Outward arrows run from the baseline to the point,
                    ' stepping up from 0. The sampled points therefore differ: Ny=10 with Skip=3
                    ' gives 10, 7, 4, 1 inward but 0, 3, 6, 9 outward.
                    If MyDS.ArrowsPointOut = False Then
                        For yy = Ny To 0 Step 0 - Skip
                            ' The threshold uses VAL / DIV times SCLDraw, and arrows with 10
                            ' pixel heads are skipped at or below 12.
                            If (Math.Abs((VAL(yy, MyN) / DIV) * SCLDraw) > 12) Then
                                Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                                X2 = sx1 + (VAL(yy, MyN) / DIV) * SCLDraw
                                If DoNotInclude(yy, MyN) = False Then
                                    Draw_Arrow_FromToGR(g, 10, 10, X2, Y2, sx1, Y2, "", False, MyDS.MyPen.Color, MyFont)
                                End If
                            End If
                        Next yy
                    Else
                        For yy = 0 To Ny Step Skip
                            If (Math.Abs((VAL(yy, MyN) / DIV) * SCLDraw) > 12) Then
                                Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                                X2 = sx1 + (VAL(yy, MyN) / DIV) * SCLDraw
                                If DoNotInclude(yy, MyN) = False Then
                                    Draw_Arrow_FromToGR(g, 10, 10, sx1, Y2, X2, Y2, "", False, MyDS.MyPen.Color, MyFont)
                                End If
                            End If
                        Next yy
                    End If
                End If
                ' Every point that is not excluded gets a marker, MarkSize wide and high, with the
                ' series settings passed through.
                If MyDS.MarkStyle > 0 Then
                    For yy = 0 To Ny
                        X2 = sx1 + ((VAL(yy, MyN) / DIV) * SCLDraw)
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        If DoNotInclude(yy, MyN) = False Then
                            DrawMarkGR(g, MyDS.MarkSize, MyDS.MarkSize, X2, Y2, MyDS)
                        End If
                    Next yy
                End If
                ' The negative extreme's label is right-aligned to end 5 pixels left of its point,
                ' and sits 7 pixels above its row. TurnValuesToPositive drops the minus sign.
                If (Show_MinMaxB = True) Then
                    STRV = UnitS
                    Y2 = Yo + (MyG.Ymax - Yval(MaxNN)) * lookY
                    X2 = sx1 + (VAL(MaxNN, MyN) / DIV) * SCLDraw
                    If VAL(MaxNN, MyN) < 0 Then
                        MsgSTR = Math.Round(VAL(MaxNN, MyN) / DIV, iRound) & " " & STRV
                        If (TurnValuesToPositive = True) Then
                            MsgSTR = Math.Abs(Math.Round(VAL(MaxNN, MyN) / DIV, iRound)) & " " & STRV
                        End If
                        STRSizeX = g.MeasureString(MsgSTR, MyFont).Width
                        g.DrawString(MsgSTR, MyFont, SolidBrush2, X2 - 5 - STRSizeX, Y2 - 7)
                    End If
                    Y2 = Yo + (MyG.Ymax - Yval(MinNN)) * lookY
                    X2 = sx1 + (VAL(MinNN, MyN) / DIV) * SCLDraw
                    ' Positive values plot left of the baseline when SCLDraw is negative, so there
                    ' the label is right-aligned to the point's left; otherwise it starts 10
                    ' pixels to the right.
                    If VAL(MinNN, MyN) > 0 Then
                        If (SCLDraw >= 0) Then
                            g.DrawString(Math.Round(VAL(MinNN, MyN) / DIV, iRound) & " " & STRV, MyFont, SolidBrush2, X2 + 10, Y2 - 7)
                        Else
                            MsgSTR = Math.Round(VAL(MinNN, MyN) / DIV, iRound) & " " & STRV
                            STRSizeX = g.MeasureString(MsgSTR, MyFont).Width
                            g.DrawString(MsgSTR, MyFont, SolidBrush2, X2 - 5 - STRSizeX, Y2 - 7)
                        End If
                    End If
                    ' Two adjacent points at the same depth (to 5 decimals) but with different
                    ' values mark a jump. The upper value is labelled 15 pixels above its row and
                    ' the lower one 3 pixels below. Zero values and indices already labelled as
                    ' extremes are skipped.
                    For yy = 0 To Ny - 1
                        i = yy + 1
                        If Math.Round(Yval(yy), 5) = Math.Round(Yval(i), 5) Then
                            If VAL(yy, MyN) <> VAL(i, MyN) Then
                                ' AndAlso binds tighter than OrElse, so when
                                ' ShowOnlyNegativePositiveChangesB is True only sign crossings
                                ' pass. A step from 3 to -2 is labelled but 3 to 5 is not, and
                                ' zero counts as non-negative.
                                If ShowOnlyNegativePositiveChangesB = False OrElse (Not (VAL(yy, MyN) >= 0 And VAL(i, MyN) >= 0)) AndAlso (Not (VAL(yy, MyN) < 0 And VAL(i, MyN) < 0)) Then
                                    Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                                    X2 = sx1 + (VAL(yy, MyN) / DIV) * SCLDraw
                                    If VAL(yy, MyN) <> 0 And yy <> MinNN And yy <> MaxNN Then
                                        MsgSTR = Math.Round(VAL(yy, MyN) / DIV, iRound) & " " & STRV
                                        If (TurnValuesToPositive = True) Then
                                            MsgSTR = Math.Abs(Math.Round(VAL(yy, MyN) / DIV, iRound)) & " " & STRV
                                        End If
                                        STRSizeX = g.MeasureString(MsgSTR, MyFont).Width
                                        ' A width of -10 makes a positive label start at X2 + 5,
                                        ' right of the point, while a negative label ends 5 pixels
                                        ' left of it.
                                        If VAL(yy, MyN) > 0 Then STRSizeX = -10
                                        g.DrawString(MsgSTR, MyFont, SolidBrush2, X2 - 5 - STRSizeX, Y2 - 15)
                                    End If
                                    Y2 = Yo + (MyG.Ymax - Yval(i)) * lookY
                                    ' The extra 3 pixels shift the lower label further right, so a
                                    ' positive one starts at X2 + 8.
                                    X2 = sx1 + (VAL(i, MyN) / DIV) * SCLDraw + 3
                                    If VAL(i, MyN) <> 0 And i <> MinNN And i <> MaxNN Then
                                        MsgSTR = Math.Round(VAL(i, MyN) / DIV, iRound) & " " & STRV
                                        If (TurnValuesToPositive = True) Then
                                            MsgSTR = Math.Abs(Math.Round(VAL(i, MyN) / DIV, iRound)) & " " & STRV
                                        End If
                                        STRSizeX = g.MeasureString(MsgSTR, MyFont).Width
                                        If VAL(i, MyN) > 0 Then STRSizeX = -10
                                        g.DrawString(MsgSTR, MyFont, SolidBrush2, X2 - 5 - STRSizeX, Y2 + 3)
                                    End If
                                End If

                            End If
                        End If
                    Next yy
                End If
            Catch ex As Exception
            End Try
        End If
        ' Only objects created here are disposed; MyDS.MyPen and MyFillBrush stay with the caller.
        MyPEN1.Dispose()
        SolidBrush1.Dispose()
        SolidBrush2.Dispose()
        MyPEN.Dispose()
        MyPath.Dispose()
        MyPath2.Dispose()
        MyPATH3.Dispose()
    End Sub

    ''' <summary>
    ''' Produces the same drawing as Draw_NewSinglePointGraph for a 1-D VAL, but without exclusions
    ''' or coloured segments. Type is always rewritten to 0, 1 or 2, so a caller-supplied 3 draws an
    ''' outline or plain fill.
    ''' </summary>
    Public Sub Draw_NewSingleArrayGraphRotated(ByRef g As Graphics, ByRef VAL() As Double,
                                                ByRef Yval() As Double, ByRef DIV As Double,
                                                ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings,
                                                ByRef SCLDraw As Double, ByRef Xplot As Double, ByVal Xo As Double,
                                                ByVal Yo As Double, ByRef Show_MinMaxB As Boolean,
                                                ByRef UnitS As String, ByRef Type As Integer, ByRef MyFillBrush As Brush,
                                                ByRef TurnValuesToPositive As Boolean,
                                                ByRef MyGS As GraphSetting, ByRef iRound As Integer,
                                                ByRef MyFont As Font)
        Dim MyPEN1 As Pen = New Pen(Color.Black)
        ' MyPEN2 refers to the series pen object itself, so raising its width to at least 1
        ' persists on MyDS.MyPen after this call.
        Dim MyPEN2 As Pen = MyDS.MyPen
        MyPEN2.Width = Math.Max(MyPEN2.Width, 1)
        Dim SolidBrush1 As SolidBrush = New SolidBrush(Color.Black)
        Dim SolidBrush2 As SolidBrush = New SolidBrush(Color.Black)
        Dim MsgSTR As String
        Dim lookX As Double = MyG.ScaleX
        Dim lookY As Double = MyG.ScaleY
        Dim yy As Integer
        Dim i, i1, i2, y1, y2, sx1, sx2, Ny, i3, Skip As Integer
        Dim X1, X2 As Integer
        Dim B1 As Double
        Dim STRSizeX As Double
        Dim MaxNN As Integer
        Dim MinNN As Integer
        Dim MaxV As Double
        Dim MinV As Double
        Dim STRV As String
        Dim UnitSt As String
        Dim MyPEN As Pen = New Pen(MyDS.ForeColor)
        MyPEN.Width = 1
        Dim MyPath As GraphicsPath = New GraphicsPath
        Dim MyPath2 As GraphicsPath = New GraphicsPath
        Dim MyPATH3 As GraphicsPath = New GraphicsPath

        If MyG.ReverseY = True Then
            Ny = Yval.GetUpperBound(0)

            ' This uses the same zero-based scan: MinNN holds the largest positive value and MaxNN
            ' the most negative, and each defaults to index 0.
            If Show_MinMaxB Then
                MaxV = 0
                MinV = 0
                MaxNN = 0
                MinNN = 0
                For yy = 0 To Ny
                    If VAL(yy) > MaxV Then
                        MaxV = VAL(yy)
                        MinNN = yy
                    End If
                    If VAL(yy) < MinV Then
                        MinV = VAL(yy)
                        MaxNN = yy
                    End If
                Next yy
            End If
            MaxV = MaxV / DIV
            MinV = MinV / DIV
            ' This is the same baseline column as above, with the same CustomLocateZeroX override.
            sx1 = Xo + ((Xplot - MyG.Xmin) * lookX)
            If MyGS.CustomLocateZeroX Then sx1 = MyGS.CustomLocation.X
            MyPath.Reset()
            Try
                X1 = sx1 : y1 = sx2
                yy = 0
                y1 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                X1 = sx1 + (VAL(yy) / DIV) * SCLDraw
                yy = 1
                Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                X2 = sx1 + (VAL(yy) / DIV) * SCLDraw
                ' With no exclusions, every point joins the curve at its own offset.
                MyPath.AddLine(X1, y1, X2, Y2)
                For yy = 1 To Ny
                    Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                    X2 = sx1 + (VAL(yy) / DIV) * SCLDraw
                    MyPath.AddLine(X1, y1, X2, Y2)
                    X1 = X2 : y1 = Y2
                Next yy
                ' No fill gives 0; with fill, UseLine chooses 2 or 1. Mode 3 is never selected
                ' here, so Case 3 below stays empty.
                If (MyDS.FillSeries = False) Then
                    Type = 0
                ElseIf (MyDS.UseLine = True) Then
                    Type = 2
                Else
                    Type = 1
                End If
                Select Case Type
                    Case 0
                        yy = Ny
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        yy = 0
                        y1 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X1 = sx1
                        g.DrawLine(MyPEN, X2, Y2, X1, y1)
                        g.DrawPath(MyDS.MyPen, MyPath)
                    Case 1
                        MyPath2.Dispose()
                        MyPath2 = MyPath
                        yy = Ny
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        MyPath2.AddLine(X1, y1, X2, Y2)
                        X1 = X2 : y1 = Y2
                        yy = 0
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        MyPath2.AddLine(X1, y1, X2, Y2)
                        MyPath2.CloseFigure()
                        g.FillPath(MyFillBrush, MyPath2)
                        g.DrawLine(MyPEN, X1, y1, X2, Y2)
                    Case 2
                        MyPath2.AddPath(MyPath, False)
                        yy = Ny
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        MyPath2.AddLine(X1, y1, X2, Y2)
                        X1 = X2 : y1 = Y2
                        yy = 0
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        X2 = sx1
                        MyPath2.AddLine(X1, y1, X2, Y2)
                        MyPath2.CloseFigure()
                        g.FillPath(MyFillBrush, MyPath2)
                        g.DrawPath(MyDS.MyPen, MyPath)
                        g.DrawLine(MyPEN, X1, y1, X2, Y2)
                    Case 3
                    Case Else
                End Select

                ' The arrow spacing and the 12-pixel threshold follow the same rules as in
                ' Draw_NewSinglePointGraph.
                If (MyDS.ShowArrows = True) Then
                    lookX = Math.Abs((Yval(0) - Yval(Ny)) * lookY)
                    Skip = Math.Max(lookX / 30, 1)

                    Skip = (Ny / Skip)
                    Skip = Math.Max(Skip, 1)
                    If MyDS.ArrowsPointOut = False Then
                        For yy = Ny To 0 Step 0 - Skip
                            If (Math.Abs((VAL(yy) / DIV) * SCLDraw) > 12) Then
                                Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                                X2 = sx1 + (VAL(yy) / DIV) * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, X2, Y2, sx1, Y2, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next yy
                    Else
                        For yy = 0 To Ny Step Skip
                            If (Math.Abs((VAL(yy) / DIV) * SCLDraw) > 12) Then
                                Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                                X2 = sx1 + (VAL(yy) / DIV) * SCLDraw
                                Draw_Arrow_FromToGR(g, 10, 10, sx1, Y2, X2, Y2, "", False, MyDS.MyPen.Color, MyFont)
                            End If
                        Next yy
                    End If
                End If
                ' A marker is drawn at every point because no exclusions exist here.
                If MyDS.MarkStyle > 0 Then
                    For yy = 0 To Ny
                        X2 = sx1 + ((VAL(yy) / DIV) * SCLDraw)
                        Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                        DrawMarkGR(g, MyDS.MarkSize, MyDS.MarkSize, X2, Y2, MyDS)
                    Next yy
                End If
                If (Show_MinMaxB = True) Then
                    STRV = UnitS
                    Y2 = Yo + (MyG.Ymax - Yval(MaxNN)) * lookY
                    X2 = sx1 + (VAL(MaxNN) / DIV) * SCLDraw
                    If VAL(MaxNN) < 0 Then
                        MsgSTR = Math.Round(VAL(MaxNN) / DIV, iRound) & " " & STRV
                        ' When the negative extreme is the first point, its label moves 7 more
                        ' pixels up, 14 above the row in total.
                        If MaxNN = 0 Then Y2 = Y2 - 7
                        If (TurnValuesToPositive = True) Then
                            MsgSTR = Math.Abs(Math.Round(VAL(MaxNN) / DIV, iRound)) & " " & STRV
                        End If
                        STRSizeX = g.MeasureString(MsgSTR, MyFont).Width
                        g.DrawString(MsgSTR, MyFont, SolidBrush2, X2 - 5 - STRSizeX, Y2 - 7)
                    End If
                    Y2 = Yo + (MyG.Ymax - Yval(MinNN)) * lookY
                    X2 = sx1 + (VAL(MinNN) / DIV) * SCLDraw
                    If VAL(MinNN) > 0 Then
                        ' The positive extreme at index 0 gets the same 7-pixel lift before the
                        ' alignment choice below.
                        If MinNN = 0 Then Y2 = Y2 - 7
                        If (SCLDraw >= 0) Then
                            g.DrawString(Math.Round(VAL(MinNN) / DIV, iRound) & " " & STRV, MyFont, SolidBrush2, X2 + 10, Y2 - 7)
                        Else
                            MsgSTR = Math.Round(VAL(MinNN) / DIV, iRound) & " " & STRV
                            STRSizeX = g.MeasureString(MsgSTR, MyFont).Width
                            g.DrawString(MsgSTR, MyFont, SolidBrush2, X2 - 5 - STRSizeX, Y2 - 7)
                        End If
                    End If
                    ' This method has no sign filter, so every value jump at a repeated depth is
                    ' labelled, apart from zeros and extreme indices.
                    For yy = 0 To Ny - 1
                        i = yy + 1
                        If Math.Round(Yval(yy), 5) = Math.Round(Yval(i), 5) Then
                            If VAL(yy) <> VAL(i) Then
                                Y2 = Yo + (MyG.Ymax - Yval(yy)) * lookY
                                X2 = sx1 + (VAL(yy) / DIV) * SCLDraw
                                If VAL(yy) <> 0 And yy <> MinNN And yy <> MaxNN Then
                                    MsgSTR = Math.Round(VAL(yy) / DIV, iRound) & " " & STRV
                                    If (TurnValuesToPositive = True) Then
                                        MsgSTR = Math.Abs(Math.Round(VAL(yy) / DIV, iRound)) & " " & STRV
                                    End If
                                    STRSizeX = g.MeasureString(MsgSTR, MyFont).Width
                                    If VAL(yy) > 0 Then STRSizeX = -10
                                    g.DrawString(MsgSTR, MyFont, SolidBrush2, X2 - 5 - STRSizeX, Y2 - 15)
                                End If
                                Y2 = Yo + (MyG.Ymax - Yval(i)) * lookY
                                X2 = sx1 + (VAL(i) / DIV) * SCLDraw + 3
                                If VAL(i) <> 0 And i <> MinNN And i <> MaxNN Then
                                    MsgSTR = Math.Round(VAL(i) / DIV, iRound) & " " & STRV
                                    If (TurnValuesToPositive = True) Then
                                        MsgSTR = Math.Abs(Math.Round(VAL(i) / DIV, iRound)) & " " & STRV
                                    End If
                                    STRSizeX = g.MeasureString(MsgSTR, MyFont).Width
                                    If VAL(i) > 0 Then STRSizeX = -10
                                    g.DrawString(MsgSTR, MyFont, SolidBrush2, X2 - 5 - STRSizeX, Y2 + 3)
                                End If
                            End If
                        End If
                    Next yy
                End If
            Catch ex As Exception
            End Try
        End If
        ' As in the first method, only the objects this method created are released.
        MyPEN1.Dispose()
        SolidBrush1.Dispose()
        SolidBrush2.Dispose()
        MyPEN.Dispose()
        MyPath.Dispose()
        MyPath2.Dispose()
        MyPATH3.Dispose()
    End Sub


End Module
