' Estimates construction cost stage by stage for a 3D deep-excavation project and writes the
' results into DataGridView tables. COST3D_MODEL holds one StageCost per stage in MyCost, a
' calculated flag and two depth-factor tables that are saved to XML. Its Pass_ methods clear a
' grid, build a two-dimensional string table (labels plus one slot per stage) and hand it to
' GenerateGridFromString. COST3D_Calculator fills MyCost. For each stage it gathers quantities for
' walls, walers, struts, tiebacks and excavation, turns them into costs with installation and
' material multipliers, keeps running excavation totals and finally adds tunnel cost. The
' calculator reads its depth factors from the module-level Cost3D instance, and the grid writers
' need MyCost to be sized by a calculation first.
Imports System.Xml
Imports MitaRen

Module MOD_COST3D
    ''' <summary>
    ''' Shared model instance. CalculateStrutsCost, CostCalc_Slabs and CostCalc_BasementWalls read
    ''' SlabDepthFactors and StrutDepthFactors from this object by name, not from the COST3D_MODEL
    ''' passed to Calculate3Dcosts, so factor edits must be made here to take effect.
    ''' </summary>
    Public Cost3D As New COST3D_MODEL

#Region "COST3D_MODEL"
    ''' <summary>
    ''' Stores per-stage cost results and the optional depth-factor tables, and formats those
    ''' results as string tables for the cost grids. Every table writer loops over MyCost from 0 to
    ''' its upper bound, so the array index is the stage number.
    ''' </summary>
    Public Class COST3D_MODEL
        ''' <summary>
        ''' One entry per stage, index 0 to the highest stage index. Calculate3Dcosts redimensions
        ''' it to MaxNoOfStages + 1 entries, so results from a previous calculation are discarded on
        ''' each run.
        ''' </summary>
        Public MyCost() As StageCost
        ''' <summary>
        ''' Set False at the start of Calculate3Dcosts and True only after every stage and the
        ''' tunnel pass have finished without reaching the error label. The excavation table prints
        ''' "N/C" for every stage while this is False.
        ''' </summary>
        Public IsCalculated As Boolean

        'ADVANCED
        Public SlabDepthFactors As New SizeFactor
        ''' <summary>
        ''' When its Use flag is True, each active strut's installation cost is multiplied by
        ''' ReturnValue(strut depth below ground). Material cost is not affected.
        ''' </summary>
        Public StrutDepthFactors As New SizeFactor

        ''' <summary>
        ''' Refreshes all six cost grids in one call, with long descriptions for the summary, wall,
        ''' excavation and waler tables. Each Pass_ call traps its own errors, so a failure in one
        ''' grid does not stop the others.
        ''' </summary>
        Public Sub Pass_AllCostTables(ByRef Dsum As DataGridView, ByRef Dwall As DataGridView, ByRef Dsup As DataGridView, ByRef Dwales As DataGridView, ByRef Dwater As DataGridView, ByRef Dexc As DataGridView, ByRef P3 As Project3D_Deep)
            Pass_Cost_SummaryToGrid(Dsum, False, P3)
            Pass_Cost_WallSummaryToGrid(Dwall, False, P3)
            Pass_Cost_SupportsToGrid(Dsup, P3)
            Pass_Cost_DewateringSummaryToGrid(Dwater, P3)
            Pass_Cost_ExcavationToGrid(Dexc, False, P3)
            Pass_Cost_WalerBeamsGrid(Dwales, False, P3)
        End Sub

        ''' <summary>
        ''' Chooses the summary layout with an extra tunnel row when the project has any utility
        ''' networks. The currency label comes from the first entry of P3.DEEP_COST, while the
        ''' numbers come from MyCost.
        ''' </summary>
        Public Sub Pass_Cost_SummaryToGrid(ByRef D As DataGridView, ByRef UseShortDES As Boolean, ByRef P3 As Project3D_Deep)
            ' Any error, for example MyCost not yet sized, skips the failing statement and goes
            ' on, so the grid may be left empty or partly filled instead of raising.
            On Error Resume Next
            ' Rows and columns are both cleared because GenerateGridFromString rebuilds the grid
            ' from the table's own shape, and a table of a different size must not inherit old
            ' columns.
            D.Rows.Clear()
            D.Columns.Clear()
            Dim CSUM(,) As String
            If P3.UtilityNetworks.Count = 0 Then
                Cost_PrepareSummaryTable(CSUM, P3.DEEP_COST(0), UseShortDES, P3.GeneralInfo)
            Else
                Cost_PrepareSummaryTableWithTunnels(CSUM, P3.DEEP_COST(0), UseShortDES, P3.GeneralInfo)
            End If
            Call GenerateGridFromString(D, CSUM, True)
        End Sub
        ''' <summary>
        ''' Builds the detailed wall-quantity table, which has two header slots (name and unit)
        ''' before the stage data, then widens the row headers so the long item names fit.
        ''' </summary>
        Public Sub Pass_Cost_WallSummaryToGrid(ByRef D As DataGridView, ByRef UseShortDES As Boolean, ByRef P3 As Project3D_Deep)
            On Error Resume Next
            D.Rows.Clear()
            D.Columns.Clear()
            Dim nU As Integer = MyCost.GetUpperBound(0)
            Dim CSUM(,) As String
            Cost_PrepareWallCostTableDetailed(CSUM, P3.DEEP_COST(0), P3.GeneralInfo, UseShortDES)
            Call GenerateGridFromString(D, CSUM, True)
            D.RowHeadersWidth = 200
        End Sub
        Public Sub Pass_Cost_SupportsToGrid(ByRef D As DataGridView, ByRef P3 As Project3D_Deep)
            On Error Resume Next
            D.Rows.Clear()
            D.Columns.Clear()
            Dim CSUM(,) As String
            ' Only the last stage index and its StageCost are passed, so the supports table shows
            ' the final-stage figures and not one column per stage.
            Dim j As Integer = MyCost.GetUpperBound(0)
            Cost_PrepareSupportCostTable(CSUM, j, MyCost(j), P3.DEEP_COST(0), P3.GeneralInfo)
            Call GenerateGridFromString(D, CSUM, True)
            D.RowHeadersWidth = 200
        End Sub
        ''' <summary>
        ''' Builds the excavation table, which includes a final Totals slot after the stage columns.
        ''' </summary>
        Public Sub Pass_Cost_ExcavationToGrid(ByRef D As DataGridView, ByVal OptShortDes As Boolean, ByRef P3 As Project3D_Deep)
            On Error Resume Next
            D.Rows.Clear()
            D.Columns.Clear()
            Dim nU As Integer = MyCost.GetUpperBound(0)
            Dim CSUM(,) As String
            Cost_PrepareExcavationCostTableAllStages(CSUM, P3.DEEP_COST(0), P3.GeneralInfo, OptShortDes)
            Call GenerateGridFromString(D, CSUM, True)
        End Sub
        Public Sub Pass_Cost_DewateringSummaryToGrid(ByRef D As DataGridView, ByRef P3 As Project3D_Deep)
            On Error Resume Next
            D.Rows.Clear()
            D.Columns.Clear()
            Dim CSUM(,) As String
            ' Like the supports table, the dewatering table is built from the last stage only.
            Dim j As Integer = MyCost.GetUpperBound(0)
            Cost_PrepareDewaterCostTable(CSUM, j, MyCost(j), P3.DEEP_COST(0), P3.GeneralInfo)
            Call GenerateGridFromString(D, CSUM, True)
            D.RowHeadersWidth = 200
        End Sub
        ''' <summary>
        ''' Builds the waler table with a name row and a unit row ahead of the stage data.
        ''' </summary>
        Public Sub Pass_Cost_WalerBeamsGrid(ByRef D As DataGridView, ByVal OptShortDes As Boolean, ByRef P3 As Project3D_Deep)
            On Error Resume Next
            D.Rows.Clear()
            D.Columns.Clear()
            Dim CSUM(,) As String
            Cost_PrepareWalerCostTableAllStages(CSUM, P3.DEEP_COST(0), P3.GeneralInfo, OptShortDes)
            Call GenerateGridFromString(D, CSUM, True)
        End Sub

#Region "WRITE cost tables"


        ''' <summary>
        ''' Fills S with 10 label slots (first index 0 to 9) by n + 2 stage slots (second index).
        ''' Slot 0 of the second index holds the labels and stage i goes to slot i + 1. Example:
        ''' three stages (n = 2) give S(9, 3), with stage 2 in S(x, 3). Cost values are rounded to
        ''' whole units and the cost index to one decimal.
        ''' </summary>
        Public Sub Cost_PrepareSummaryTable(ByRef S(,) As String, ByRef C As COST, ByRef UseShortDES As Boolean, ByRef MyI As ProjectInformation)
            Dim n As Integer = MyCost.GetUpperBound(0)
            Dim i As Integer
            Dim Nj As Integer
            ReDim S(9, n + 1)
            S(0, 0) = "Stage"
            ' The short descriptions are for narrow grids. Both branches fill the same ten label
            ' slots, so the data layout does not change.
            If UseShortDES = False Then
                S(1, 0) = "Total cost " & C.CUR.DES
                S(2, 0) = "Wall cost " & C.CUR.DES
                S(3, 0) = "Tieback cost " & C.CUR.DES
                S(4, 0) = "Strut cost " & C.CUR.DES
                S(5, 0) = "Slab cost " & C.CUR.DES
                S(6, 0) = "Wale cost " & C.CUR.DES
                S(7, 0) = "Excavation cost " & C.CUR.DES
                S(8, 0) = "Dewatering cost " & C.CUR.DES
                S(9, 0) = "Cost index " & C.CUR.DES & "/" & MyI.UnitL & "2"
            Else
                S(1, 0) = "Total " & C.CUR.DES
                S(2, 0) = "Wall " & C.CUR.DES
                S(3, 0) = "Tiebacks " & C.CUR.DES
                S(4, 0) = "Struts " & C.CUR.DES
                S(5, 0) = "Slab " & C.CUR.DES
                S(6, 0) = "Walers " & C.CUR.DES
                S(7, 0) = "Excavate " & C.CUR.DES
                S(8, 0) = "Dewater" & C.CUR.DES
                S(9, 0) = C.CUR.DES & "/" & MyI.UnitL & "2"
            End If
            For i = 0 To n
                Nj = i + 1
                S(0, Nj) = "Stage " & i
                ' C_Total already includes the stage's tunnel cost, which Calculate3Dcosts adds
                ' after all stages are computed.
                S(1, Nj) = CStr(Math.Round(MyCost(i).C_Total, 0))
                S(2, Nj) = CStr(Math.Round(MyCost(i).Cwall, 0))
                S(3, Nj) = CStr(Math.Round(MyCost(i).Ctb, 0))
                S(4, Nj) = CStr(Math.Round(MyCost(i).Cstruts, 0))
                S(5, Nj) = CStr(Math.Round(MyCost(i).Cslabs, 0))
                S(6, Nj) = CStr(Math.Round(MyCost(i).Cwales, 0))
                S(7, Nj) = CStr(Math.Round(MyCost(i).CexcT, 0))
                S(8, Nj) = CStr(Math.Round(MyCost(i).Cwtr_T, 0))
                ' C_TotalPerExcA is set before tunnel cost is added to C_Total, so this index
                ' reflects the stage cost without tunnels.
                S(9, Nj) = CStr(Math.Round(MyCost(i).C_TotalPerExcA, 1)) & "/" & MyI.UnitL & "^2"
            Next
        End Sub
        ''' <summary>
        ''' Same layout as Cost_PrepareSummaryTable with a tunnel-cost entry at index 2, which
        ''' shifts every later item down by one. The array therefore has 11 label slots.
        ''' </summary>
        Public Sub Cost_PrepareSummaryTableWithTunnels(ByRef S(,) As String, ByRef C As COST, ByRef UseShortDES As Boolean, ByRef MyI As ProjectInformation)
            Dim n As Integer = MyCost.GetUpperBound(0)
            Dim i As Integer
            Dim Nj As Integer
            ReDim S(10, n + 1)
            S(0, 0) = "Stage"
            If UseShortDES = False Then
                S(1, 0) = "Total cost " & C.CUR.DES
                S(2, 0) = "Tunnel cost " & C.CUR.DES
                S(3, 0) = "Wall cost " & C.CUR.DES
                S(4, 0) = "Tieback cost " & C.CUR.DES
                S(5, 0) = "Strut cost " & C.CUR.DES
                S(6, 0) = "Slab cost " & C.CUR.DES
                S(7, 0) = "Wale cost " & C.CUR.DES
                S(8, 0) = "Excavation cost " & C.CUR.DES
                S(9, 0) = "Dewatering cost " & C.CUR.DES
                S(10, 0) = "SOE Cost" & C.CUR.DES & "/" & MyI.UnitL & "2"
            Else
                S(1, 0) = "Total " & C.CUR.DES
                S(2, 0) = "Tunnels " & C.CUR.DES
                S(3, 0) = "Wall " & C.CUR.DES
                S(4, 0) = "Tiebacks " & C.CUR.DES
                S(5, 0) = "Struts " & C.CUR.DES
                S(6, 0) = "Slab " & C.CUR.DES
                S(7, 0) = "Walers " & C.CUR.DES
                S(8, 0) = "Excavate " & C.CUR.DES
                S(9, 0) = "Dewater" & C.CUR.DES
                S(10, 0) = C.CUR.DES & "/" & MyI.UnitL & "2"
            End If
            For i = 0 To n
                Nj = i + 1
                S(0, Nj) = "Stage " & i
                S(1, Nj) = CStr(Math.Round(MyCost(i).C_Total, 0))
                S(2, Nj) = CStr(Math.Round(MyCost(i).CostTunnels, 0))
                S(3, Nj) = CStr(Math.Round(MyCost(i).Cwall, 0))
                S(4, Nj) = CStr(Math.Round(MyCost(i).Ctb, 0))
                S(5, Nj) = CStr(Math.Round(MyCost(i).Cstruts, 0))
                S(6, Nj) = CStr(Math.Round(MyCost(i).Cslabs, 0))
                S(7, Nj) = CStr(Math.Round(MyCost(i).Cwales, 0))
                S(8, Nj) = CStr(Math.Round(MyCost(i).CexcT, 0))
                S(9, Nj) = CStr(Math.Round(MyCost(i).Cwtr_T, 0))
                S(10, Nj) = CStr(Math.Round(MyCost(i).C_TotalPerExcA, 1)) & "/" & MyI.UnitL & "^2"
            Next
        End Sub
        ''' <summary>
        ''' The table has 33 item slots. Second-index slot 0 holds item names, slot 1 holds unit
        ''' labels and stage i goes to slot i + 2, hence ReDim S(32, n + 2).
        ''' </summary>
        Public Sub Cost_PrepareWallCostTableDetailed(ByRef S(,) As String, ByRef C As COST, ByRef MyI As ProjectInformation, ByRef OptUseShortDES As Boolean)
            Dim n As Integer = MyCost.GetUpperBound(0)
            Dim i As Integer
            Dim Nj As Integer
            ReDim S(32, n + 2)
            Dim DES_CUR As String = "(" & C.CUR.DES & ")"
            Dim DES_AX, DES_A, DES_L, DES_W As String
            ' UnitSystem 1 selects imperial unit labels. Any other value falls to the metric
            ' labels. Weight is labelled Tons in both cases.
            Select Case MyI.UnitSystem
                Case 1
                    DES_AX = "(ft2)"
                    DES_A = "(C.Y.)"
                    DES_L = "(ft)"
                    DES_W = "(Tons)"
                Case Else
                    DES_AX = "(m2)"
                    DES_A = "(m3)"
                    DES_L = "(m)"
                    DES_W = "(Tons)"
            End Select
            Nj = 0
            S(0, Nj) = " "
            If OptUseShortDES = False Then
                S(1, Nj) = "Total wall cost"
                S(2, Nj) = "Total MAT cost"
                S(3, Nj) = "Total INST cost"
                S(4, Nj) = "Steel pile length"
                S(5, Nj) = "Steel pile weight"
                S(6, Nj) = "Steel MAT cost"
                S(7, Nj) = "Steel INST cost"
                S(8, Nj) = "Steel TOTAL cost"
                S(9, Nj) = "Concrete volume"
                S(10, Nj) = "Concrete MAT cost"
                S(11, Nj) = "Concrete INST cost"
                S(12, Nj) = "Concrete total cost"
                S(13, Nj) = "Lagging area"
                S(14, Nj) = "Lagging material cost"
                S(15, Nj) = "Lagging install cost"
                S(16, Nj) = "Lagging total cost"
                S(17, Nj) = "Sheet pile weight"
                S(18, Nj) = "Sheet pile MAT cost"
                S(19, Nj) = "Sheet pile INST cost"
                S(20, Nj) = "Sheet pile TOTAL cost"
                S(21, Nj) = "Rebar weight"
                S(22, Nj) = "Rebar MAT cost"
                S(23, Nj) = "Rebar INST cost"
                S(24, Nj) = "Rebar TOTAL cost"
                S(25, Nj) = "Trench soil volume"
                S(26, Nj) = "Trench soil cost"
                S(27, Nj) = "Trench rock volume"
                S(28, Nj) = "Trench rock cost"
                S(29, Nj) = "Tremie concrete volume"
                S(30, Nj) = "Tremie MAT cost"
                S(31, Nj) = "Tremie INST cost"
                S(32, Nj) = "Tremie TOTAL cost"
            Else
                S(1, Nj) = "Total"
                S(2, Nj) = "Total MAT"
                S(3, Nj) = "Total INST"
                S(4, Nj) = "Steel L"
                S(5, Nj) = "Steel W"
                S(6, Nj) = "Steel MAT"
                S(7, Nj) = "Steel INST"
                S(8, Nj) = "Steel TOTAL"
                S(9, Nj) = "Conc. C"
                S(10, Nj) = "Conc. MAT"
                S(11, Nj) = "Conc.INST "
                S(12, Nj) = "Conc. TOTAL"
                S(13, Nj) = "Lagging A"
                S(14, Nj) = "Lagging MAT"
                S(15, Nj) = "Lagging INST"
                S(16, Nj) = "Lagging TOTAL"
                S(17, Nj) = "Sheets W"
                S(18, Nj) = "Sheets MAT"
                S(19, Nj) = "Sheets INST"
                S(20, Nj) = "Sheets TOTAL"
                S(21, Nj) = "Rebar W"
                S(22, Nj) = "Rebar MAT"
                S(23, Nj) = "Rebar INST"
                S(24, Nj) = "Rebar TOTAL"
                S(25, Nj) = "Trench soil V"
                S(26, Nj) = "Trench soil"
                S(27, Nj) = "Trench rock V"
                S(28, Nj) = "Trench rock "
                S(29, Nj) = "Tremie conc. V"
                S(30, Nj) = "Tremie MAT"
                S(31, Nj) = "Tremie INST"
                S(32, Nj) = "Tremie TOTAL"
            End If
            Nj = 1
            S(0, Nj) = "Stage"
            S(1, Nj) = DES_CUR
            S(2, Nj) = DES_CUR
            S(3, Nj) = DES_CUR
            S(4, Nj) = DES_L
            S(5, Nj) = DES_W
            S(6, Nj) = DES_CUR
            S(7, Nj) = DES_CUR
            S(8, Nj) = DES_CUR
            S(9, Nj) = DES_A
            S(10, Nj) = DES_CUR
            S(11, Nj) = DES_CUR
            S(12, Nj) = DES_CUR
            S(13, Nj) = DES_AX
            S(14, Nj) = DES_CUR
            S(15, Nj) = DES_CUR
            S(16, Nj) = DES_CUR
            S(17, Nj) = DES_W
            S(18, Nj) = DES_CUR
            S(19, Nj) = DES_CUR
            S(20, Nj) = DES_CUR
            S(21, Nj) = DES_W
            S(22, Nj) = DES_CUR
            S(23, Nj) = DES_CUR
            S(24, Nj) = DES_CUR
            S(25, Nj) = DES_A
            S(26, Nj) = DES_CUR
            S(27, Nj) = DES_A
            S(28, Nj) = DES_CUR
            S(29, Nj) = DES_A
            S(30, Nj) = DES_CUR
            S(31, Nj) = DES_CUR
            S(32, Nj) = DES_CUR
            ' The TOTAL entries for steel, concrete, lagging, sheet, rebar and tremie are MAT +
            ' INST added here at display time. They are not stored in StageCost.
            For i = 0 To MyCost.GetUpperBound(0)
                Nj = i + 2
                S(0, Nj) = "Stage " & i
                S(1, Nj) = CStr(Math.Round(MyCost(i).Cwall, 0))
                S(2, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT, 0))
                S(3, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST, 0))
                S(4, Nj) = CStr(Math.Round(MyCost(i).Qwall_Steel_L, 1))
                S(5, Nj) = CStr(Math.Round(MyCost(i).Qwall_Steel_W, 1))
                S(6, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Steel, 1))
                S(7, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST_Steel, 1))
                S(8, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Steel + MyCost(i).Cwall_INST_Steel, 1))
                S(9, Nj) = CStr(Math.Round(MyCost(i).Qwall_Conc_V, 1))
                S(10, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Conc, 1))
                S(11, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST_Conc, 1))
                S(12, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Conc + MyCost(i).Cwall_INST_Conc, 1))
                S(13, Nj) = CStr(Math.Round(MyCost(i).Qwall_Lagging_A, 1))
                S(14, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Lagging, 0))
                S(15, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST_Lagging, 1))
                S(16, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Lagging + MyCost(i).Cwall_INST_Lagging, 1))
                S(17, Nj) = CStr(Math.Round(MyCost(i).Qwall_Sheet_W, 1))
                S(18, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Sheet, 0))
                S(19, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST_Sheet, 0))
                S(20, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Sheet + MyCost(i).Cwall_INST_Sheet, 1))
                S(21, Nj) = CStr(Math.Round(MyCost(i).Qwall_Rebar_W, 1))
                S(22, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Rebar, 0))
                S(23, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST_Rebar, 0))
                S(24, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Rebar + MyCost(i).Cwall_INST_Rebar, 1))
                S(25, Nj) = CStr(Math.Round(MyCost(i).Qwall_Tremie_Vsoil, 1))
                S(26, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST_TrenchSoil, 0))
                S(27, Nj) = CStr(Math.Round(MyCost(i).Qwall_Tremie_Vrock, 1))
                S(28, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST_TrenchRock, 0))
                S(29, Nj) = CStr(Math.Round(MyCost(i).Qwall_Tremie_V, 1))
                S(30, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Tremie, 0))
                S(31, Nj) = CStr(Math.Round(MyCost(i).Cwall_INST_Tremie, 1))
                S(32, Nj) = CStr(Math.Round(MyCost(i).Cwall_MAT_Tremie + MyCost(i).Cwall_INST_Tremie, 0))
            Next
        End Sub
        ''' <summary>
        ''' The array has 23 item slots by n + 3 stage slots: slot 0 for labels, slots 1 to n + 1
        ''' for stages and slot n + 2 for the Totals computed after the stage loop.
        ''' </summary>
        Public Sub Cost_PrepareExcavationCostTableAllStages(ByRef S(,) As String, ByRef C As COST, ByRef MyI As ProjectInformation, ByRef OptShortDes As Boolean)
            Dim n As Integer = MyCost.GetUpperBound(0)
            Dim i, j As Integer
            Dim Nj As Integer
            ReDim S(22, n + 2)
            Dim DES_Cur As String
            Dim DES_VOL As String
            ' The currency and volume suffixes include a leading space so they can be appended
            ' straight onto the descriptive labels.
            DES_Cur = " (" & C.CUR.DES & ")"
            Select Case MyI.UnitSystem
                Case 1
                    DES_VOL = " (CY)"
                Case Else
                    DES_VOL = " (m3)"
            End Select
            S(0, 0) = "Stage"
            If OptShortDes = False Then
                S(1, 0) = "Cumulative cost"
                S(2, 0) = "Total stage cost"
                S(3, 0) = "Excavated soil" & DES_VOL
                S(4, 0) = "Excavated rock" & DES_VOL
                S(5, 0) = "Backfill " & DES_VOL
                S(6, 0) = "Excavated soil cost" & DES_Cur
                S(7, 0) = "Total excavated soil cost" & DES_Cur
                S(8, 0) = "Excavated rock cost" & DES_Cur
                S(9, 0) = "Total excavated rock cost" & DES_Cur
                S(10, 0) = "Backfill cost" & DES_Cur
                S(11, 0) = "Backfill material" & DES_Cur
                S(12, 0) = "Backfill installation" & DES_Cur
                S(13, 0) = "Total backfill cost" & DES_Cur
                S(14, 0) = "Soil compaction volume" & DES_VOL
                S(15, 0) = "Soil compaction cost" & DES_Cur
                S(16, 0) = "Total compaction cost" & DES_Cur
                S(17, 0) = "Contaminated soil " & DES_VOL
                S(18, 0) = "Contaminated soil cost" & DES_Cur
                S(19, 0) = "Total contaminated soil cost" & DES_Cur
                S(20, 0) = "Hauling volume" & DES_VOL
                S(21, 0) = "Hauling cost" & DES_Cur
                S(22, 0) = "Total hauling cost" & DES_Cur
            Else
                S(1, 0) = "Cumulative"
                S(2, 0) = "Stage"
                S(3, 0) = "Soil exc" & DES_VOL
                S(4, 0) = "Rock exc" & DES_VOL
                S(5, 0) = "Backfill " & DES_VOL
                S(6, 0) = "Soil cost" & DES_Cur
                S(7, 0) = "Total soil" & DES_Cur
                S(8, 0) = "Rock cost" & DES_Cur
                S(9, 0) = "Total rock cost" & DES_Cur
                S(10, 0) = "Backfill" & DES_Cur
                S(11, 0) = "Back. MAT" & DES_Cur
                S(12, 0) = "Back. LAB" & DES_Cur
                S(13, 0) = "Back. TOTAL" & DES_Cur
                S(14, 0) = "Comp. V" & DES_VOL
                S(15, 0) = "Comp. " & DES_Cur
                S(16, 0) = "Comp. TOT" & DES_Cur
                S(17, 0) = "Contam. V" & DES_VOL
                S(18, 0) = "Contam.  " & DES_Cur
                S(19, 0) = "Contam. TOT" & DES_Cur
                S(20, 0) = "Haul V" & DES_VOL
                S(21, 0) = "Haul " & DES_Cur
                S(22, 0) = "Haul TOT" & DES_Cur
            End If
            For i = 0 To n
                Nj = i + 1
                S(0, Nj) = "Stage " & i
                ' Without a completed calculation, every data slot of the stage is filled with
                ' "N/C" instead of reading possibly stale or partial StageCost values.
                If IsCalculated = True Then
                    S(1, Nj) = CStr(Math.Round(MyCost(i).CexcT, 0))
                    S(2, Nj) = CStr(Math.Round(MyCost(i).Cexc, 0))
                    S(3, Nj) = CStr(Math.Round(MyCost(i).Vexc_Soil, 1))
                    S(4, Nj) = CStr(Math.Round(MyCost(i).Vexc_Rock, 1))
                    S(5, Nj) = CStr(Math.Round(MyCost(i).Vexc_Back, 1))
                    S(6, Nj) = CStr(Math.Round(MyCost(i).Cexc_Soil, 1))
                    S(7, Nj) = CStr(Math.Round(MyCost(i).Cexc_SoilT, 1))
                    S(8, Nj) = CStr(Math.Round(MyCost(i).Cexc_Rock, 1))
                    S(9, Nj) = CStr(Math.Round(MyCost(i).Cexc_RockT, 1))
                    S(10, Nj) = CStr(Math.Round(MyCost(i).Cexc_Back, 1))
                    S(11, Nj) = CStr(Math.Round(MyCost(i).Cexc_BackM, 1))
                    S(12, Nj) = CStr(Math.Round(MyCost(i).Cexc_BackI, 1))
                    S(13, Nj) = CStr(Math.Round(MyCost(i).Cexc_BackT, 1))
                    S(14, Nj) = CStr(Math.Round(MyCost(i).Vexc_Comp, 1))
                    S(15, Nj) = CStr(Math.Round(MyCost(i).Cexc_Comp, 1))
                    S(16, Nj) = CStr(Math.Round(MyCost(i).Cexc_CompT, 1))
                    S(17, Nj) = CStr(Math.Round(MyCost(i).Vexc_Cont, 1))
                    S(18, Nj) = CStr(Math.Round(MyCost(i).Cexc_Cont, 1))
                    S(19, Nj) = CStr(Math.Round(MyCost(i).Cexc_ContT, 1))
                    S(20, Nj) = CStr(Math.Round(MyCost(i).Vexc_Haul, 1))
                    S(21, Nj) = CStr(Math.Round(MyCost(i).Cexc_Haul, 1))
                    S(22, Nj) = CStr(Math.Round(MyCost(i).Cexc_HaulT, 1))
                Else
                    For j = 1 To S.GetUpperBound(0)
                        S(j, Nj) = "N/C"
                    Next
                End If
            Next
            ' Items whose StageCost field is already a running total (1, 7, 9, 13, 16, 19, 22)
            ' take the last stage's value. Per-stage items are summed over all stages. Example:
            ' soil costs 0, 300 and 200 give Cexc_SoilT = 500 at the last stage, which equals the
            ' sum. Slot 0 stays empty, and the output loop starts at 1.
            Dim TOTALS(S.GetUpperBound(0)) As Object
            i = n
            TOTALS(1) = MyCost(i).CexcT
            TOTALS(7) = MyCost(i).Cexc_SoilT
            TOTALS(9) = MyCost(i).Cexc_RockT
            TOTALS(13) = MyCost(i).Cexc_BackT
            TOTALS(16) = MyCost(i).Cexc_CompT
            TOTALS(19) = MyCost(i).Cexc_ContT
            TOTALS(22) = MyCost(i).Cexc_HaulT
            ' TOTALS is an Object array, so += starts from Nothing and relies on late-bound
            ' addition, which treats Nothing as zero for numeric sums.
            For i = 0 To n
                TOTALS(2) += MyCost(i).Cexc
                TOTALS(3) += MyCost(i).Vexc_Soil
                TOTALS(4) += MyCost(i).Vexc_Rock
                TOTALS(5) += MyCost(i).Vexc_Back
                TOTALS(6) += MyCost(i).Cexc_Soil
                TOTALS(8) += MyCost(i).Cexc_Rock
                TOTALS(10) += MyCost(i).Cexc_Back
                TOTALS(11) += MyCost(i).Cexc_BackM
                TOTALS(12) += MyCost(i).Cexc_BackI
                TOTALS(14) += MyCost(i).Vexc_Comp
                TOTALS(15) += MyCost(i).Cexc_Comp
                TOTALS(17) += MyCost(i).Vexc_Cont
                TOTALS(18) += MyCost(i).Cexc_Cont
                TOTALS(20) += MyCost(i).Vexc_Haul
                TOTALS(21) += MyCost(i).Cexc_Haul
            Next
            Nj = n + 2
            S(0, Nj) = "Totals"
            For i = 1 To S.GetUpperBound(0)
                ' Totals are rounded to whole units, unlike the per-stage values that keep one
                ' decimal.
                S(i, Nj) = Math.Round(TOTALS(i), 0)
            Next
        End Sub
        ''' <summary>
        ''' Waler table with six items. Slot 0 holds names, slot 1 holds units and stage i goes to
        ''' slot i + 2. The same labels are written whatever OptShortDes holds.
        ''' </summary>
        Public Sub Cost_PrepareWalerCostTableAllStages(ByRef S(,) As String, ByRef C As COST, ByRef MyI As ProjectInformation, ByRef OptShortDes As Boolean)
            Dim n As Integer = MyCost.GetUpperBound(0)
            Dim i As Integer
            Dim Nj As Integer
            ReDim S(6, n + 2)
            Dim DES_Cur As String
            Dim DES_V, DES_W As String
            DES_Cur = "(" & C.CUR.DES & ")"
            Select Case MyI.UnitSystem
                Case 1
                    DES_V = "(CY)"
                    DES_W = "(Tons)"
                Case Else
                    DES_V = "(m3)"
                    DES_W = "(Tons)"
            End Select
            Nj = 0
            S(0, Nj) = " "
            S(1, Nj) = "Total cost"
            S(2, Nj) = "Material"
            S(3, Nj) = "Installation"
            S(4, Nj) = "Steel weight"
            S(5, Nj) = "Conc. volume"
            S(6, Nj) = "Rebar weight"
            Nj = 1
            S(0, Nj) = "Stage"
            S(1, Nj) = DES_Cur
            S(2, Nj) = DES_Cur
            S(3, Nj) = DES_Cur
            S(4, Nj) = DES_W
            S(5, Nj) = DES_V
            S(6, Nj) = DES_W
            For i = 0 To n
                Nj = i + 2
                S(0, Nj) = "Stage " & i
                S(1, Nj) = CStr(Math.Round(MyCost(i).Cwales, 0))
                S(2, Nj) = CStr(Math.Round(MyCost(i).Cwales_MAT, 0))
                S(3, Nj) = CStr(Math.Round(MyCost(i).Cwales_INST, 0))
                S(4, Nj) = CStr(Math.Round(MyCost(i).Qwales_W, 1))
                S(5, Nj) = CStr(Math.Round(MyCost(i).Qwales_Vconc, 1))
                S(6, Nj) = CStr(Math.Round(MyCost(i).Qwales_Rebar, 0))
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Writes an element named GENNAME with an ID attribute and, inside it, each depth-factor
        ''' table that exists. The SubTag values match the LocalName cases ReadXML looks for, so
        ''' saved factors round-trip.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            Dim SubGen As String
            Dim SubTag As String
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            'From here on I write all the object-specific items

            If SlabDepthFactors Is Nothing = False Then
                SubGen = "Opts" : SubTag = "SlabDepthFactors"
                SlabDepthFactors.WriteToXML(w, SubGen, SubTag)
            End If
            If StrutDepthFactors Is Nothing = False Then
                SubGen = "Opts" : SubTag = "StrutDepthFactors"
                StrutDepthFactors.WriteToXML(w, SubGen, SubTag)
            End If


            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Dispatches child nodes by LocalName and ignores any other names. It reads into the
        ''' existing SizeFactor instances created with New at field declaration.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "SlabDepthFactors" : SlabDepthFactors.ReadXML(xNode.ChildNodes)
                    Case "StrutDepthFactors" : StrutDepthFactors.ReadXML(xNode.ChildNodes)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Forwards unit conversion to both depth-factor tables so their depth keys and values
        ''' follow a change of unit system.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            If SlabDepthFactors Is Nothing = False Then
                SlabDepthFactors.ModifyUnits(U, DoRound)
            End If
            If StrutDepthFactors Is Nothing = False Then
                StrutDepthFactors.ModifyUnits(U, DoRound)
            End If

        End Sub
    End Class
#End Region

    ''' <summary>
    ''' Computes every StageCost of a COST3D_MODEL. Per stage it goes from geometry to quantities to
    ''' costs to running totals, and tunnel costs are added once all stages are done.
    ''' </summary>
    Public Class COST3D_Calculator
#Region "COST3D GENERATION"
        ''' <summary>
        ''' Error handling jumps to the end on any unhandled error, which leaves IsCalculated False.
        ''' C.C_TUNNELS is reset first and then set to the largest per-stage tunnel cost.
        ''' </summary>
        Public Sub Calculate3Dcosts(ByRef C3 As COST3D_MODEL, ByRef C As COST, ByRef P3 As Project3D_Deep)
            On Error GoTo WRONG
            C3.IsCalculated = False
            Dim nu As Integer = MaxNoOfStages(P3)
            Dim k As Integer
            ' The array is redimensioned without Preserve, so every stage starts from fresh
            ' StageCost values before quantities are added with +=.
            ReDim C3.MyCost(nu)
            C.C_TUNNELS = 0
            For k = 0 To nu
                ' Stages must be computed in ascending order. Calculate3DCost recomputes running
                ' excavation totals across the whole array, so stage k's totals build on the
                ' already-finished stages 0 to k - 1.
                Calculate3DCost(k, C3.MyCost, C, P3)
                ' The cost index is taken here, while C_Total still excludes tunnel cost.
                C3.MyCost(k).C_TotalPerExcA = Calculate_CodeIndexStage(k, P3.Surfaces3D, P3.Perimeters3D, P3.NODES, P3.NODES_VAR, C3)
            Next
            Dim SummaryMaxCost As Double = 0
            ' Tunnel costs are added to each stage total, and the project-wide tunnel cost is the
            ' largest single stage value, not their sum. Example: tunnel costs 0, 500 and 800 give
            ' C_TUNNELS = 800.
            For k = 0 To nu
                SummaryMaxCost = Math.Max(SummaryMaxCost, C3.MyCost(k).CostTunnels)
                C3.MyCost(k).C_Total += C3.MyCost(k).CostTunnels
            Next
            C.C_TUNNELS = SummaryMaxCost
            C3.IsCalculated = True
WRONG:
        End Sub
        ''' <summary>
        ''' A failure inside one stage is shown in a message box and swallowed, so the remaining
        ''' stages are still computed and IsCalculated can still end True.
        ''' </summary>
        Public Sub Calculate3DCost(ByRef MyN As Integer, ByRef SC() As StageCost, ByRef C As COST, ByRef P3 As Project3D_Deep)
            Try
                CalculateAllQuantities(MyN, SC(MyN), C, P3)
                CalculateCostsBasedOnQuantities(MyN, SC(MyN), C, P3)
                ' Passes the whole array, so the running totals of every stage up to MyN are
                ' rebuilt after this stage's excavation costs exist.
                Add_ExcavationCostTotals(SC)
                ' Runs last, after component costs and running excavation totals are in place for
                ' this stage.
                COST_ADD_TOTAL(SC(MyN), C)
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ":  3D Cost Error")
            End Try
        End Sub

        ''' <summary>
        ''' Collects the physical quantities for one stage into SC. Excavation volumes are computed
        ''' as cumulative values to stage MyN and then reduced by the cumulative values to the
        ''' previous stage. Example: 1200 to stage 2 minus 800 to stage 1 stores 400 for stage 2.
        ''' </summary>
        Public Sub CalculateAllQuantities(ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef P3 As Project3D_Deep)
            Dim Minst, Mmat As Double
            ' The installation and material multipliers come back through the ByRef arguments and
            ' are passed on to the wall quantity code.
            COST_SetInstallationMaterialFactors(C, Minst, Mmat)
            CalculateWallQuantities(MyN, SC, Minst, Mmat, P3)
            CalculateWalerSegmentsQuantities(MyN, SC, P3)
            CalculateStrutsQuantities(MyN, SC, P3)
            Add_TiebackQuantities(MyN, SC, C, P3)
            ' Rock volumes for the whole excavation use the boring of the first design section.
            SetExcavationVolumes(MyN, SC, C, P3.Borings(P3.DesignSections(0).BoringIndex), P3)
            ' Stage 0 has zero depth below Zuser(0), so its volumes are zero. Stage 1's cumulative
            ' volume therefore already equals its increment, and subtraction starts at stage 2.
            If MyN > 1 Then
                Dim STC As StageCost
                SetExcavationVolumes(MyN - 1, STC, C, P3.Borings(P3.DesignSections(0).BoringIndex), P3)
                Calculate_SubtractExcavationVolumesCost(STC, SC)
            End If
        End Sub
        ''' <summary>
        ''' Turns the quantities already in SC into costs. Walers, struts, tiebacks, slabs and
        ''' basement walls are costed first, then excavation with its depth and strut factors, and
        ''' dewatering last, only when it is included.
        ''' </summary>
        Public Sub CalculateCostsBasedOnQuantities(ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef P3 As Project3D_Deep)
            Dim Minst, Mmat As Double
            COST_SetInstallationMaterialFactors(C, Minst, Mmat)
            Calculate_WaleCost(Minst, Mmat, SC, C)
            If P3.Struts3D Is Nothing = False Then
                CalculateStrutsCost(MyN, SC, C, P3.Struts3D, Minst, Mmat, P3)
            End If
            ' Scales the tieback component costs in place by the multipliers. This must run
            ' exactly once per stage.
            Add_TiebackCosts(SC, Minst, Mmat)
            CostCalc_Slabs(Minst, Mmat, P3.Slabs3D, SC, C, MyN, P3.GeneralInfo, P3)
            ' Basement-wall costs are added with += onto the slab fields, so this has to follow
            ' CostCalc_Slabs, which assigns those fields.
            If P3.BasementWalls.Count > 0 Then CostCalc_BasementWalls(Minst, Mmat, P3.BasementWalls, SC, C, MyN, P3.GeneralInfo, P3)
            Dim auxF1 As Double = 1

            ' The strut congestion factor is taken from the first wall perimeter (index 0) only
            ' and is applied to soil and rock excavation.
            Dim SURFACE_Factor As Double = StrutExcavationFactor_WallPerimeter(MyN, P3.Surfaces3D, P3.Struts3D, P3.WaleSegments, P3.WallPerimeters, 0, P3.Perimeters3D, P3.NODES, P3.NODES_VAR, C, P3)
            auxF1 = ReturnExcavationDepthFactor(MyN, C, P3.Surfaces3D)
            Calculate_ExcavationCost(SC, Minst, Mmat, auxF1, C, SURFACE_Factor)
            If C.C_WTR.Include Then Calculate_DewateringCosts(Minst, Mmat, MyN, SC, C, P3.DesignSections, P3)
        End Sub
        ''' <summary>
        ''' Returns the highest stage index, not the number of stages, taken over all staged lists
        ''' of the project.
        ''' </summary>
        Public Function MaxNoOfStages(ByRef P3 As Project3D_Deep) As Integer
            Return MaxNoOfStages(P3.WaleSegments, P3.Anchors3D, P3.Struts3D, P3.Surfaces3D, P3.WallPerimeters)
        End Function
        ''' <summary>
        ''' Scans the upper bound of each element's per-stage array and keeps the largest. Lists
        ''' that are Nothing are skipped, and the result is 0 when nothing is found. Example: strut
        ''' IsActive up to 4 and surface Zuser up to 5 give 5, which means six stages (0 to 5).
        ''' </summary>
        Public Function MaxNoOfStages(ByRef WL3 As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef ST3 As List(Of Strut3DD), ByRef SUR3 As List(Of Surface3D), ByRef WALL3 As List(Of WallPerimeter)) As Integer
            Dim i, l As Integer
            If IsNothing(A3) = False Then
                For i = 0 To A3.Count - 1
                    l = Math.Max(l, A3(i).IsActive.GetUpperBound(0))
                Next
            End If
            If IsNothing(ST3) = False Then
                For i = 0 To ST3.Count - 1
                    l = Math.Max(l, ST3(i).IsActive.GetUpperBound(0))
                Next
            End If
            If IsNothing(SUR3) = False Then
                For i = 0 To SUR3.Count - 1
                    l = Math.Max(l, SUR3(i).Zuser.GetUpperBound(0))
                Next
            End If
            If IsNothing(WL3) = False Then
                For i = 0 To WL3.Count - 1
                    l = Math.Max(l, WL3(i).IsActive.GetUpperBound(0))
                Next
            End If
            If IsNothing(WALL3) = False Then
                For i = 0 To WALL3.Count - 1
                    l = Math.Max(l, WALL3(i).IsActive.GetUpperBound(0))
                Next
            End If
            Return l
        End Function
#End Region

#Region "WALLS"
        Public Sub CalculateWallQuantities(ByRef MyN As Integer, ByRef SC As StageCost, ByRef Minst As Double, ByRef Mmat As Double, ByRef P3 As Project3D_Deep)
            CalculateWallQuantities(MyN, SC, P3.DEEP_COST(0), P3.WallPerimeters, P3.Borings, P3.DesignSections, P3.WallSections, P3.NODES, P3.NODES_VAR, Minst, Mmat, P3)
        End Sub
        ''' <summary>
        ''' Adds the wall quantities and costs of every wall perimeter into the same stage record.
        ''' </summary>
        Public Sub CalculateWallQuantities(ByRef MyN As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef WP As List(Of WallPerimeter), ByRef B As List(Of Boring), ByRef DS() As DesignSection, ByRef WALLSECS() As Wall, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef Minst As Double, ByRef Mmat As Double, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            For i = 0 To WP.Count - 1
                CalculateWallPerimeterQuantities(MyN, WP(i), SC, C, B, DS, WALLSECS, NN, NV, Minst, Mmat, P3)
            Next
        End Sub
        ''' <summary>
        ''' The stage is clamped to this perimeter's IsActive array. A perimeter counts only if it
        ''' is flagged active at that exact stage, unlike walers and struts, which count once active
        ''' at any earlier stage.
        ''' </summary>
        Public Sub CalculateWallPerimeterQuantities(ByRef MyN1 As Integer, ByRef WP As WallPerimeter, ByRef SC As StageCost, ByRef C As COST, ByRef B As List(Of Boring), ByRef DS() As DesignSection, ByRef WALLSECS() As Wall, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef Minst As Double, ByRef Mmat As Double, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim MyN As Integer = Math.Min(MyN1, WP.IsActive.GetUpperBound(0))
            For i = 0 To WP.SEGS.Count - 1
                If WP.IsActive(MyN) = True Then
                    CalculateWallQuantitiesWallSegment(MyN, WP, WP.SEGS(i), SC, C, B, DS, WALLSECS, NN, NV, Minst, Mmat, P3)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Computes quantities and costs for one wall segment and adds them to SC. Segment length
        ''' and lagging height come from the design section and the stage. The wall is then priced
        ''' either as a single section over the whole segment length or item by item.
        ''' </summary>
        Private Sub CalculateWallQuantitiesWallSegment(ByRef MyN1 As Integer, ByRef WP As WallPerimeter, ByRef WS As WallSegment, ByRef SC As StageCost, ByRef C As COST, ByRef B As List(Of Boring), ByRef DS() As DesignSection, ByRef WALLSECS() As Wall, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef Minst As Double, ByRef Mmat As Double, ByRef P3 As Project3D_Deep)
            Dim DSindex As Integer = WP.DS_Index
            Dim WallIndex As Integer = WP.W_Index
            Dim BOR_index As Integer
            Dim EXCG_height As Double
            Dim lagging_height As Double
            ' The stage is limited to both the design section's stage count and the length of its
            ' first staging list, so S(iSTAGE) below stays in range. This clamp uses the
            ' perimeter's default section, before any segment override.
            Dim iSTAGE As Integer = Math.Min(MyN1, DS(DSindex).GetNumberOfStages)
            iSTAGE = Math.Min(iSTAGE, DS(DSindex).Staging(0).S.Count - 1)
            If iSTAGE > DS(DSindex).Staging(0).S.Count - 1 Then iSTAGE = DS(DSindex).Staging(0).S.Count - 1

            ' A segment with its own design section and wall index overrides the perimeter
            ' defaults for everything that follows.
            If WS.UseCustomDS = True Then
                DSindex = WS.DSindex
                WallIndex = WS.WallIndex
            End If
            EXCG_height = DS(DSindex).MyWall(WallIndex).L        'This is used only to check if lagging is needed in case of user override
            Dim WredSeg As Double = ReturnWallSegmentLength(WS, NN, NV)
            Dim iwall As Integer
            iwall = DS(DSindex).MyWallIndex(WallIndex)
            BOR_index = DS(DSindex).BoringIndex
            lagging_height = 0
            ' If the lagging height cannot be worked out, it stays 0 and the wall is priced
            ' without lagging instead of failing the stage.
            Try
                lagging_height = COST_CalculateLaggingHeight(iSTAGE, DS(DSindex).Staging(WallIndex).Wres, DS(DSindex).Staging(WallIndex).S(iSTAGE))
            Catch ex As Exception
            End Try



            Dim ItemL As List(Of WallItemDx) = WS.GetItemList(P3)
            Dim ItemsToConsider As Integer = ItemL.Count
            ' A single-section segment, or one with only one item, is priced once over the full
            ' plan length WredSeg.
            If WS.Items.useSingleSection = True Or ItemsToConsider = 1 Then
                Dim WallCost As StageCost
                ' The segment's plan length is passed as the wall length and the design-section
                ' wall height as the excavation height used for the lagging check.
                Calculate_Wall_Quantities(WALLSECS(iwall), WallCost, C, B(BOR_index), False, P3.GeneralInfo, lagging_height, Nothing, EXCG_height, False, True, WredSeg, DS(DSindex).MyWall(WallIndex), P3)
                CalculateIndividualWallCosts(Minst, Mmat, WALLSECS(iwall), C, WallCost, P3.GeneralInfo, Nothing, False, DS(DSindex).MyWall(WallIndex).L)
                ' Both the quantities and the costs of the segment are added to the stage totals.
                COST_Add_WallQuantities(SC, WallCost)
                COST_Add_WallStageCost(SC, WallCost)
            Else
                Dim ic As Integer
                Dim Ptag As String
                Dim JI As Integer
                Dim vec As MitaRen.Vertex
                Dim ItemCost As StageCost
                ' Each item is priced separately. The item's z dimension is passed as the wall
                ' length, Dimension.x as the horizontal spacing and Dimension.y as the WallTop
                ' argument. A template index above 0 is passed as the secondary-item flag.
                For ic = 0 To ItemL.Count - 1
                    Ptag = ItemL.Item(ic).GetSectionTag
                    vec = ItemL.Item(ic).Transform.Position
                    JI = GetWallSectionIndexByTag(P3.WallSections, Ptag)
                    ' An unknown section tag gives a negative index, which is floored to 0 so the
                    ' first wall section is used.
                    JI = Math.Max(JI, 0)
                    Dim AUXL = New Wall
                    CopyWallSection(P3.WallSections(JI), AUXL, True, True, True)
                    Dim SecL As Double = ItemL.Item(ic).GetDimensions.z
                    Dim secW As Double = ItemL.Item(ic).Dimension.x
                    Dim UseTemplate As Boolean = False
                    Dim UseAltDia As Double = ItemL.Item(ic).Dimension.y
                    If ItemL.Item(ic).GetTemplateIndex > 0 Then UseTemplate = True
                    Calculate_WallItem_Quantities(WALLSECS(iwall), ItemCost, C, B(BOR_index), P3.GeneralInfo, lagging_height, Nothing, SecL, UseTemplate, secW, UseAltDia, P3)
                    CalculateIndividualWallCosts(Minst, Mmat, WALLSECS(iwall), C, ItemCost, P3.GeneralInfo, Nothing, False, SecL)
                    COST_Add_WallQuantities(SC, ItemCost)
                    COST_Add_WallStageCost(SC, ItemCost)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Plan (x, y) distance between the two end nodes. Each end is read from NODES or NODES_VAR
        ''' depending on its IsVar flag, and elevation is ignored. Example: (0, 0) to (3, 4) gives
        ''' 5.
        ''' </summary>
        Private Function ReturnWallSegmentLength(ByRef SEGS As WallSegment, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double
            Dim x1, y1, x2, y2, L As Double
            If Not SEGS.IsVar1 Then
                x1 = NN(SEGS.N1).X
                y1 = NN(SEGS.N1).Y
            Else
                x1 = NV(SEGS.N1).X
                y1 = NV(SEGS.N1).Y
            End If
            If Not SEGS.IsVar2 Then
                x2 = NN(SEGS.N2).X
                y2 = NN(SEGS.N2).Y
            Else
                x2 = NV(SEGS.N2).X
                y2 = NV(SEGS.N2).Y
            End If
            L = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            Return L
        End Function
#End Region

#Region "WALE BEAMS"
        Public Sub CalculateWalerSegmentsQuantities(ByRef MyN1 As Integer, ByRef SC As StageCost, ByRef P3 As Project3D_Deep)
            CalculateWalerSegmentsQuantities(MyN1, SC, P3.WaleSegments, P3.WaleSections, P3)
        End Sub
        ''' <summary>
        ''' A waler segment is included once it has been active at any stage up to MyN, with the
        ''' stage clamped to its own IsActive array.
        ''' </summary>
        Public Sub CalculateWalerSegmentsQuantities(ByRef MyN1 As Integer, ByRef SC As StageCost, ByRef WS As List(Of WaleSegment), ByRef WSEC As List(Of WaleSection), ByRef P3 As Project3D_Deep)
            If IsNothing(WS) = False Then
                Dim i, MyN As Integer
                For i = 0 To WS.Count - 1
                    MyN = MyN1
                    MyN = Math.Min(MyN, WS(i).IsActive.GetUpperBound(0))
                    If IsActiveUpToStage(WS(i).IsActive, MyN) = True Then
                        CalculateWalerSegmentQuantities(SC, WS(i), WSEC, P3)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Only section type 0 contributes quantities here. The length is measured through the wall
        ''' perimeters and other waler segments returned by ReturnLength.
        ''' </summary>
        Public Sub CalculateWalerSegmentQuantities(ByRef SC As StageCost, ByRef WS As WaleSegment, ByRef WSEC As List(Of WaleSection), ByRef P3 As Project3D_Deep)
            Dim iii As Integer = WS.WL_Index
            Dim tempL As Double = WS.ReturnLength(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
            If WS.WalerSectionType = 0 Then Calculate_WaleBeamQuantities(WSEC(iii), SC, P3.GeneralInfo, True, tempL)
        End Sub

#End Region

#Region "STRUTS"
        Private Sub CalculateStrutsQuantities(ByRef MyN1 As Integer, ByRef SC As StageCost, ByRef P3 As Project3D_Deep)
            CalculateStrutsQuantities(MyN1, SC, P3.Struts3D, P3)
        End Sub
        ''' <summary>
        ''' Adds the weight of every strut that has been active at any stage up to MyN into
        ''' SC.Qstr_W.
        ''' </summary>
        Private Sub CalculateStrutsQuantities(ByRef MyN1 As Integer, ByRef SC As StageCost, ByRef ST3 As List(Of Strut3DD), ByRef P3 As Project3D_Deep)
            If IsNothing(ST3) = False Then
                Dim i, MyN As Integer
                For i = 0 To ST3.Count - 1
                    MyN = MyN1
                    MyN = Math.Min(MyN, ST3(i).IsActive.GetUpperBound(0))
                    If IsActiveUpToStage(ST3(i).IsActive, MyN) = True Then
                        SC.Qstr_W += ST3(i).Return_Weight(P3)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns True if any flag from stage 0 up to MyN (or the array's end, if shorter) is set.
        ''' Nothing or an empty array gives False. Example: flags False, True, False with MyN = 2
        ''' return True, so an element installed at stage 1 still counts at stage 2.
        ''' </summary>
        Public Function IsActiveUpToStage(ByRef IsActive() As Boolean, ByRef MyN As Integer) As Boolean
            Dim i As Integer
            If IsNothing(IsActive) = True Then
                Return False
            End If
            If IsActive.GetUpperBound(0) < 0 Then
                Return False
            End If
            For i = 0 To Math.Min(IsActive.GetUpperBound(0), MyN)
                If IsActive(i) = True Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Prices every strut active at any stage up to MyN1. Material is weight times a steel unit
        ''' price, and installation is weight times C.C_STR.INST times a depth factor. The
        ''' multipliers are applied once to the summed totals. Example: 10 tons at 1000 per ton with
        ''' Mmat = 1.1 gives a material cost of 11000.
        ''' </summary>
        Private Sub CalculateStrutsCost(ByRef MyN1 As Integer, ByRef STC As StageCost, ByRef C As COST, ByRef ST3 As List(Of Strut3DD), ByRef Minst As Double, ByRef Mmat As Double, ByRef P3 As Project3D_Deep)
            Dim p As Integer
            Dim S1, S2, TS1, TS2, TL2 As Double
            Dim UNIT_COST As Double

            Dim ui As Integer
            Dim T As Integer = ST3.Count - 1
            ' Converts the yield-strength threshold of 42 from the stress unit of unit system 1
            ' into the project's unit system. In unit system 1 no conversion is needed.
            Dim stress_corr As Double = UnitConvert(0).fc / UnitConvert(P3.GeneralInfo.UnitSystem - 1).fc
            If P3.GeneralInfo.UnitSystem = 1 Then stress_corr = 1

            Dim FF As Double = 1        'FACTOR DEPENDING ON STRUT SIZE'

            ' The two branches differ only in FF. Without depth factors FF stays 1, and with them
            ' FF comes from the strut's depth below ground.
            If MOD_COST3D.Cost3D.StrutDepthFactors.Use = False Then
                For p = 0 To T
                    ui = Math.Min(MyN1, ST3(p).IsActive.GetUpperBound(0))
                    If IsActiveUpToStage(ST3(p).IsActive, ui) = True Then
                        FF = 1
                        ' Beam sections pick the lower-grade steel price when Fy is below the
                        ' converted threshold. Every other section type uses Steel_C_50.
                        If ST3(p).StrutSectionType = 0 Then 'BEAM SECTION
                            If P3.Struts(ST3(p).SP_Index).BM.Fy < 42 * stress_corr Then
                                UNIT_COST = C.C_STR.Steel_C_36
                            Else
                                UNIT_COST = C.C_STR.Steel_C_50
                            End If
                        Else
                            UNIT_COST = C.C_STR.Steel_C_50
                        End If
                        TL2 = ST3(p).Return_Weight(P3)
                        S1 = TL2 * UNIT_COST
                        S2 = TL2 * C.C_STR.INST
                        TS1 += S1
                        TS2 += S2
                    End If
                Next
            Else
                Dim Depth_Below_GL As Double
                For p = 0 To T
                    ui = Math.Min(MyN1, ST3(p).IsActive.GetUpperBound(0))
                    If IsActiveUpToStage(ST3(p).IsActive, ui) = True Then
                        FF = 1
                        Depth_Below_GL = ST3(p).GetDepthFromGround(P3)
                        FF = MOD_COST3D.Cost3D.StrutDepthFactors.ReturnValue(Depth_Below_GL)
                        If ST3(p).StrutSectionType = 0 Then 'BEAM SECTION
                            If P3.Struts(ST3(p).SP_Index).BM.Fy < 42 * stress_corr Then
                                UNIT_COST = C.C_STR.Steel_C_36
                            Else
                                UNIT_COST = C.C_STR.Steel_C_50
                            End If
                        Else
                            UNIT_COST = C.C_STR.Steel_C_50
                        End If
                        TL2 = ST3(p).Return_Weight(P3)
                        S1 = TL2 * UNIT_COST
                        S2 = TL2 * C.C_STR.INST * FF
                        TS1 += S1
                        TS2 += S2
                    End If
                Next
            End If
            ' Minst and Mmat are applied here to the summed totals, so the per-strut loop works in
            ' unscaled costs.
            STC.Cstr_INST = TS2 * Minst
            STC.Cstr_MAT = TS1 * Mmat
            STC.Cstruts = STC.Cstr_MAT + STC.Cstr_INST
        End Sub

        ''' <summary>
        ''' Returns a cost factor of at least 1 for excavating among struts. It finds the surface
        ''' whose perimeter is the wall perimeter's, measures strut length per unit plan area near
        ''' the lowest waler level and passes that density to the factor equation. With no wall
        ''' perimeter or no matching surface it returns 1.
        ''' </summary>
        Private Function StrutExcavationFactor_WallPerimeter(ByRef MyN1 As Integer, ByRef SUR3 As List(Of Surface3D), ByRef S3 As List(Of Strut3DD), ByRef WL3 As List(Of WaleSegment), ByRef WP3 As List(Of WallPerimeter), ByRef IwpPER As Integer, ByRef PER3 As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef C As COST, ByRef P3 As Project3D_Deep) As Double
            Dim fs As Double = 1
            If WP3.Count = 0 Then Return fs
            Dim PERindex3 As Integer = WP3(IwpPER).PER_Index
            Dim i_Sur As Integer = -1
            Dim Asurf_total, elS1, elS2, L_struts As Double
            Dim i1, i2 As Integer
            i_Sur = ReturnSurfacePerimeterIndex(WP3(IwpPER), SUR3)
            If i_Sur >= 0 Then
                Asurf_total = Surface3Darea(SUR3(i_Sur), PER3, NN, NV)
                ' Both stage indices are clamped to the surface's Zuser array. i1 is also kept at
                ' or above 0 when MyN1 is 0.
                i1 = Math.Min(SUR3(i_Sur).Zuser.GetUpperBound(0), Math.Max(MyN1 - 1, 0))
                i2 = Math.Min(SUR3(i_Sur).Zuser.GetUpperBound(0), MyN1)
                elS1 = SUR3(i_Sur).Zuser(i1)
                elS2 = SUR3(i_Sur).Zuser(i2)
                L_struts = StrutDensityAtCurrentLevel(i2, S3, WL3, WP3, Asurf_total, IwpPER, P3)
                fs = StrutExcavationCostFactorEquation(C, L_struts, P3.GeneralInfo)
                ' The floor at 1 means sparse struts never reduce the excavation cost.
                fs = Math.Max(fs, 1)
            End If
            Return fs
        End Function
        ''' <summary>
        ''' Sums the net length of struts that are active at stage MyN1, belong to wall perimeter
        ''' iPER and lie within plus or minus dEL of the lowest waler level, then divides by the
        ''' plan area. Example: lowest level -10 with dEL = 5 counts struts between -15 and -5, and
        ''' 60 of length over 1200 of area gives 0.05.
        ''' </summary>
        Private Function StrutDensityAtCurrentLevel(ByRef MyN1 As Integer, ByRef S3 As List(Of Strut3DD), ByRef WL3 As List(Of WaleSegment), ByRef WP3 As List(Of WallPerimeter), ByVal Aexc As Double, ByRef iPER As Integer, ByRef P3 As Project3D_Deep) As Double
            If IsNothing(S3) = True Then Return 0
            Dim i, ii, issec As Integer
            Dim ItotalLength As Double = 0
            Dim El As Double
            Dim EL_inf As Double = Project3D_Deep.Return_3D_LowestLevel_iPER(MyN1, WL3, iPER)
            Dim dEL As Double = 5
            ' The window half-width is 5 for unit systems up to 1 and 1.5 for higher unit systems.
            If P3.GeneralInfo.UnitSystem > 1 Then dEL = 1.5
            Dim EL_L1 As Double = EL_inf + dEL
            Dim EL_L2 As Double = EL_inf - dEL
            For i = 0 To S3.Count - 1
                ii = Math.Min(MyN1, S3(i).IsActive.GetUpperBound(0))
                If S3(i).IsActive(ii) = True Then
                    issec = S3(i).ReturnWallPerimeterIndex(WL3, WP3)
                    If issec = iPER Then
                        El = S3(i).ReturnMyElevation(P3.NODES, WL3, S3)
                        If El >= EL_L2 And El <= EL_L1 Then
                            ItotalLength += S3(i).Return_NetLength(P3.NODES, P3.GeneralInfo, 0, 0, False, WL3, P3)
                        End If
                    End If
                End If
            Next
            ' A zero or negative area gives a density of 0 instead of dividing by it.
            If Aexc > 0 Then
                Return ItotalLength / Aexc
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Exponential growth in strut density, scaled by F_Struts. Density is converted with ft_m
        ''' for unit systems above 1. Example: F_Struts = 1 and x = 0.05 give 0.2625 × e^1.359 ≈
        ''' 1.02, while x = 0 gives 0.2625, which the caller raises to 1.
        ''' </summary>
        Private Function StrutExcavationCostFactorEquation(ByRef DC As COST, ByRef EQ_WIDTH As Double, ByRef MyI As ProjectInformation) As Double
            Dim x As Double = EQ_WIDTH
            If MyI.UnitSystem > 1 Then x *= ft_m
            Return DC.C_EXC.F_Struts * 0.2625 * Math.Exp(27.189 * x)
        End Function

        Private Sub Add_TiebackQuantities(ByRef MyN1 As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef P3 As Project3D_Deep)
            Add_TiebackQuantities(MyN1, SC, C, P3.Anchors3D, P3.Tiebacks, P3.Borings, P3.DesignSections, P3.WallPerimeters, P3.WaleSegments, P3)
        End Sub
        ''' <summary>
        ''' Adds the quantities of every anchor active at any stage up to MyN1. The boring used is
        ''' the first design section's by default.
        ''' </summary>
        Private Sub Add_TiebackQuantities(ByRef MyN1 As Integer, ByRef SC As StageCost, ByRef C As COST, ByRef A3 As List(Of Anchor3D), ByRef TB() As Tieback, ByRef B As List(Of Boring), ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef WSG As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
            If IsNothing(A3) = False Then
                Dim i, myn, wpj, wsi, wsec, BORi As Integer
                For i = 0 To A3.Count - 1
                    myn = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                    If IsActiveUpToStage(A3(i).IsActive, myn) = True Then
                        BORi = DS(0).BoringIndex
                        ' For an anchor on waler 1, the boring follows the chain from waler
                        ' segment to wall perimeter to wall segment to design section, using the
                        ' segment's custom section when it has one.
                        If A3(i).UseWale1 = True Then
                            wpj = WSG(A3(i).WS_Index1).WP_Index
                            wsi = WSG(A3(i).WS_Index1).WS_Index
                            wsec = WP(wpj).DS_Index     'DEFAULT SECTION INDEX
                            If WP(wpj).SEGS(wsi).UseCustomDS = True Then wsec = WP(wpj).SEGS(wsi).DSindex
                            BORi = DS(wsec).BoringIndex
                        End If
                        A3(i).Cost_AddQuantities(TB(A3(i).TB_Index), P3.GeneralInfo, SC, C, B(BORi), True, P3)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Scales the tieback component costs in place and then rebuilds the INST, MAT and overall
        ''' sums. Calling it twice on the same record would apply the multipliers twice.
        ''' </summary>
        Private Sub Add_TiebackCosts(ByRef STC As StageCost, ByRef Minst As Double, ByRef Mmat As Double)
            STC.Ctb_INST_Grout *= Minst
            STC.CTB_INST_Rock *= Minst
            STC.Ctb_INST_Soil *= Minst
            STC.Ctb_MAT_Grout *= Mmat
            STC.Ctb_MAT_Header *= Mmat
            STC.Ctb_MAT_Steel *= Mmat
            STC.Ctb_INST = STC.Ctb_INST_Grout + STC.CTB_INST_Rock + STC.Ctb_INST_Soil
            STC.Ctb_MAT = STC.Ctb_MAT_Grout + STC.Ctb_MAT_Header + STC.Ctb_MAT_Steel
            STC.Ctb = STC.Ctb_MAT + STC.Ctb_INST
        End Sub

#End Region

#Region "EXCAVATION"
        Public Sub SetExcavationVolumes(ByRef MyN As Integer, ByRef STC As StageCost, ByRef C As COST, ByRef B As Boring, ByRef P3 As Project3D_Deep)
            SetExcavationVolumes(MyN, STC, C, B, P3.Surfaces3D, P3.Perimeters3D, P3.NODES, P3.NODES_VAR, P3)
        End Sub
        ''' <summary>
        ''' Adds the volumes of every excavation surface (Type 1) into STC. Other surface types are
        ''' ignored.
        ''' </summary>
        Public Sub SetExcavationVolumes(ByRef MyN As Integer, ByRef STC As StageCost, ByRef C As COST, ByRef B As Boring, ByRef S3 As List(Of Surface3D), ByRef PER As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef P3 As Project3D_Deep)
            Dim i As Integer
            If S3.Count = 0 Then Exit Sub
            For i = 0 To S3.Count - 1
                If S3(i).Type = 1 Then      'If EXCAVATION
                    AddExcavationVolumes(MyN, S3(i), PER, NN, NV, B, STC, C, P3)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Vexc is the plan area times the depth from Zuser(0) to the deepest level reached so far.
        ''' V_other is the part of that depth that has been filled back above the current level.
        ''' Rock is taken out of the soil volume, and haul volume is soil plus rock swelled by
        ''' VOL_EXP percent. Example: area 100 and levels 0, -5, -3 at stage 2 give 500 and 200;
        ''' rock 50 leaves soil 450; VOL_EXP 20 gives haul 600.
        ''' </summary>
        Public Sub AddExcavationVolumes(ByRef MyN As Integer, ByRef S3 As Surface3D, ByRef PER As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef B As Boring, ByRef STC As StageCost, ByRef C As COST, ByRef P3 As Project3D_Deep)
            Dim Vexc, Vexc_rock, Vexc_other, V_other As Double
            Vexc = ExcavationVolumeMax(MyN, S3, PER, NN, NV)
            V_other = Vexc - ExcavationVolume(MyN, S3, PER, NN, NV)
            V_other = Math.Max(V_other, 0)
            Vexc_rock = Math.Max(VOL_Rock(MyN, B, S3, PER, NN, NV, P3), 0)
            Vexc -= Vexc_rock
            Vexc = Math.Max(Vexc, 0)
            Vexc_other = (Vexc + Vexc_rock) * (1 + C.C_EXC.VOL_EXP / 100)
            Dim Vcomp As Double
            ' Compaction is charged on the backfilled volume only when Use_Mcompact is set.
            If C.C_EXC.Use_Mcompact = True Then Vcomp = V_other
            Dim Vcont As Double
            ' Contamination type 1 treats all excavated volume as contaminated and type 3 takes
            ' percentage CP of it. Type 0, and any value not listed, gives 0.
            Select Case C.C_EXC.ContaminationType
                Case 0 : Vcont = 0
                Case 1 : Vcont = Vexc + Vexc_rock
                Case 3 : Vcont = (Vexc + Vexc_rock) * C.C_EXC.CP / 100
            End Select
            Dim Conv As Double
            ' In unit system 1 volumes come out in cubic feet and are divided by 27 to give cubic
            ' yards, matching the CY labels in the tables.
            If P3.GeneralInfo.UnitSystem = 1 Then
                Conv = 1.0# / 27.0#
                Vexc *= Conv
                Vexc_rock *= Conv
                Vexc_other *= Conv
                V_other *= Conv
                Vcomp *= Conv
                Vcont *= Conv
            End If
            STC.Vexc_Back += V_other
            STC.Vexc_Comp += Vcomp
            STC.Vexc_Cont += Vcont
            STC.Vexc_Soil += Vexc
            STC.Vexc_Rock += Vexc_rock
            STC.Vexc_Haul += Vexc_other
        End Sub
        ''' <summary>
        ''' Volume down to the current stage level. The stage is clamped with the IsActive bound,
        ''' but the level is read from Zuser.
        ''' </summary>
        Public Function ExcavationVolume(ByRef MyN1 As Integer, ByRef S3 As Surface3D, ByRef PER As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double
            Dim MyN As Integer
            Dim HexcL As Double
            MyN = Math.Min(MyN1, S3.IsActive.GetUpperBound(0))
            HexcL = S3.Zuser(0) - S3.Zuser(MyN)
            Return Surface3Darea(S3, PER, NN, NV) * HexcL
        End Function
        ''' <summary>
        ''' Volume down to the deepest level reached at any stage up to MyN1, so raising the level
        ''' later does not reduce it.
        ''' </summary>
        Public Function ExcavationVolumeMax(ByRef MyN1 As Integer, ByRef S3 As Surface3D, ByRef PER As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double
            Dim i, MyN As Integer
            Dim El, HexcL As Double
            MyN = Math.Min(MyN1, S3.IsActive.GetUpperBound(0))
            El = S3.Zuser(MyN)
            For i = 0 To MyN
                El = Math.Min(El, S3.Zuser(i))
            Next
            HexcL = S3.Zuser(0) - El
            Return Surface3Darea(S3, PER, NN, NV) * HexcL
        End Function
        ''' <summary>
        ''' Returns plan area times the rock thickness between Zuser(0) and the deepest level reached
        ''' up to the stage, floored at 0. Here the stage is clamped to the Zuser upper bound.
        ''' </summary>
        Public Function VOL_Rock(ByRef MyN1 As Integer, ByRef B As Boring, ByRef S3 As Surface3D, ByRef PER As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef P3 As Project3D_Deep) As Double
            Dim i, MyN As Integer
            Dim El, HexcL As Double
            MyN = Math.Min(MyN1, S3.Zuser.GetUpperBound(0))
            El = S3.Zuser(MyN)
            For i = 0 To MyN
                El = Math.Min(El, S3.Zuser(i))
            Next
            ' The rock thickness between the original level and the deepest level comes from the
            ' boring's layers, and a negative product is floored at 0.
            HexcL = LrockToZ(B, S3.Zuser(0), El, P3)
            Return Math.Max(Surface3Darea(S3, PER, NN, NV) * HexcL, 0)
        End Function
        ''' <summary>
        ''' Same rock-volume rule for caller-supplied elevations and plan area instead of a
        ''' Surface3D.
        ''' </summary>
        Public Function VOL_RockUser(ByRef B As Boring, ByRef ELground As Double, ByRef ELbase As Double, ByRef MyA As Double, ByRef P3 As Project3D_Deep) As Double
            Dim HexcL As Double
            HexcL = LrockToZ(B, ELground, ELbase, P3)
            Return Math.Max(MyA * HexcL, 0)
        End Function
        ''' <summary>
        ''' Returns the last layer index from 0 to Nlayers whose top elevation EL lies above Z. If
        ''' no layer qualifies it returns 1. Example: layer tops 0, -4 and -9 with Z = -6 give index
        ''' 1.
        ''' </summary>
        Private Function iLayer(ByRef MyB As Boring, ByRef Z As Double) As Integer
            iLayer = 1
            For i As Integer = 0 To MyB.Nlayers
                If Z < MyB.MyLayers(i).EL Then iLayer = i
            Next
        End Function
        ''' <summary>
        ''' Rock thickness between Ztop and Zbot, where soil type 5 counts as rock. Layers run from
        ''' 1 to Nlayers, layer i spans from its EL down to the next layer's EL and the last layer
        ''' has no bottom. iz1 is the rock thickness from the top down to Zbot and iz2 the same down
        ''' to Ztop, and the result is their difference. Example: sand from 0, rock from -10, Ztop 0
        ''' and Zbot -15 give 5 - 0 = 5.
        ''' </summary>
        Private Function LrockToZ(ByRef b As Boring, ByRef Ztop As Double, ByRef Zbot As Double, ByRef P3 As Project3D_Deep) As Double
            Dim Rok, i, i1 As Integer
            Dim avec As Double
            Dim iz1, iz2 As Double

            Rok = 0
            ' With no rock layer the function jumps straight to the return and gives 0.
            For i = 1 To b.Nlayers
                If P3.Soils(b.MyLayers(i).LayerIndx).SoilType = 5 Then Rok = 1 : GoTo further
            Next
            GoTo OUTSIDEE

further:
            ' A single rock layer means the whole interval is rock, so the result is Ztop - Zbot.
            If b.Nlayers = 1 Then
                If P3.Soils(b.MyLayers(1).LayerIndx).SoilType = 5 Then avec = Ztop - Zbot Else avec = 0
                GoTo OUTSIDEE
            End If
            i1 = b.Nlayers
            Dim El1 As Double = b.MyLayers(1).EL
            Dim el2 As Double
            ' A rock layer wholly above Zbot adds its full thickness. The layer that contains Zbot
            ' adds only the part above it and ends the scan, because deeper layers lie below the
            ' level.
            For i = 1 To i1 - 1
                If P3.Soils(b.MyLayers(i).LayerIndx).SoilType = 5 Then
                    If Zbot <= b.MyLayers(i + 1).EL Then
                        iz1 += b.MyLayers(i).EL - b.MyLayers(i + 1).EL
                    ElseIf Zbot > b.MyLayers(i + 1).EL And Zbot < b.MyLayers(i).EL Then
                        iz1 += b.MyLayers(i).EL - Zbot
                        GoTo ZB
                    End If
                End If
            Next
            ' The bottom layer has no lower bound, so if it is rock, everything between its top
            ' and Zbot is added.
            If P3.Soils(b.MyLayers(i1).LayerIndx).SoilType = 5 Then
                If Zbot < b.MyLayers(i1).EL Then
                    iz1 += b.MyLayers(i1).EL - Zbot
                End If
            End If
ZB:
            ' Same scan with Ztop, so layers above the top elevation can be subtracted out.
            For i = 1 To i1 - 1
                If P3.Soils(b.MyLayers(i).LayerIndx).SoilType = 5 Then
                    If Ztop <= b.MyLayers(i + 1).EL Then
                        iz2 += b.MyLayers(i).EL - b.MyLayers(i + 1).EL
                    ElseIf Ztop > b.MyLayers(i + 1).EL And Ztop < b.MyLayers(i).EL Then
                        iz2 += b.MyLayers(i).EL - Ztop
                        GoTo ZT
                    End If
                End If
            Next
            If P3.Soils(b.MyLayers(i1).LayerIndx).SoilType = 5 Then
                If Ztop < b.MyLayers(i1).EL Then
                    iz2 += b.MyLayers(i1).EL - Ztop
                End If
            End If

ZT:         'REQUIRES AN EXTRA INDEX i FOR INFERIOR-SUPERIOR LAYERS
            avec = iz1 - iz2
OUTSIDEE:
            Return avec
        End Function
        ''' <summary>
        ''' Plan area of the surface's perimeter. A surface that does not use a perimeter returns
        ''' the Double default of 0.
        ''' </summary>
        Public Function Surface3Darea(ByRef S3 As Surface3D, ByRef PER As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double
            Dim A As Double
            If S3.UsePerimeter = False Then
                Exit Function
            End If
            A = Perimeter_Area(PER(S3.iPER), NN, NV)
            Return A
        End Function
        ''' <summary>
        ''' Copies each perimeter node's plan coordinates from NODES or NODES_VAR, depending on its
        ''' IsVAR flag, and passes them to Region_Area.
        ''' </summary>
        Public Function Perimeter_Area(ByRef PER As Perimeter3D, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double
            Dim i As Integer
            Dim tX(), tY() As Double
            ReDim tX(PER.PTS.Count - 1)
            ReDim tY(PER.PTS.Count - 1)
            For i = 0 To PER.PTS.Count - 1
                If PER.IsVAR(i) = True Then
                    tX(i) = NV(PER.N1(i)).X
                    tY(i) = NV(PER.N1(i)).Y
                Else
                    tX(i) = NN(PER.N1(i)).X
                    tY(i) = NN(PER.N1(i)).Y
                End If
            Next
            Return Region_Area(tX, tY, True)
        End Function

#Region "CALCULATE EXCAVATION COST"
        ''' <summary>
        ''' Turns the stage volumes into excavation costs. tempF (the depth factor) scales the
        ''' labour items, FexcavationUnder (strut congestion) scales only soil and rock digging, and
        ''' hauling is multiplied by Minst alone.
        ''' </summary>
        Public Sub Calculate_ExcavationCost(ByRef STC As StageCost, ByRef Minst As Double, ByRef Mmat As Double, ByRef tempF As Double, ByRef C As COST, ByRef FexcavationUnder As Double)
            'BACKFILL COST
            STC.Cexc_BackI = Minst * tempF * C.C_EXC.B_L * STC.Vexc_Back
            ' Backfill material cost is stored in its own field, while Cexc_Back accumulates the
            ' installation part with +=.
            STC.Cexc_BackM = Mmat * C.C_EXC.B_M * STC.Vexc_Back
            STC.Cexc_Back += STC.Cexc_BackI
            'COMPACTION COST
            STC.Cexc_Comp = Minst * tempF * C.C_EXC.C_L * STC.Vexc_Comp
            'SOIL COST
            STC.Cexc_Soil = Minst * tempF * C.C_EXC.S_L * STC.Vexc_Soil * FexcavationUnder
            'ROCK COST
            STC.Cexc_Rock = Minst * tempF * C.C_EXC.R_L * STC.Vexc_Rock * FexcavationUnder
            'CONTAMINATION COST
            STC.Cexc_Cont = STC.Vexc_Cont * Math.Max(C.C_EXC.MC(C.C_EXC.ContaminationM) - 1, 0)
            'HAULING COST
            STC.Cexc_Haul = Minst * C.C_EXC.H_E * STC.Vexc_Haul
            'COST SUM
            STC.Cexc = STC.Cexc_Back + STC.Cexc_Comp + STC.Cexc_Soil + STC.Cexc_Rock + STC.Cexc_Cont + STC.Cexc_Haul
        End Sub
        ''' <summary>
        ''' Rebuilds every running total from stage 0 upward. Stage 0 is paired with itself, and
        ''' stage i adds its own cost to stage i - 1's total. Example: stage costs 0, 300 and 200
        ''' give totals 0, 300 and 500.
        ''' </summary>
        Private Sub Add_ExcavationCostTotals(ByRef STC() As StageCost)
            If IsNothing(STC) = True Then Exit Sub
            Dim i As Integer
            Dim LastN As Integer = STC.GetUpperBound(0)
            Add_ExcavationCostTotals(STC(0), STC(0))
            If LastN = 0 Then Exit Sub
            For i = 1 To LastN
                Add_ExcavationCostTotals(STC(i - 1), STC(i))
            Next
        End Sub
        Private Sub Add_ExcavationCostTotals(ByRef STC1 As StageCost, ByRef STC2 As StageCost)
            STC2.Cexc_BackMT = STC2.Cexc_BackM + STC1.Cexc_BackMT
            STC2.Cexc_BackIT = STC2.Cexc_BackI + STC1.Cexc_BackIT
            STC2.Cexc_BackT = STC2.Cexc_Back + STC1.Cexc_BackT
            STC2.Cexc_CompT = STC2.Cexc_Comp + STC1.Cexc_CompT
            STC2.Cexc_SoilT = STC2.Cexc_Soil + STC1.Cexc_SoilT
            STC2.Cexc_RockT = STC2.Cexc_Rock + STC1.Cexc_RockT
            STC2.Cexc_ContT = STC2.Cexc_Cont + STC1.Cexc_ContT
            STC2.Cexc_HaulT = STC2.Cexc_Haul + STC1.Cexc_HaulT
            STC2.CexcT = STC2.Cexc + STC1.CexcT
        End Sub
        ''' <summary>
        ''' Works from the last stage back to stage 1, so each subtraction uses the predecessor's
        ''' still-cumulative volumes before that predecessor is reduced in turn.
        ''' </summary>
        Private Sub Calculate_SubtractExcavationVolumeCosts(ByRef STC() As StageCost)
            If IsNothing(STC) = True Then Exit Sub
            Dim i, LastN As Integer
            LastN = STC.GetUpperBound(0)
            If LastN = 0 Then Exit Sub
            For i = LastN To 1 Step -1
                Calculate_SubtractExcavationVolumesCost(STC(i - 1), STC(i))
            Next
        End Sub
        ''' <summary>
        ''' Subtracts volumes only. Costs are derived from the reduced volumes afterwards.
        ''' </summary>
        Private Sub Calculate_SubtractExcavationVolumesCost(ByRef STC1 As StageCost, ByRef STC2 As StageCost)
            STC2.Vexc_Back += -STC1.Vexc_Back
            STC2.Vexc_Comp += -STC1.Vexc_Comp
            STC2.Vexc_Cont += -STC1.Vexc_Cont
            STC2.Vexc_Soil += -STC1.Vexc_Soil
            STC2.Vexc_Rock += -STC1.Vexc_Rock
            STC2.Vexc_Haul += -STC1.Vexc_Haul
        End Sub

        Private Function ReturnExcavationTypeFactor(ByRef MyN1 As Integer, ByRef C As COST, ByRef S3() As Strut3DD, ByRef SL3() As Slab3D, ByRef SUR3() As Surface3D) As Double
            Return 1
        End Function
        ''' <summary>
        ''' Returns F_Struts when any strut is active at the stage, otherwise 1. The result is never
        ''' below 1.
        ''' </summary>
        Private Function ReturnExcavationTypeFactor(ByRef MyN1 As Integer, ByRef C As COST, ByRef S3() As Strut3DD, ByRef SL3() As Slab3D, ByRef SUR3 As Surface3D) As Double
            Dim fe, FexcavationUnder As Double
            fe = 1
            FexcavationUnder = 1
            If ExcavationUnderStruts(MyN1, SUR3, S3) = True Then
                FexcavationUnder = C.C_EXC.F_Struts
                fe = Math.Max(fe, FexcavationUnder)
            End If
            Return fe
        End Function
        ''' <summary>
        ''' True when any strut is active at the stage. Otherwise the function falls through and
        ''' returns the Boolean default, False.
        ''' </summary>
        Private Function ExcavationUnderStruts(ByRef MyN1 As Integer, ByRef SUR3 As Surface3D, ByRef S3() As Strut3DD) As Boolean
            Dim tempStruts3D As Boolean = Struts3DareActive(MyN1, S3)
            If tempStruts3D = True Then Return tempStruts3D
        End Function
        ''' <summary>
        ''' Checks the flag at exactly the clamped stage, not any earlier one. It returns False when
        ''' the array is Nothing or no strut is active.
        ''' </summary>
        Private Function Struts3DareActive(ByRef MyN1 As Integer, ByRef S3() As Strut3DD) As Boolean
            If IsNothing(S3) = False Then
                Dim k, MyN As Integer
                For k = 0 To S3.GetUpperBound(0)
                    MyN = Math.Min(MyN1, S3(k).IsActive.GetUpperBound(0))
                    If S3(k).IsActive(MyN) = True Then
                        Return True
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Index of the first Type 1 (excavation) surface, or -1 when there is none.
        ''' </summary>
        Public Function ReturnExcavationSurfaceIndex(ByRef SUR3 As List(Of Surface3D)) As Integer
            Dim Nsur As Integer = -1
            For i As Integer = 0 To SUR3.Count - 1
                If SUR3(i).Type = 1 Then
                    Nsur = i
                    Exit For
                End If
            Next
            Return Nsur
        End Function

        ''' <summary>
        ''' With no excavation surface the depth factor stays 1.
        ''' </summary>
        Private Function ReturnExcavationDepthFactor(ByRef MyN1 As Integer, ByRef C As COST, ByRef SUR3 As List(Of Surface3D)) As Double
            Dim fe As Double = 1
            Dim i As Integer = ReturnExcavationSurfaceIndex(SUR3)
            If i >= 0 Then fe = ReturnExcavationDepthFactor(MyN1, C, SUR3(i))
            Return fe
        End Function
        ''' <summary>
        ''' When Use_Sizefactors is set the factor is f × (depth / ST_D) ^ m, with depth measured
        ''' from Zuser(0). A result of 0 or less is replaced by 1, but results between 0 and 1 are
        ''' kept. Example: f = 1, ST_D = 10 and m = 0.5 give 2 at depth 40 and 0.5 at depth 2.5.
        ''' </summary>
        Private Function ReturnExcavationDepthFactor(ByRef MyN1 As Integer, ByRef C As COST, ByRef SUR3 As Surface3D) As Double
            Dim fe As Double = 1
            Dim Dmax_exc, dexc As Double
            Dmax_exc = SUR3.Zuser(0)
            Dim i As Integer = Math.Min(MyN1, SUR3.IsActive.GetUpperBound(0))
            If C.C_EXC.Use_Sizefactors = True Then
                dexc = Dmax_exc - SUR3.Zuser(i)
                fe = C.C_EXC.f * (dexc / C.C_EXC.ST_D) ^ C.C_EXC.m
                If fe <= 0 Then fe = 1
            End If
            Return fe
        End Function

        ''' <summary>
        ''' First wall perimeter built on the same Perimeter3D as the surface, or -1 when none
        ''' exists or the list is Nothing.
        ''' </summary>
        Public Function ReturnWallPerimeterIndex(ByRef SUR3 As Surface3D, ByRef WP As List(Of WallPerimeter)) As Integer
            Dim i, il As Integer
            il = -1
            If IsNothing(WP) = False Then
                Dim Iper As Integer = SUR3.iPER
                For i = 0 To WP.Count - 1
                    If WP(i).PER_Index = Iper Then
                        il = i
                        Exit For
                    End If
                Next
            End If
            Return il
        End Function
        ''' <summary>
        ''' First surface built on the wall perimeter's Perimeter3D, or -1.
        ''' </summary>
        Public Function ReturnSurfacePerimeterIndex(ByRef WP As WallPerimeter, ByRef SUR3 As List(Of Surface3D)) As Integer
            Dim i, il As Integer
            il = -1
            If IsNothing(WP) = False Then
                Dim Iper As Integer = WP.PER_Index
                For i = 0 To SUR3.Count - 1
                    If SUR3(i).iPER = Iper Then
                        il = i
                        Exit For
                    End If
                Next
            End If
            Return il
        End Function

        ''' <summary>
        ''' Exposed wall face area: the depth below Zuser(0) at the stage times the perimeter
        ''' length. On an error it returns the product of whatever values were already set.
        ''' </summary>
        Public Function ReturnExcavationSideArea(ByRef SUR3 As Surface3D, ByRef PER As List(Of Perimeter3D), ByRef MyN1 As Integer, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Double
            On Error GoTo WRONG
            Dim Hmax, L As Double
            Dim i As Integer = Math.Min(MyN1, SUR3.IsActive.GetUpperBound(0))
            Hmax = Math.Abs(SUR3.Zuser(0) - SUR3.Zuser(i))
            L = PER(SUR3.iPER).ReturnLength(NN, NV, 0)
WRONG:
            Return Hmax * L
        End Function

        ''' <summary>
        ''' Stage cost per unit of exposed excavation face, summed over every excavation surface. It
        ''' returns 0 when there are no surfaces, no perimeter list or no face area. Example: a
        ''' total of 50000 over 500 of face gives 100.
        ''' </summary>
        Public Function Calculate_CodeIndexStage(ByRef MyN As Integer, ByRef SUR3 As List(Of Surface3D), ByRef PER As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef C3 As COST3D_MODEL) As Double
            If SUR3.Count = 0 Then Return Nothing
            If PER Is Nothing Then Return Nothing
            Dim Sum As Double = 0
            For i As Integer = 0 To SUR3.Count - 1
                If SUR3(i).Type = 1 Then
                    Sum += ReturnExcavationSideArea(SUR3(i), PER, MyN, NN, NV)
                End If
            Next
            If Sum > 0 Then Return C3.MyCost(MyN).C_Total / Sum
        End Function
#End Region

#Region "DEWATERING "
        'This occurs when surface water changes from SurfaceR (EXCAVATION OCCURS INSIDE THE SEGMENT) to SurfaceL (EXCAVATION OCCURS OUTSIDE THE SEGMENT)
        'CHECK IF EXCAVATION IS MADE FROM SURFACER OR SURFACEL
        Private Sub Calculate_DewateringCosts(ByRef Minst As Double, ByRef Mmat As Double, ByVal MyN1 As Integer, ByRef STC As StageCost, ByRef C As COST, ByRef DS() As DesignSection, ByRef P3 As Project3D_Deep)
            ' Dewatering needs an excavation surface. Surfaces after index 0 that share a
            ' perimeter with a wall perimeter are processed in order. The first such surface
            ' assigns the dewatering fields and later ones add to them, because DoCalc becomes
            ' True after the first call.
            Dim iper1, IwpPER As Integer
            IwpPER = ReturnExcavationSurfaceIndex(P3.Surfaces3D)
            If IwpPER < 0 Then Exit Sub
            Dim DoCalc As Boolean = False
            For i As Integer = 0 To P3.Surfaces3D.Count - 1
                If i > 0 Then
                    iper1 = ReturnWallPerimeterIndex(P3.Surfaces3D(i), P3.WallPerimeters)
                    If iper1 >= 0 Then
                        Calculate_DewateringCosts(Minst, Mmat, MyN1, STC, C, DS, P3.Surfaces3D(i), P3.Perimeters3D, P3.NODES, P3.NODES_VAR, P3.WallPerimeters(iper1), DoCalc)
                        DoCalc = True
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Decides whether dewatering applies to one surface and which rule to use. It compares the
        ''' stage water level with the initial level and the surface top, then passes the surface
        ''' plan area on as the area to be dewatered.
        ''' </summary>
        Private Sub Calculate_DewateringCosts(ByRef Minst As Double, ByRef Mmat As Double, ByVal MyN1 As Integer, ByRef STC As StageCost, ByRef C As COST, ByRef DS() As DesignSection, ByRef SUR3D As Surface3D, ByRef PER As List(Of Perimeter3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As WallPerimeter, ByVal OptAddCosts As Boolean)
            Dim WTrex, wtrinside As Double
            Dim iper As Integer = SUR3D.iPER
            Dim Asurf As Double = Surface3Darea(SUR3D, PER, NN, NV)
            Dim nS As Integer = DS(WP.DS_Index).GetNumberOfStages
            Dim i As Integer = WP.W_Index
            Dim MyN As Integer = Math.Min(MyN1, SUR3D.Zuser.GetUpperBound(0))
            Dim elSur1 As Double = SUR3D.Zuser(0)
            ' This replaces the Zuser-based clamp above, so the stage used for water levels is
            ' limited by the design section's stage count.
            MyN = Math.Min(MyN1, DS(WP.DS_Index).GetNumberOfStages)

            'Describe how the surface water impacts the excavation
            Dim WATER_type As Integer = DS(WP.DS_Index).Staging(i).S(nS).DR_Side
            'USE IT TO CHECK IF THE SURFACE WATER IS ON THE RIGHT OR LEFT
            If WATER_type = 0 Then
                ' With no drawdown side given, the side is inferred from the final stage surfaces.
                ' A right surface starting above the left surface elevation gives side 1,
                ' otherwise side -1.
                WATER_type = -1
                Dim Vleft As Double = DS(WP.DS_Index).Staging(i).S(nS).GetSurfaceELleft
                If DS(WP.DS_Index).Staging(i).S(nS).SurfaceR(0).Y > Vleft Then WATER_type = 1
            End If
            ' Side -1 reads the Zexc water levels and side 1 the Z levels. Any other side value
            ' leaves both at 0.
            If WATER_type = -1 Then
                WTrex = DS(WP.DS_Index).Staging(i).S(0).Water.Zexc
                wtrinside = DS(WP.DS_Index).Staging(i).S(MyN).Water.Zexc
            ElseIf WATER_type = 1 Then
                WTrex = DS(WP.DS_Index).Staging(i).S(0).Water.Z
                wtrinside = DS(WP.DS_Index).Staging(i).S(MyN).Water.Z
            End If
            ' Cost is charged only when the stage water level is at or below the surface top and
            ' lower than the initial level. Example: initial -2, stage -8 and top 0 qualify.
            If wtrinside <= elSur1 And wtrinside < WTrex Then
                If OptAddCosts = False Then
                    Calculate_DewateringCosts(Minst, Mmat, MyN, STC, C, DS(WP.DS_Index).Staging(i).S, Asurf)
                Else
                    Calculate_DewateringCostsAdd(Minst, Mmat, MyN, STC, C, DS(WP.DS_Index).Staging(i).S, Asurf)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Assigns dewatering results for one area. The well count is area / spacing² unless a user
        ''' count is given, and well length is count times Wells_ST_D. Pumps are wells divided by
        ''' wells per pump, rounded up. Example: area 2500 and spacing 10 give 25 wells; with 4
        ''' wells per pump, 6.25 becomes 7 pumps and 28 served wells.
        ''' </summary>
        Private Sub Calculate_DewateringCosts(ByRef Minst As Double, ByRef Mmat As Double, ByVal MyN As Integer, ByRef STC As StageCost, ByRef C As COST, ByRef ST As List(Of Stage), ByRef AdewaterALL As Double)
            Dim nS As Integer = ST.Count - 1
            Dim nw_AREA As Double
            If C.C_WTR.Include_wells = True Then
                If C.C_WTR.Wells_User = True Then
                    nw_AREA = C.C_WTR.Wells_Nuser
                Else
                    nw_AREA = AdewaterALL / (C.C_WTR.Wells_SP) ^ 2
                End If
            End If
            Dim nw_ACT As Double
            Dim wL_ALL As Double = nw_AREA * C.C_WTR.Wells_ST_D
            Dim Cmat As Double = Mmat * wL_ALL * C.C_WTR.Wells_MAT
            Dim Vinst As Double = Minst * wL_ALL * C.C_WTR.Wells_INST
            Dim np As Double
            Dim npACT As Double
            If C.C_WTR.Include_Pumps = True Then
                If C.C_WTR.Pumps_User = True Then
                    np = C.C_WTR.Pumps_Nuser
                    npACT = np
                Else
                    np = nw_AREA / C.C_WTR.Pumps_Nwell
                    If nw_AREA > 0 Then
                        np = Math.Max(np, 1)
                        ' CInt differing from the value means there is a fraction, and Int(np + 1)
                        ' then rounds a positive count up to the next whole pump.
                        If CInt(np) <> np Then np = Int(np + 1)
                    End If
                    nw_ACT = np * C.C_WTR.Pumps_Nwell
                    ' The active pump count is at least 1 here, so with pumps included, pumping
                    ' time is charged for one pump even when no wells were computed.
                    npACT = Math.Max(np, 1)
                    If npACT > 0 Then
                        If CInt(npACT) <> npACT Then npACT = Int(npACT + 1)
                    End If
                End If
            End If
            Dim T As Double
            ' TimeType 0 uses a fixed time per stage, 1 spreads the total over ST.Count - 1 stages
            ' and 2 uses the stage's own duration. Any other value gives 0 pumping time and so no
            ' pump installation cost.
            Select Case C.TimeType
                Case 0 : T = C.TimePerStage
                Case 1 : T = C.TimeTotal / nS
                Case 2
                    Dim m As Integer = Math.Min(MyN, nS)
                    T = ST(m).Stage_Duration
            End Select
            Dim COSTinst As Double = T * npACT * Minst * C.C_WTR.Pumps_INST
            STC.Time_Dewater = T
            STC.WTR_Lwells = wL_ALL
            STC.WTR_nPumps = np
            STC.WTR_nPumpsACT = npACT
            STC.WTR_nWells = nw_AREA
            STC.WTR_nWellsACT = nw_ACT
            STC.Cwtr_Wells_INST = Vinst
            STC.Cwtr_Wells_MAT = Cmat
            STC.Cwtr_Pumps_I = COSTinst
            STC.Cwtr_Pumps_IT = STC.Cwtr_Pumps_I
            STC.Cwtr = STC.Cwtr_Wells_INST + STC.Cwtr_Wells_MAT + STC.Cwtr_Pumps_I
            STC.Cwtr_T = STC.Cwtr
        End Sub
        ''' <summary>
        ''' Adds one more area's dewatering to STC. Pump time here is cumulative up to the stage:
        ''' TimeType 0 multiplies by MyN, and TimeType 2 sums the durations of stages 0 to m and
        ''' repeats the last one for stages past the list. Example: durations 10, 20 and 30 with MyN
        ''' = 4 give 120.
        ''' </summary>
        Private Sub Calculate_DewateringCostsAdd(ByRef Minst As Double, ByRef Mmat As Double, ByVal MyN As Integer, ByRef STC As StageCost, ByRef C As COST, ByRef ST As List(Of Stage), ByRef AdewaterALL As Double)
            Dim nS As Integer = ST.Count - 1
            Dim nw_AREA As Double
            If C.C_WTR.Include_wells = True Then
                If C.C_WTR.Wells_User = True Then
                    nw_AREA = C.C_WTR.Wells_Nuser
                Else
                    nw_AREA = AdewaterALL / (C.C_WTR.Wells_SP) ^ 2
                End If
            End If
            Dim nw_ACT As Double
            Dim wL_ALL As Double = nw_AREA * C.C_WTR.Wells_ST_D
            Dim Cmat As Double = Mmat * wL_ALL * C.C_WTR.Wells_MAT
            Dim Vinst As Double = Minst * wL_ALL * C.C_WTR.Wells_INST

            Dim np As Double
            Dim npACT As Double
            If C.C_WTR.Include_Pumps = True Then
                If C.C_WTR.Pumps_User = True Then
                    np = C.C_WTR.Pumps_Nuser
                    npACT = np
                Else
                    np = nw_AREA / C.C_WTR.Pumps_Nwell
                    If nw_AREA > 0 Then
                        np = Math.Max(np, 1)
                        If CInt(np) <> np Then np = Int(np + 1)
                    End If
                    npACT = np
                    nw_ACT = C.C_WTR.Pumps_Nwell * npACT
                    If nw_ACT > 0 Then
                        npACT = Math.Max(npACT, 1)
                        If CInt(npACT) <> np Then npACT = Int(npACT + 1)
                    End If
                End If
            End If
            Dim T As Double
            Select Case C.TimeType
                Case 0 : T = C.TimePerStage * MyN
                Case 1 : T = C.TimeTotal / nS
                Case 2
                    Dim m As Integer = Math.Min(MyN, nS)
                    For i As Integer = 0 To m
                        T += ST(i).Stage_Duration
                    Next
                    For i As Integer = m + 1 To MyN
                        T += ST(m).Stage_Duration
                    Next
            End Select
            Dim COSTinst As Double = T * npACT * Minst * C.C_WTR.Pumps_INST
            STC.Time_Dewater += T
            STC.WTR_Lwells += wL_ALL
            STC.WTR_nPumps += np
            STC.WTR_nPumpsACT += npACT
            STC.WTR_nWells += nw_AREA
            STC.WTR_nWellsACT += nw_ACT
            STC.Cwtr_Wells_INST += Vinst
            STC.Cwtr_Wells_MAT += Cmat
            ' The per-call pump cost is overwritten, so it holds the last area's value, while
            ' Cwtr_Pumps_IT, Cwtr and Cwtr_T accumulate across areas.
            STC.Cwtr_Pumps_I = COSTinst
            STC.Cwtr_Pumps_IT += STC.Cwtr_Pumps_I
            Dim Cthis As Double = Vinst + Cmat + COSTinst
            STC.Cwtr += Cthis
            STC.Cwtr_T += Cthis
        End Sub

#End Region

#Region "DEEP 3D: CALCULATE BASEMENT WALL QUANTITIES"
        ''' <summary>
        ''' Fills the wall quantity fields of SC for one wall or item: lagging area, steel and pile
        ''' lengths, steel beam and sheet weights, concrete, trench and tremie volumes, and rebar
        ''' weight, all chosen by WallType. Steel weight is volume × 7850 × 0.001 (7.85 t/m³), or
        ''' 490 × 0.0005 = 0.245 tons per cubic foot in unit system 1.
        ''' </summary>
        Public Sub Calculate_WallItem_Quantities(ByRef W As Wall, ByRef SC As StageCost, ByRef C As COST, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef Hexc As Double, ByRef R As RT_Wall, ByRef WallLength As Double, ByVal OptConsiderAsSecondary As Boolean, ByRef ItemHorSpacing As Double, ByRef WallTop As Double, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim UnitSys As Integer = MyI.UnitSystem
            Dim CWr, WLag1, WRo, WAR, WM, WSh1, WRe As Double
            WLag1 = 0 : WSh1 = 0
            i = 0
            Dim tempL As Double = MyI.ConvLD
            Dim tempD As Double = MyI.ConvDX ^ 2
            Dim kw As Double = 0.001        'saved for unit conversion
            Dim rhosteel As Integer = 7850      'plus - 400 kg/m3 for reinforcement cage
            If MyI.UnitSystem = 1 Then kw = 0.0005 : rhosteel = 490
            WAR = 0
            WM = 0

            'CALCULATES WALL AREAS
            'GEOMETRY
            Dim WallH1, WallL1, WallA1 As Double
            ' These three drive lagging area, steel length and pile length. Types that do not set
            ' them contribute 0.
            WallH1 = 0 : WallL1 = 0 : WallA1 = 0     'Total wall areas
            '      INITIALIZE STEEL PLATE GEOMETRY AND RETURN TOTAL GEOMETRY
            Select Case W.WallType
                ' Piled walls get steel beams along their full length only when unreinforced, and
                ' lagging uses the excavation height passed in.
                Case 0  'PILED WALL
                    WallL1 = WallLength
                    If W.UseReinforcement = False Then
                        WallA1 = WallLength
                    Else
                        WallA1 = 0
                    End If
                    WallH1 = Hexc
                Case 1, 8  'CONDUIT WALL AND SHEET PILE
                    ' Sheet-type walls put their length into WM, which is used only for sheet
                    ' weight.
                    WallA1 = 0 : WM = WallLength
                Case 2
                    WallL1 = WallLength
                    If W.UseReinforcement = False Then
                        WallA1 = WallLength
                    Else
                        WallA1 = 0
                    End If
                    ' A secondary item of type 2 carries no steel beam.
                    If OptConsiderAsSecondary = True Then WallA1 = 0
                Case 3
                    WallL1 = WallLength
                    If W.UseReinforcement = False Then
                        WallA1 = WallLength
                    Else
                        WallA1 = 0
                    End If
                Case 4
                    WallA1 = 0
                Case 5
                    WallL1 = WallLength
                    WallA1 = WallLength
                Case 7                      'RIGHT TRAPEZOID
                    WallA1 = 0
            End Select

            SC.Qwall_Lagging_A = WallH1
            SC.Qwall_Steel_L = WallA1
            SC.Qwall_Lpile = WallL1
            ' Steel weight is the beam length times the section area, converted to length units
            ' squared, times density. A double channel doubles it.
            CWr = WallA1 * W.Beam.A * tempD * rhosteel * kw
            If W.UseDoubleChannel Then CWr *= 2
            SC.Qwall_Steel_W = CWr
            CWr = W.Sheet.A * WM * tempD * rhosteel * kw
            If W.WallType = 8 Then CWr = W.CombinedSheet.A * WM * tempD * rhosteel * kw
            If W.WallType = 9 Then CWr = W.MyBoxSheet.SheetEquivalent.A * WM * tempD * rhosteel * kw
            SC.Qwall_Sheet_W = CWr

            'CONCRETE AREAS
            Dim dVconc, dVtremie, dVtrenchRock, dVtrenchSoil, dVSubTrenchRock, dVsubtotal As Double
            Dim Lrock As Double
            dVconc = 0
            dVtrenchRock = 0
            dVtrenchSoil = 0
            dVsubtotal = 0
            Select Case W.WallType
                Case 0  'PILED WALL
                    If W.UseReinforcement = False Then
                        If C.C_WALL.SP_Type = 0 Then
                            WRo = 0
                        ElseIf C.C_WALL.SP_Type = 1 Then
                            WRo = Math.PI * (W.W ^ 2 / 4) * WallLength
                        End If
                        ' For unreinforced piles, a pile diameter larger than the beam depth
                        ' (compared to two decimals) means the pile is concreted whatever SP_Type
                        ' says. Example: a 0.9 diameter over a 0.6 beam gives π × 0.81 / 4 × L.
                        If Math.Round(W.W, 2) > Math.Round(W.Beam.D * P3.GeneralInfo.ConvDX, 2) Then
                            WRo = Math.PI * (W.W ^ 2 / 4) * WallLength
                        End If
                    Else
                        WRo = Math.PI * (W.W ^ 2 / 4) * WallLength
                        ' Reinforced piles spread the pile concrete over the spacing S.
                        WRo = WRo * (1 / W.S)
                    End If
                Case 1, 8  'CONDUIT WALL AND SHEET PILE
                    WRo = 0
                Case 2
                    WRo = Math.PI * (W.W ^ 2 / 4) * WallLength
                    If OptConsiderAsSecondary = True Then
                        If W.Secant_EmptyPile_Different = True Then
                            WRo = Math.PI * (W.Secant_EmptyPile_Size ^ 2 / 4) * WallLength
                        End If
                    End If
                Case 3
                    WRo = Math.PI * (W.W ^ 2 / 4) * WallLength
                Case 4  'DIAPHRAGM WALL
                    WRo = 0
                    ' Diaphragm panels dig a trench of length × thickness × horizontal spacing.
                    ' The rock part is measured between WallTop and WallTop - WallLength, and the
                    ' soil part is the difference. Class indices 29 and 30 use the diaphragm
                    ' cross-section area instead.
                    dVtrenchSoil = WallLength * W.W * ItemHorSpacing
                    Lrock = L_ROCK_WALLitem(B, MyI, WallTop, WallTop - WallLength, P3)
                    dVtrenchRock = W.W * Lrock * ItemHorSpacing
                    If W.WallTypeClassIndex = 29 Or W.WallTypeClassIndex = 30 Then
                        dVtrenchSoil = WallLength * W.Diaphragm(0).A * MyI.ConvDX ^ 2
                        dVtrenchRock = Lrock * W.Diaphragm(0).A * MyI.ConvDX ^ 2
                    End If
                    dVsubtotal = dVtrenchSoil - dVtrenchRock
                Case 5
                    dVtrenchSoil = WallLength * W.W
                    Lrock = L_ROCK_WALLitem(B, MyI, WallTop, WallTop - WallLength, P3)
                    dVtrenchRock = W.W * Lrock
                    dVsubtotal = dVtrenchSoil - dVtrenchRock
                Case 7
                    Try
                        WRo = Region_Area(R.x, R.y, True)
                    Catch ex As Exception
                    End Try
            End Select
            ' SW_Over is an overbreak percentage applied to every concrete and trench volume.
            ' Example: 12.7 with SW_Over 10 becomes about 14.0.
            WRo *= (1 + C.C_WALL.SW_Over / 100)
            dVtrenchSoil *= (1 + C.C_WALL.SW_Over / 100)
            dVsubtotal *= (1 + C.C_WALL.SW_Over / 100)
            dVtrenchRock *= (1 + C.C_WALL.SW_Over / 100)
            ' Unit system 1 converts cubic feet to cubic yards.
            Select Case UnitSys
                Case 1
                    WRo *= (1 / 27)
                    dVtrenchSoil *= (1 / 27)
                    dVtrenchRock *= (1 / 27)
                    dVsubtotal *= (1 / 27)
            End Select
            ' Secondary items add no trench or tremie volume.
            If OptConsiderAsSecondary = True Then
                dVtrenchSoil = 0
                dVtrenchRock = 0
                dVsubtotal = 0
            End If
            SC.Qwall_Conc_V = WRo           'This volume is the one calculated as the diameter of the pile
            SC.Qwall_Tremie_V = dVtrenchSoil
            SC.Qwall_Tremie_Vrock = dVtrenchRock
            SC.Qwall_Tremie_Vsoil = dVsubtotal
            'Calculate Rebar Area and Weight
            Dim rw As Double
            ' Rt is the rebar area per unit wall length, Ast times the tie multiplier Mties. rw is
            ' the rebar length, starting at the wall length.
            Dim Ri, Rt As Double
            rw = WallLength
            Ri = 0.0#
            Select Case W.WallType
                Case 0  'PILED WALL
                    If W.UseReinforcement = False Then
                        Rt = 0
                    Else
                        If W.UsePlainConcrete = False Then
                            Rt = W.Diaphragm(0).RStop(0).Ast * C.C_SLB.Mties
                        Else
                            Rt = 0
                        End If
                    End If
                Case 1, 8  'CONDUIT WALL AND SHEET PILE
                    Rt = 0
                Case 2
                    If W.UseReinforcement = False Then
                        Rt = 0
                    Else
                        If W.UsePlainConcrete = False Then
                            Rt = W.Diaphragm(0).RStop(0).Ast * C.C_SLB.Mties
                        Else
                            Rt = 0
                        End If
                    End If
                    If OptConsiderAsSecondary = True Then
                        Rt = 0

                        If W.WallTypeClassIndex = 34 Or W.WallTypeClassIndex = 35 Then
                            Rt = W.SecondaryPile.RStop(0).Ast * C.C_SLB.Mties
                        End If
                    End If
                Case 3
                    If W.UseReinforcement = False Then
                        Rt = 0
                    Else
                        If W.UsePlainConcrete = False Then
                            Rt = W.Diaphragm(0).RStop(0).Ast * C.C_SLB.Mties
                        Else
                            Rt = 0
                        End If
                    End If
                Case 4
                    Rt = (W.Diaphragm(0).RSbot(0).Ast + W.Diaphragm(0).RStop(0).Ast) * C.C_SLB.Mties
                    ' Diaphragm rebar combines top and bottom steel and is divided by the spacing
                    ' S.
                    Rt /= W.S
                Case 5
                    Rt = 0
                Case 7
                    Try
                        For i = 0 To R.RebarSets.Count - 1
                            If R.REB_Use(i) = True Then
                                If R.REB_S(i) <> 0 Then Rt += R.REB_Ast(i) * tempL / R.REB_S(i)
                                ' For trapezoid sections each used bar set adds its straight
                                ' end-to-end length to rw, and shrinkage steel is spread over the
                                ' total length.
                                Dim ubound As Integer = R.RL(i).xp.GetUpperBound(0) : rw += Math.Sqrt((R.RL(i).xp(ubound) - R.RL(i).xp(0)) ^ 2 + (R.RL(i).yp(ubound) - R.RL(i).yp(0)) ^ 2)
                            End If
                        Next
                        Rt += R.REB_ShrinkAS / rw
                    Catch ex As Exception
                    End Try
            End Select
            ' Rebar weight is area converted to length units squared, times length, times density
            ' and the weight factor.
            Rt *= tempD
            WRe = Rt * rw * rhosteel * kw
            SC.Qwall_Rebar_W = WRe
        End Sub

#End Region

#Region "DEEP3D: CALCULATE SLAB QUANTITIES"

        ''' <summary>
        ''' Prices every slab active at any stage up to MyN. In this method Vslab holds rebar
        ''' weight, Vunit concrete volume and Wreb slab area. Rebar per unit area is (top + bottom
        ''' Ast) × 2 / (Bf × ConvDX), times the area, Mties and the steel unit weight. On any error
        ''' all slab fields are reset to 0.
        ''' </summary>
        Public Sub CostCalc_Slabs(ByVal Minst As Double, ByVal Mmat As Double, ByRef SP As List(Of Slab3D), ByRef STC As StageCost, ByRef C As COST, ByRef MyN As Integer, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            If SP.Count = 0 Then Exit Sub
            Dim a, i, b As Integer
            Dim TRUESLAB() As Integer
            Dim Vslab() As Double
            Dim Wrebar() As Double
            Dim V_all, W_all As Double
            Dim Wunit As Double
            Dim Wreb() As Double
            Try
                b = SP.Count - 1
                ReDim TRUESLAB(b)
                For a = 0 To b
                    If IsActiveUpToStage(SP(a).IsActive, MyN) = True Then TRUESLAB(a) = 1
                Next
                ReDim Vslab(b)
                ReDim Wrebar(b)
                ReDim Wreb(b)
                Wunit = 7.85            'Unit weight of reinforcement steel (tons/m3)
                If MyI.UnitSystem = 1 Then Wunit = 0.245
                ' The steel unit weight is converted by the length-unit factor squared so it
                ' matches rebar areas given in section units.
                Wunit *= MyI.ConvDX ^ 2        'Unt weight (based on the length increment)

                For i = 0 To b
                    If TRUESLAB(i) > 0 Then
                        Wreb(i) = SP(i).GetArea(P3)
                        Wrebar(i) = (P3.Slabs(SP(i).SL_Index).RStop(0).Ast + P3.Slabs(SP(i).SL_Index).RSbot(0).Ast) * 2 / (P3.Slabs(SP(i).SL_Index).Bf * P3.GeneralInfo.ConvDX)
                        Vslab(i) = Wrebar(i) * Wreb(i) * C.C_SLB.Mties * Wunit
                        Vslab(i) *= TRUESLAB(i)
                        W_all += Vslab(i)
                    End If
                Next

                Dim Vunit(b) As Double
                Dim Vconv As Double = 1
                ' Concrete volume is divided by 27 in unit system 1, giving cubic yards.
                If MyI.UnitSystem = 1 Then Vconv = 27
                Wunit = 1.0# / Vconv             'WILL GET VOLUME IN M3
                For i = 0 To b
                    If TRUESLAB(i) > 0 Then
                        Vunit(i) = SP(i).GetVolume(P3) * Wunit
                        Vunit(i) *= TRUESLAB(i)
                        V_all += Vunit(i)
                    End If
                Next
                STC.Qslab_Vconc = V_all : STC.Qslab_Wrebar = W_all

                'CALCULATE SLAB COSTS
                If MOD_COST3D.Cost3D.SlabDepthFactors.Use = False Then
                    'FOR CONVENTIONAL COSTING (NO FACTOR)
                    If C.C_SLB.Conventional = False Then
                        ' When costing is not conventional, installation is also multiplied by
                        ' Mtop.
                        STC.Cslab_INST_Conc = V_all * C.C_SLB.C_INST * C.C_SLB.Mtop * Minst
                        STC.Cslab_INST_Rebar = W_all * C.C_SLB.R_INST * C.C_SLB.Mtop * Minst
                    Else
                        STC.Cslab_INST_Conc = V_all * C.C_SLB.C_INST * Minst
                        STC.Cslab_INST_Rebar = W_all * C.C_SLB.R_INST * Minst
                    End If
                Else
                    ' With depth factors, each slab's installation cost is scaled by
                    ' ReturnValue(ground level - slab elevation). Ground level comes from its
                    ' design section or from the perimeter elevation at node 0. Material cost
                    ' stays unscaled.
                    Dim DepthFactor1 As Double
                    Dim DepthFactor2 As Double
                    Dim Calc_depth As Double
                    If C.C_SLB.Conventional = False Then
                        DepthFactor1 = C.C_SLB.C_INST * C.C_SLB.Mtop * Minst
                        DepthFactor2 = C.C_SLB.R_INST * C.C_SLB.Mtop * Minst
                    Else
                        DepthFactor1 = C.C_SLB.C_INST * Minst
                        DepthFactor2 = C.C_SLB.R_INST * Minst
                    End If
                    For a = 0 To b
                        Dim Idept As Double
                        If TRUESLAB(a) > 0 Then
                            Idept = 1
                            Dim tempL As Double
                            If SP(a).RelateToDS = True Then
                                If SP(a).DS_Index >= 0 Then
                                    Dim DescL As DesignSection = P3.DesignSections(SP(a).DS_Index)
                                    Calc_depth = DescL.GetGroundLevel(0, 0)
                                End If
                            ElseIf SP(a).PER_Index >= 0 Then
                                Dim PerL As Perimeter3D = P3.Perimeters3D(SP(a).PER_Index)
                                Calc_depth = PerL.ReturnElevationAtNode(0, P3)
                            End If
                            tempL = Calc_depth - SP(a).Z
                            Idept = MOD_COST3D.Cost3D.SlabDepthFactors.ReturnValue(tempL)
                            STC.Cslab_INST_Conc += Vunit(a) * Idept * DepthFactor1
                            STC.Cslab_INST_Rebar += Vslab(a) * Idept * DepthFactor2
                        End If
                    Next
                End If

                'CALCULATE SLAB COST -- MATERIAL
                STC.Cslab_MAT_Conc = V_all * C.C_SLB.C_MAT * Mmat
                ' Material cost uses only volume and weight times unit price and Mmat, whatever
                ' the depth or Mtop setting.
                STC.Cslab_MAT_Rebar = W_all * C.C_SLB.R_MAT * Mmat

                STC.Cslab_INST = STC.Cslab_INST_Conc + STC.Cslab_INST_Rebar
                STC.Cslab_MAT = STC.Cslab_MAT_Conc + STC.Cslab_MAT_Rebar
                STC.Cslabs = STC.Cslab_MAT + STC.Cslab_INST
            Catch ex As Exception
                STC.Qslab_Vconc = 0
                STC.Qslab_Wrebar = 0
                STC.Cslab_INST_Conc = 0
                STC.Cslab_INST_Rebar = 0
                STC.Cslab_MAT_Conc = 0
                STC.Cslab_MAT_Rebar = 0
                If C.C_SLB.Conventional = False Then
                    STC.Cslab_INST_Conc = 0
                    STC.Cslab_INST_Rebar = 0
                End If
                STC.Cslab_INST = 0
                STC.Cslab_MAT = 0
                STC.Cslabs = 0
            End Try
        End Sub

        ''' <summary>
        ''' Adds basement-wall concrete and rebar to the slab fields of STC. A wall counts only if
        ''' it is flagged active at exactly stage MyN. Rebar is taken as 1 % of concrete volume
        ''' times Mties and unit weight. In this method Wrebar holds concrete volume and Vslab rebar
        ''' weight.
        ''' </summary>
        Public Sub CostCalc_BasementWalls(ByVal Minst As Double, ByVal Mmat As Double, ByRef SP As List(Of BasementWall), ByRef STC As StageCost, ByRef C As COST, ByRef MyN As Integer, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            If SP.Count = 0 Then Exit Sub
            Dim a, i, b As Integer
            Dim TRUEBW() As Integer
            Dim Vslab() As Double
            Dim Wrebar() As Double
            Dim V_all, W_all As Double
            Dim Wunit As Double
            Dim Wreb() As Double
            Dim AREA_ground_Reduction() As Double
            Try
                b = SP.Count - 1
                ReDim TRUEBW(b)
                ReDim Wreb(b)
                For a = 0 To b
                    If SP(a).IsActive(MyN) = True Then TRUEBW(a) = 1
                Next
                ReDim Vslab(b)
                ReDim AREA_ground_Reduction(b)
                Wunit = 7.85            'Unit weight of reinforcement steel (tons/m3)
                If MyI.UnitSystem = 1 Then Wunit = 0.245
                ReDim Wrebar(b)

                Dim Vconv As Double = 1
                If MyI.UnitSystem = 1 Then Vconv = 27
                Dim Vunit As Double = 1.0# / Vconv             'WILL GET VOLUME IN M3
                For i = 0 To b
                    If TRUEBW(i) > 0 Then
                        Wrebar(i) = SP(i).GetVolume
                        Wrebar(i) *= TRUEBW(i)
                        ' Rebar weight is computed from the volume before the cubic-yard
                        ' conversion, which matches the per-cubic-foot unit weight used in unit
                        ' system 1.
                        Vslab(i) = 0.01 * Wrebar(i) * C.C_SLB.Mties * Wunit
                        Wrebar(i) *= Vunit
                        V_all += Wrebar(i)
                        W_all += Vslab(i)
                    End If
                Next
                ' With no active wall volume the method leaves the slab figures from
                ' CostCalc_Slabs as they are.
                If V_all = 0 Then Exit Sub
                STC.Qslab_Vconc += V_all : STC.Qslab_Wrebar += W_all
                'CALCULATE SLAB COSTS
                If MOD_COST3D.Cost3D.SlabDepthFactors.Use = False Then
                    'FOR CONVENTIONAL COSTING (NO FACTOR)
                    If C.C_SLB.Conventional = False Then
                        ' Installation costs are added with += so they sit on top of the slab
                        ' costs already in STC.
                        STC.Cslab_INST_Conc += V_all * C.C_SLB.C_INST * C.C_SLB.Mtop * Minst
                        STC.Cslab_INST_Rebar += W_all * C.C_SLB.R_INST * C.C_SLB.Mtop * Minst
                    Else
                        STC.Cslab_INST_Conc += V_all * C.C_SLB.C_INST * Minst
                        STC.Cslab_INST_Rebar += W_all * C.C_SLB.R_INST * Minst
                    End If
                Else
                    Dim DepthFactor1 As Double
                    Dim DepthFactor2 As Double
                    Dim Calc_depth As Double
                    If C.C_SLB.Conventional = False Then
                        DepthFactor1 = C.C_SLB.C_INST * C.C_SLB.Mtop * Minst
                        DepthFactor2 = C.C_SLB.R_INST * C.C_SLB.Mtop * Minst
                    Else
                        DepthFactor1 = C.C_SLB.C_INST * Minst
                        DepthFactor2 = C.C_SLB.R_INST * Minst
                    End If
                    For a = 0 To b
                        Dim Idept As Double
                        If TRUEBW(a) > 0 Then
                            Idept = 1
                            Dim tempL As Double
                            Dim iSEC As Integer = -1
                            ' GetWallSegmentByTag returns the wall perimeter index through iSEC.
                            ' The design-section ground level is then taken from that perimeter,
                            ' and depth is measured to the wall's mid-height.
                            P3.GetWallSegmentByTag(SP(a).WallSegmentTag, iSEC)
                            If iSEC >= 0 Then
                                Dim DescL As DesignSection = P3.DesignSections(P3.WallPerimeters(iSEC).DS_Index)
                                Calc_depth = DescL.GetGroundLevel(0, 0)
                            End If
                            tempL = Calc_depth - (SP(a).ZTOP + SP(a).ZBASE) * 0.5
                            Idept = MOD_COST3D.Cost3D.SlabDepthFactors.ReturnValue(tempL)
                            STC.Cslab_INST_Conc += Wrebar(a) * Idept * DepthFactor1
                            STC.Cslab_INST_Rebar += Vslab(a) * Idept * DepthFactor2
                        End If
                    Next
                End If

                'CALCULATE WAL COST -- MATERIAL
                STC.Cslab_MAT_Conc += V_all * C.C_SLB.C_MAT * Mmat
                ' Material and the INST, MAT and overall sums are rebuilt from the combined slab
                ' and basement-wall fields.
                STC.Cslab_MAT_Rebar += W_all * C.C_SLB.R_MAT * Mmat

                STC.Cslab_INST = STC.Cslab_INST_Conc + STC.Cslab_INST_Rebar
                STC.Cslab_MAT = STC.Cslab_MAT_Conc + STC.Cslab_MAT_Rebar
                STC.Cslabs = STC.Cslab_MAT + STC.Cslab_INST
            Catch ex As Exception
                ' An error here resets all slab fields, including those set by CostCalc_Slabs.
                STC.Qslab_Vconc = 0
                STC.Qslab_Wrebar = 0
                STC.Cslab_INST_Conc = 0
                STC.Cslab_INST_Rebar = 0
                STC.Cslab_MAT_Conc = 0
                STC.Cslab_MAT_Rebar = 0
                If C.C_SLB.Conventional = False Then
                    STC.Cslab_INST_Conc = 0
                    STC.Cslab_INST_Rebar = 0
                End If
                STC.Cslab_INST = 0
                STC.Cslab_MAT = 0
                STC.Cslabs = 0
            End Try
        End Sub

#End Region

#End Region
    End Class

End Module
