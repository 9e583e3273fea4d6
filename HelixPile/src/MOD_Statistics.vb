''' <summary>
''' Computes descriptive statistics, inverse-normal values and random normal samples, and turns a
''' set of values into a percentage histogram it can draw. The histogram path runs
''' Calculate_StatisticsForX, which copies the values and picks a bin width through
''' GetUnitDivision_Parameter. It then calls SetStandardPercentageLimits to build the bin bounds
''' LIML/LIMU and GetRangePercentages to fill PR. SetDefault_StatisticsGraphSettings sizes the axes
''' from those arrays and DrawBarStatisticsGraph paints them; PR(i) always belongs to the bin from
''' LIML(i) to LIMU(i). GenerateGauseRandom fills arrays with GetGausse samples, and
''' FindX_NormalDist reaches inverf through xAtCumulativeDensityFunction.
''' </summary>
Module MOD_Statistics

    Public Function GetAverage(ByRef VAL() As Double) As Double


        Dim i As Integer
        ' nI is the upper bound, so nI + 1 is the count; an empty array gives 0 / 0, which is NaN
        ' for Double.
        Dim nI As Integer = VAL.GetUpperBound(0)
        Dim Sum As Double
        'calculate the average


        For i = 0 To nI
            Sum = Sum + VAL(i)
        Next i

        Sum = Sum / (nI + 1)
        Return Sum
    End Function
    Public Function GetAverage(ByRef VAL As List(Of Double)) As Double


        Dim i As Integer
        Dim nI As Integer
        Dim Sum As Double
        'calculate the average

        If VAL.Count = 0 Then
            ' An empty list returns 0 instead of dividing by a zero count.
            Return 0
        End If
        nI = VAL.Count - 1
        For i = 0 To nI
            Sum = Sum + VAL(i)
        Next i

        Sum = Sum / (nI + 1)
        Return Sum

    End Function

    Public Function GetStandardDeviation(ByRef VAL() As Double) As Double

        Dim MyAverage, Sum As Double
        Dim i, nI As Integer

        MyAverage = GetAverage(VAL)
        nI = VAL.GetUpperBound(0)

        ' Each term is (VAL(i) - average)^2, so the result is the square root of their mean
        ' (sum divided by n), the population standard deviation.
        For i = 0 To nI
            Sum = Sum + Math.Pow(VAL(i) - MyAverage, 2)
        Next i

        Sum = Math.Sqrt(Sum / (nI + 1))
        Return Sum

    End Function
    Public Function GetStandardDeviation(ByRef VAL As List(Of Double)) As Double

        Dim MyAverage, Sum As Double
        Dim i, nI As Integer

        MyAverage = Mod_Math.List_FindAverage(VAL)
        nI = VAL.Count - 1

        For i = 0 To nI
            Sum = Sum + Math.Pow(VAL(i) - MyAverage, 2)
        Next i

        ' Divides by the count n, as the array overload does.
        Sum = Math.Sqrt(Sum / (nI + 1))
        Return Sum

    End Function

    Public Function FindX_NormalDist(ByRef mean1 As Double, ByRef SDEV As Double, ByVal yPROP As Double) As Double

        'Pi=3.14159265358979
        'Pi*2=2*Pi= 6.283185307179586477


        yPROP = Math.Min(Math.Max(yPROP, 0.0000000001), 1)
        ' yPROP was clamped just above to the range 1e-10 to 1, which keeps 2*p - 1 between just
        ' above -1 and 1 when it reaches inverf.
        Return xAtCumulativeDensityFunction(mean1, SDEV, yPROP)


    End Function

    Public Sub GetRangePercentages(ByRef VAL() As Double, ByRef LIML() As Double, ByRef LIMU() As Double, ByRef PR() As Double)


        ' nY is the total number of values and is the denominator for every bin.
        Dim nY As Integer = VAL.GetUpperBound(0) + 1
        Dim i, j As Integer
        Dim nT As Integer = LIML.GetUpperBound(0)
        ReDim PR(nT)
        Dim nD(nT) As Integer

        For i = 0 To nT

            For j = 0 To nY - 1
                ' Bins are half-open, so a value equal to LIMU(i) goes to the next bin; values
                ' outside every bin are counted nowhere, so PR can sum to less than 100.
                If VAL(j) >= LIML(i) And VAL(j) < LIMU(i) Then
                    nD(i) += 1
                End If


            Next j

        Next i

        For i = 0 To nT
            ' Example: 3 of 12 values in a bin gives 25.
            PR(i) = nD(i) / nY * 100
        Next i


    End Sub

    Public Sub SetStandardPercentageLimits(ByRef VALS() As Double, ByRef DIV As Double, ByVal nMIN As Integer, nMAX As Integer, ByRef LIML() As Double, ByRef LIMU() As Double)

        Dim i, nI As Integer
        Dim Xmin, Xmax, MaxP, MinP As Double

        ' Seeded from the first element, so VALS must hold at least one value.
        Xmin = VALS(0)
        Xmax = VALS(0)

        nI = VALS.GetUpperBound(0)

        For i = 0 To nI
            Xmin = Math.Min(Xmin, VALS(i))
            Xmax = Math.Max(Xmax, VALS(i))

        Next i


        '********************************
        'define the span for the graph based on the min and max
        MinP = Int(Xmin / DIV) * DIV
        ' Int rounds toward negative infinity, so MinP is the multiple of DIV at or below Xmin,
        ' and MaxP is the next multiple above Xmax's floor: Xmin=12, Xmax=47, DIV=10 gives
        ' MinP=10, MaxP=50.
        If Xmin < MinP Then MinP += -DIV
        'define also the largest valu
        MaxP = Int(Xmax / DIV) * DIV + DIV


        'this defines the number of columns in the graph
        i = (MaxP - MinP) / DIV

        ' MDIV is the working bin width. It is doubled while the count exceeds nMAX and halved
        ' while it is below nMIN, with CInt rounding the count. Example: span 40 with DIV 10 and
        ' nMAX 3 gives MDIV 20 and i = 2.
        Dim MDIV As Double = DIV
        If Not MaxP = MinP Then
            Do While i > nMAX
                MDIV = MDIV * 2
                i = CInt((MaxP - MinP) / (MDIV))

            Loop


            Do While i < nMIN
                MDIV = MDIV * 0.5
                i = CInt((MaxP - MinP) / (MDIV))

            Loop
        End If

        ' Bounds run from 0 to i, so there are i + 1 bins and the last reaches MinP + MDIV*(i+1);
        ' MinP=10, MDIV=10 and i=4 give the bins 10-20 up to 50-60.
        ReDim LIML(i)
        ReDim LIMU(i)

        For nI = 0 To i

            LIML(nI) = MinP + MDIV * nI
            LIMU(nI) = LIML(nI) + MDIV

        Next


    End Sub

    Public Sub DrawBarStatisticsGraph(ByRef g As System.Drawing.Graphics, ByRef MyD As MODgraphs.DataSeriesSettings, ByRef MyG As MODgraphs.GraphSetting, ByRef PR() As Double, ByRef LIML() As Double, ByRef LIMU() As Double, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyWidth As Integer, ByRef MyHeight As Integer, MyFontTitle As Font, MyFont As Font)
        Try


            ' Axes are drawn first so the bars paint over them; an exception from either call is
            ' swallowed and leaves the drawing partial.
            MODgraphs.DrawGraphAxesGR(g, MyWidth, MyHeight, MyXo, MyYo, MyG, MyFontTitle, MyFont)
            DrawSingleStaticsBarsGR(g, MyWidth, MyHeight, MyXo, MyYo, PR, LIML, LIMU, MyD, MyG)


        Catch ex As Exception
        End Try
    End Sub

    Public Sub DrawSingleStaticsBarsGR(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, Xo As Double, Yo As Double, PR() As Double, ByRef LIML() As Double, ByRef LIMU() As Double, ByRef MyD As MODgraphs.DataSeriesSettings, ByRef MyG As MODgraphs.GraphSetting)

        Dim MyCol As Pen


        Dim i, nI, x1, x2, Y1, y2, MyCen As Integer
        Dim ScaleX As Double = MyG.ScaleX 'scale in pixels
        Dim ScaleY As Double = MyG.ScaleY 'scale in pixels
        Dim zx, zy As Integer
        Dim xMin0, yMin0 As Double
        Dim FontGraph As New Font("Arial", 8, FontStyle.Regular)
        Dim BotText As String
        Dim MyBRush As New SolidBrush(Color.Black)
        Dim nDEC As Integer = 2

        MyBRush.Color = MyD.BackColor


        Try

            'calculate the scale for the x and y axis
            If MyG.UseAutoScaleX Then
                ' Pixels per x unit fill the width right of the origin Xo, less a 40 pixel margin.
                ' The value is written back into MyG so the caller's settings hold the scale used.
                ScaleX = (MyWidth - Xo - 40) / Math.Abs(MyG.Xmax - MyG.Xmin)
                MyG.ScaleX = ScaleX
            End If

            If MyG.UseAutoScaleY Then
                If MyG.ReverseY Then
                    ScaleY = (MyHeight - Yo - 50) / Math.Abs(MyG.Ymax - MyG.Ymin)
                Else
                    ' Without reversal the scale is negative, so a larger percentage moves up from
                    ' Yo, since screen y grows downward, within the Yo - 50 pixels above the
                    ' origin; reversed, bars grow into the space below Yo.
                    ScaleY = -(Yo - 50) / Math.Abs(MyG.Ymax - MyG.Ymin)

                End If

                MyG.ScaleY = ScaleY
            End If

            ' A reversed axis measures from its maximum with sign -1, placing the maximum at the
            ' origin.
            If Not MyG.ReverseX Then
                zx = 1
                xMin0 = MyG.Xmin
            Else
                zx = -1
                xMin0 = MyG.Xmax
            End If

            If Not MyG.ReverseY Then
                zy = 1
                yMin0 = MyG.Ymin
            Else
                zy = -1
                yMin0 = MyG.Ymax

            End If


            MyCol = MyD.MyPen
            nI = PR.GetUpperBound(0)


            Dim mGraphPath As New System.Drawing.Drawing2D.GraphicsPath
            For i = 0 To nI
                ' Empty bins draw nothing. Each bar is inset 1 pixel at both sides so neighbours
                ' sharing a limit stay apart: Xo=60, xMin0=0, ScaleX=5, LIML=10 and LIMU=20 give
                ' x1=111 and x2=159.
                If PR(i) > 0 Then
                    x1 = Xo + (LIML(i) - xMin0) * zx * ScaleX + 1
                    x2 = Xo + (LIMU(i) - xMin0) * zx * ScaleX - 1

                    Y1 = Yo
                    y2 = Yo + (PR(i) - yMin0) * zy * ScaleY
                    ' Four lines close a rectangle from the baseline Yo to the bar height. It is
                    ' filled with the series back colour, outlined with its pen, then reset so the
                    ' next bar starts empty.
                    mGraphPath.AddLine(x1, Y1, x1, y2)
                    mGraphPath.AddLine(x1, y2, x2, y2)
                    mGraphPath.AddLine(x2, y2, x2, Y1)
                    mGraphPath.AddLine(x2, Y1, x1, Y1)


                    g.FillPath(MyBRush, mGraphPath)

                    g.DrawPath(MyCol, mGraphPath)
                    mGraphPath.Reset()

                    If MyD.MarkStyle > 0 Then
                        MODgraphs.DrawMarkGR(g, MyWidth, MyHeight, x1, y2, MyD)
                        MODgraphs.DrawMarkGR(g, MyWidth, MyHeight, x2, y2, MyD)

                    End If


                End If

            Next i


            If MyD.ShowYvalues Then
                For i = 0 To nI
                    If PR(i) > 0 Then
                        x1 = Xo + (LIML(i) - xMin0) * zx * ScaleX + 1
                        x2 = Xo + (LIMU(i) - xMin0) * zx * ScaleX - 1

                        Y1 = Yo
                        y2 = Yo + (PR(i) - yMin0) * zy * ScaleY
                        ' The label shows the percentage to two decimals. It is centred by
                        ' shifting left 4 pixels per character and sits 15 pixels above the bar
                        ' top.
                        BotText = Math.Round(PR(i), nDEC)
                        MyCen = (x2 + x1) / 2 - BotText.Length * 4
                        g.DrawString(BotText, FontGraph, MyBRush, MyCen, y2 - 15)
                    End If
                Next
            End If


        Catch ex As Exception
        End Try

        ' The font and brush created here are disposed; the pen comes from MyD and is left alone.
        FontGraph.Dispose()
        MyBRush.Dispose()

    End Sub


    ''' <summary>
    ''' Inverse normal CDF, x = m + s*sqrt(2)*erfinv(2p - 1); p = 0.5 makes the argument 0, so the
    ''' result is m. The untyped parameters are Object and evaluated late bound.
    ''' </summary>
    Function xAtCumulativeDensityFunction(m, s, Po)
        '
        'Function to find the value in a Gauss function at a probability level
        'args: mean, stdev, probability level (between 0 and 1)
        '
        Return m + (s * Math.Sqrt(2) * inverf(2 * Po - 1))
    End Function


    ''' <summary>
    ''' The form is x times a ratio of polynomials in x squared, so it is odd: inverf(0) = 0 and
    ''' inverf(-x) = -inverf(x), with slope sqrt(pi)/2 at 0.
    ''' </summary>
    Function inverf(x As Double)
        'Function to approximate the inverse of the error function
        'using a rational approximation
        Return Math.Sqrt(Math.PI) / 2 * x * (1 - (13813.58289783432 * Math.Pow(x, 2) / 17352) + (1100924.7621283147 * Math.Pow(x, 4) / 14575680)) / (1 - (18356.32587492516 * Math.Pow(x, 2) / 17352) + (202652.58716756778 * Math.Pow(x, 4) / 971712))
    End Function

    Public Function NORMAL_Integrate(ByVal x2 As Double, x1 As Double, Xav As Double, stv As Double, nD As Integer) As Double

        Dim dV As Double
        Dim IntPart As Double

        ' Trapezoid rule for the normal density over nD equal steps from x1 to x2; each step adds
        ' the mean of the density at both ends times dV. nD = 1 gives (f(x1) + f(x2)) / 2 * (x2 -
        ' x1), and x2 < x1 makes the area negative.
        dV = (x2 - x1) / nD
        IntPart = 0
        Dim Y As Double


        Dim IX, iX2 As Double
        Dim Kg As Double = 1 / (stv * Math.Sqrt(2 * Math.PI))

        iX2 = x1
        For i = 1 To nD
            IX = x1 + i * dV
            iX2 = IX - dV
            Y = Kg * (Math.Exp(-Math.Pow(IX - Xav, 2) / (2 * Math.Pow(stv, 2))) + Math.Exp(-(Math.Pow(iX2 - Xav, 2) / (2 * Math.Pow(stv, 2)))))

            IntPart = IntPart + Y * dV / 2
        Next

        Return IntPart

    End Function

    ''' <summary>
    ''' Generate a random number with gauss distrubtion defined by the mean and the std
    ''' </summary>
    ''' <param name="MEAN">Mean value</param>
    ''' <param name="STD">Standard deviation</param>
    ''' <param name="UseLimits">Specifies wheter to take into account the lower and upper limit (for turncated gauss distribution)</param>
    ''' <param name="LimitDown">Lower limit</param>
    ''' <param name="LimitUP">Upper limit</param>
    Public Function GetGausse(ByRef MEAN As Double, ByRef STD As Double, UseLimits As Boolean, ByVal LimitDown As Double, ByVal LimitUP As Double) As Double

        Dim X, Z, A, B, NormSum As Double
        NormSum = 2

        ' Polar method: draw A and B uniform in -1 to 1 until the point lies inside the unit
        ' circle, then A*sqrt(-2 ln s / s) is a standard normal value; the matching value from B
        ' is discarded.
        While NormSum >= 1
            A = 2 * Rnd() - 1
            B = 2 * Rnd() - 1
            NormSum = A * A + B * B
        End While
        X = (Math.Sqrt(-2 * Math.Log(NormSum) / NormSum))

        Z = A * X * STD + MEAN
        ' Limits clamp instead of redrawing, so out-of-range samples collect exactly at LimitDown
        ' or LimitUP.
        If UseLimits Then
            Z = Math.Max(Z, LimitDown)
            Z = Math.Min(Z, LimitUP)
        End If


        Return Z

    End Function
    Public Sub GenerateGauseRandom(ByRef X() As Double, ByVal nI As Integer, ByRef xMEAN As Double, ByRef STD As Double, ByRef UseLimits As Boolean, ByRef Xmin As Double, ByRef Xmax As Double)

        Try
            ' X is reallocated to exactly nI entries; any exception is swallowed, so the caller
            ' sees no error.
            ReDim X(nI - 1) 'iniialize the array
            Dim i As Integer

            For i = 0 To nI - 1
                X(i) = GetGausse(xMEAN, STD, UseLimits, Xmin, Xmax)
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Calculate the graph that represesnts the statistic for a given parameter
    ''' </summary>
    ''' <param name="X">Input array with the values to be plotted</param>
    ''' <param name="VAL">Value of X at certain percentile intervals</param>
    ''' <param name="nXI">parameter importance 0 most important</param>
    ''' <param name="nMin">Min number of intervals</param>
    ''' <param name="nMax">Max number of intervals</param>
    Public Sub Calculate_StatisticsForX(ByRef X() As Double, ByRef VAL() As Double, ByRef PR() As Double, ByRef LIML() As Double, ByRef LIMU() As Double, ByRef MyU As Integer, ByRef nXI As Integer, ByRef nMin As Integer, ByRef nMax As Integer)
        Dim i As Integer
        Dim nI As Integer = X.GetUpperBound(0)
        Dim MyV As Double
        Dim ii As Integer = -1
        Dim Xmin, Xmax, Div As Double
        Xmin = Double.MaxValue
        Xmax = Double.MinValue


        'define the values with a given importance
        For i = 0 To nI


            MyV = X(i)

            ' Every element is kept, so VAL ends as a copy of X with nI + 1 entries, grown one
            ' slot at a time. Xmin and Xmax start at the extreme Double values so the first
            ' element replaces both.
            ii += 1
            ReDim Preserve VAL(ii)
            VAL(ii) = MyV

            Xmin = Math.Min(X(i), Xmin)
            Xmax = Math.Max(X(i), Xmax)
        Next i

        ' Bins are built only when X has at least one element; SetStandardPercentageLimits adjusts
        ' this Div again from the rounded span.
        If ii >= 0 Then
            Div = GetUnitDivision_Parameter(nXI, MyU, Xmin, Xmax, nMin, nMax)

            SetStandardPercentageLimits(VAL, Div, nMin, nMax, LIML, LIMU)
            GetRangePercentages(VAL, LIML, LIMU, PR)


        End If

    End Sub

    Public Function GetUnitDivision_Parameter(ByRef nXI As Integer, ByRef MyU As Integer, ByRef Xmin As Double, ByRef Xmax As Double, ByRef nMIN As Integer, ByRef nMAX As Integer) As Double


        Dim Div As Double
        ' The base width depends on importance nXI and unit setting MyU; importance 3 ignores MyU.
        Select Case nXI
            Case 0 '-importance 0 XD
                If MyU = 1 Then Div = 10
                If MyU >= 2 Then Div = 25
            Case 1 '-importance 1 XD
                If MyU = 1 Then Div = 5
                If MyU >= 2 Then Div = 20
            Case 2 '-importance 2 XD
                If MyU = 1 Then Div = 0.5
                If MyU >= 2 Then Div = 1
            Case 3 '-importance 3 XD
                Div = 0.1
        End Select

        Dim PD As Double = (Xmax - Xmin) / nMIN
        Dim pD2 As Double = (Xmax - Xmin) / nMAX
        Dim i As Integer = (Xmax - Xmin) / Div

        ' Div is halved until the span gives at least nMIN intervals and doubled until at most
        ' nMAX. Example: nXI 1 and MyU 2 give 20; a span of 30 then gives 2 intervals, so with
        ' nMIN 5 Div goes to 10, then 5, giving 6.
        If Not Xmax = Xmin Then

            Do While i < nMIN
                Div = Div * 0.5
                i = (Xmax - Xmin) / Div

            Loop


            Do While i > nMAX
                Div = Div * 2
                i = (Xmax - Xmin) / Div

            Loop
        End If

        Return Div


    End Function
    Public Sub SetDefault_StatisticsGraphSettings(PR() As Double, LIML() As Double, LIMU() As Double, DIVX As Double, DIVY As Double, ByRef g As MODgraphs.GraphSetting, nIX As Integer, SetColors As Boolean, MyU As Integer, Xtitle As String)
        Dim i, nI As Integer

        g.Xtitle = Xtitle
        g.Ytitle = "(%)"
        Dim Xmin, Ymin, Xmax, Ymax As Double
        ' The x range pads one DIVX beyond the first lower and last upper bin limit; y starts at
        ' 0.
        Xmin = LIML(0) - DIVX
        nI = LIML.GetUpperBound(0)

        Xmax = LIMU(nI) + DIVX
        Ymin = 0
        Ymax = 0


        'define the maximum percentage
        For i = 0 To nI
            Ymax = Math.Max(PR(i), Ymax)

        Next i

        ' The peak rounds up to the next DIVY multiple, always adding a step, then is capped at
        ' 100: with DIVY 10, 37 gives 40 and exactly 40 gives 50.
        Ymax = Int(Ymax / DIVY) * DIVY + DIVY

        Ymax = Math.Min(100, Ymax)

        g.Xmax = Xmax
        g.Xmin = Xmin
        g.Ymax = Ymax
        g.Ymin = Ymin

        ' Defaults give black axes, a grey major grid at DIVX and DIVY spacing, a light grey minor
        ' grid at half that spacing, and auto-scaling, which DrawSingleStaticsBarsGR uses to
        ' compute pixel scales.
        If SetColors Then
            g.XaxisPen = New System.Drawing.Pen(System.Drawing.Color.Black)
            g.YaxisPen = New System.Drawing.Pen(System.Drawing.Color.Black)
            g.XaxisPen.Width = 1
            g.YaxisPen.Width = 1

            g.MajorGridPenX = New System.Drawing.Pen(System.Drawing.Color.Gray)
            g.MajorGridPenY = New System.Drawing.Pen(System.Drawing.Color.Gray)
            g.MinorGridPenX = New System.Drawing.Pen(System.Drawing.Color.LightGray)
            g.MinorGridPenY = New System.Drawing.Pen(System.Drawing.Color.LightGray)
            g.TickSizeX = 10
            g.TickSizeY = 10
            g.UseAutoScale = True
            g.UseAutoScaleX = True
            g.UseAutoScaleY = True
            g.UseMajorGridX = True
            g.UseMajorGridY = True
            g.UseMinorGridX = False

            g.UseMinorTickY = False


            g.MajorGridX = DIVX
            g.MajorGridY = DIVY

            g.MinorGridX = DIVX * 0.5
            g.MinorGridY = DIVY * 0.5
        End If


    End Sub

    Public Function Calculate_ConfidenceLevels(ByRef X11() As Double, ByVal NotUsedNumber As Double, ByRef MyConf As Double, ByRef UpperLimit1 As Double, ByRef LowerLimit1 As Double) As Boolean
        Dim i, j, nI As Integer
        Dim Xv() As Double
        Calculate_ConfidenceLevels = False
        nI = X11.GetUpperBound(0)

        ' NotUsedNumber extra samples rank below every value in X11. If their share already
        ' exceeds the allowed tail (100 - MyConf)/100, the function returns False and leaves both
        ' limits unchanged.
        Dim ConfN As Double = (100 - MyConf) / 100
        If NotUsedNumber / (NotUsedNumber + nI + 1) > ConfN Then Exit Function


        ' Sorting a copy keeps X11 in its original order; the exchange sort leaves Xv ascending.
        ReDim Xv(nI)

        For i = 0 To nI
            Xv(i) = X11(i)

        Next i

        For i = 0 To nI - 1
            For j = i + 1 To nI
                If Xv(i) > Xv(j) Then
                    Mod_Math.SwapValues(Xv(i), Xv(j))
                End If

            Next j

        Next i

        ' Upper is the first sorted value whose cumulative share reaches MyConf; lower is the
        ' highest value whose share is at most 100 - MyConf, unchanged if none qualifies. Example:
        ' 10 values, no extras, MyConf 90 give the 9th smallest and the smallest.
        For i = 0 To nI
            If (i + 1 + NotUsedNumber) / (nI + 1 + NotUsedNumber) * 100 >= MyConf Then
                UpperLimit1 = Xv(i)

                Exit For
            End If

        Next i

        For i = nI To 0 Step -1
            If (i + 1 + NotUsedNumber) / (nI + 1 + NotUsedNumber) * 100 <= (100 - MyConf) Then
                LowerLimit1 = Xv(i)

                Exit For


            End If

        Next i
        Return True
    End Function


End Module
