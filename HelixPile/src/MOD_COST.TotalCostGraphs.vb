' Draws the excavation cost estimates held on each Stage as line graphs on a GDI+ Graphics
' surface, and draws a stage excavation cost table. Both graph routines take five series per stage
' from Stage.Cost_S: total, wall, support (the sum of Ctb, Cstruts and Cslabs), dewatering and
' excavation. They fill DataSeriesSettings and a GraphSetting, round the Y axis up from the last
' stage's total (or the last tracked expense), then call DrawGraphAxes, DrawDataSeries and a
' legend routine and print a title block. The stage graph puts points at stage indices. The time
' graph first calls Draw_StageDurationBars, which receives Date1 and Date2, puts points at day
' offsets from Date1, passes each series through SetGraphStageDates_And_Costs and can overlay
' ExpenseTracking totals. Most drawing errors are caught and dropped, so a failure leaves a
' partial graph rather than raising.
Imports HelixPile.ModMain

Partial Module MOD_COST


    '=========================================================================================
    ' DRAW STAGE COST VS. STAGE
    '=========================================================================================

    Public Sub Draw_TotalCostGraph_vs_STage _
        ( _
        ByRef g As Graphics,
        ByRef ST As List(Of Stage),
        ByRef C As COST,
        ByRef MyWidth As Integer,
        ByRef MyHeight As Integer,
        ByRef MyXo As Integer,
        ByRef MyYo As Integer,
        ByRef Xsp As Integer,
        ByRef Ysp As Integer,
        ByRef MyI As ProjectInformation)


        'EXPLANATION:
        'This routine draws the graph of the estimated costs per excavation stage

        'DIMENSIONS

        Dim I As Integer
        ' N is the last stage index, so XD and YD get one column per stage. With an empty list N
        ' is -1, the loops do nothing, and the first YD(0, N) read inside the Try below throws, so
        ' nothing is drawn.
        Dim N As Integer = ST.Count - 1

        Dim V As Double
        Dim XD(N) As Double
        ' The row selects the series (0 total, 1 wall, 2 support, 3 dewatering, 4 excavation) and
        ' the column selects the stage. The MyDS titles and colours below use the same row order,
        ' so the two must change together.
        Dim YD(4, N) As Double

        Dim MyDS(4) As DataSeriesSettings
        Dim MyG As New GraphSetting

        '=======================================================
        'SET DATA SERIES VALUES TO DRAW
        '=======================================================


        For I = 0 To N
            XD(I) = I
            YD(0, I) = ST(I).Cost_S.C_Total
            YD(1, I) = ST(I).Cost_S.Cwall

            ' Support cost is the sum of three components. For example, Ctb 1200, Cstruts 800 and
            ' Cslabs 500 give 2500.
            V = ST(I).Cost_S.Ctb
            V = V + ST(I).Cost_S.Cstruts
            V = V + ST(I).Cost_S.Cslabs
            YD(2, I) = V


            YD(3, I) = ST(I).Cost_S.Cwtr_T
            YD(4, I) = ST(I).Cost_S.CexcT

        Next I

        Dim DefPen As New Pen(Color.Black)
        DefPen.Color = Color.Black
        DefPen.Width = 1

        For I = 0 To 4
            'Define general data series settings
            MyDS(I).MarkSize = 7
            MyDS(I).MarkStyle = I
            ' Each series gets its own Pen because widths and colours are changed per series
            ' below; a single shared Pen would end up with the last colour set.
            MyDS(I).MyPen = New Pen(Color.Black)
            MyDS(I).nData = N
            MyDS(I).MyPen.Width = 2
            MyDS(I).ShowYvalues = True
            MyDS(I).ShowXvalues = False
            MyDS(I).AutoLine = True
            MyDS(I).BackColor = Color.Yellow
            MyDS(I).UseBackColor = True
        Next I

        ' The total series is drawn at width 3 so it stands out over the component series.
        MyDS(0).MyPen.Width = 3
        MyDS(0).ForeColor = Color.Black
        MyDS(1).ForeColor = Color.Gray
        MyDS(2).ForeColor = Color.Red
        MyDS(3).ForeColor = Color.Blue
        MyDS(4).ForeColor = Color.Brown

        MyDS(0).Title = "Total stage cost"
        MyDS(1).Title = "Wall cost"
        MyDS(2).Title = "Total support cost"
        MyDS(3).Title = "Total dewatering cost"
        MyDS(4).Title = "Total excavation cost"

        ' Pen colour and ForeColor are set separately and kept matching for each series.
        MyDS(0).MyPen.Color = Color.Black
        MyDS(1).MyPen.Color = Color.Gray
        MyDS(2).MyPen.Color = Color.Red
        MyDS(3).MyPen.Color = Color.Blue
        MyDS(4).MyPen.Color = Color.Brown

        '=======================================================
        'SET GRAPH SETTINGS
        '=======================================================
        Dim Xg As Double
        Dim mScale As Double

        Try
            MyG.ReverseY = True
            MyG.ReverseX = False
            MyG.CrossX_Y = 0
            MyG.CrossY_X = 0
            MyG.LegendLocate = 0
            MyG.MajorGridPenX = New Pen(Color.Black)
            MyG.MinorGridPenY = New Pen(Color.LightGray)
            MyG.MajorGridPenY = New Pen(Color.Black)
            MyG.MinorGridPenX = New Pen(Color.LightGray)
            MyG.MajorGridPenX.Color = Color.DarkGray
            MyG.MajorGridPenY.Color = Color.DarkGray
            MyG.MajorGridX = 1
            MyG.MinorGridPenX.Color = Color.LightGray
            MyG.MinorGridPenY.Color = Color.LightGray
            MyG.MinorGridX = 1
            MyG.TickSizeX = 10
            MyG.TickSizeY = 10
            MyG.ShowLegend = True
            MyG.UseAutoScale = True

            MyG.UseMajorGridX = True
            MyG.UseMajorGridY = True
            MyG.UseMinorGridY = True
            MyG.UseMinorTickY = False

            MyG.UseMinorGridX = False
            MyG.UseMinorTickY = False

            MyG.XaxisPen = New Pen(Color.Black)
            MyG.YaxisPen = New Pen(Color.Black)
            MyG.XaxisPen.Color = Color.Black
            MyG.YaxisPen.Color = Color.Black

            ' The X axis runs one unit past the last stage index, leaving an empty unit after the
            ' last point.
            MyG.Xmax = N + 1
            MyG.Xmin = 0
            MyG.Xtitle = "Stage Number"

            Try
                ' The Y-axis title is the currency description. Any failure reading C.CUR falls
                ' back to a blank title instead of abandoning the graph.
                MyG.Ytitle = C.CUR.DES.ToString
            Catch ex As Exception
                MyG.Ytitle = " "
            End Try


            MyG.Ymin = 0
            ' Provisional maximum: the last stage total truncated down to a multiple of 10, so
            ' 4,357 becomes 4,350. It survives only when no decade step is found below.
            MyG.Ymax = Int(YD(0, N) / 10) * 10


            'ymax is always > ymin !!!!!
            '=======================================================================
            '110221 v.11.1.0.0
            '=======================================================================
            'OK, this should do the same as above but better as it applies to all cases:

            V = YD(0, N)


            ' Picks the decade step Xg from the last stage total V: 0 to 100 gives 10, up to 1,000
            ' gives 100, and so on up to 100,000,000, which gives 10,000,000. A negative V, or a V
            ' above that, leaves Xg at 0.
            If V >= 0 And V <= 100 Then Xg = 10
            If V > 100 And V <= 1000 Then Xg = 100
            If V > 1000 And V <= 10000 Then Xg = 1000
            If V > 10000 And V <= 100000 Then Xg = 10000
            If V > 100000 And V <= 1000000 Then Xg = 100000
            If V > 1000000 And V <= 10000000 Then Xg = 1000000
            If V > 10000000 And V <= 100000000 Then Xg = 10000000

            If Xg > 0 Then
                ' Ymax is V in step units plus one, rounded, times the step. V = 4,350 gives 4.35
                ' + 1 = 5.35, rounded to 5, so Ymax is 5,000. V = 4,600 gives 5.6, rounded to 6,
                ' so 6,000. For a positive V the top always lands above V, with a major grid line
                ' every step and a minor one every half step.
                MyG.Ymax = Math.Round(V / Xg + 1, 0) * Xg
                MyG.MajorGridY = Xg
                MyG.MinorGridY = Xg / 2
            Else
                ' Fallback when no step was found: ten major divisions of the provisional Ymax.
                MyG.MajorGridY = MyG.Ymax / 10
                MyG.MinorGridY = MyG.MajorGridY / 2
            End If
            '=======================================================================


            '=======================================================
            'TEMP
            '=======================================================
            If MyG.Ymax = 0 Then MyG.Ymax = 100


            Try
                ' Scaling failures are swallowed, so drawing continues with whatever scale MyG
                ' already held.
                SetDrawingScales(MyG, MyWidth, MyHeight, Xsp, Ysp)
            Catch ex As Exception

            End Try


            Try
                ' The same 120 and 100 values are passed to DrawDataSeries and DrawLegend below.
                ' Changing them in one call alone would misalign that element against the axes.
                DrawGraphAxes(g, 120, 100, MyG, MyFontMedium, MyFontMedium)
            Catch ex As Exception

            End Try


            '===========================================================================
            'DRAW DATA SERIES
            '===========================================================================
            Dim MyXd(N) As Double
            ' DrawDataSeries takes a one-dimensional Y array, so each YD row is copied into the
            ' reused MyXd buffer before the call. XD is shared by all five series.
            For I = 0 To 4
                Dim M As Integer
                For M = 0 To N
                    MyXd(M) = YD(I, M)
                Next M
                DrawDataSeries(g, 120, 100, MyDS(I), MyG, XD, MyXd, N, MyFontMedium)

            Next I


            '=================================================================================
            'DRAW LEGEND
            '=================================================================================

            DrawLegend(g, 120, 100, MyG, MyDS, MyWidth, MyHeight)

            '=============================================================================

            Dim Ts As String = "COST ESTIMATION SUMMARY VS. EXCAVATION STAGE"

            Dim MyFont As New Font("Arial", 14, FontStyle.Bold)
            Dim FontSmall As New Font("Arial", 10, FontStyle.Bold)

            Dim SolidBrush As New SolidBrush(Color.Black)
            ' The title is roughly centred by allowing 6 px per character at 14 pt, so the
            ' 44-character title starts 264 px left of the midpoint. The subtitle below allows 3.5
            ' px per character for its 10 pt font.
            g.DrawString(Ts, MyFont, SolidBrush, CSng(MyXo + MyWidth / 2 - Ts.Length * 6), 10)

            Ts = "PROJECT: " & MyI.Name
            ' Project name, city and state are joined into one subtitle line.
            Ts = Ts.ToString + " , City: " & C.CityCST.City

            Ts = Ts.ToString + " , State: " & C.StateDes
            g.DrawString(Ts, FontSmall, SolidBrush, CSng(MyXo + MyWidth / 2 - Ts.Length * 3.5), 30)
            ' The fonts and brush made here are released only after both strings are drawn.
            MyFont.Dispose()
            FontSmall.Dispose()
            SolidBrush.Dispose()

        Catch ex As Exception

        End Try


    End Sub


    '=========================================================================================
    ' DRAW STAGE COST VS. TIME
    '=========================================================================================


    Public Sub Draw_TotalCostGraph_vs_Time _
       ( _
       ByRef target As Object,
       ByRef ST As List(Of Stage),
       ByRef EXPT As ExpenseTracking,
       ByRef C As COST,
       ShowExpenseTrack As Boolean,
       ByRef P3 As Project3D_Deep)

        ' target is late-bound: any object exposing CreateGraphics, Width and Height is accepted.
        ' The Graphics made here is disposed at the end of the routine.
        Dim g As Graphics = target.creategraphics

        'EXPLANATION:
        'This routine draws the graph of the estimated costs vs. construction days

        'DIMENSIONS
        Dim MyWidth, MyHeight As Integer

        Dim I As Integer
        ' N is the stage count, one more than in the stage graph. Slot 0 holds a zero-cost
        ' starting point at the first stage's start date, and slots 1 to N hold each stage's end.
        Dim N As Integer = ST.Count - 1 + 1

        Dim V As Double
        Dim XD(N) As Double
        Dim YD(4, N) As Double

        MyWidth = target.Width
        MyHeight = target.Height

        Dim Y_Top_Label_Space As Integer
        Dim Y_Bottom_Label_Space As Integer
        Dim X_Right_Label_Space As Integer
        Dim Y_Spare As Integer
        Dim GraphHeight As Integer

        Y_Top_Label_Space = 60
        Y_Bottom_Label_Space = 80
        X_Right_Label_Space = 100
        Y_Spare = 60

        ' The 60 px spare is removed from the width before any scale is computed.
        MyWidth = MyWidth - Y_Spare
        ' For example, MyHeight 800 with 10 stages gives 800 - 80 - (10 - 20 + 80) = 650. Each
        ' extra stage takes one more pixel off the graph height.
        GraphHeight = MyHeight - Y_Bottom_Label_Space - (ST.Count - 20 + 80)

        Dim MyDS(5) As DataSeriesSettings
        Dim MyG As New GraphSetting

        '=======================================================
        'DRAW TRACKING MAPS
        '=======================================================

        Dim Date1 As DateTime
        Dim Date2 As DateTime

        Dim ShowDurations As Boolean = True

        ' This call must come before any date arithmetic. Date1 and Date2 are declared without
        ' values and are only read after this call, which receives them, as the ends of the time
        ' axis.
        Draw_StageDurationBars(target, ST, EXPT, ShowExpenseTrack,
                          Y_Top_Label_Space, GraphHeight, MyWidth, MyHeight,
                          ShowDurations, Date1, Date2)

        '=======================================================
        'SET DATA SERIES VALUES TO DRAW
        '=======================================================

        I = -1


        '==============================================
        'from stage 0 - stage 1 = 1 construction day
        '==============================================

        XD(I + 1) = ST(0).Stage_StartDate.ToOADate - Date1.ToOADate

        ' The zero-cost starting point makes every series rise from the first stage's start date.
        YD(0, I + 1) = 0
        YD(1, I + 1) = 0
        YD(2, I + 1) = 0
        YD(3, I + 1) = 0
        YD(4, I + 1) = 0

        For I = 0 To N - 1
            ' X is days from Date1 via OLE Automation dates; an end date 12.5 days after Date1
            ' gives 12.5. Each stage's cost is plotted at its end date.
            XD(I + 1) = ST(I).Stage_EndDate.ToOADate - Date1.ToOADate
            YD(0, I + 1) = ST(I).Cost_S.C_Total
            YD(1, I + 1) = ST(I).Cost_S.Cwall

            V = ST(I).Cost_S.Ctb
            V = V + ST(I).Cost_S.Cstruts
            V = V + ST(I).Cost_S.Cslabs
            YD(2, I + 1) = V


            YD(3, I + 1) = ST(I).Cost_S.Cwtr_T
            YD(4, I + 1) = ST(I).Cost_S.CexcT

        Next I

        'DO THIS EVEN IT DOES NOT RETURN EXACTLY THE DATE YOU EXPECT FROM VIEWSTAGEDATES

        Dim M, IM As Integer

        '==================================================
        'THIS PROVIDES THE CORRECT SCALE FOR END STAGE N
        '==================================================
        For I = 1 To N
            For M = 0 To 4
                ' Values above 100 are rounded to whole units using Math.Round's ties-to-even
                ' rule, so 1234.5 becomes 1234. Smaller values keep their decimals, and slot 0 is
                ' skipped since it holds zeros.
                If YD(M, I) > 100 Then YD(M, I) = Math.Round(YD(M, I), 0)
            Next M
        Next I

        '==================================================================================================

        I = 0

        ' IM is the last column index of YD, which equals N at this point.
        IM = YD.GetUpperBound(1)

        '==================================================================================================
        'SETUP GRAPH DATA WITH STAGE DATES
        '==================================================================================================
        Dim MyYd1(IM) As Double
        Dim MyXd1(IM) As Double
        For M = 0 To IM
            MyYd1(M) = YD(I, M)
            MyXd1(M) = XD(M)
        Next M

        ' Each series gets its own copy of X and Y, so SetGraphStageDates_And_Costs can rework
        ' them series by series. The five blocks differ only in the YD row I.
        SetGraphStageDates_And_Costs(ST, Date1, MyXd1, MyYd1)
        '==================================================================================================
        I = 1
        IM = YD.GetUpperBound(1)
        Dim MyYd2(IM) As Double
        Dim MyXd2(IM) As Double
        For M = 0 To IM
            MyYd2(M) = YD(I, M)
            MyXd2(M) = XD(M)
        Next M

        SetGraphStageDates_And_Costs(ST, Date1, MyXd2, MyYd2)
        '==================================================================================================
        I = 2
        IM = YD.GetUpperBound(1)
        Dim MyYd3(IM) As Double
        Dim MyXd3(IM) As Double
        For M = 0 To IM
            MyYd3(M) = YD(I, M)
            MyXd3(M) = XD(M)
        Next M

        SetGraphStageDates_And_Costs(ST, Date1, MyXd3, MyYd3)
        '==================================================================================================
        I = 3
        IM = YD.GetUpperBound(1)
        Dim MyYd4(IM) As Double
        Dim MyXd4(IM) As Double
        For M = 0 To IM
            MyYd4(M) = YD(I, M)
            MyXd4(M) = XD(M)
        Next M

        SetGraphStageDates_And_Costs(ST, Date1, MyXd4, MyYd4)
        '==================================================================================================
        I = 4
        IM = YD.GetUpperBound(1)
        Dim MyYd5(IM) As Double
        Dim MyXd5(IM) As Double
        For M = 0 To IM
            MyYd5(M) = YD(I, M)
            MyXd5(M) = XD(M)
        Next M

        SetGraphStageDates_And_Costs(ST, Date1, MyXd5, MyYd5)

        '==================================================================================================

        IM = MyXd1.GetUpperBound(0)
        ' ReDim without Preserve clears XD and YD, which are then rebuilt from the reworked
        ' arrays. MyXd1's length and X values are used for all five series, so the other four Y
        ' arrays must come back at least as long as MyXd1.
        ReDim XD(IM)
        ReDim YD(4, IM)

        For I = 0 To IM
            XD(I) = MyXd1(I)
            YD(0, I) = MyYd1(I)
            YD(1, I) = MyYd2(I)
            YD(2, I) = MyYd3(I)
            YD(3, I) = MyYd4(I)
            YD(4, I) = MyYd5(I)
        Next I

        '==================================================================================================

        Dim DefPen As New Pen(Color.Black)
        DefPen.Color = Color.Black
        DefPen.Width = 1

        ' Six series here: index 5 is the actual-expense overlay, styled red, width 3 and without
        ' value labels.
        For I = 0 To 5
            'Define general data series settings
            MyDS(I).MarkSize = 7
            MyDS(I).MarkStyle = I
            MyDS(I).MyPen = New Pen(Color.Black)
            ' nData is the stage count N, set before N is reassigned from the reworked arrays.
            MyDS(I).nData = N
            MyDS(I).MyPen.Width = 2
            MyDS(I).ShowYvalues = True
            MyDS(I).ShowXvalues = False
            MyDS(I).AutoLine = True
            MyDS(I).BackColor = Color.Yellow
            MyDS(I).UseBackColor = True
        Next I

        MyDS(0).MyPen.Width = 3
        MyDS(0).ForeColor = Color.Black
        MyDS(1).ForeColor = Color.Gray
        MyDS(2).ForeColor = Color.DarkGray
        MyDS(3).ForeColor = Color.Blue
        MyDS(4).ForeColor = Color.Brown
        MyDS(5).ForeColor = Color.Red

        MyDS(0).Title = "Est. Total stage cost"
        MyDS(1).Title = "Est. Wall cost"
        MyDS(2).Title = "Est. Total support cost"
        MyDS(3).Title = "Est. Total dewatering cost"
        MyDS(4).Title = "Est. Total excavation cost"
        MyDS(5).Title = "Actual Expenses"

        MyDS(0).MyPen.Color = Color.Black
        MyDS(1).MyPen.Color = Color.Gray
        MyDS(2).MyPen.Color = Color.DarkGray
        MyDS(3).MyPen.Color = Color.Blue
        MyDS(4).MyPen.Color = Color.Brown
        MyDS(5).MyPen.Color = Color.Red

        MyDS(5).MyPen.Width = 3
        MyDS(5).ShowYvalues = False

        '=======================================================
        'SET GRAPH SETTINGS
        '=======================================================
        Dim Xg As Double
        Dim mScale As Double


        Dim d_ExpMaxY As Double
        Dim IX As Integer
        Dim Zmax As Double


        Try
            MyG.ReverseY = True
            MyG.ReverseX = False
            MyG.CrossX_Y = 0
            MyG.CrossY_X = 0
            MyG.LegendLocate = 0
            MyG.MajorGridPenX = New Pen(Color.Black)
            MyG.MinorGridPenY = New Pen(Color.LightGray)
            MyG.MajorGridPenY = New Pen(Color.Black)
            MyG.MinorGridPenX = New Pen(Color.LightGray)
            MyG.MajorGridPenX.Color = Color.DarkGray
            MyG.MajorGridPenY.Color = Color.DarkGray
            MyG.MajorGridX = 1
            MyG.MinorGridPenX.Color = Color.LightGray
            MyG.MinorGridPenY.Color = Color.LightGray
            MyG.MinorGridX = 1
            MyG.TickSizeX = 10
            MyG.TickSizeY = 10
            MyG.ShowLegend = True
            ' Auto scaling is off here; ScaleX and ScaleY are computed directly below from pixel
            ' space, the date span and the Y range.
            MyG.UseAutoScale = False

            MyG.UseMajorGridX = True
            MyG.UseMajorGridY = True
            MyG.UseMinorGridY = True
            MyG.UseMinorTickY = False

            MyG.UseMinorGridX = True
            MyG.UseMinorTickX = True


            MyG.XaxisPen = New Pen(Color.Black)
            MyG.YaxisPen = New Pen(Color.Black)
            MyG.XaxisPen.Color = Color.Black
            MyG.YaxisPen.Color = Color.Black

            ' The X range is measured from the first stage's start, so a Date1 five days earlier
            ' gives Xmin = -5.
            MyG.Xmax = Date2.ToOADate - ST(0).Stage_StartDate.ToOADate
            MyG.Xmin = Date1.ToOADate - ST(0).Stage_StartDate.ToOADate
            MyG.Xtitle = "Construction Days"


            Try
                ' Spans of 100 days or more get major grid lines every 100 days and minor ones
                ' every 10. Shorter spans get 10 and 5, so 250 days uses 100/10 and 60 days uses
                ' 10/5.
                If Date2.ToOADate - Date1.ToOADate >= 100 Then
                    MyG.MajorGridX = 100
                    MyG.MinorGridX = 10
                Else
                    MyG.MajorGridX = 10
                    MyG.MinorGridX = 5
                End If

            Catch ex As Exception
            End Try
            '==============================================================================

            Try
                MyG.Ytitle = C.CUR.DES.ToString
            Catch ex As Exception
                MyG.Ytitle = " "
            End Try


            ' From here on, N is the last index of the reworked arrays rather than the stage
            ' count.
            N = YD.GetUpperBound(1)


            Try
                If ShowExpenseTrack = True Then

                    ' The last expense total is compared with the last estimated total, and the Y
                    ' axis is sized to whichever is higher.
                    IX = EXPT.TotalCost.GetUpperBound(0)
                    d_ExpMaxY = EXPT.TotalCost(IX)

                    MyG.Ymin = 0
                    MyG.Ymax = Int(Math.Max(YD(0, N), d_ExpMaxY) / 10) * 10
                    V = Math.Max(YD(0, N), d_ExpMaxY)

                Else

                    MyG.Ymin = 0
                    MyG.Ymax = Int(YD(0, N) / 10) * 10
                    V = YD(0, N)

                End If

            Catch ex As Exception

                ' Any failure reading EXPT falls back to sizing the axis on the estimated total
                ' alone.
                MyG.Ymin = 0
                MyG.Ymax = Int(YD(0, N) / 10) * 10
                V = YD(0, N)

            End Try
            '=====================================

            'ymax is always > ymin !!!!!
            '=======================================================================
            '110221 v.11.1.0.0
            '=======================================================================
            'OK, this should do the same as above but better as it applies to all cases:

            If V >= 0 And V <= 100 Then Xg = 10
            ' Same decade table as in the stage graph: V = 87 picks 10, V = 4,350 picks 1,000.
            If V > 100 And V <= 1000 Then Xg = 100
            If V > 1000 And V <= 10000 Then Xg = 1000
            If V > 10000 And V <= 100000 Then Xg = 10000
            If V > 100000 And V <= 1000000 Then Xg = 100000
            If V > 1000000 And V <= 10000000 Then Xg = 1000000
            If V > 10000000 And V <= 100000000 Then Xg = 10000000

            If Xg > 0 Then
                ' For example, V = 87 gives 8.7 + 1 = 9.7, rounded to 10, so Ymax is 100.
                MyG.Ymax = Math.Round(V / Xg + 1, 0) * Xg
                MyG.MajorGridY = Xg
                MyG.MinorGridY = Xg / 2
            Else
                MyG.MajorGridY = MyG.Ymax / 10
                MyG.MinorGridY = MyG.MajorGridY / 2
            End If
            '=======================================================================


            '=======================================================
            'TEMP
            '=======================================================
            If MyG.Ymax = 0 Then MyG.Ymax = 100

            ' Pixels per day: the reduced width less the 160 px of margins, divided by the span
            ' from Date1 to Date2. A width of 940 px over 100 days gives (940 - 160) / 100 = 7.8.
            MyG.ScaleX = (MyWidth - Y_Top_Label_Space - X_Right_Label_Space) / (Date2.ToOADate - Date1.ToOADate)
            ' Maps GraphHeight less 100 px onto Ymin to Ymax. A height of 650 px with Ymax 6,000
            ' gives 550 / 6,000, about 0.092 px per currency unit. The Ymax = 0 guard above keeps
            ' this denominator non-zero.
            MyG.ScaleY = (GraphHeight - Y_Bottom_Label_Space - 20) / (MyG.Ymax - MyG.Ymin)

            '================================================
            'The x offset value for date2 >
            'data start is incorrect!
            '================================================
            Dim Xo As Integer = -XD(0) * MyG.ScaleX

            Try
                ' The axes use a 160 px left margin (Y_Top_Label_Space + X_Right_Label_Space) and
                ' the 80 px bottom margin. The data series add Xo to that left margin; the axes
                ' and legend do not.
                DrawGraphAxes(g, Y_Top_Label_Space + X_Right_Label_Space, Y_Bottom_Label_Space, MyG, MyFontMedium, MyFontMedium)
            Catch ex As Exception

            End Try

            Dim Xi As Integer = Y_Top_Label_Space + X_Right_Label_Space + (MyG.Xmax - MyG.Xmin) * MyG.ScaleX + 5

            '===========================================================================
            'DRAW DATA SERIES
            '===========================================================================

            N = YD.GetUpperBound(1)

            Dim MyXd(N) As Double


            For I = 0 To 4
                For M = 0 To N
                    MyXd(M) = YD(I, M)

                Next M
                ' Series are shifted by Xo = -XD(0) * ScaleX, converted to Integer by rounding.
                ' With XD(0) = 3 days at 7.8 px per day, the shift is -23 px.
                DrawDataSeries(g, Y_Top_Label_Space + X_Right_Label_Space + Xo, Y_Bottom_Label_Space, MyDS(I), MyG,
                               XD, MyXd, N, MyFontMedium)

            Next I


            'DRAW EXPENDITURE DATA

            If ShowExpenseTrack = True Then

                Dim MyDt(IX) As Double
                Dim MyDd(IX) As Double

                ' Expense dates use the same days-from-Date1 X basis as the estimates, and costs
                ' are rounded to whole units. IX, the last index, is passed as the point count
                ' argument.
                For I = 0 To IX
                    MyDt(I) = EXPT.Dates(I).ToOADate - Date1.ToOADate
                    MyDd(I) = Math.Round(EXPT.TotalCost(I), 0)
                Next I

                DrawDataSeries(g, Y_Top_Label_Space + X_Right_Label_Space + Xo, Y_Bottom_Label_Space, MyDS(5), MyG,
                               MyDt, MyDd, IX, MyFontMedium)

            End If

            '=================================================================================
            'DRAW LEGEND
            '=================================================================================

            DrawLegendAtXY(g, Y_Top_Label_Space + X_Right_Label_Space, Y_Bottom_Label_Space, MyG, MyDS, Y_Top_Label_Space + X_Right_Label_Space + 20, Y_Bottom_Label_Space + 20)

            '=============================================================================

            Dim Ts As String = "COST ESTIMATION SUMMARY VS. EXCAVATION STAGE"

            Dim MyFont As New Font("Arial", 14, FontStyle.Bold)
            Dim FontSmall As New Font("Arial", 10, FontStyle.Bold)

            Dim SolidBrush As New SolidBrush(Color.Black)
            ' Centred on the full target width rather than the reduced MyWidth: 44 characters × 6
            ' puts the start 264 px left of centre.
            g.DrawString(Ts, MyFont, SolidBrush, CSng(target.Width / 2 - Ts.Length * 6), 10)

            Ts = "PROJECT: " & P3.GeneralInfo.Name
            ' The project name and location come from P3 and its first DEEP_COST entry, not from
            ' the C argument.
            Ts = Ts.ToString + " , City: " & P3.DEEP_COST(0).CityCST.City

            Ts = Ts.ToString + " , State: " & P3.DEEP_COST(0).StateDes
            g.DrawString(Ts, FontSmall, SolidBrush, CSng(target.Width / 2 - Ts.Length * 3.5), 30)
            MyFont.Dispose()
            FontSmall.Dispose()
            SolidBrush.Dispose()
        Catch ex As Exception

        End Try

        ' Sits outside the Try, so the Graphics is released even when drawing inside the Try
        ' fails.
        g.Dispose()


    End Sub



    ''' <summary>
    ''' Builds a string table of excavation costs for stage MyN and draws it on target at MyXo,
    ''' MyYo.
    ''' </summary>
    Public Sub Draw_ExcavationCostTable(ByRef target As Object,
                               ByRef MyN As Integer,
                               ByRef SC As StageCost,
                               ByRef C As COST,
                               ByVal MyXo As Integer, ByVal MyYo As Integer,
                               ByRef MyI As ProjectInformation)

        ' For example, MyN = 3 gives the title "Excavation Costs Stage 3".
        Dim MyTitle As String = "Excavation Costs Stage " & MyN
        Dim MyTable(,) As String
        ' MyTable has no dimensions when declared and is only read after this call receives it, so
        ' this preparation call must come before DrawTable.
        Cost_PrepareExcavationCostTable(MyTable, MyN, SC, C, MyI)
        MODgraphs.DrawTable(target, MyXo, MyYo, MyTable, , MyTitle, 10)

    End Sub

End Module
