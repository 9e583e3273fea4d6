' Builds display tables of cost figures: a wall table with one row per stage, a support table and
' a dewatering table for a single stage, and a cumulative cost curve over stage dates. Each
' Prepare routine fills a String array indexed (column, row), with row 0 holding captions and row
' 1 holding units. Each Draw routine passes that array and a title to DrawTable at the given
' origin. Unit labels come from MyI.UnitSystem: 1 selects imperial labels and any other value
' selects metric. The graph routine turns cost totals at stage boundaries into a piecewise-linear
' curve sampled at each distinct stage date.
Imports DeepEx
Imports GMap.NET
Imports HelixPile.MSEC
Imports HelixPile.MOD_StageClass
Imports HelixPile.MODgraphs

Partial Module MOD_COST


    ''' <summary>
    ''' The first index runs over 33 quantity columns and the second over rows: row 0 is captions,
    ''' row 1 is units and rows 2 to ST.Count+1 hold one stage each. C supplies only the currency
    ''' label; the figures are read from each stage's Cost_S.
    ''' </summary>
    Public Sub Cost_PrepareWallCostTableDetailed(ByRef S As String(,), ByRef ST As List(Of Stage), ByRef C As COST, ByRef MyI As ProjectInformation, ByRef OptUseShortDES As Boolean)
        Dim nc As Integer = ST.Count - 1
        ' For 4 stages nc is 3, so S gets rows 0..5: caption, units and four stage rows. With no
        ' stages nc is -1, only the two heading rows exist, and the fill loop does not run.
        ReDim S(32, nc + 2)
        Dim I As Integer

        '1)Prepare 3d Array:
        Dim C3 As String, C4 As String, C5 As String
        ' This parenthesised currency label is reused for every cost column in the units row.
        Dim C99$ = "(" & C.CUR.DES & ")", Area$
        Select Case MyI.UnitSystem
            Case 1
                Area$ = "(ft2)" : C3 = "(C.Y.)" : C4 = "(ft)" : C5 = "(Tons)"
            Case Else
                Area$ = "(m2)" : C3 = "(m3)" : C4 = "(m)" : C5 = "(Tons)"
        End Select


        '2)First entry is header:
        I = 0
        S(0, I) = " " 'stage column
        ' Both caption sets keep the same column order, so either choice fits the same data rows;
        ' only the caption text changes.
        If Not OptUseShortDES Then
            S(1, I) = "Total wall cost"
            S(2, I) = "Total MAT cost"
            S(3, I) = "Total INST cost"

            S(4, I) = "Steel pile length"
            S(5, I) = "Steel pile weight"
            S(6, I) = "Steel MAT cost"
            S(7, I) = "Steel INST cost"
            S(8, I) = "Steel TOTAL cost"
            S(9, I) = "Concrete volume"
            S(10, I) = "Concrete MAT cost"
            S(11, I) = "Concrete INST cost"
            S(12, I) = "Concrete total cost"
            S(13, I) = "Lagging area"
            S(14, I) = "Lagging material cost"
            S(15, I) = "Lagging install cost"
            S(16, I) = "Lagging total cost"
            S(17, I) = "Sheet pile weight"
            S(18, I) = "Sheet pile MAT cost"
            S(19, I) = "Sheet pile INST cost"
            S(20, I) = "Sheet pile TOTAL cost"
            S(21, I) = "Rebar weight"
            S(22, I) = "Rebar MAT cost"
            S(23, I) = "Rebar INST cost"
            S(24, I) = "Rebar TOTAL cost"
            S(25, I) = "Trench soil volume"
            S(26, I) = "Trench soil cost"
            S(27, I) = "Trench rock volume"
            S(28, I) = "Trench rock cost"
            S(29, I) = "Tremie concrete volume"
            S(30, I) = "Tremie MAT cost"
            S(31, I) = "Tremie INST cost"
            S(32, I) = "Tremie TOTAL cost"
        Else
            S(1, I) = "Total"
            S(2, I) = "Total MAT"
            S(3, I) = "Total INST"
            S(4, I) = "Steel L"
            S(5, I) = "Steel W"
            S(6, I) = "Steel MAT"
            S(7, I) = "Steel INST"
            S(8, I) = "Steel TOTAL"
            S(9, I) = "Conc. C"
            S(10, I) = "Conc. MAT"
            S(11, I) = "Conc.INST "
            S(12, I) = "Conc. TOTAL"
            S(13, I) = "Lagging A"
            S(14, I) = "Lagging MAT"
            S(15, I) = "Lagging INST"
            S(16, I) = "Lagging TOTAL"
            S(17, I) = "Sheets W"
            S(18, I) = "Sheets MAT"
            S(19, I) = "Sheets INST"
            S(20, I) = "Sheets TOTAL"
            S(21, I) = "Rebar W"
            S(22, I) = "Rebar MAT"
            S(23, I) = "Rebar INST"
            S(24, I) = "Rebar TOTAL"
            S(25, I) = "Trench soil V"
            S(26, I) = "Trench soil"
            S(27, I) = "Trench rock V"
            S(28, I) = "Trench rock "
            S(29, I) = "Tremie conc. V"
            S(30, I) = "Tremie MAT"
            S(31, I) = "Tremie INST"
            S(32, I) = "Tremie TOTAL"
        End If

        '3)Units row:
        I = 1
        ' Column 0 of the units row labels the stage-name column that the data rows fill below.
        S(0, I) = "Stage"
        S(1, I) = C99
        S(2, I) = C99 : S(3, I) = C99
        S(4, I) = C4
        S(5, I) = C5 : S(6, I) = C99 : S(7, I) = C99 : S(8, I) = C99
        S(9, I) = C3 : S(10, I) = C99 : S(11, I) = C99 : S(12, I) = C99
        S(13, I) = Area$ : S(14, I) = C99 : S(15, I) = C99 : S(16, I) = C99 : S(17, I) = C5 : S(18, I) = C99 : S(19, I) = C99 : S(20, I) = C99
        S(21, I) = C5 : S(22, I) = C99 : S(23, I) = C99 : S(24, I) = C99
        S(25, I) = C3 : S(26, I) = C99
        S(27, I) = C3 : S(28, I) = C99
        S(29, I) = C3 : S(30, I) = C99 : S(31, I) = C99 : S(32, I) = C99

        For I = 0 To ST.Count - 1
            Dim j As Integer = I + 2
            S(0, j) = ST(I).Name
            ' Math.Round returns a Double that is stored as text in the String array. Overall
            ' totals are rounded to whole currency units, while most per-material figures keep one
            ' decimal.
            S(1, j) = Math.Round(ST(I).Cost_S.Cwall, 0)
            S(2, j) = Math.Round(ST(I).Cost_S.Cwall_MAT, 0)
            S(3, j) = Math.Round(ST(I).Cost_S.Cwall_INST, 0)

            S(4, j) = Math.Round(ST(I).Cost_S.Qwall_Steel_L, 1)
            S(5, j) = Math.Round(ST(I).Cost_S.Qwall_Steel_W, 1)
            S(6, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Steel, 1)
            S(7, j) = Math.Round(ST(I).Cost_S.Cwall_INST_Steel, 1)
            ' Each material total is summed from MAT and INST before rounding. It can therefore
            ' differ by 0.1 from the two displayed parts: 10.04 + 10.04 shows parts of 10.0 and
            ' 10.0 but a total of 20.1.
            S(8, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Steel + ST(I).Cost_S.Cwall_INST_Steel, 1)

            S(9, j) = Math.Round(ST(I).Cost_S.Qwall_Conc_V, 1)
            S(10, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Conc, 1)
            S(11, j) = Math.Round(ST(I).Cost_S.Cwall_INST_Conc, 1)
            S(12, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Conc + ST(I).Cost_S.Cwall_INST_Conc, 1)

            S(13, j) = Math.Round(ST(I).Cost_S.Qwall_Lagging_A, 1)
            S(14, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Lagging, 0)
            S(15, j) = Math.Round(ST(I).Cost_S.Cwall_INST_Lagging, 1)
            S(16, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Lagging + ST(I).Cost_S.Cwall_INST_Lagging, 1)

            S(17, j) = Math.Round(ST(I).Cost_S.Qwall_Sheet_W, 1)
            S(18, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Sheet, 0)
            S(19, j) = Math.Round(ST(I).Cost_S.Cwall_INST_Sheet, 0)
            S(20, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Sheet + ST(I).Cost_S.Cwall_INST_Sheet, 1)

            S(21, j) = Math.Round(ST(I).Cost_S.Qwall_Rebar_W, 1)
            S(22, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Rebar, 0)
            S(23, j) = Math.Round(ST(I).Cost_S.Cwall_INST_Rebar, 0)
            S(24, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Rebar + ST(I).Cost_S.Cwall_INST_Rebar, 1)

            ' The trench soil and trench rock items each have only a volume and an install cost,
            ' so they take two columns each instead of four.
            S(25, j) = Math.Round(ST(I).Cost_S.Qwall_Tremie_Vsoil, 1)
            S(26, j) = Math.Round(ST(I).Cost_S.Cwall_INST_TrenchSoil, 0)
            S(27, j) = Math.Round(ST(I).Cost_S.Qwall_Tremie_Vrock, 1)
            S(28, j) = Math.Round(ST(I).Cost_S.Cwall_INST_TrenchRock, 0)

            S(29, j) = Math.Round(ST(I).Cost_S.Qwall_Tremie_V, 1)
            S(30, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Tremie, 0)
            S(31, j) = Math.Round(ST(I).Cost_S.Cwall_INST_Tremie, 1)
            S(32, j) = Math.Round(ST(I).Cost_S.Cwall_MAT_Tremie + ST(I).Cost_S.Cwall_INST_Tremie, 0)
        Next

    End Sub
    ''' <summary>
    ''' The title carries the stage number MyN. The array is rebuilt on every call and passed
    ''' straight to DrawTable along with the origin.
    ''' </summary>
    Public Sub Draw_SupportCostTable(ByRef target As Object, ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyI As ProjectInformation)
        Dim S(,) As String
        Dim MyHeader As String = "Support Costs Stage " & MyN  'this is title for the table
        Cost_PrepareSupportCostTable(S, MyN, SC, C, MyI)
        DrawTable(target, MyXo, MyYo, S, True, MyHeader, 10)
    End Sub
    Public Sub Cost_PrepareSupportCostTable(ByRef S As String(,), ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef MyI As ProjectInformation)
        ' Allows 16 rows. The ReDim Preserve at the end shrinks the array to the rows actually
        ' filled.
        ReDim S(5, 15)
        Dim I As Integer

        '1)Prepare 2d Array:
        Dim CM$, CL$ 'ton, ft, cyt
        Dim CQ$
        ' The metric mass label is "Ton" and the imperial one is "Tons". Only this table differs
        ' between the two systems.
        Select Case MyI.UnitSystem
            Case 1
                CM = "Tons" : CL = "ft" : CQ = "C.Y."
            Case Else
                CM = "Ton" : CL = "m" : CQ = "m3"
        End Select

        '2)First entry is header:
        I = 0
        S(0, I) = "Item"
        S(1, I) = "Unit"
        S(2, I) = "Quantity"
        S(3, I) = "Material"
        S(4, I) = "Labor"
        S(5, I) = "Total Cost"
        I = 1
        S(0, I) = "Description"
        S(1, I) = " - "
        S(2, I) = " "
        S(3, I) = "Cost (" & C.CUR.DES & ")"
        S(4, I) = "Cost (" & C.CUR.DES & ")"
        S(5, I) = "Cost (" & C.CUR.DES & ")"

        'category part:
        'STEEL:
        I = I + 1
        ' Every item row is laid out as label, unit, quantity, material, labor, total, and " - "
        ' marks a missing component. Strands carry material only, so their total repeats the
        ' material cost.
        S(0, I) = "Tieback Strands"
        S(1, I) = CM
        S(2, I) = Math.Round(SC.Qtb_Wsteel, 1)
        S(3, I) = Math.Round(SC.Ctb_MAT_Steel, 1)
        S(4, I) = " - "
        S(5, I) = Math.Round(SC.Ctb_MAT_Steel, 1)

        I = I + 1
        S(0, I) = "Tieback Grout"
        S(1, I) = CQ
        S(2, I) = Math.Round(SC.Qtb_Vgrout, 1)
        S(3, I) = Math.Round(SC.Ctb_MAT_Grout, 1)
        S(4, I) = Math.Round(SC.Ctb_INST_Grout, 1)
        S(5, I) = Math.Round(SC.Ctb_MAT_Grout + SC.Ctb_INST_Grout, 1)
        'SOIL:
        I = I + 1
        S(0, I) = "Tieback Drilled in Soil"
        S(1, I) = CL
        S(2, I) = Math.Round(SC.Qtb_Lsoil, 1)
        S(3, I) = " - "
        S(4, I) = Math.Round(SC.Ctb_INST_Soil, 1)
        S(5, I) = Math.Round(SC.Ctb_INST_Soil, 1)

        'ROCK:
        I = I + 1
        S(0, I) = "Tieback Drilled in Rock"
        S(1, I) = CL
        ' Rock drilling length keeps two decimals, while soil length above keeps one.
        S(2, I) = Math.Round(SC.Qtb_Lrock, 2)
        S(3, I) = " - "
        S(4, I) = Math.Round(SC.CTB_INST_Rock, 1)
        S(5, I) = Math.Round(SC.CTB_INST_Rock, 1)

        'HEADER
        I = I + 1
        S(0, I) = "Tieback Header Assemblies"
        S(1, I) = "No."
        S(2, I) = Math.Round(SC.Qtb_Nheader, 2)
        S(3, I) = Math.Round(SC.Ctb_MAT_Header, 1)
        S(4, I) = " - "
        S(5, I) = Math.Round(SC.Ctb_MAT_Header, 1)

        'SUBTOTAL
        I = I + 1
        ' The subtotal's quantity is the combined drilled length in soil and rock. Its costs come
        ' from the stored Ctb_MAT and Ctb_INST fields, not from adding up the rows above.
        S(0, I) = "Tiebacks Total"
        S(1, I) = CL
        S(2, I) = Math.Round(SC.Qtb_Lsoil + SC.Qtb_Lrock, 2)
        S(3, I) = Math.Round(SC.Ctb_MAT, 1)
        S(4, I) = Math.Round(SC.Ctb_INST, 1)
        S(5, I) = Math.Round(SC.Ctb_INST + SC.Ctb_MAT, 1)

        'STRUTS
        I = I + 1
        S(0, I) = "Struts"
        S(1, I) = CM
        S(2, I) = Math.Round(SC.Qstr_W, 1)
        S(3, I) = Math.Round(SC.Cstr_MAT, 1)
        S(4, I) = Math.Round(SC.Cstr_INST, 1)
        ' The strut total is read from Cstruts rather than formed from the material and labor
        ' cells beside it.
        S(5, I) = Math.Round(SC.Cstruts, 1)

        'Concrete
        I = I + 1
        S(0, I) = "Slabs Concrete"
        S(1, I) = CQ
        S(2, I) = Math.Round(SC.Qslab_Vconc, 1)
        S(3, I) = Math.Round(SC.Cslab_MAT_Conc, 1)
        S(4, I) = Math.Round(SC.Cslab_INST_Conc, 1)
        S(5, I) = Math.Round(SC.Cslab_INST_Conc + SC.Cslab_MAT_Conc, 1)
        'Rebar
        I = I + 1
        S(0, I) = "Slabs Rebar"
        S(1, I) = CM
        S(2, I) = Math.Round(SC.Qslab_Wrebar, 1)
        S(3, I) = Math.Round(SC.Cslab_MAT_Rebar, 1)
        S(4, I) = Math.Round(SC.Cslab_INST_Rebar, 1)
        S(5, I) = Math.Round(SC.Cslab_INST_Rebar + SC.Cslab_MAT_Rebar, 1)
        'SUBTOTAL
        I = I + 1
        S(0, I) = "Slabs Total"
        ' The slab subtotal repeats the concrete volume as its quantity, while its costs come from
        ' the stored slab totals.
        S(1, I) = CQ
        S(2, I) = Math.Round(SC.Qslab_Vconc, 1)
        S(3, I) = Math.Round(SC.Cslab_MAT, 1)
        S(4, I) = Math.Round(SC.Cslab_INST, 1)
        S(5, I) = Math.Round(SC.Cslabs, 1)

        'WALES
        I = I + 1
        S(0, I) = "Wales"
        S(1, I) = CM
        S(2, I) = Math.Round(SC.Qwales_W, 1)
        S(3, I) = Math.Round(SC.Cwales_MAT, 1)
        S(4, I) = Math.Round(SC.Cwales_INST, 1)
        S(5, I) = Math.Round(SC.Cwales, 1)

        ' Rows run from 0 to 12 here: two heading rows and eleven item rows. Preserve can resize
        ' only the last dimension, which is why rows sit in the second index.
        ReDim Preserve S(5, I)
    End Sub


    ''' <summary>
    ''' The title also shows the stage's dewatering duration in days, taken from SC.Time_Dewater.
    ''' </summary>
    Public Sub Draw_DewateringCostTable(ByRef target As Object, ByRef MyN As Integer, ByRef SC As StageCost, ByRef ST As Stage, ByRef C As COST, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyI As ProjectInformation)
        Dim S(,) As String
        Dim MyHeader As String = "Dewatering Costs Stage " & MyN & ": Duration= " & SC.Time_Dewater & " days"   'this is title for the table
        Cost_PrepareDewaterCostTable(S, MyN, SC, C, MyI)
        DrawTable(target, MyXo, MyYo, S, True, MyHeader, 10)
    End Sub
    Public Sub Cost_PrepareDewaterCostTable(ByRef S As String(,), ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef MyI As ProjectInformation)
        ' Adds a seventh column for the cumulative cost next to the stage cost.
        ReDim S(6, 15)
        Dim I As Integer
        Dim CL As String 'L
        Select Case MyI.UnitSystem
            Case 1
                CL = "ft"
            Case Else
                CL = "m"
        End Select

        '2)First entry is header:
        I = 0
        S(0, I) = "Item"
        S(1, I) = "Unit"
        S(2, I) = "Quantity"
        S(3, I) = "Material"
        S(4, I) = "Labor"
        S(5, I) = "Stage Cost"
        S(6, I) = "Cumulative Cost"
        I = 1
        S(0, I) = "Description"
        S(1, I) = " - "
        S(2, I) = " "
        S(3, I) = "Cost (" & C.CUR.DES & ")"
        S(4, I) = "Cost (" & C.CUR.DES & ")"
        S(5, I) = "Cost (" & C.CUR.DES & ")"
        S(6, I) = "Cost (" & C.CUR.DES & ")"

        'category part:
        'Pumps:
        I = I + 1
        ' Pumps carry labor only, and their quantity is the dewatering duration in days. The stage
        ' column uses Cwtr_Pumps_I and the cumulative column uses Cwtr_Pumps_IT.
        S(0, I) = SC.WTR_nPumpsACT & " Active Pumps for"
        S(1, I) = "Days"
        S(2, I) = Math.Round(SC.Time_Dewater, 2)
        S(3, I) = " - "
        S(4, I) = Math.Round(SC.Cwtr_Pumps_I, 1)
        S(5, I) = Math.Round(SC.Cwtr_Pumps_I, 1)
        S(6, I) = Math.Round(SC.Cwtr_Pumps_IT, 1)

        'Wells:
        I = I + 1
        ' The wells row gives the total well length in the current length unit, with material and
        ' install costs.
        S(0, I) = Math.Round(SC.WTR_nWellsACT, 1) & " Active of " & Math.Round(SC.WTR_nWellsACT, 1) & " Wells"
        S(1, I) = CL 'ft
        S(2, I) = Math.Round(SC.WTR_Lwells, 1)
        S(3, I) = Math.Round(SC.Cwtr_Wells_MAT, 1)
        S(4, I) = Math.Round(SC.Cwtr_Wells_INST, 1)
        S(5, I) = Math.Round(SC.Cwtr_Wells_INST + SC.Cwtr_Wells_MAT, 1)
        S(6, I) = Math.Round(SC.Cwtr_Wells_INST + SC.Cwtr_Wells_MAT, 1)

        'TOTAL
        I = I + 1
        S(0, I) = "Dewatering Cost"
        S(1, I) = " - "
        S(2, I) = " - "
        S(3, I) = Math.Round(SC.Cwtr_Wells_MAT, 1)
        ' Labor combines well installation and pump cost, while material is wells only. The stage
        ' and cumulative totals are read from Cwtr and Cwtr_T rather than recomputed.
        S(4, I) = Math.Round(SC.Cwtr_Wells_INST + SC.Cwtr_Pumps_I, 1)
        S(5, I) = Math.Round(SC.Cwtr, 1)
        S(6, I) = Math.Round(SC.Cwtr_T, 1)

        ' Trims the array to rows 0..4: two heading rows, pumps, wells and the total.
        ReDim Preserve S(6, I)
    End Sub

    ''' <summary>
    ''' yT must arrive with at least ST.Count+1 entries, where yT(j) and yT(j+1) are the cost levels
    ''' before and after stage j. On return, xT holds each distinct stage date as days after DT0,
    ''' sorted ascending. yT then holds the accumulated cost at each of those dates, with every
    ''' stage's increment spread evenly over its duration.
    ''' </summary>
    Public Sub SetGraphStageDates_And_Costs(ByRef ST As List(Of Stage), ByRef DT0 As Date, ByRef xT() As Double, ByRef yT() As Double)
        'prepare incremental array of dates and costs:
        Dim nc As Integer = ST.Count - 1

        ' ST0 and ST1 hold each stage's start and end offsets, DY its cost increment, and AC that
        ' increment per day.
        Dim ST0(nc), ST1(nc), DY(nc), AC(nc) As Double
        Dim DT(), YC() As Double
        ' DT holds two entries per stage: the start at an even index and the end at the next odd
        ' index.
        ReDim DT(nc * 2 + 1)

        Dim j, N, I, J2 As Integer, TMP As Double
        For j = 0 To ST.Count - 1
            ' ToOADate yields days as a Double, so these offsets are days after DT0 and may
            ' include fractions.
            DT(j * 2) = ST(j).Stage_StartDate.ToOADate - DT0.ToOADate
            ST0(j) = DT(j * 2)
            DT(j * 2 + 1) = ST(j).Stage_EndDate.ToOADate - DT0.ToOADate
            ST1(j) = DT(j * 2 + 1)

            DY(j) = yT(j + 1) - yT(j)
            Try
                Dim Days As Double = ST(j).Stage_EndDate.ToOADate - ST(j).Stage_StartDate.ToOADate
                ' A stage that starts and ends at the same instant gets a rate of zero instead of
                ' a division by zero. That stage then adds nothing to the curve.
                If Days = 0 Then AC(j) = 0 Else AC(j) = DY(j) / Days
            Catch ex As Exception
                AC(j) = 0
            End Try
        Next
' Each pass removes one repeated date by shifting the tail left and shrinking the array, then
' restarts the whole scan. For example, [0,10,10,25] becomes [0,10,25]. The scan runs only when DT
' has at least three entries.
focus0:
        N = DT.GetUpperBound(0)
        If N > 1 Then
            For j = 0 To N - 1
                For I = j + 1 To N
                    If DT(I) = DT(j) Then
                        For J2 = I To N - 1
                            DT(J2) = DT(J2 + 1)
                        Next
                        ReDim Preserve DT(N - 1)
                        GoTo focus0
                    End If
                Next
            Next
        End If

        ' An exchange sort puts the distinct dates in ascending order.
        N = DT.GetUpperBound(0)
        For j = 0 To N - 1
            For I = j + 1 To N
                If DT(I) < DT(j) Then
                    TMP = DT(I)
                    DT(I) = DT(j)
                    DT(j) = TMP
                End If
            Next
        Next
        N = DT.GetUpperBound(0)
        ReDim YC(N)

        ' Each stage adds rate × elapsed days to dates after its start up to its end, and its full
        ' rate × duration (its DY) to later dates. Take stage 0 from day 0 to 10 with DY 100 and
        ' stage 1 from day 10 to 20 with DY 50. The dates are [0,10,20], giving YC = [0, 100,
        ' 150]. The curve starts at zero whatever yT(0) holds.
        For j = 0 To ST.Count - 1
            N = DT.GetUpperBound(0)
            For I = 0 To N
                If DT(I) > ST0(j) And DT(I) <= ST1(j) Then
                    YC(I) += AC(j) * (DT(I) - ST0(j))
                ElseIf DT(I) > ST1(j) Then
                    YC(I) += AC(j) * (ST1(j) - ST0(j))
                End If
            Next
        Next


        ' Both caller arrays are resized to the number of distinct dates and overwritten, so the
        ' input cost levels in yT are replaced.
        ReDim Preserve xT(N), yT(N)
        For j = 0 To N
            xT(j) = DT(j)
            yT(j) = YC(j)
        Next

    End Sub


End Module
