' Builds the per-stage cost tables for excavation and retaining walls as two-dimensional string
' grids indexed (column, row), then passes the wall grid to DrawTable. Each Prepare routine sizes
' the grid itself, writes the column headings in row 0 and the unit/currency captions in row 1,
' and fills one row per cost item from the StageCost values. It ends with a totals row. Numbers
' come from Math.Round and are stored as text through implicit conversion. Unit labels depend only
' on MyI.UnitSystem, and the currency label comes from C.CUR.DES.
Partial Module MOD_COST

    ''' <summary>
    ''' Fills S with a 7-column excavation cost table for stage MyN: item, unit, quantity, material,
    ''' labor, stage total and cumulative cost. The cumulative column reads the SC fields ending in
    ''' T, while the stage columns read the plain fields. S is replaced, so any array the caller
    ''' passes in is discarded.
    ''' </summary>
    Public Sub Cost_PrepareExcavationCostTable(ByRef S(,) As String, ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef MyI As ProjectInformation)
        Dim L As Integer
        ' Columns 0 to 6 and rows 0 to 8 match exactly the two heading rows, the six item rows and
        ' the totals row written below.
        ReDim S(6, 8)

        Dim sUM As String
        ' A value of 1 selects imperial volume labels; every other value, including 0 or an unset
        ' one, falls back to cubic metres.
        Select Case MyI.UnitSystem
            Case 1 'IMPERIAL
                sUM = "C.Y."
            Case Else
                sUM = "m3"
        End Select

        Dim TITLE As String = "Excavation Costs Stage " & MyN

        ' Row 0 holds the column headings; each item's cells sit at S(column, L) with L as the
        ' row.
        S(0, 0) = "Item"
        S(1, 0) = "Unit"
        S(2, 0) = "Quantity"
        S(3, 0) = "Material"
        S(4, 0) = "Labor"
        S(5, 0) = "Total Stage"
        S(6, 0) = "Cumulative Cost"

        ' Row 1 gives the unit captions under the headings; the four cost columns all show the
        ' same currency designation.
        L = 1
        S(0, L) = "Description"
        S(1, L) = " - "
        S(2, L) = " "
        S(3, L) = "Cost (" & C.CUR.DES & ")"
        S(4, L) = "Cost (" & C.CUR.DES & ")"
        S(5, L) = "Cost (" & C.CUR.DES & ")"
        S(6, L) = "Cost (" & C.CUR.DES & ")"

        ' Rows with no material component put " - " in the material column and repeat the labor
        ' cost as the stage total.
        L = 2
        S(0, L) = "Excavated Soil"
        S(1, L) = sUM
        ' Math.Round with one digit returns a Double that is converted to text on assignment, so
        ' 152.347 becomes "152.3". Midpoints round to even, so 2.25 becomes "2.2".
        S(2, L) = Math.Round(SC.Vexc_Soil, 1)
        S(3, L) = " - "
        S(4, L) = Math.Round(SC.Cexc_Soil, 1)
        S(5, L) = Math.Round(SC.Cexc_Soil, 1)
        S(6, L) = Math.Round(SC.Cexc_SoilT, 1)


        L = 3
        S(0, L) = "Excavated Rock"
        S(1, L) = sUM
        S(2, L) = Math.Round(SC.Vexc_Rock, 1)
        S(3, L) = " - "
        S(4, L) = Math.Round(SC.Cexc_Rock, 1)
        S(5, L) = Math.Round(SC.Cexc_Rock, 1)
        S(6, L) = Math.Round(SC.Cexc_RockT, 1)

        ' Backfilling is the only excavation item with a separate material cost; its stage total
        ' comes from its own SC field rather than being added here.
        L = 4
        S(0, L) = "Backilling Soil"
        S(1, L) = sUM
        S(2, L) = Math.Round(SC.Vexc_Back, 1)
        S(3, L) = Math.Round(SC.Cexc_BackM, 1)
        S(4, L) = Math.Round(SC.Cexc_BackI, 1)
        S(5, L) = Math.Round(SC.Cexc_Back, 1)
        S(6, L) = Math.Round(SC.Cexc_BackT, 1)

        L = 5
        S(0, L) = "Soil Compaction"
        S(1, L) = sUM
        S(2, L) = Math.Round(SC.Vexc_Comp, 1)
        S(3, L) = " - "
        S(4, L) = Math.Round(SC.Cexc_Comp, 1)
        S(5, L) = Math.Round(SC.Cexc_Comp, 1)
        S(6, L) = Math.Round(SC.Cexc_CompT, 1)


        L = 6
        S(0, L) = "Add. Cost for Contaminated Soil"
        S(1, L) = sUM
        S(2, L) = Math.Round(SC.Vexc_Cont, 1)
        S(3, L) = " - "
        S(4, L) = Math.Round(SC.Cexc_Cont, 1)
        S(5, L) = Math.Round(SC.Cexc_Cont, 1)
        S(6, L) = Math.Round(SC.Cexc_ContT, 1)

        L = 7
        S(0, L) = "Hauling Costs"
        S(1, L) = sUM
        S(2, L) = Math.Round(SC.Vexc_Haul, 1)
        S(3, L) = " - "
        S(4, L) = Math.Round(SC.Cexc_Haul, 1)
        S(5, L) = Math.Round(SC.Cexc_Haul, 1)
        S(6, L) = Math.Round(SC.Cexc_HaulT, 1)

        ' L goes from 7 to 8 here, the last row allowed by the ReDim above, so adding another item
        ' row first would overflow the array.
        L += 1
        S(0, L) = "Total Cost"
        S(1, L) = " - "
        S(2, L) = " - "
        S(3, L) = " - "
        S(4, L) = " - "
        S(5, L) = Math.Round(SC.Cexc, 1)
        S(6, L) = Math.Round(SC.CexcT, 1)

    End Sub

    ''' <summary>
    ''' Builds the wall cost grid for stage MyN and draws it at the origin (MyXo, MyYo) on target,
    ''' passing the title built from the stage number.
    ''' </summary>
    Public Sub Draw_WallCostTable(ByRef target As Object, ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef MyW As Wall, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyI As ProjectInformation)
        Dim S(,) As String
        Dim TITLE As String = "Wall Costs Stage " & MyN
        ' S must be filled and trimmed before DrawTable receives it, so the drawn table has
        ' exactly as many rows as this stage's wall type produces.
        Cost_PrepareWallCostTable(S, MyN, SC, C, MyW, MyI)
        Call DrawTable(target, MyXo, MyYo, S, True, TITLE, 10)
    End Sub

    ''' <summary>
    ''' Fills S with a 6-column wall cost table: item, unit, quantity, material, installation and
    ''' total. The item rows written depend on MyW.WallType, and on C.C_WALL.SP_Type for type 0. The
    ''' grid is trimmed at the end to the rows actually used.
    ''' </summary>
    Public Sub Cost_PrepareWallCostTable(ByRef S(,) As String, ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef MyW As Wall, ByRef MyI As ProjectInformation)
        Dim L As Integer
        ' Eleven rows are reserved up front. The largest case, wall type 4 or 5, uses only rows 0
        ' to 6, and the spare rows are removed by the ReDim Preserve at the end.
        ReDim S(5, 10)

        Dim sSURFACE, sUM, sL, SW As String
        ' As in the excavation table, 1 means imperial and anything else metric; the weight unit
        ' is "Tons" in both systems.
        Select Case MyI.UnitSystem
            Case 1 'IMPERIAL
                sSURFACE = "ft2"
                sUM = "C.Y."
                sL = "ft"
                SW = "Tons"
            Case Else
                sSURFACE = "m2"
                sUM = "m3"
                sL = "m"
                SW = "Tons"
        End Select


        S(0, 0) = "Item"
        S(1, 0) = "Unit"
        S(2, 0) = "Quantity"
        S(3, 0) = "Material"
        S(4, 0) = "Installation"
        S(5, 0) = "Total"

        L = 1
        S(0, L) = "Description"
        S(1, L) = " - "
        S(2, L) = " "
        S(3, L) = "Cost (" & C.CUR.DES & ")"
        S(4, L) = "Cost (" & C.CUR.DES & ")"
        S(5, L) = "Cost (" & C.CUR.DES & ")"

        ' Each case advances L before writing its row. A WallType outside 0 to 5 adds no item
        ' rows, so the totals land in row 2.
        Select Case MyW.WallType
            Case 0 'DIAPHRAGMA BERLINESE
                L += 1
                S(0, L) = "Soldier piles"
                ' Any exception while reading the beam description is swallowed, leaving the label
                ' as "Soldier piles" without it.
                Try
                    S(0, L) = S(0, L) & MyW.Beam.DES
                Catch ex As Exception

                End Try

                ' This is separate from the block above, so the total length is still appended
                ' even when the beam description could not be read.
                Try
                    S(0, L) = S(0, L) & " Total Length= " & Math.Round(SC.Qwall_Steel_L, 2) & " " & sL
                Catch ex As Exception

                End Try

                S(1, L) = SW
                S(2, L) = Math.Round(SC.Qwall_Steel_W, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Steel, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Steel, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Steel + SC.Cwall_INST_Steel, 1)

                L += 1
                S(0, L) = "Lagging"
                S(1, L) = sSURFACE
                S(2, L) = Math.Round(SC.Qwall_Lagging_A, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Lagging, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Lagging, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Lagging + SC.Cwall_INST_Lagging, 1)


                ' The concrete row is added only for SP_Type 1. For any other SP_Type this wall
                ' type yields two item rows, and the totals fall on row 4.
                If C.C_WALL.SP_Type = 1 Then 'DRILLED PIERS
                    L += 1
                    S(0, L) = "Drilled Piles/Concrete"
                    S(1, L) = sUM
                    S(2, L) = Math.Round(SC.Qwall_Conc_V, 1)
                    S(3, L) = Math.Round(SC.Cwall_MAT_Conc, 1)
                    ' No installation figure is shown for concrete, yet the total cell below still
                    ' adds Cwall_INST_Conc to the material cost.
                    S(4, L) = " - "
                    S(5, L) = Math.Round(SC.Cwall_MAT_Conc + SC.Cwall_INST_Conc, 1)
                End If

            Case 1 'PALANCOLATA
                L += 1
                S(0, L) = "Sheet Pile"
                S(1, L) = SW
                S(2, L) = Math.Round(SC.Qwall_Sheet_W, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Sheet, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Sheet, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Sheet + SC.Cwall_INST_Sheet, 1)


            Case 2 'SECANT PILES
                L += 1
                S(0, L) = "Secant Piles "
                Try
                    S(0, L) = S(0, L) & MyW.Beam.DES
                Catch ex As Exception

                End Try

                Try
                    S(0, L) = S(0, L) & " Total Length= " & Math.Round(SC.Qwall_Steel_L, 2) & " " & sL
                Catch ex As Exception

                End Try

                S(1, L) = SW
                S(2, L) = Math.Round(SC.Qwall_Steel_L, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Steel, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Steel, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Steel + SC.Cwall_INST_Steel, 1)

                L += 1
                S(0, L) = "Concrete"
                S(1, L) = sUM
                S(2, L) = Math.Round(SC.Qwall_Conc_V, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Conc, 1)
                S(4, L) = " - "
                S(5, L) = Math.Round(SC.Cwall_MAT_Conc + SC.Cwall_INST_Conc, 1)

            Case 3 'MICRO PILES
                L += 1
                S(0, L) = "Secant Piles "
                Try
                    S(0, L) = S(0, L) & MyW.Beam.DES
                Catch ex As Exception

                End Try

                Try
                    S(0, L) = S(0, L) & " Total Length= " & Math.Round(SC.Qwall_Steel_L, 2) & " " & sL
                Catch ex As Exception

                End Try

                S(1, L) = SW
                S(2, L) = Math.Round(SC.Qwall_Steel_L, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Steel, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Steel, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Steel + SC.Cwall_INST_Steel, 1)

                L += 1
                S(0, L) = "Concrete"
                S(1, L) = sUM
                S(2, L) = Math.Round(SC.Qwall_Conc_V, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Conc, 1)
                S(4, L) = " - "
                S(5, L) = Math.Round(SC.Cwall_MAT_Conc + SC.Cwall_INST_Conc, 1)

            Case 4 'NAILED WALL
                L += 1
                S(0, L) = "Steel Reinforcement"
                S(1, L) = SW
                S(2, L) = Math.Round(SC.Qwall_Rebar_W, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Rebar, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Rebar, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Rebar + SC.Cwall_INST_Rebar, 1)

                L += 1
                S(0, L) = "Trenching in Soil"
                S(1, L) = sUM
                S(2, L) = Math.Round(SC.Qwall_Tremie_Vsoil, 1)
                S(3, L) = " - "
                ' Without a digits argument Math.Round gives a whole number, so 1234.6 is written
                ' as "1235".
                S(4, L) = Math.Round(SC.Cwall_INST_TrenchSoil)
                S(5, L) = Math.Round(SC.Cwall_INST_TrenchSoil)

                L += 1
                S(0, L) = "Trenching in Rock"
                S(1, L) = sUM
                S(2, L) = Math.Round(SC.Qwall_Tremie_Vrock, 1)
                S(3, L) = " - "
                S(4, L) = Math.Round(SC.Cwall_INST_TrenchRock)
                S(5, L) = Math.Round(SC.Cwall_INST_TrenchRock)

                L += 1
                S(0, L) = "Concrete Tremie Costs"
                S(1, L) = sUM
                S(2, L) = Math.Round(SC.Qwall_Tremie_V, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Tremie, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Tremie, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Tremie + SC.Cwall_INST_Tremie, 1)

            Case 5 'ANCORED WAll
                L += 1
                S(0, L) = "Soldier Piles "
                Try
                    S(0, L) = S(0, L) & MyW.Beam.DES
                Catch ex As Exception

                End Try

                Try
                    S(0, L) = S(0, L) & " Total Length= " & Math.Round(SC.Qwall_Steel_L, 2) & " " & sL
                Catch ex As Exception

                End Try

                S(1, L) = SW
                S(2, L) = Math.Round(SC.Qwall_Steel_L, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Steel, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Steel, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Steel + SC.Cwall_INST_Steel, 1)

                L += 1
                S(0, L) = "Trenching in Soil"
                S(1, L) = sUM
                S(2, L) = Math.Round(SC.Qwall_Tremie_Vsoil, 1)
                S(3, L) = " - "
                S(4, L) = Math.Round(SC.Cwall_INST_TrenchSoil)
                S(5, L) = Math.Round(SC.Cwall_INST_TrenchSoil)

                L += 1
                S(0, L) = "Trenching in Rock"
                S(1, L) = sUM
                S(2, L) = Math.Round(SC.Qwall_Tremie_Vrock, 1)
                S(3, L) = " - "
                S(4, L) = Math.Round(SC.Cwall_INST_TrenchRock)
                S(5, L) = Math.Round(SC.Cwall_INST_TrenchRock)


                L += 1
                S(0, L) = "Concrete Tremie Costs"
                S(1, L) = sUM
                S(2, L) = Math.Round(SC.Qwall_Tremie_V, 1)
                S(3, L) = Math.Round(SC.Cwall_MAT_Tremie, 1)
                S(4, L) = Math.Round(SC.Cwall_INST_Tremie, 1)
                S(5, L) = Math.Round(SC.Cwall_MAT_Tremie + SC.Cwall_INST_Tremie, 1)

        End Select

        ' This totals row takes its figures straight from SC's aggregate fields and does not
        ' re-add the item rows above.
        L += 1
        S(0, L) = "Total Wall Costs"
        S(1, L) = " - "
        S(2, L) = " - "
        S(3, L) = Math.Round(SC.Cwall_MAT)
        S(4, L) = Math.Round(SC.Cwall_INST, 1)
        S(5, L) = Math.Round(SC.Cwall, 1)

        ' Only the last dimension changes, which Preserve allows, so the filled cells are kept.
        ' For a sheet pile wall L is 3 here, and S becomes 6 columns by 4 rows.
        ReDim Preserve S(5, L)

    End Sub

End Module
