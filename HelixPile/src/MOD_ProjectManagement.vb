' Keeps the project's expense lists and draws a Gantt-style stage schedule. SetDefaultExpenses
' seeds six expense categories. GenerateExpenseTracking merges every category's entries, sorts
' them by date and fills an ExpenseTracking with per-date and running cost arrays.
' Set_Default_Dates chains stage start and end dates with overlaps. Draw_StageDurationBars sets
' its time span from those stage dates, and optionally from the expense tracking dates, then
' paints month and year bands, weekend shading, a today marker and one arrow per stage, returning
' the shown span through DT1 and DT2.
Imports HelixPile.MOD_ProjectManagement
Imports HelixPile.MOD_StageClass


Partial Module MOD_ProjectManagement
    ''' <summary>
    ''' Module-wide list of expense categories; each GeneralExpense holds its own entries in EXP,
    ''' and GenerateExpenseTracking and GeneralExpensesToString read from lists of this shape.
    ''' </summary>
    Public Expenses As New List(Of GeneralExpense)
    Public ExpenseTrack As ExpenseTracking
    Public TEAM As ConstructionTeam

    ''' <summary>
    ''' Rebuilds Expenses as exactly six categories, each holding one placeholder entry dated today
    ''' with zero quantity and cost. The label sits in that entry's Name, and the index order fixes
    ''' which slot is which category. Every category keeps at least one entry, which
    ''' GenerateExpenseTracking relies on.
    ''' </summary>
    Public Sub SetDefaultExpenses()
        Expenses.Clear()
        For i As Integer = 0 To 5
            Expenses.Add(New GeneralExpense)
            Expenses(i).EXP.Clear()
            Expenses(i).EXP.Add(New Expense)
            Expenses(i).EXP(0).OrderNo = " "
            Expenses(i).EXP(0).Name = " "
            Expenses(i).EXP(0).Edate = Today
            Expenses(i).EXP(0).Type = " "
            Expenses(i).EXP(0).Quantity = 0
            Expenses(i).EXP(0).Unit = "N/A"
            Expenses(i).EXP(0).Cost = 0
            Expenses(i).EXP(0).Contact = " "
            Expenses(i).EXP(0).ContactCompany = " "
            Expenses(i).EXP(0).ContactTel = " "
            Expenses(i).EXP(0).ContactEmail = " "
        Next
        ' Labels are applied after the loop, so index 0 is general, 1 wall, 2 support, 3
        ' excavation, 4 dewatering and 5 other.
        Expenses(0).EXP(0).Name = "General expense"
        Expenses(1).EXP(0).Name = "Wall expense"
        Expenses(2).EXP(0).Name = "Support expense"
        Expenses(3).EXP(0).Name = "Excavation expense"
        Expenses(4).EXP(0).Name = "Dewatering expense"
        Expenses(5).EXP(0).Name = "Other expense"
    End Sub



    Public Sub Set_StageTimes(ByRef MyN As Integer, ByRef ST As List(Of Stage))
    End Sub
    ''' <summary>
    ''' Lays stages end to end starting today. Stage 1 starts exactly at stage 0's end, and each
    ''' later stage starts 10 days before its predecessor ends. ST must hold at least one stage, and
    ''' DS.Staging(0).S must have an entry for every index of ST because end dates read durations
    ''' from there. Example: stage 0 ends on the 31st, so stage 1 starts on the 31st, and if stage 1
    ''' ends on the 30th of the next month, stage 2 starts on the 20th.
    ''' </summary>
    Public Sub Set_Default_Dates(ByRef ST As List(Of Stage), ByRef DS As DesignSection)
        Dim MyN As Integer = ST.Count - 1
        ST(0).Stage_StartDate = Today
        ST(0).Stage_EndDate = ST(0).Stage_StartDate
        ' The stored Stage_Duration is set to 30, while the end date on the next line adds the
        ' duration held in DS.Staging(0).S(0).
        ST(0).Stage_Duration = 30
        ST(0).Stage_EndDate = DateAdd(DateInterval.Day, DS.Staging(0).S(0).Stage_Duration, ST(0).Stage_StartDate)
        ST(0).Stage_Overlap = 0
        If MyN > 0 Then
            For i As Integer = 1 To MyN
                If i <> 1 Then
                    ST(i).Stage_Overlap = 10
                Else
                    ST(1).Stage_Overlap = 0
                End If
                ST(i).Stage_StartDate = ST(i - 1).Stage_EndDate
                ' Replaces the start assigned just above, shifting it earlier by this stage's
                ' overlap in days.
                ST(i).Stage_StartDate = DateAdd(DateInterval.Day, -(ST(i).Stage_Overlap), ST(i - 1).Stage_EndDate)
                ST(i).Stage_Duration = 30
                ST(i).Stage_EndDate = DateAdd(DateInterval.Day, DS.Staging(0).S(i).Stage_Duration, ST(i).Stage_StartDate)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Maps 1 to 12 onto three-letter English month abbreviations; any other value returns "ERROR".
    ''' Draw_StageDurationBars uses it for the month band labels.
    ''' </summary>
    Public Function ReturnMonthLetter(ByRef i As Integer) As String
        ReturnMonthLetter = "ERROR"
        Select Case i
            Case 1
                ReturnMonthLetter = "Jan"
            Case 2
                ReturnMonthLetter = "Feb"
            Case 3
                ReturnMonthLetter = "Mar"
            Case 4
                ReturnMonthLetter = "Apr"
            Case 5
                ReturnMonthLetter = "May"
            Case 6
                ReturnMonthLetter = "Jun"
            Case 7
                ReturnMonthLetter = "Jul"
            Case 8
                ReturnMonthLetter = "Aug"
            Case 9
                ReturnMonthLetter = "Sep"
            Case 10
                ReturnMonthLetter = "Oct"
            Case 11
                ReturnMonthLetter = "Nov"
            Case 12
                ReturnMonthLetter = "Dec"
        End Select
    End Function

    ''' <summary>
    ''' Flattens all categories into one list of cloned entries, so EX itself is never reordered. It
    ''' sorts the copies by date, then collapses equal dates into one slot of E.Dates, E.DayCost and
    ''' E.TotalCost. At least one entry in total is required, because slot 0 is filled from
    ''' TT.EXP(0) unconditionally.
    ''' </summary>
    Public Sub GenerateExpenseTracking(ByRef E As ExpenseTracking, ByRef EX As List(Of GeneralExpense))
        Dim TT As New GeneralExpense
        Dim N As Integer = EX.Count - 1
        TT.EXP.Clear()
        Dim NExp(N) As Integer
        Dim k, kk, ii, NN As Integer
        Dim NTot As Integer = -1
        Dim E1 As Expense
        Dim E2 As Expense
        kk = 0
        For i = 0 To N
            NExp(i) = EX(i).EXP.Count - 1
            NTot = NTot + (NExp(i) + 1)
            For k = 0 To NExp(i)
                TT.EXP.Add(EX(i).EXP(k).Clone)
            Next
            kk = kk + (NExp(i) + 1)
        Next
        ' kk is reassigned here to the last index of the merged list; the counts accumulated in
        ' the loop above are not used afterwards.
        kk = TT.EXP.Count - 1
        ' Exchange sort, ascending by Edate, with quadratic cost. Entries with equal dates end up
        ' adjacent, which the grouping pass below depends on.
        For i = 0 To kk - 1
            For k = i + 1 To kk
                If TT.EXP(i).Edate > TT.EXP(k).Edate Then
                    E1 = TT.EXP(i).Clone
                    E2 = TT.EXP(k).Clone
                    TT.EXP(i) = E2.Clone
                    TT.EXP(k) = E1.Clone
                End If
            Next
        Next
        ii = 0
        ' ReDim discards any earlier tracking arrays, so E is rebuilt from scratch on each call.
        ReDim E.Dates(0)
        ReDim E.DayCost(0)
        ReDim E.TotalCost(0)
        E.Dates(0) = TT.EXP(0).Edate
        E.DayCost(0) = TT.EXP(0).Cost
        E.TotalCost(0) += TT.EXP(0).Cost

        ' A new slot opens only when the date is strictly later than the current one; equal dates
        ' add into the same slot. Example: 100 and 50 on day 1, then 20 on day 3, gives Dates [d1,
        ' d3], DayCost [150, 20] and TotalCost [150, 170].
        If kk >= 1 Then
            For i = 1 To kk
                If TT.EXP(i).Edate > E.Dates(ii) Then
                    ii += 1
                    ReDim Preserve E.Dates(ii)
                    ReDim Preserve E.DayCost(ii)
                    ReDim Preserve E.TotalCost(ii)
                    ' Each new slot starts its running total from the previous slot, so TotalCost
                    ' is cumulative while DayCost starts at zero.
                    E.TotalCost(ii) = E.TotalCost(ii - 1)
                End If
                E.Dates(ii) = TT.EXP(i).Edate
                E.DayCost(ii) += TT.EXP(i).Cost
                E.TotalCost(ii) += TT.EXP(i).Cost
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes one text line with the stage's start date, end date and duration at (Xloc, Yloc)
    ''' using an 8-point Arial black font.
    ''' </summary>
    Public Sub Draw_StageTime(ByRef g As System.Drawing.Graphics, ByRef ST As Stage, ByRef Xloc As Integer, ByRef Yloc As Integer, ByRef DEEP_COST As COST)
        Dim MyPen As Pen
        Dim myBrush As SolidBrush
        Dim MyFont As Font
        MyPen = New Pen(Color.Black)
        MyPen.Width = 1
        MyFont = New Font("Arial", 8, FontStyle.Regular)
        myBrush = New SolidBrush(Color.Black)
        Dim myBrush2 As New SolidBrush(Color.Black)
        Dim SS As String
        SS = "Start Date= " & ST.Stage_StartDate & ", End Date= " & ST.Stage_EndDate & ", Duration= " & ST.Stage_Duration & " days"

        g.DrawString(SS, MyFont, myBrush, Xloc, Yloc)
        MyPen.Dispose()
        MyFont.Dispose()
        myBrush.Dispose()
        myBrush2.Dispose()


    End Sub
    ''' <summary>
    ''' target is late-bound and must expose CreateGraphics, for example a control. Stage rows start
    ''' at MyYo + LineSpacing, and the month and year bands sit below the last stage. A left label
    ''' column WidthAddition pixels wide precedes the time axis.
    ''' </summary>
    Public Sub Draw_StageDurationBars(ByRef target As Object, ByRef ST As List(Of Stage), ByRef EXPT As ExpenseTracking, ByRef IncludeExpenseTracking As Boolean, ByVal MyXo As Integer, ByVal MyYo As Integer, _
                        ByVal MyWidth As Integer, ByVal MyHeight As Integer, ByRef ShowDateBars As Boolean, ByRef DT1 As DateTime, ByRef DT2 As DateTime)

        Dim gg As Graphics = target.Creategraphics
        Dim N As Integer
        Dim Xo As Single
        Dim Yo As Single
        Dim NLines As Integer
        Dim X1, Y1, X2, Y2, X3, Y3, X4, Y4 As Integer
        N = ST.Count - 1
        Dim Xi, Yi, Xp, Yp, kk, IntPart, DecPart, i As Integer
        Dim MyFont, MyFont2 As Font
        Dim MyBrush, MyBrush2 As SolidBrush
        Dim ArrowLength As Integer = 12
        Dim LineSpacing As Integer = 20
        Dim w As Integer
        Dim MyPen2 As Pen


        MyPen2 = New Pen(Color.Black)
        MyPen2.Width = 1

        MyFont = New Font("Arial", 8, FontStyle.Regular)
        MyBrush = New SolidBrush(Color.OrangeRed)
        MyBrush2 = New SolidBrush(Color.Black)
        Dim S As String
        Dim SS As String
        Dim MyMonth As String
        Dim Path As New System.Drawing.Drawing2D.GraphicsPath
        Dim DayScale As Double
        Dim bDates As Boolean = True
        Dim WidthAddition As Integer = 100
        Dim PositionDate_ExpenseTracking As Integer = 0

        Dim Date_Start As DateTime
        Dim Date_End As DateTime
        Dim Date_i As DateTime
        Dim Date_Month As DateTime
        Dim Date_Year As DateTime

        ' The span is widened to whole months: the start snaps to the 1st of its month, and the
        ' end to the 1st of the month after the last date. Example: stages from 14 Mar to 3 Jun
        ' give 1 Mar to 1 Jul.
        If IncludeExpenseTracking = False Then
            Date_Start = ST(0).Stage_StartDate
            Date_Start = DateAdd(DateInterval.Day, -(ST(0).Stage_StartDate.Day - 1), Date_Start)
            Date_End = ST(N).Stage_EndDate
            Date_End = DateAdd(DateInterval.Day, -(ST(N).Stage_EndDate.Day - 1), Date_End)
            Date_End = DateAdd(DateInterval.Month, 1, Date_End)
        Else

            Dim TempDate As DateTime

            ' If EXPT.Dates is unset or empty, the Try falls back to the stage dates alone. The
            ' same applies to the end date below.
            Try
                TempDate = ST(0).Stage_StartDate
                If EXPT.Dates(0) < TempDate Then
                    TempDate = EXPT.Dates(0)
                End If
            Catch ex As Exception
                TempDate = ST(0).Stage_StartDate
            End Try
            Date_Start = TempDate
            Date_Start = DateAdd(DateInterval.Day, -(TempDate.Day - 1), Date_Start)

            Try
                TempDate = ST(N).Stage_EndDate
                i = EXPT.Dates.GetUpperBound(0)
                If EXPT.Dates(i) > TempDate Then
                    TempDate = EXPT.Dates(i)
                End If
            Catch ex As Exception
                TempDate = ST(N).Stage_EndDate
            End Try
            Date_End = TempDate
            Date_End = DateAdd(DateInterval.Day, -(TempDate.Day - 1), Date_End)
            Date_End = DateAdd(DateInterval.Month, 1, Date_End)
        End If

        Try
            ' Pixels per day across the drawable width. Example: MyWidth 1000, MyXo 0 and a
            ' 122-day span give 900 / 122, about 7.38 px per day.
            DayScale = (MyWidth - WidthAddition - MyXo) / (Date_End.ToOADate - Date_Start.ToOADate)
        Catch ex As Exception
            DayScale = 1
        End Try
        Dim BrushColors(1) As Color
        BrushColors(0) = Color.LightBlue
        BrushColors(1) = Color.LightCyan

        ' Places the month band one row below the last stage arrow; Y1 is the month band's top
        ' edge.
        Yp = MyYo + LineSpacing + ArrowLength + LineSpacing + (N + 1) * LineSpacing
        Y1 = Yp - 20

        Date_i = Date_Start
        Xp = MyXo + WidthAddition
        kk = 0


        ' Fills one 20-pixel-high cell per month, alternating two colours through kk toggling
        ' between 0 and 1.
        Do While Date_i < Date_End
            Date_i = DateAdd(DateInterval.Month, 1, Date_i)
            Xi = MyXo + WidthAddition + (Date_i.ToOADate - Date_Start.ToOADate) * DayScale
            MyBrush.Color = BrushColors(kk)
            gg.FillRectangle(MyBrush, Xp, Y1, Xi - Xp, 20)
            Select Case kk
                Case 0
                    kk = 1
                Case 1
                    kk = 0
            End Select
            Xp = Xi
        Loop

        ' Y2 is the year band's top edge, directly under the month band.
        Y2 = Y1 + 20
        Y3 = Y2 + 20
        Y4 = Y3 - 20

        Dim Date_Year_start As Integer
        Dim Date_Year_end As Integer
        Date_Year_start = Date_Start.Year
        Date_Year_end = Date_End.Year
        BrushColors(0) = Color.LightGreen
        BrushColors(1) = Color.LightSkyBlue
        ' When the span stays inside one year, a single cell covers the whole axis; otherwise
        ' cells are cut at year boundaries.
        If Date_Year_start = Date_Year_end Then
            Xp = MyXo + WidthAddition
            Xi = Xp + (Date_End.ToOADate - Date_Start.ToOADate) * DayScale
            MyBrush.Color = BrushColors(0)
            gg.FillRectangle(MyBrush, Xp, Y2, Xi - Xp, 20)
            gg.DrawRectangle(MyPen2, Xp, Y2, Xi - Xp, 20)
            SS = CStr(Date_Year_start)
            X3 = Xp + (Xi - Xp) / 2 - (SS.Length * 5) / 2
            gg.DrawString(SS, MyFont, MyBrush2, X3, Y2 + 5)
        Else
            Date_i = Date_Start
            Date_Year = Date_Start
            kk = 0
            ' Steps month by month. When a step lands in a later year, a cell is drawn from
            ' Date_Year up to that step, and Date_Year then marks where the next cell begins.
            Do While Date_i < Date_End
                Date_i = DateAdd(DateInterval.Month, 1, Date_i)
                Date_Year_start = Date_Year.Year
                Date_Year_end = Date_i.Year

                If Date_Year_end > Date_Year_start Then
                    MyBrush.Color = BrushColors(kk)
                    Select Case kk
                        Case 0
                            kk = 1
                        Case 1
                            kk = 0
                    End Select
                    Xp = MyXo + WidthAddition + (Date_Year.ToOADate - Date_Start.ToOADate) * DayScale
                    W = (Date_i.ToOADate - Date_Year.ToOADate) * DayScale
                    gg.FillRectangle(MyBrush, Xp, Y2, W, 20)
                    gg.DrawRectangle(MyPen2, Xp, Y2, W, 20)
                    SS = CStr(Date_Year_start)
                    X3 = Xp + W / 2 - (SS.Length * 5) / 2
                    gg.DrawString(SS, MyFont, MyBrush2, X3, Y2 + 5)
                    Date_Year = Date_i
                End If
            Loop
            ' Draws the trailing cell for the final year, which the loop leaves open when the span
            ' ends mid-year.
            If Date_Year < Date_End Then
            MyBrush.Color = BrushColors(kk)
            Xp = MyXo + WidthAddition + (Date_Year.ToOADate - Date_Start.ToOADate) * DayScale
            W = (Date_End.ToOADate - Date_Year.ToOADate) * DayScale
            gg.FillRectangle(MyBrush, Xp, Y2, W, 20)
            MyPen2.Color = Color.Blue
            gg.DrawRectangle(MyPen2, Xp, Y2, W, 20)
            SS = CStr(Date_End.Year)
            X3 = Xp + W / 2 - (SS.Length * 5) / 2
            gg.DrawString(SS, MyFont, MyBrush2, X3, Y2 + 5)
            End If
        End If

        Dim Date_i_DayOfWeek As String
        Dim date_iPlus As DateTime
        Date_i = Date_Start
        MyPen2.Color = Color.Blue

        Date_i_DayOfWeek = Date_i.DayOfWeek.ToString

        ' Advances to the first Saturday on or after the start. Enum ToString yields the English
        ' day name, so the comparison does not depend on culture.
        Do Until Date_i_DayOfWeek = "Saturday"
            Date_i = DateAdd(DateInterval.Day, 1, Date_i)
            Date_i_DayOfWeek = Date_i.DayOfWeek.ToString
        Loop

        date_iPlus = DateAdd(DateInterval.Day, 1, Date_i)
        MyBrush.Color = Color.LightGray
        ' Shades each weekend as a bar two days wide (at least 1 pixel) from the top of the chart
        ' down to the month band.
        Do While date_iPlus <= Date_End
            Xi = MyXo + WidthAddition + (Date_i.ToOADate - Date_Start.ToOADate) * DayScale
            w = Math.Max(2 * DayScale, 1)
            gg.FillRectangle(MyBrush, Xi, MyYo, w, Math.Abs(MyYo - Y1))
            Date_i = DateAdd(DateInterval.Day, 7, Date_i)
            date_iPlus = DateAdd(DateInterval.Day, 1, Date_i)
        Loop

        ' Draws a vertical line at each month boundary, running through the month band to the top
        ' of the year band.
        Date_i = Date_Start
        MyPen2.Color = Color.Blue
        Do While Date_i <= Date_End
            Xi = MyXo + WidthAddition + (Date_i.ToOADate - Date_Start.ToOADate) * DayScale
            gg.DrawLine(MyPen2, Xi, MyYo, Xi, Y2)
            Date_i = DateAdd(DateInterval.Month, 1, Date_i)
        Loop

        Xp = MyXo + WidthAddition
        Xi = Xp + (Date_End.ToOADate - Date_Start.ToOADate) * DayScale
        MyPen2.Color = Color.Blue
        gg.DrawLine(MyPen2, MyXo, MyYo, Xi, MyYo)
        gg.DrawLine(MyPen2, MyXo, Y2, Xi, Y2)
        gg.DrawLine(MyPen2, MyXo, Y1, Xi, Y1)

        S = "Month"
        X3 = MyXo + 5
        gg.DrawString(S, MyFont, MyBrush2, X3, Y1 + 2)
        S = "Year"
        gg.DrawString(S, MyFont, MyBrush2, X3, Y1 + 2 + 20)


        ' bDates is always True here, so the today marker is drawn whenever today falls inside the
        ' span. It is a red triangle 10 pixels wide, placed one row below the year band, with the
        ' date written underneath.
        If bDates = True Then
            i = 10
            Dim DatesColor As Color = Color.Red
            Dim TriangularPath As New System.Drawing.Drawing2D.GraphicsPath
            Dim Ytri As Integer
            If Date_Start <= Today And Today <= Date_End Then
                TriangularPath.StartFigure()
                X1 = MyXo + WidthAddition + (Today.ToOADate - Date_Start.ToOADate) * DayScale
                Ytri = Y2 - 5 + LineSpacing

                X2 = X1 + i / 2
                ' Y2 and Y3 are reused for the triangle here, and the stage drawing below assigns
                ' them again before use.
                Y2 = Ytri + i
                X3 = X1 - i / 2
                Y3 = Y2
                Y4 = Ytri
                TriangularPath.AddLine(X1, Ytri, X2, Y2)
                TriangularPath.AddLine(X2, Y2, X3, Y3)
                TriangularPath.AddLine(X3, Y3, X1, Ytri)
                TriangularPath.CloseFigure()
                MyBrush.Color = DatesColor
                gg.FillPath(MyBrush, TriangularPath)
                gg.DrawPath(MyPen2, TriangularPath)
                SS = CStr(Today)
                gg.DrawString(SS, MyFont, MyBrush2, X1 - SS.Length * 3, Y3 + 2)


            End If
            TriangularPath.Dispose()

        End If

        Date_i = Date_Start

        Do While Date_i < Date_End
            kk = Date_i.Month
            SS = ReturnMonthLetter(kk)
            ' At under 0.85 px per day, a three-letter label would not fit a month cell, so only
            ' the first letter is kept.
            If DayScale < 0.85 Then
                SS = SS.Substring(0, 1)
            End If
            ' Centres each label about 15 days into its month, assuming roughly 6 pixels per
            ' character.
            Xi = MyXo + WidthAddition + (15 + (Date_i.ToOADate - Date_Start.ToOADate)) * DayScale - (SS.Length * 6) / 2
            gg.DrawString(SS, MyFont, MyBrush2, Xi, Y1 + 5)
            Date_i = DateAdd(DateInterval.Month, 1, Date_i)
        Loop

        MyPen2.Color = Color.Black

        MyBrush.Color = Color.OrangeRed
        ' Stage 0's arrow is a quadrilateral. Its top edge runs from the start to X2, which is the
        ' end pulled back by the next stage's overlap. It then slants down to X3, the full end at
        ' arrow depth, and returns along the bottom to the start. Example: duration 30, next
        ' overlap 10 and 5 px per day give a 100-pixel top and a 150-pixel bottom.
        Xi = MyXo + WidthAddition + (ST(0).Stage_StartDate.ToOADate - Date_Start.ToOADate) * DayScale
        Yi = MyYo + LineSpacing

        Y2 = Yi
        X3 = Xi + ST(0).Stage_Duration * DayScale
        X2 = X3
        If N > 0 Then
            X2 = Xi + (ST(0).Stage_Duration - ST(1).Stage_Overlap) * DayScale
            ' Clamping keeps the top edge from running left of the start when the overlap exceeds
            ' the duration.
            X2 = Math.Max(Xi, X2)
        End If

        Y3 = Yi + ArrowLength
        Y4 = Y3
        X4 = Xi

        Dim KZE As Integer
        Try
            Path.StartFigure()
            Path.AddLine(Xi, Yi, X2, Y2)
            Path.AddLine(X2, Y2, X3, Y3)
            Path.AddLine(X3, Y3, X4, Y4)
            Path.AddLine(X4, Y4, Xi, Yi)
            Path.CloseFigure()

            gg.FillPath(MyBrush, Path)
            gg.DrawPath(MyPen2, Path)
            S = CStr(ST(0).Stage_StartDate)
            X1 = Xi
            KZE = 0
            gg.DrawString(S, MyFont, MyBrush2, X1, Yi - LineSpacing + 5)
            SS = CStr(ST(0).Stage_EndDate)
            X1 = X3 + 5
            gg.DrawString(SS, MyFont, MyBrush2, X1, Yi + 2)



            If N > 0 Then
                For i = 1 To N
                    Path.Reset()
                    Yi = Yi + LineSpacing

                    Xi = MyXo + WidthAddition + (ST(i).Stage_StartDate.ToOADate - Date_Start.ToOADate) * DayScale

                    Y2 = Yi
                    X3 = Xi + ST(i).Stage_Duration * DayScale
                    X2 = X3
                    ' Only stages followed by another one shorten their top edge by the next
                    ' overlap; the last stage keeps a flat right end.
                    If i < N Then
                        X2 = Xi + (ST(i).Stage_Duration - ST(i + 1).Stage_Overlap) * DayScale
                        X2 = Math.Max(X2, Xi)
                    End If

                    Y3 = Yi + ArrowLength
                    Y4 = Y3

                    ' The bottom-left corner sits at the previous stage's end date, clamped
                    ' between this stage's start and X2. This gives a slanted left side whose
                    ' width shows how far the stage overlaps its predecessor.
                    X4 = MyXo + WidthAddition + (ST(i - 1).Stage_EndDate.ToOADate - Date_Start.ToOADate) * DayScale
                    X4 = Math.Max(X4, Xi)
                    X4 = Math.Min(X4, X2)

                    Path.StartFigure()
                    Path.AddLine(Xi, Yi, X2, Y2)
                    Path.AddLine(X2, Y2, X3, Y3)
                    Path.AddLine(X3, Y3, X4, Y4)
                    Path.AddLine(X4, Y4, Xi, Yi)
                    Path.CloseFigure()

                    gg.FillPath(MyBrush, Path)
                    gg.DrawPath(MyPen2, Path)
                    S = CStr(ST(i).Stage_StartDate)
                    X1 = Xi - 8 - S.Length * 5
                    gg.DrawString(S, MyFont, MyBrush2, X1, Yi + 2)
                    SS = CStr(ST(i).Stage_EndDate)
                    If i < N Then
                        X1 = X3 + 5
                        gg.DrawString(SS, MyFont, MyBrush2, X1, Yi + 2)
                    Else
                        ' The last stage's end date goes under the arrow, left of its tip, with an
                        ' offset taken from the start date string's length.
                        X1 = X3 - (S.Length * 5)
                        gg.DrawString(SS, MyFont, MyBrush2, X1, Y4 + 2)
                    End If
                Next i
            End If

            MyPen2.Color = Color.Blue
            ' Frames the label column from the top down to the bottom of the year band.
            Y2 = MyYo + LineSpacing + ArrowLength + LineSpacing + (N + 1) * LineSpacing + 20
            gg.DrawRectangle(MyPen2, MyXo, MyYo, WidthAddition, Y2 - MyYo)
            Yi = MyYo + LineSpacing
            Xi = (Date_End.ToOADate - Date_Start.ToOADate) * DayScale + WidthAddition + MyXo
            X1 = MyXo + 5
            For i = 0 To N
                S = "Stage " & CStr(i)
                ' Appends an elevation: the lower of the last SurfaceL point's Y and the first
                ' SurfaceR point's Y, rounded to 2 decimals. If either array is missing or empty,
                ' the label stays "Stage i" only.
                Try
                    KZE = ST(i).SurfaceL.GetUpperBound(0)
                    Dim X_Side1 As Double = ST(i).SurfaceL(KZE).Y
                    Dim X_Side2 As Double = ST(i).SurfaceR(0).Y
                    S = S & ", EL= " & System.Math.Round(Math.Min(X_Side1, X_Side2), 2)
                Catch ex As Exception

                End Try
                gg.DrawString(S, MyFont, MyBrush2, X1, Yi + 2)
                If i < N Then
                    gg.DrawLine(MyPen2, MyXo, Yi + 15, Xi, Yi + 15)
                End If
                Yi = Yi + LineSpacing
            Next

            ' The displayed span is passed back only when the drawing completes. After an
            ' exception, DT1 and DT2 keep the caller's values.
            DT1 = Date_Start
            DT2 = Date_End
        Catch ex As Exception
            ' Any drawing error is shown in a message box, and the pens, brushes, path and
            ' Graphics below are still disposed.
            MsgBox(ex.ToString)
        End Try
        Path.Dispose()
        MyPen2.Dispose()
        MyBrush.Dispose()
        MyBrush2.Dispose()
        MyFont.Dispose()
        gg.Dispose()


    End Sub
    ''' <summary>
    ''' Appends each category's text to e in list order through GeneralExpenseToString, passing DIVS
    ''' along. An empty list leaves e untouched.
    ''' </summary>
    Public Sub GeneralExpensesToString(ByRef GEE As List(Of GeneralExpense), ByRef e As String, ByRef DIVS As String)
        Dim NG As Integer = GEE.Count - 1
        If NG >= 0 Then
            For k = 0 To NG
                GeneralExpenseToString(GEE(k), e, DIVS)
            Next k
        End If

    End Sub

End Module
