' Reads graph settings from a tab- and CRLF-delimited text record into a GraphSetting, copies a
' GraphSetting's values into a GraphSettingsClass, and draws one data series as a horizontal
' profile against a vertical axis. StringToGraphSetting moves a cursor n through the string and
' hands the same cursor to StringToPen for the pen fields. It leaves n just past the last line it
' reads, so the caller can keep reading from there. Draw_NewSinglePointGraph turns each VAL value
' into an x offset from a baseline and each Yval entry into a y pixel, then fills, outlines,
' arrows, marks and labels one GraphicsPath. It draws only when the supplied GraphSetting has
' ReverseY set.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Math
Imports ZedGraph


Partial Module MODgraphs

    ''' <summary>
    ''' Fields are read in a fixed order starting at index n, so the writer must emit the same order
    ''' and delimiters. A tab ends a field inside a line and moves the cursor by 1; a CRLF ends the
    ''' last field of a line and moves it by 2. If a delimiter is missing, IndexOf returns -1 and
    ''' Substring throws ArgumentOutOfRangeException. A field that won't convert throws from CType.
    ''' Neither exception is caught here.
    ''' </summary>
    Public Sub StringToGraphSetting(ByRef e As String, ByRef n As Integer, ByRef G As GraphSetting)
        Dim a, V As String, p As Integer
        V = e
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        ' CType from String goes through VB conversion with the current culture, so a decimal
        ' separator written under another culture can parse to the wrong value or throw.
        G.CrossX_Y = CType(a, Double)
        n = p + 1

        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.CrossY_X = CType(a, Double)
        n = p + 1

        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.LegendLocate = CType(a, Integer)
        ' The first line holds CrossX_Y, CrossY_X and LegendLocate. n now points at the first
        ' character of the next line.
        n = p + 2

        ' StringToPen gets the same string and cursor for the X pen and then the Y pen. The next
        ' reads start from n as it stands after those calls.
        StringToPen(e, G.MajorGridPenX, n)
        StringToPen(e, G.MajorGridPenY, n)

        ' The major grid line holds the X spacing, then the Y spacing.
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.MajorGridX = CType(a, Double)
        n = p + 1
        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.MajorGridY = CType(a, Double)
        n = p + 2

        StringToPen(e, G.MinorGridPenX, n)
        StringToPen(e, G.MinorGridPenY, n)

        ' The minor grid line has the same X-then-Y layout as the major grid line.
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.MinorGridX = CType(a, Double)
        n = p + 1
        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.MinorGridY = CType(a, Double)
        n = p + 2

        ' Booleans go through CType, so the text must be a form that VB's Boolean conversion
        ' accepts, such as True or False.
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.ReverseX = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.ReverseY = CType(a, Boolean)
        n = p + 2

        ' ScaleX and ScaleY end with tabs, not a CRLF. They share one line with the three Show
        ' flags that follow, and only ShowY is closed by a CRLF.
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.ScaleX = CType(a, Double)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.ScaleY = CType(a, Double)
        n = p + 1

        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.ShowLegend = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.ShowX = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.ShowY = CType(a, Boolean)
        n = p + 2

        ' This line holds four integer tick sizes: major X, minor X, major Y, minor Y.
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.TickSizeX = CType(a, Integer)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.TickSizeXmin = CType(a, Integer)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.TickSizeY = CType(a, Integer)
        n = p + 1
        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.TickSizeYmin = CType(a, Integer)
        n = p + 2

        ' The eleven flags from UseAutoScale through UseMinorTickY sit on a single line, and only
        ' the last of them is ended by a CRLF.
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseAutoScale = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseAutoScaleX = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseAutoScaleY = CType(a, Boolean)
        n = p + 1

        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseMajorGridX = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseMajorGridY = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseMajorTickX = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseMajorTickY = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseMinorGridX = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseMinorGridY = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.UseMinorTickX = CType(a, Boolean)
        n = p + 1
        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.UseMinorTickY = CType(a, Boolean)
        n = p + 2

        ' The X axis pen comes first, then a line with Xmax, Xmin and the X title.
        StringToPen(e, G.XaxisPen, n)

        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.Xmax = CType(a, Double)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.Xmin = CType(a, Double)
        n = p + 1
        ' The title is taken up to the CRLF, so it may contain tabs but not a line break. It is
        ' stored without conversion.
        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.Xtitle = a
        n = p + 2

        StringToPen(e, G.YaxisPen, n)

        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.Ymax = CType(a, Double)
        n = p + 1
        p = V.IndexOf(vbTab, n)
        a = V.Substring(n, p - n)
        G.Ymin = CType(a, Double)
        n = p + 1
        p = V.IndexOf(vbCrLf, n)
        a = V.Substring(n, p - n)
        G.Ytitle = a
        ' After the Y title, n sits past its CRLF, which is where the caller resumes reading.
        n = p + 2

    End Sub

    ''' <summary>
    ''' Builds a new GraphSettingsClass by copying values member by member. Pens, CustomLocateZeroX
    ''' and CustomLocation are not among the copied members. LogScaleX is copied although
    ''' StringToGraphSetting never reads it.
    ''' </summary>
    Public Function DumpGraphicSettings(gs As GraphSetting) As GraphSettingsClass
        Return New GraphSettingsClass With {.CrossX_Y = gs.CrossX_Y, .CrossY_X = gs.CrossY_X, .LegendLocate = gs.LegendLocate, .LogScaleX = gs.LogScaleX, .MajorGridX = gs.MajorGridX, .MajorGridY = gs.MajorGridY, .MinorGridX = gs.MinorGridX, .MinorGridY = gs.MinorGridY, .ReverseX = gs.ReverseX, .ReverseY = gs.ReverseY, .ScaleX = gs.ScaleX, .ScaleY = gs.ScaleY, .ShowLegend = gs.ShowLegend, .ShowX = gs.ShowX, .ShowY = gs.ShowY, .TickSizeX = gs.TickSizeX, .TickSizeXmin = gs.TickSizeXmin, .TickSizeY = gs.TickSizeY, .TickSizeYmin = gs.TickSizeYmin, .UseAutoScale = gs.UseAutoScale, .UseAutoScaleX = gs.UseAutoScaleX, .UseAutoScaleY = gs.UseAutoScaleY, .UseMajorGridX = gs.UseMajorGridX, .UseMajorGridY = gs.UseMajorGridY, .UseMajorTickX = gs.UseMajorTickX, .UseMajorTickY = gs.UseMajorTickY, .UseMinorGridX = gs.UseMinorGridX, .UseMinorGridY = gs.UseMinorGridY, .UseMinorTickX = gs.UseMinorTickX, .UseMinorTickY = gs.UseMinorTickY, .Xmax = gs.Xmax, .Xmin = gs.Xmin, .Xtitle = gs.Xtitle, .Ymax = gs.Ymax, .Ymin = gs.Ymin, .Ytitle = gs.Ytitle}
    End Function

    ''' <summary>
    ''' Draws column MyN of VAL as a profile. Each row i is placed at a y taken from Yval(i) and at
    ''' an x offset from the baseline Idy by VAL(i, MyN)/DIV*SCLDraw. Nothing is drawn unless
    ''' MyG.ReverseY is True. Type is overwritten from the fill settings, so the caller sees the
    ''' chosen style. At least two rows are needed; with fewer, the index error is caught below and
    ''' nothing appears.
    ''' </summary>
    Public Sub Draw_NewSinglePointGraph(ByRef g As Graphics, ByVal MyN As Integer, ByRef VAL(,) As Double, ByRef Yval() As Double,
                                          ByRef DIV As Double, ByRef MyG As GraphSetting, ByRef MyDS As DataSeriesSettings, ByRef SCLDraw As Double, ByRef Xplot As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef Show_MinMaxB As Boolean,
                                           ByRef UnitS As String, ByRef [Type] As Integer, ByRef MyFillBrush As Brush, ByRef TurnValuesToPositive As Boolean, ByRef MyGS As GraphSetting,
                                           ByRef iRound As Integer, ByRef MyFont As Font)
        Dim i, k, j, l, MyNP As Integer
        Dim MyPen As New Pen(System.Drawing.Color.Black)
        Dim OffsetText As Double, X1, X2, Y1, Y2 As Integer
        Dim SCL As Double, B As Double, MyBrush As New SolidBrush(System.Drawing.Color.Black), Idy As Integer
        Dim SpanY As Double
        ' SCL converts data units to pixels vertically; B does the same horizontally for the Xplot
        ' position.
        SCL = MyG.ScaleY
        B = MyG.ScaleX
        Dim MyString As String, iMax, iMin As Integer
        Dim MaxValue As Double, MinValue As Double, UnitSS As String
        Dim GraphPen As New Pen(MyDS.ForeColor)
        GraphPen.Width = 1.0!
        Dim GraphPath As New GraphicsPath
        Dim GraphPathFILL As New GraphicsPath
        Dim FillGraphPath As New GraphicsPath
        If MyG.ReverseY Then
            ' MyNP is the last row index, taken from Yval, so VAL must have at least that many
            ' rows in column MyN.
            MyNP = Yval.GetUpperBound(0)
            If Show_MinMaxB Then
                ' Both extremes start at zero, so MaxValue only moves for positive values and
                ' MinValue only for negative ones. If no value is positive, iMax stays 0, and
                ' likewise for iMin. The labels further down test the sign before drawing.
                MaxValue = 0
                MinValue = 0
                iMax = 0
                iMin = 0
                For i = 0 To MyNP
                    If VAL(i, MyN) > MaxValue Then
                        MaxValue = VAL(i, MyN)
                        iMax = i
                    End If
                    If VAL(i, MyN) < MinValue Then
                        MinValue = VAL(i, MyN)
                        iMin = i
                    End If
                Next
            End If
            MaxValue /= DIV : MinValue /= DIV
            ' Idy is the baseline pixel x, found by mapping Xplot through the X scale. For
            ' example, Xo 50, Xmin 0, Xplot 2 and ScaleX 20 give 90. Every x below is Idy plus the
            ' scaled value, so a zero value lies on the baseline.
            Idy = CInt(Xo + (Xplot - MyG.Xmin) * B)

            ' The custom location comes from MyGS, not MyG, and replaces the computed baseline.
            If MyGS.CustomLocateZeroX Then
                Idy = MyGS.CustomLocation.X
            End If

            GraphPath.Reset()
            ' Any exception inside ends drawing silently and leaves whatever was already painted.
            ' The disposals after the If still run.
            Try
                X1 = Idy : Y1 = Idy

                i = 0
                ' Pixel y grows as Yval falls, because Yo marks Ymax. With Ymax 10, Yval 7, ScaleY
                ' 5 and Yo 20, the point lands at y 35.
                Y1 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                X1 = CInt(Idy + VAL(i, MyN) / DIV * SCLDraw)

                i = 1 : Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                X2 = CInt(Idy + VAL(i, MyN) / DIV * SCLDraw)
                GraphPath.AddLine(X1, Y1, X2, Y2)

                ' After this loop, X1,Y1 hold the last row's point, which the fill cases use to
                ' close the shape down to the baseline.
                For i = 1 To MyNP
                    Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                    X2 = CInt(Idy + VAL(i, MyN) / DIV * SCLDraw)

                    GraphPath.AddLine(X1, Y1, X2, Y2)

                    X1 = X2 : Y1 = Y2
                Next

                ' The style comes from the series settings, not from the incoming Type: no fill
                ' gives 0, fill with a line gives 2, and fill without a line gives 1.
                If MyDS.FillSeries = False Then
                    [Type] = 0
                Else
                    If MyDS.UseLine Then
                        [Type] = 2
                    Else
                        [Type] = 1
                    End If
                End If
                Select Case [Type]
                    Case 0
                        'If flatten type is 0 then draw as regular line with verticals
                        'first draw x axis at min or max

                        i = MyNP : Y1 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                        X1 = CInt(Idy)
                        i = 0 : Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                        X2 = CInt(Idy)
                        ' Case 0 draws the baseline from the last row's y to the first row's y
                        ' with the 1-pixel series-colour pen, then strokes the data path with the
                        ' series pen.
                        g.DrawLine(GraphPen, X1, Y1, X2, Y2)

                        g.DrawPath(MyDS.MyPen, GraphPath)

                    Case 1
                        'If flatten type is 1 then draw as regular line that is filled
                        GraphPathFILL.Dispose()
                        ' GraphPathFILL now refers to the same object as GraphPath, so the closing
                        ' lines are added to the data path itself. The empty path it held before
                        ' is disposed first because its reference is replaced.
                        GraphPathFILL = GraphPath
                        i = MyNP : Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                        X2 = CInt(Idy)
                        ' Closing runs from the last data point across to the baseline at that
                        ' point's y, then along the baseline to the first row's y. CloseFigure
                        ' joins that back to the first data point.
                        GraphPathFILL.AddLine(X1, Y1, X2, Y2)
                        X1 = X2 : Y1 = Y2
                        i = 0 : Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                        X2 = CInt(Idy)
                        GraphPathFILL.AddLine(X1, Y1, X2, Y2)

                        GraphPathFILL.CloseFigure()

                        g.FillPath(MyFillBrush, GraphPathFILL)

                        ' X1,Y1 and X2,Y2 now both lie on the baseline, so this draws only the
                        ' baseline. In this case the data line itself gets no outline.
                        g.DrawLine(GraphPen, X1, Y1, X2, Y2)
                    Case 2
                        'If flatten type is 2 then draw as regular line with outline and filled

                        FillGraphPath.AddPath(GraphPath, False)
                        ' Case 2 copies the data path into FillGraphPath without connecting it,
                        ' closes and fills only the copy, then strokes the untouched GraphPath.
                        ' This way the outline doesn't trace the baseline edges.
                        i = MyNP : Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                        X2 = CInt(Idy)

                        FillGraphPath.AddLine(X1, Y1, X2, Y2)
                        X1 = X2 : Y1 = Y2

                        i = 0 : Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                        X2 = CInt(Idy)

                        FillGraphPath.AddLine(X1, Y1, X2, Y2)

                        FillGraphPath.CloseFigure()

                        g.FillPath(MyFillBrush, FillGraphPath)

                        g.DrawPath(MyDS.MyPen, GraphPath)

                        g.DrawLine(GraphPen, X1, Y1, X2, Y2)

                    Case 3

                End Select

                If MyDS.ShowArrows Then
                    ' Arrows are spaced at roughly one per 30 pixels of vertical span. With a span
                    ' of 300 px and MyNP 100, l is 10 and k is 10, so every tenth row gets an
                    ' arrow.
                    SpanY = Abs((Yval(0) - Yval(MyNP)) * SCL)
                    l = Max(CInt(SpanY / 30), 1)
                    k = CInt(MyNP / l)
                    ' CInt can round k to 0 when l is large for the row count; for example, MyNP 2
                    ' and l 10 give 0.2. A Step of 0 would never end the loop.
                    If k < 1 Then k = 1
                    If MyDS.ArrowsPointOut = False Then

                        ' Inward arrows pass the data point first and the baseline second, walking
                        ' from the last row back. The outward branch swaps the two points and
                        ' walks forward. Either way, the row where the walk starts is always
                        ' visited; the row at the other end is visited only if the step lands on
                        ' it.
                        For i = MyNP To 0 Step -k
                            ' Points where VAL/DIV*SCLDraw is 12 or less in size get no arrow, which
                            ' keeps the 10-pixel heads off very short bars.
                            If Abs(VAL(i, MyN) / DIV * SCLDraw) > 12.0 Then
                                Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                                X2 = CInt(Idy + VAL(i, MyN) / DIV * SCLDraw)

                                Draw_Arrow_FromToGR(g, 10, 10, X2, Y2, Idy, Y2, "", False,
                                            MyDS.MyPen.Color, MyFont)

                            End If
                        Next
                    Else
                        For i = 0 To MyNP Step k
                            If Abs(VAL(i, MyN) / DIV * SCLDraw) > 12.0 Then
                                Y2 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                                X2 = CInt(Idy + VAL(i, MyN) / DIV * SCLDraw)

                                Draw_Arrow_FromToGR(g, 10, 10, Idy, Y2, X2, Y2, "", False,
                                            MyDS.MyPen.Color, MyFont)

                            End If
                        Next
                    End If
                End If

                ' Each row gets a mark at its plotted point, whatever its value.
                If MyDS.MarkStyle > 0 Then
                    For i = 0 To MyNP
                        X1 = CInt(Idy + VAL(i, MyN) / DIV * SCLDraw)
                        Y1 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                        DrawMarkGR(g, MyDS.MarkSize, MyDS.MarkSize, X1, Y1, MyDS)
                    Next
                End If

                If Show_MinMaxB Then

                    UnitSS = UnitS

                    'min
                    Y1 = CInt(Yo + (MyG.Ymax - Yval(iMin)) * SCL)
                    X1 = CInt(Idy + VAL(iMin, MyN) / DIV * SCLDraw)
                    ' The min label is drawn only for a negative value, right-aligned 5 px to the
                    ' left of the point. A label on row 0 is lifted 7 px more.
                    If VAL(iMin, MyN) < 0.0 Then
                        ' Round is Math.Round with iRound decimals, which rounds midpoints to
                        ' even.
                        MyString = CStr(Round(VAL(iMin, MyN) / DIV, iRound)) & " " & UnitSS
                        If iMin = 0 Then Y1 -= 7
                        If TurnValuesToPositive Then MyString = CStr(Abs(Round(VAL(iMin, MyN) / DIV, iRound))) & " " & UnitSS
                        OffsetText = g.MeasureString(MyString, MyFont).Width
                        g.DrawString(MyString, MyFont, MyBrush,
                                     CSng(X1 - 5 - OffsetText), CSng(Y1 - 7))
                    End If

                    'max 
                    Y1 = CInt(Yo + (MyG.Ymax - Yval(iMax)) * SCL)
                    X1 = CInt(Idy + VAL(iMax, MyN) / DIV * SCLDraw)
                    If VAL(iMax, MyN) > 0.0 Then
                        If iMax = 0 Then Y1 -= 7
                        ' The max label is drawn only for a positive value. With a non-negative
                        ' SCLDraw the point is right of the baseline, so the text starts 10 px to
                        ' its right. Otherwise the bar points left and the text is right-aligned
                        ' to its left. TurnValuesToPositive isn't needed here because the value is
                        ' already positive.
                        If SCLDraw >= 0.0 Then
                            g.DrawString(CStr(Round(VAL(iMax, MyN) / DIV, iRound)) & " " & UnitSS, MyFont, MyBrush,
                                         CSng(X1 + 10), CSng(Y1 - 7))
                        Else
                            MyString = CStr(Round(VAL(iMax, MyN) / DIV, iRound)) & " " & UnitSS
                            OffsetText = g.MeasureString(MyString, MyFont).Width
                            g.DrawString(MyString, MyFont, MyBrush,
                                         CSng(X1 - 5 - OffsetText), CSng(Y1 - 7))
                        End If
                    End If

                    ' Labels both ends of each step, meaning consecutive rows at the same level
                    ' (Yval equal to 5 decimals) with different values. For example, rows at Yval
                    ' 3 with values 4 and -2 get the 4 label above the first point and the -2
                    ' label below the second. Zero values and rows already labelled as min or max
                    ' are skipped.
                    For i = 0 To MyNP - 1
                        j = i + 1
                        If Round(Yval(i), 5) = Round(Yval(j), 5) Then 'these are at the same data level
                            If VAL(i, MyN) <> VAL(j, MyN) Then 'these are not the same value
                                Y1 = CInt(Yo + (MyG.Ymax - Yval(i)) * SCL)
                                X1 = CInt(Idy + VAL(i, MyN) / DIV * SCLDraw)
                                If VAL(i, MyN) <> 0.0 And i <> iMax And i <> iMin Then
                                    MyString = CStr(Round(VAL(i, MyN) / DIV, iRound)) & " " & UnitSS
                                    If TurnValuesToPositive Then MyString = CStr(Abs(Round(VAL(i, MyN) / DIV, iRound))) & " " & UnitSS
                                    OffsetText = g.MeasureString(MyString, MyFont).Width
                                    ' For a positive value, OffsetText of -10 turns
                                    ' X1-5-OffsetText into X1+5, which puts the text to the right.
                                    ' A negative value is right-aligned 5 px to the left.
                                    If VAL(i, MyN) > 0.0 Then OffsetText = -10
                                    g.DrawString(MyString, MyFont, MyBrush,
                                             CSng(X1 - 5 - OffsetText), CSng(Y1 - 15))
                                End If
                                Y1 = CInt(Yo + (MyG.Ymax - Yval(j)) * SCL)
                                ' The second end gets 3 px more x, and its text goes below the
                                ' point at Y1+3, while the first end's text goes above at Y1-15.
                                ' The two labels at one level therefore sit on opposite sides of
                                ' the line.
                                X1 = CInt(Idy + (VAL(j, MyN) / DIV) * SCLDraw + 3)
                                If VAL(j, MyN) <> 0.0 And j <> iMax And j <> iMin Then
                                    MyString = CStr(Round(VAL(j, MyN) / DIV, iRound)) & " " & UnitSS
                                    If TurnValuesToPositive Then MyString = CStr(Abs(Round(VAL(j, MyN) / DIV, iRound))) & " " & UnitSS
                                    OffsetText = g.MeasureString(MyString, MyFont).Width
                                    If VAL(j, MyN) > 0.0 Then OffsetText = -10
                                    g.DrawString(MyString, MyFont, MyBrush,
                                         CSng(X1 - 5 - OffsetText), CSng(Y1 + 3))
                                End If
                            End If
                        End If
                    Next

                End If
            Catch ex As Exception

            End Try
        End If
        ' Disposal runs whether or not ReverseY was set. After case 1, GraphPath and GraphPathFILL
        ' are the same object, and a second Dispose on a GraphicsPath has no further effect.
        GraphPath.Dispose() : GraphPathFILL.Dispose() : FillGraphPath.Dispose()
        MyPen.Dispose() : MyBrush.Dispose() : GraphPen.Dispose()
    End Sub

End Module
