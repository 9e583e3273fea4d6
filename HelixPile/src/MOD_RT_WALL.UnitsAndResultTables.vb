' Converts a retaining wall's geometry and reinforcement to another unit system, turns its
' per-stage stability, bearing and heel results into string tables and grids, and recomputes base
' vertical stresses beside the wall. Unit conversion scales every value first, optionally rounds
' it, and then hands off to the wall's infill zones and blocks. The stability and bearing tables
' share one layout: row 0 holds names, row 1 holds units and each later row holds one stage. The
' grid loader builds these tables and copies them into two DataGridViews, using column 0 as the
' row header. The heel summaries turn the table on its side, with quantities as rows and stages or
' walls as columns, and they return Nothing when no heel table applies. The stress recalculation
' works through the result elevations and builds a soil column just outside the wall on each side
' at each one.
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Length fields are multiplied by U.L and reinforcement fields by U.Dx, with areas by U.Dx
    ''' squared, before any rounding. For example, with U.L = 10, B = 0.35 becomes 3.5. With DoRound
    ''' it is then rounded to U.rL decimals.
    ''' </summary>
    Public Sub ModifyUnits_RetaingWall(ByRef R As RT_Wall, ByVal U As UnitConversion, ByVal DoRound As Boolean)

        Dim i As Integer
        Dim j As Integer

        'DIREZIONE I
        R.B = R.B * U.L
        R.H = R.H * U.L
        R.Th = R.Th * U.L
        R.Tk = R.Tk * U.L
        R.Ts = R.Ts * U.L
        R.TstemExtend = R.TstemExtend * U.L
        R.Tt = R.Tt * U.L
        R.Xh = R.Xh * U.L
        R.Xk = R.Xk * U.L
        R.Xs = R.Xs * U.L
        R.Xt = R.Xt * U.L
        R.Yk = R.Yk * U.L
        R.Ys = R.Ys * U.L
        R.AbutmentWidth = R.AbutmentWidth * U.L
        ' If x is Nothing, GetUpperBound throws and the Try skips the outline while the rest of
        ' the conversion goes on. y is indexed with x's bounds, so the two arrays are expected to
        ' have the same length.
        Try
            For i = 0 To R.x.GetUpperBound(0)
                R.x(i) = R.x(i) * U.L
                R.y(i) = R.y(i) * U.L
            Next
        Catch ex As Exception

        End Try
        'IN DIREZIONE X
        Try
            ' Areas scale with the square of the diameter factor. With Dx = 25.4, an Ast of 1
            ' becomes 645.16. An exception here stops the conversion of every later rebar set, but
            ' the load-line block below still runs.
            R.REB_Shrink.Ast = R.REB_Shrink.Ast * U.Dx ^ 2
            R.REB_Shrink.D = R.REB_Shrink.D * U.Dx
            R.REB_ShrinkS = R.REB_ShrinkS * U.Dx
            For i = 0 To R.RebarSets.Count - 1
                R.RebarSets(i).Ast = R.RebarSets(i).Ast * U.Dx ^ 2
                R.RebarSets(i).R.D = R.RebarSets(i).R.D * U.Dx
                R.RebarSets(i).R.Ast = R.RebarSets(i).R.Ast * U.Dx ^ 2
                R.RebarSets(i).Space = R.RebarSets(i).Space * U.Dx
                R.RebarSets(i).C = R.RebarSets(i).C * U.Dx
            Next
        Catch ex As Exception

        End Try
        Try

            ' Each load line's xp and yp point arrays are scaled together, using xp's bounds for
            ' both.
            For i = 0 To R.RL.GetUpperBound(0)
                For j = 0 To R.RL(i).xp.GetUpperBound(0)
                    R.RL(i).xp(j) = R.RL(i).xp(j) * U.L
                    R.RL(i).yp(j) = R.RL(i).yp(j) * U.L
                Next
            Next
        Catch ex As Exception

        End Try


        'direzione y
        R.Spass = R.Spass * U.L
        R.WidthH = R.WidthH * U.L
        R.Sact = R.Sact * U.L
        R.SpaceH = R.SpaceH * U.L

        R.Quay_TwallExternal = R.Quay_TwallExternal * U.L
        R.Quay_TwallInternal = R.Quay_TwallInternal * U.L
        R.Quay_Tceiling = R.Quay_Tceiling * U.L
        R.Quay_Tfloor = R.Quay_Tfloor * U.L
        R.h1_cap = R.h1_cap * U.L
        R.h2_cap = R.h2_cap * U.L
        R.L1_cap = R.L1_cap * U.L
        R.L2_cap = R.L2_cap * U.L
        R.Hcope = R.Hcope * U.L
        ' Rounding is applied only after scaling, so the stored values are rounded in the target
        ' units. The Quay_ fields are scaled above but are not rounded here.
        If DoRound = True Then
            R.B = Math.Round(R.B, U.rL)
            R.H = Math.Round(R.H, U.rL)
            R.Th = Math.Round(R.Th, U.rL)
            R.Tk = Math.Round(R.Tk, U.rL)
            R.Ts = Math.Round(R.Ts, U.rL)
            R.TstemExtend = Math.Round(R.TstemExtend, U.rL)
            R.Tt = Math.Round(R.Tt, U.rL)
            R.Xh = Math.Round(R.Xh, U.rL)
            R.Xk = Math.Round(R.Xk, U.rL)
            R.Xs = Math.Round(R.Xs, U.rL)
            R.Xt = Math.Round(R.Xt, U.rL)
            R.Yk = Math.Round(R.Yk, U.rL)
            R.Ys = Math.Round(R.Ys, U.rL)
            R.AbutmentWidth = Math.Round(R.AbutmentWidth, U.rL)
            R.Spass = Math.Round(R.Spass, U.rL)
            R.WidthH = Math.Round(R.WidthH, U.rL)
            R.Sact = Math.Round(R.Sact, U.rL)
            R.SpaceH = Math.Round(R.SpaceH, U.rL)
            R.h1_cap = Math.Round(R.h1_cap, U.rL)
            R.h2_cap = Math.Round(R.h2_cap, U.rL)
            R.L1_cap = Math.Round(R.L1_cap, U.rL)
            R.L2_cap = Math.Round(R.L2_cap, U.rL)
            R.Hcope = Math.Round(R.Hcope, U.rL)
            Try
                For i = 0 To R.x.GetUpperBound(0)
                    R.x(i) = Math.Round(R.x(i), U.rL)
                    R.y(i) = Math.Round(R.y(i), U.rL)
                Next
            Catch ex As Exception

            End Try
            ' Bar and spacing values use U.rDx decimals and areas use U.rA, so lengths, diameters
            ' and areas can each have their own precision.
            Try
                For i = 0 To R.RebarSets.Count - 1
                    R.RebarSets(i).Ast = Math.Round(R.RebarSets(i).Ast, U.rA)
                    R.RebarSets(i).R.D = Math.Round(R.REB(i).D, U.rDx)
                    R.RebarSets(i).R.Ast = Math.Round(R.RebarSets(i).R.Ast, U.rA)

                    R.RebarSets(i).C = Math.Round(R.REB_C(i), U.rDx)
                    R.RebarSets(i).Space = Math.Round(R.RebarSets(i).Space, U.rDx)

                Next
            Catch ex As Exception

            End Try
            Try
                For i = 0 To R.RL.GetUpperBound(0)
                    For j = 0 To R.RL(i).xp.GetUpperBound(0)
                        R.RL(i).xp(j) = Math.Round(R.RL(i).xp(j), U.rL)
                        R.RL(i).yp(j) = Math.Round(R.RL(i).yp(j), U.rL)
                    Next
                Next
            Catch ex As Exception

            End Try
        End If

        ' Infill zones and blocks convert themselves with the same factors and DoRound flag
        ' whether or not rounding ran above. These loops are outside any Try, so an exception in
        ' them reaches the caller.
        For Each mZ In R.InfillZones
            mZ.ModifyUnits(U, DoRound)
        Next
        For Each B In R.Blocks
            B.ModifyUnits(U, DoRound)
        Next
    End Sub
    ''' <summary>
    ''' S is redimensioned to nst+3 rows by 12 columns, and S_BC to nst+3 rows by 9 columns. Rows 2
    ''' to nst+2 map to stage indices 0 to nst. For example, nst = 3 gives a 6×12 S with stages 0 to
    ''' 3 in rows 2 to 5. Every results array and the stage list must hold at least nst+1 entries.
    ''' </summary>
    Public Sub RT_wall_GenerateResultTable(ByRef S As String(,), ByRef S_BC As String(,), ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef nst As Integer, ByRef R As RT_Wall)


        Dim count As Integer
        count = -1
        Dim i As Integer
        i = 0


        ReDim S(nst + 2, 12 - 1)
        S(0, 0) = " "
        S(0, 1) = "Nbase"
        S(0, 2) = "FXres"
        S(0, 3) = "FxDR"
        S(0, 4) = "MresTotal"
        S(0, 5) = "Mdr"
        S(0, 6) = "Mnet"
        S(0, 7) = "qmax"
        S(0, 8) = "FSrot"
        S(0, 9) = "FSpas"
        S(0, 10) = "Qu"
        S(0, 11) = "FSbear"
        i = 1
        Dim UF As String
        Dim UM As String
        ' Forces and moments are reported per unit length of wall, giving column units such as
        ' force/length.
        UF = MyI.UnitF & "/" & MyI.UnitL
        UM = MyI.UnitM & "/" & MyI.UnitL


        S(i, 0) = "Units"
        S(i, 1) = UF
        S(i, 2) = UF
        S(i, 3) = UF
        S(i, 4) = UM
        S(i, 5) = UM
        S(i, 6) = UM
        S(i, 7) = MyI.UnitS
        S(i, 8) = " "
        S(i, 9) = " "
        S(i, 10) = MyI.UnitS
        S(i, 11) = " "



        i = 0
        ' The bearing-capacity table uses the same row layout as S but has its own 9 columns.
        ' Eccentricity and width are plain lengths, and pressures and capacity use the stress
        ' unit.
        ReDim S_BC(nst + 2, 9 - 1)
        S_BC(0, 0) = " "
        S_BC(0, 1) = "Nbase"
        S_BC(0, 2) = "MresTotal"
        S_BC(0, 3) = "Mdr"
        S_BC(0, 4) = "B"
        S_BC(0, 5) = "eXX"
        S_BC(0, 6) = "qMax"
        S_BC(0, 7) = "Qu"
        S_BC(0, 8) = "FSbear"
        i = 1
        UF = MyI.UnitF & "/" & MyI.UnitL
        UM = MyI.UnitM & "/" & MyI.UnitL
        S_BC(i, 0) = "Units"
        S_BC(i, 1) = UF
        S_BC(i, 2) = UM
        S_BC(i, 3) = UM
        S_BC(i, 4) = MyI.UnitL
        S_BC(i, 5) = MyI.UnitL
        S_BC(i, 6) = MyI.UnitS
        S_BC(i, 7) = MyI.UnitS
        S_BC(i, 8) = " "

        Dim j As Integer
        For j = 2 To nst + 2
            count = count + 1
            ' Each row label is the stage index followed by the stage name. Numeric results are
            ' rounded to 3 decimals and then stored as strings through implicit conversion.
            S(j, 0) = count & ": " & DS.Staging(0).S(count).Name
            S(j, 1) = Math.Round(R.MyResults.Nbase(count), 3)
            S(j, 2) = Math.Round(R.MyResults.FXres(count), 3)
            S(j, 3) = Math.Round(R.MyResults.FxDR(count), 3)

            S(j, 4) = Math.Round(R.MyResults.MresTotal(count), 3)
            S(j, 5) = Math.Round(R.MyResults.Mdr(count), 3)
            S(j, 6) = Math.Round(R.MyResults.Mnet(count), 3)

            S(j, 7) = Math.Round(R.MyResults.qMax(count), 3)
            S(j, 8) = Math.Round(R.MyResults.FSrot(count), 3)
            S(j, 9) = Math.Round(R.MyResults.FSpas(count), 3)

            S(j, 10) = Math.Round(R.MyResults.Qu(count), 3)
            S(j, 11) = Math.Round(R.MyResults.FSbear(count), 3)

            S_BC(j, 0) = count & ": " & DS.Staging(0).S(count).Name
            S_BC(j, 1) = Math.Round(R.MyResults.Nbase_BC(count), 3)

            S_BC(j, 2) = Math.Round(R.MyResults.MresTotal_BC(count), 3)
            S_BC(j, 3) = Math.Round(R.MyResults.Mdr_BC(count), 3)

            S_BC(j, 4) = Math.Round(R.MyResults.B_BC(count), 3)
            S_BC(j, 5) = Math.Round(R.MyResults.eXX_BC(count), 3)

            S_BC(j, 6) = Math.Round(R.MyResults.qMax_BC(count), 3)

            S_BC(j, 7) = Math.Round(R.MyResults.Qu_BC(count), 3)
            S_BC(j, 8) = Math.Round(R.MyResults.FSbear_BC(count), 3)
        Next
    End Sub
    ''' <summary>
    ''' Builds both tables, then loads S into D1 and S_BC into D2. Columns 1 and up become grid
    ''' columns, and column 0 becomes the row header text.
    ''' </summary>
    Public Sub Rt_Wall_PassResultsToGrid(ByRef D1 As DataGridView, ByRef D2 As DataGridView, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef R As RT_Wall)

        Dim U As Integer
        Dim Sn As Integer
        Dim i As Integer
        Dim j As Integer
        Dim S(,) As String
        Dim S_BC(,) As String

        Sn = DS.GetNumberOfStages()
        ' A wide row-header width is set while rows are filled and reduced to 80 once filling is
        ' done.
        D1.RowHeadersWidth = 220
        D2.RowHeadersWidth = 220
        'METTE A POSTO
        Try
            ' If table generation throws, S and S_BC stay Nothing, so the loading blocks below
            ' fail at GetUpperBound and leave their grids without rows.
            RT_wall_GenerateResultTable(S, S_BC, MyI, DS, Sn, R)
        Catch ex As Exception

        End Try
        Try

            Dim j1 As Integer
            Dim i1 As Integer
            i1 = S.GetUpperBound(0)
            j1 = S.GetUpperBound(1)
            ' Grid column j-1 holds table column j, and table row 0 becomes the column headers.
            ' The index j-1 assumes D1 has no columns beforehand. For example, a 6×12 S gives 11
            ' columns and 5 rows, the first of which is the units row.
            For j = 1 To j1
                D1.Columns.Add("COL" & j, S(0, j))
                D1.Columns(j - 1).Width = 50

                D1.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            ' One buffer with a slot for each grid column is refilled for every table row before
            ' it is added.
            Dim obj(j1 - 1) As String
            For i = 1 To i1
                For j = 1 To j1
                    U = j - 1
                    obj(U) = S(i, j)

                Next
                D1.Rows.Add(obj)
                ' Grid row i-1 takes table row i, so the units row becomes the first grid row and
                ' its header reads "Units".
                D1.Rows(i - 1).HeaderCell.Value = S(i, 0)
            Next
        Catch ex As Exception

        End Try
        D1.RowHeadersWidth = 80
        D1.AllowUserToAddRows = False
        D1.AllowUserToDeleteRows = False
        D1.AllowUserToOrderColumns = False


        Try

            Dim j1 As Integer
            Dim i1 As Integer
            ' S_BC is loaded into D2 in the same way, and this block runs even if D1's block
            ' failed.
            i1 = S_BC.GetUpperBound(0)
            j1 = S_BC.GetUpperBound(1)
            For j = 1 To j1
                D2.Columns.Add("COL" & j, S_BC(0, j))
                D2.Columns(j - 1).Width = 50
                D2.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            Dim obj(j1 - 1) As String
            For i = 1 To i1

                For j = 1 To j1
                    U = j - 1
                    obj(U) = S_BC(i, j)

                Next
                D2.Rows.Add(obj)
                D2.Rows(i - 1).HeaderCell.Value = S_BC(i, 0)
            Next
        Catch ex As Exception

        End Try
        D2.RowHeadersWidth = 80
        D2.AllowUserToAddRows = False
        D2.AllowUserToDeleteRows = False
        D2.AllowUserToOrderColumns = False

    End Sub


    ''' <summary>
    ''' Returns a 9-row table with one column per stage. Column 0 holds quantity names, column 1
    ''' holds units and column j+2 holds stage j. For example, a 4-entry Mheel gives ncol = 3 and a
    ''' 9×6 table.
    ''' </summary>
    Public Function RT_Wall_GenerateHeelMresults_Heel(ByRef MyI As ProjectInformation, ByRef R As RT_Wall, ByRef DS As DesignSection) As String(,)

        RT_Wall_GenerateHeelMresults_Heel = Nothing
        ' Nothing is returned for PTS walls, for walls using user PTS, and when Mheel has a
        ' largest absolute value of zero, so callers must handle Nothing.
        If R.Type = wType.PTS Then Return Nothing
        If R.useUserPTS Then Return Nothing
        If Array_FindMaxABS(R.Mheel) = 0 Then Return Nothing
        Dim ncol As Integer
        ncol = R.Mheel.GetUpperBound(0)
        Dim S_Mheel(8, ncol + 2) As String


        Dim i As Integer
        i = 0

        S_Mheel(0, i) = "Stage"
        S_Mheel(1, i) = "Mheel"
        S_Mheel(2, i) = "MheelFact."
        S_Mheel(3, i) = "Mheel.Fact.NB" 'No Base



        S_Mheel(4, i) = "Mcap"

        S_Mheel(5, i) = "Vheel"
        S_Mheel(6, i) = "VheelFact."
        S_Mheel(7, i) = "Vheel.Fact.NB"

        S_Mheel(8, i) = "Vcap"

        i = i + 1

        S_Mheel(0, i) = "Stage"
        S_Mheel(1, i) = "(" & MyI.UnitM & "/" & MyI.UnitL & ")"
        ' All the moment rows share the moment-per-length unit string, and the shear rows use
        ' force per length.
        S_Mheel(2, i) = S_Mheel(1, i)
        S_Mheel(3, i) = S_Mheel(1, i)
        S_Mheel(4, i) = S_Mheel(1, i)

        S_Mheel(5, i) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"
        S_Mheel(6, i) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"
        S_Mheel(7, i) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"
        S_Mheel(8, i) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"


        Dim j As Integer
        For j = 0 To ncol
            i = i + 1
            S_Mheel(0, i) = DS.Staging(0).S(j).Name
            S_Mheel(1, i) = Math.Round(R.Mheel(j), MyI.RoundM)
            S_Mheel(2, i) = Math.Round(R.MheelFactored(j), MyI.RoundM)
            S_Mheel(3, i) = Math.Round(R.MheelFactoredNoBase(j), MyI.RoundM)
            ' Capacities get one more decimal than demands. Moments use RoundM and shears use
            ' RoundF+1.
            S_Mheel(4, i) = Math.Round(R.McapHeel(j), MyI.RoundM + 1)

            S_Mheel(5, i) = Math.Round(R.Vheel(j), MyI.RoundF + 1)
            S_Mheel(6, i) = Math.Round(R.VheelFactored(j), MyI.RoundF + 1)
            S_Mheel(7, i) = Math.Round(R.VheelFactoredNoBase(j), MyI.RoundF + 1)
            S_Mheel(8, i) = Math.Round(R.VcapHeel(j), MyI.RoundF + 1)


        Next

        Return S_Mheel
    End Function

    ''' <summary>
    ''' Builds the same 9-row layout as the per-stage heel table, but each column from column 2 on
    ''' is one wall rather than one stage.
    ''' </summary>
    Public Function RT_Wall_GenerateHeelMresults_Heel_AllStagesAllWalls(ByRef MyI As ProjectInformation, ByRef DS As DesignSection) As String(,)

        Dim i As Integer
        Dim M As RT_Wall
        Dim ncol As Integer
        ncol = -1


        Dim Wallindex As New List(Of Integer)
        ' The loop covers indices 0 through the value GetNumberOfWalls returns, and only walls
        ' flagged as using a retaining wall are examined.
        For i = 0 To DS.GetNumberOfWalls()
            If DS.UseRT_Wall(i) Then
                M = DS.Staging(i).RT_Wal
                ' A single PTS or user-PTS wall makes the whole summary Nothing instead of only
                ' leaving that wall out. Walls whose heel moments are all zero are simply left
                ' out.
                If M.Type = wType.PTS Then Return Nothing
                If M.useUserPTS Then Return Nothing
                If Array_FindMaxABS(M.Mheel) > 0 Then Wallindex.Add(i)
            End If
        Next
        If Wallindex.Count = 0 Then Return Nothing

        ncol = Wallindex.Count - 1
        Dim S_Mheel(8, ncol + 2) As String


        Dim count As Integer
        count = 0

        S_Mheel(0, count) = "Stage"
        S_Mheel(1, count) = "Mheel"
        S_Mheel(2, count) = "MheelFact."
        S_Mheel(3, count) = "Mheel.Fact.NB" 'No Base

        S_Mheel(4, count) = "Mcap"


        S_Mheel(5, count) = "Vheel"
        S_Mheel(6, count) = "VheelFact."
        S_Mheel(7, count) = "Vheel.Fact.NB"

        S_Mheel(8, count) = "Vcap"

        count = count + 1

        S_Mheel(0, count) = "Stage"
        S_Mheel(1, count) = "(" & MyI.UnitM & "/" & MyI.UnitL & ")"
        S_Mheel(2, count) = S_Mheel(1, count)
        S_Mheel(3, count) = S_Mheel(1, count)
        S_Mheel(4, count) = "(" & MyI.UnitM & "/" & MyI.UnitL & ")"

        S_Mheel(5, count) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"
        S_Mheel(6, count) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"
        S_Mheel(7, count) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"
        S_Mheel(8, count) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"

        For Each i In Wallindex
            count = count + 1
            M = DS.Staging(i).RT_Wal
            S_Mheel(0, count) = DS.Staging(i).MyWall.Name
            ' Each cell applies Array_FindMaxABS to the wall's per-stage array, so a column
            ' reports one value per quantity across all stages. Each column is labelled with the
            ' wall name.
            S_Mheel(1, count) = Math.Round(Mod_Math.Array_FindMaxABS(M.Mheel), MyI.RoundM)
            S_Mheel(2, count) = Math.Round(Mod_Math.Array_FindMaxABS(M.MheelFactored), MyI.RoundM)
            S_Mheel(3, count) = Math.Round(Mod_Math.Array_FindMaxABS(M.MheelFactoredNoBase), MyI.RoundM)

            S_Mheel(4, count) = Math.Round(Mod_Math.Array_FindMaxABS(M.McapHeel), MyI.RoundM + 1)

            S_Mheel(5, count) = Math.Round(Mod_Math.Array_FindMaxABS(M.Vheel), MyI.RoundF + 1)
            S_Mheel(6, count) = Math.Round(Mod_Math.Array_FindMaxABS(M.VheelFactored), MyI.RoundF + 1)
            S_Mheel(7, count) = Math.Round(Mod_Math.Array_FindMaxABS(M.VheelFactoredNoBase), MyI.RoundF + 1)
            S_Mheel(8, count) = Math.Round(Mod_Math.Array_FindMaxABS(M.VcapHeel), MyI.RoundF + 1)


        Next

        Return S_Mheel
    End Function

    ''' <summary>
    ''' For each result elevation, this finds the wall's horizontal extent, builds soil columns just
    ''' outside it on each side and recomputes the total and effective vertical stress for stage
    ''' MyN.
    ''' </summary>
    Public Sub RT_Wall_RecalSVE_BaseCustomLine(ByRef R As RT_Wall,
                                           ByRef MyW As WallResults, ByRef MySoils As List(Of Soil), ByRef MyN As Integer,
                                           ByRef ST As Stage, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)

        Dim i As Integer
        Dim elR As Double
        Dim elL As Double
        Dim MYBL As Boring
        Dim MYBR As Boring

        Dim YwaterL As Double
        Dim YwaterR As Double
        Dim iW As Integer

        ' Water levels are taken once before the loop: the left one at the wall instance's X and
        ' the right one at the first right-surface point. Every elevation reuses them.
        YwaterL = Water_EL(MyN, MyWinst.X, DS, iW, DS.Staging(0).S(MyN))
        YwaterR = Water_EL(MyN, ST.SurfaceR(0).X, DS, iW, DS.Staging(0).S(MyN))

        Dim yl As Double
        Dim yr As Double

        ' The left ground level is the last point of SurfaceL and the right ground level is the
        ' first point of SurfaceR. These are the points nearest the wall, and they are passed as
        ' surface elevations when the borings are built.
        yl = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        yr = ST.SurfaceR(0).Y

        For i = 0 To MyW.RES.EL.GetUpperBound(0)

            Find_RT_Xlimits_AtEL(R, MyW.RES.EL(i), elL, elR)
            ' Both limits are moved outward by 0.01 in the current length units, so the borings
            ' are generated just beyond the limits that were found.
            elL = elL - 0.01
            elR = elR + 0.01

            ' Fresh borings are created at each elevation, so no layer data carries over from the
            ' previous elevation.
            MYBL = New Boring(False, False)

            MYBR = New Boring(False, False)

            Dim mySurface As New SurfaceLine
            mySurface.GenerateEquivalentBoringAtX_SpecificEL(MyN, elL, DS, MYBL, MySoils, yl)
            mySurface.GenerateEquivalentBoringAtX_SpecificEL(MyN, elR, DS, MYBR, MySoils, yr)

            MyW.SvTL(i, MyN) = SVE_BASE(MyN, elL, MyW.RES.EL(i), YwaterL, 0, ST, MYBL, MyWinst, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True, P3)
            ' Effective stress is total stress minus the water pressure stored at the same index.
            ' WpresL and WpresR must therefore already be filled for stage MyN.
            MyW.SvL(i, MyN) = MyW.SvTL(i, MyN) - MyW.WpresL(i, MyN)
            MyW.SvTR(i, MyN) = SVE_BASE(MyN, elR, MyW.RES.EL(i), YwaterR, 0, ST, MYBR, MyWinst, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True, P3)
            MyW.SvR(i, MyN) = MyW.SvTR(i, MyN) - MyW.WpresR(i, MyN)
        Next

    End Sub

End Module
