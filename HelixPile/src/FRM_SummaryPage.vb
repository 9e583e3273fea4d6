' Shows pile, design-section and pile-cap result tables in a modal form, with one results page
' visible at a time. The second constructor fills every grid for the starting section and
' populates the section, footing and pile selectors. It then shows the form modally and disposes
' it once closed. Toggle buttons carry a page index in Tag and swap the single page held by
' TabControl1. Selector events re-run the Pass… fill methods for the section in nSectionCur, the
' footing picked in CBX_Caps and the pile in nWall or listWalls. Each fill turns a generator's
' two-dimensional string table into grid columns and rows, then the Color… helpers paint cells red
' where a value reaches its limit.
Imports System.Windows.Forms.DataVisualization.Charting
Public Class FRM_SummaryPage
    ''' <summary>
    ''' Index into the global DesignSections of the section whose pile, plate and cap grids are
    ''' shown. The constructor clamps it to 0 or more, and a user pick in listDesignSections
    ''' replaces it.
    ''' </summary>
    Private nSectionCur As Integer
    ''' <summary>
    ''' Index of the pile picked in listWalls, passed as iH to the single-pile fills. It is reset to
    ''' 0 when a footing is picked and clamped to the pile-support range in mode 0.
    ''' </summary>
    Private nWall As Integer = 0

    '0: extended summary view
    '1: extended summary one DS
    '2: PY criteria results
    '3: plate results
    '4: pile cap summary
    '5: pile cap reinforcement summary
    '6: pile cap punching checks
    Private tabPages(6) As TabPage

    ''' <summary>
    ''' When True, the one-section extended grid shows every pile of the section or footing stacked,
    ''' instead of the pile in nWall. Only CHK_ShowAllPiles sets it.
    ''' </summary>
    Private AllPiles As Boolean

    ''' <summary>
    ''' Builds the form only to record its controls: captions are localized, then the form's
    ''' controls are written under node in xDoc. No results are filled and the form is not shown.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()

        'generate form localization in odrder to save it to configuration file
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' Fills and shows the summary modally for section nSectionCur1. ShowCurrentDS True opens on
    ''' the one-section extended page, False on the all-sections page. New returns only after the
    ''' dialog closes, and the object it hands back is already disposed.
    ''' </summary>
    Public Sub New(ByVal nSectionCur1 As Integer, ByVal ShowCurrentDS As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        InitFormLocale()

        nSectionCur = nSectionCur1
        ' A negative index becomes 0, so section 0 is shown; an index past the end is not clamped,
        ' and the fills below stop inside their own Try blocks.
        nSectionCur = Math.Max(nSectionCur, 0)

        'pass initial summary results
        PassInitialSummaryResults(nSectionCur, True)
        ' PAN_502 stays hidden unless the global RunsDX is positive.
        If RunsDX > 0 Then PAN_502.Visible = True

        'populate lists with design sections and walls path
        Try
            ' Items are numbered from 0 to match their index in DesignSections, so a list index
            ' can be used directly as nSectionCur.
            For i As Integer = 0 To DesignSections.GetUpperBound(0)
                listDesignSections.Items.Add(CStr(i) & ": " & DesignSections(i).Name)
            Next
        Catch ex As Exception

        End Try

        ' Fills CBX_Caps and listWalls for the starting section; it must come before the
        ' SelectedIndex assignments below, which index into those lists.
        UpdateCBXforFootingsAndPiles(DesignSections(nSectionCur))

        'populate tap pages array
        '0: extended summary view
        '1: extended summary one DS
        '2: PY criteria results
        '3: plate results
        '4: pile cap summary
        '5: pile cap reinforcement summary
        '6: pile cap punching checks
        tabPages(0) = TAB_SummaryVsDSextended
        tabPages(1) = TAB_ExtendedOneDS
        tabPages(2) = TAB_PY_Response
        tabPages(3) = TAB_PLATES
        tabPages(4) = TAB_PileCAPresults
        tabPages(5) = TABPAGE_PILE_CAP_R
        tabPages(6) = TAB_PUNCHING

        ' Only the first page is added here. TabControl1 then holds one page at a time, which
        ' TOG_SUMMARY_PressedChanged swaps in.
        TabControl1.TabPages.Add(tabPages(0))

        'adjust appereance
        ToggleButton3.TextImageRelation = Windows.Forms.TextImageRelation.TextBeforeImage
        ToggleButton4.TextImageRelation = Windows.Forms.TextImageRelation.TextBeforeImage
        ToggleButton3.TextAlign = ContentAlignment.MiddleLeft
        ToggleButton4.TextAlign = ContentAlignment.MiddleLeft

        Try
            ' Setting SelectedIndex throws when the index is past the end of the list, and the
            ' empty Catch keeps the form opening. The assignment raises SelectedIndexChanged,
            ' whose handler is empty, and not the user-only SelectionChangeCommitted, so no grid
            ' is refilled.
            listDesignSections.SelectedIndex = nSectionCur
        Catch ex As Exception

        End Try

        Try
            ' On a footing-based section this raises CBX_Caps_SelectedIndexChanged, which rebuilds
            ' listWalls as numbered pile names for footing 0 and selects the first. With no
            ' footings the assignment throws and is ignored.
            CBX_Caps.SelectedIndex = 0
        Catch ex As Exception

        End Try

        Try
            ' Selects the first pile. The grids already show pile 0 from
            ' PassInitialSummaryResults, so nothing needs refilling.
            listWalls.SelectedIndex = 0
        Catch ex As Exception

        End Try

        'select radio group names
        ToggleButton3.RadioGroupName = "A"
        ' The two group buttons get different radio group names, so they do not release each
        ' other. ToggleButton3_PressedChanged and ToggleButton4_PressedChanged do that by hand.
        ToggleButton4.RadioGroupName = "B"

        ToggleButton4.Pressed = False
        ' Both groups start released, so the Pressed = True below is always a change and runs the
        ' group and page handlers.
        ToggleButton3.Pressed = False


        ToggleButton3.Enabled = True

        TOG_PLATE_RESULTS.Pressed = False

        ' set form values
        'set buttons values
        If Not ShowCurrentDS Then
            ' Pressing the group button first makes its page toggles visible. Pressing the page
            ' toggle then raises TOG_SUMMARY_PressedChanged, which swaps in the matching tab page.
            ToggleButton3.Pressed = True
            TOG_SummaryExtendedDS.Pressed = True
        Else
            ToggleButton4.Pressed = True
            TOG_ExtendedOneDS.Pressed = True
        End If

        Me.Focus()
        Me.ShowInTaskbar = True
        ' Blocks here until the form is hidden or closed; BTN1_Click hides it, which ends the
        ' modal loop.
        Me.ShowDialog()
        Try
            ' Runs once the dialog has ended, so a caller must not use the form object afterwards.
            Me.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Refills every results grid for the given section from scratch. The cap grids use the footing
    ''' picked in CBX_Caps, and the plate grid uses stage 0 of pile 0. The single-pile grids use
    ''' pile 0, or all piles when AllPiles is set. UpdateUnitsB is not read.
    ''' </summary>
    Private Sub PassInitialSummaryResults(ByVal nSectionCur As Integer, ByVal UpdateUnitsB As Boolean)
        'reset all results pages
        On Error Resume Next

        ' Under On Error Resume Next a failing call skips to the next statement, so one failing
        ' grid does not stop the others from being filled.
        DGV_ExtendedOneDS.Rows.Clear()
        DGV_ExtendedSummary.Rows.Clear()
        DGV_PY_Response.Rows.Clear()
        DGV_PileCapResults.Rows.Clear()
        ' Built over all sections, so it does not depend on nSectionCur.
        PassResultsToGridAllDesignSectionsExtended(DGV_ExtendedSummary, DesignSections)

        If AllPiles Then
            PassResultsToGridAllDesignSectionsExtendedViewOneDSallPiles(DGV_ExtendedOneDS, DesignSections(nSectionCur))
        Else
            PassResultsToGridAllDesignSectionsExtendedViewOneDS(DGV_ExtendedOneDS, DesignSections(nSectionCur), 0)
        End If


        PassResultsToGridPYcriteriaOneDS(DGV_PY_Response, DesignSections(nSectionCur), 0)

        PassResultsToGridPlateResultsStage(DGV_Plates, DesignSections(nSectionCur), 0, 0)
        ' CBX_Caps.SelectedIndex is -1 when nothing is picked; each cap fill clamps that to
        ' footing 0.
        PassResultsToGridPileCapStageSummary(DGV_PileCapResults, DesignSections(nSectionCur), CBX_Caps.SelectedIndex)
        PassResultsToPileCapReinforcementSummary(DGV_PILE_CAP_REINFORCEMENT, DesignSections(nSectionCur), CBX_Caps.SelectedIndex)
        PassResultsToPileCapPunchingSummary(DGV_PUNCHING, DesignSections(nSectionCur), CBX_Caps.SelectedIndex)

    End Sub

    'gets results into the All Design Sections vs Extended Summary View Summary View
    Private Sub PassResultsToGridAllDesignSectionsExtended(ByRef D As DataGridView, ByRef DS() As DesignSection)
        Try
            D.Rows.Clear()

            D.Columns.Clear()

            Dim myResultsSummary(,) As String
            ' The table is indexed (column, row): row 0 holds the column headers, column 0 the row
            ' headers, and data starts at (1, 1).
            Call GenerateSummaryTableAllDS(DS, myResultsSummary, True)

            'add columns
            Dim j As Integer
            ' These are upper bounds, not counts. T grid columns come from table columns 1 to T,
            ' and MyMaxN rows from table rows 1 to MyMaxN. For a table dimensioned (3, 2), three
            ' columns get headers from (1,0) to (3,0), and two rows are headed by (0,1) and (0,2).
            Dim MyMaxN As Integer = myResultsSummary.GetUpperBound(1)
            Dim T As Integer = myResultsSummary.GetUpperBound(0)
            Dim MyMaxSt As Integer = T - 1

            For j = 1 To T
                D.Columns.Add("COL" + CStr(j), myResultsSummary(j, 0))
                ' Sorting is disabled so rows stay in table order, which the coloring relies on
                ' when it reads row i as DS(i).
                D.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next


            Dim Res(MyMaxSt) As String
            Dim i As Integer

            For i = 1 To MyMaxN
                For j = 1 To T
                    Res(j - 1) = myResultsSummary(j, i)
                Next
                D.Rows.Add(Res)
                ' Table row i lands in grid row i-1, because the table's row 0 became the column
                ' headers.
                D.Rows(i - 1).HeaderCell.Value = myResultsSummary(0, i)
            Next

            ' The three flag arrays are indexed by grid column, and unset entries stay False, so
            ' only the columns switched on below are examined.
            Dim Ty As Integer = D.Columns.Count - 1
            Dim ExamineCol(Ty) As Boolean
            Dim ColLimit(Ty) As Double
            Dim RedIfSmallerB(Ty) As Boolean

            j = 0
            ' Grid column 0 is colored by the section's calculation state rather than by its text,
            ' because ColZeroIsStateB is passed True.
            ExamineCol(j) = True
            ColLimit(j) = 1
            RedIfSmallerB(j) = False

            j = 6
            ' Grid column 6 (table column 7) turns red at values of 1 or more. With fewer than
            ' seven columns this index throws, and the Catch leaves the grid uncolored.
            ExamineCol(j) = True
            ColLimit(j) = 1
            RedIfSmallerB(j) = False


            ColorDatagridViewCellsAllCellsALlDS(DGV_ExtendedSummary, ExamineCol, DS, ColLimit, RedIfSmallerB, True)
        Catch ex As Exception

        End Try
    End Sub

    ' Pile iH of the section. Mode 0 takes piles from PileSupports. Any other mode takes them from
    ' the footing picked in CBX_Caps, or the first footing when none is picked, so iH indexes a
    ' different list in each mode.
    Private Function SelectedPile(ByRef DS As DesignSection, ByVal iH As Integer) As Pile
        If DS.DaldaDexanalysisMode = 0 Then Return DS.PileSupports(iH)
        Return DS.Footings(Math.Max(0, CBX_Caps.SelectedIndex)).Piles(iH).MyPile
    End Function

    'gets results into the Single Design Section vs Extended Summary View Summary View
    Private Sub PassResultsToGridAllDesignSectionsExtendedViewOneDS(ByRef D As DataGridView, ByRef DS As DesignSection, ByRef iH As Integer)
        Try
            D.Rows.Clear()

            D.Columns.Clear()

            Dim myResultsPile(,) As String
            ' In mode 0, iH indexes PileSupports; otherwise it indexes the piles of the footing
            ' picked in CBX_Caps, so the same number can mean different piles.
            Dim MyPile As Pile = SelectedPile(DS, iH)

            ' The table generator is reached through the MyPile member and receives the whole Pile
            ' as an argument. The result has the same (column, row) layout with headers in row 0
            ' and column 0.
            MyPile.MyPile.GenerateSummaryTableAllStagesReportPile(myResultsPile, DS, MyPile)

            'add columns
            Dim j As Integer
            Dim MyMaxN As Integer = myResultsPile.GetUpperBound(1)
            Dim T As Integer = myResultsPile.GetUpperBound(0)
            Dim MyMaxSt As Integer = T - 1

            For j = 1 To T
                D.Columns.Add("COL" + CStr(j), myResultsPile(j, 0))
                D.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next


            Dim Res(MyMaxSt) As String
            Dim i As Integer

            For i = 1 To MyMaxN
                For j = 1 To T
                    Res(j - 1) = myResultsPile(j, i)
                Next
                D.Rows.Add(Res)
                D.Rows(i - 1).HeaderCell.Value = myResultsPile(0, i)
            Next

            'color cells

            Dim Ty As Integer = D.Columns.Count - 1
            Dim ExamineCol(Ty) As Boolean
            Dim ColLimit(Ty) As Double
            Dim RedIfSmallerB(Ty) As Boolean

            Dim iSBS As Integer = 0
            ' The check reads the header of table column 4, shown as grid column 3. If it starts
            ' with "PY", the three checked columns move right by four, to grid columns 13 to 15
            ' instead of 9 to 11.
            If myResultsPile(4, 0).StartsWith("PY") Then iSBS = 4


            'mip_q_Hk
            j = 9 + iSBS
            ' Each checked column turns red when its value is 1 or more; cells whose text is not a
            ' number are left as they are.
            ExamineCol(j) = True
            ColLimit(j) = 1
            RedIfSmallerB(j) = False

            'mip_q_bottom
            j = 10 + iSBS
            ExamineCol(j) = True
            ColLimit(j) = 1
            RedIfSmallerB(j) = False

            'mip_q_top
            j = 11 + iSBS
            ExamineCol(j) = True
            ColLimit(j) = 1
            RedIfSmallerB(j) = False

            ' Column 0 is never switched on here, so the Staging(0) state check does not run and
            ' only the value checks apply.
            ColorDatagridViewCellsAllCellsALlStages(D, ExamineCol, DS.Staging(0), ColLimit, RedIfSmallerB, True)
        Catch ex As Exception

        End Try
    End Sub

    'gets results into the Single Design Section vs Extended Summary View Summary View
    Private Sub PassResultsToGridAllDesignSectionsExtendedViewOneDSallPiles(ByRef D As DataGridView, ByRef DS As DesignSection)
        Try
            D.Rows.Clear()

            D.Columns.Clear()

            Dim myResultsPile(,) As String

            ' myResultsPile becomes the merged table for all piles, while myResultsPilei is reused
            ' for each pile's own table.
            Dim myResultsPilei(,) As String
            ' The piles side by side: the section's pile supports in mode 0, else the piles of the
            ' footing picked in CBX_Caps (the first when none is picked).
            Dim piles As New List(Of Pile), pileNames As New List(Of String)
            If DS.DaldaDexanalysisMode = 0 Then
                For ii As Integer = 0 To DS.PileSupports.Count - 1
                    ' Mode-0 piles are labelled by their 1-based position in PileSupports.
                    piles.Add(DS.PileSupports(ii)) : pileNames.Add(CStr(ii + 1))
                Next
            Else
                Dim MyFnum As Integer = Math.Max(0, CBX_Caps.SelectedIndex)
                For ii As Integer = 0 To DS.Footings(MyFnum).Piles.Count - 1
                    ' Footing piles are labelled with the Name of the nested pile object.
                    piles.Add(DS.Footings(MyFnum).Piles(ii).MyPile) : pileNames.Add(DS.Footings(MyFnum).Piles(ii).MyPile.MyPile.Name)
                Next
            End If
            ' The first pile's table is generated up front only to size the merged table and
            ' supply its headers. An empty pile list throws here, and the Catch leaves the grid
            ' empty.
            piles(0).MyPile.GenerateSummaryTableAllStagesReportPile(myResultsPilei, DS, piles(0))

            'add columns
            ReDim myResultsPile(myResultsPilei.GetUpperBound(0), piles.Count * myResultsPilei.GetUpperBound(1))

            ' The row titles (column 0) come from the first pile's table.
            For kk As Integer = 0 To myResultsPilei.GetUpperBound(0)
                ' For every column kk this copies row 0, the column headers, including the corner
                ' cell (0, 0).
                myResultsPile(kk, 0) = myResultsPilei(kk, 0)
            Next

            ' Each pile's rows are placed below the previous pile's: with M the per-pile upper row
            ' bound, pile ii's row jj lands at merged row ii*M + jj. With M = 4, pile index 1 row
            ' 2 goes to row 6, and three piles fill rows 1 to 12. The size comes from the first
            ' pile, so a pile with a larger table throws.
            For ii As Integer = 0 To piles.Count - 1
                piles(ii).MyPile.GenerateSummaryTableAllStagesReportPile(myResultsPilei, DS, piles(ii))
                For jj As Integer = 1 To myResultsPilei.GetUpperBound(1)
                    For kk As Integer = 1 To myResultsPilei.GetUpperBound(0)
                        myResultsPile(kk, ii * myResultsPilei.GetUpperBound(1) + jj) = myResultsPilei(kk, jj)
                    Next
                    ' Only the row header gets the pile name prefix, so rows from different piles
                    ' can be told apart.
                    myResultsPile(0, ii * myResultsPilei.GetUpperBound(1) + jj) = "pile " & pileNames(ii) & ", " & myResultsPilei(0, jj)
                Next
            Next

            Dim j As Integer
            Dim MyMaxN As Integer = myResultsPile.GetUpperBound(1)
            Dim T As Integer = myResultsPile.GetUpperBound(0)
            Dim MyMaxSt As Integer = T - 1

            For j = 1 To T
                D.Columns.Add("COL" + CStr(j), myResultsPile(j, 0))
                D.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next


            Dim Res(MyMaxSt) As String
            Dim i As Integer

            For i = 1 To MyMaxN
                For j = 1 To T
                    Res(j - 1) = myResultsPile(j, i)
                Next
                D.Rows.Add(Res)
                D.Rows(i - 1).HeaderCell.Value = myResultsPile(0, i)
            Next

            'color cells

            Dim Ty As Integer = D.Columns.Count - 1
            Dim ExamineCol(Ty) As Boolean
            Dim ColLimit(Ty) As Double
            Dim RedIfSmallerB(Ty) As Boolean

            Dim iSBS As Integer = 0
            ' Same "PY" header check as the single-pile view, read from the first pile's headers.
            If myResultsPile(4, 0).StartsWith("PY") Then iSBS = 4

            'mip_q_Hk
            i = 9 + iSBS
            ExamineCol(i) = True
            ColLimit(i) = 1
            RedIfSmallerB(i) = False

            'mip_q_bottom
            i = 10 + iSBS
            ExamineCol(i) = True
            ColLimit(i) = 1
            RedIfSmallerB(i) = False

            'mip_q_top
            i = 11 + iSBS
            ExamineCol(i) = True
            ColLimit(i) = 1
            RedIfSmallerB(i) = False

            ColorDatagridViewCellsAllCellsALlStages(D, ExamineCol, DS.Staging(0), ColLimit, RedIfSmallerB, True)
        Catch ex As Exception

        End Try
    End Sub

    'gets results into the Single Design Section vs Extended Summary View Summary View
    Private Sub PassResultsToGridPYcriteriaOneDS(ByRef D As DataGridView, ByRef DS As DesignSection, ByRef iH As Integer)
        Try
            D.Rows.Clear()

            D.Columns.Clear()

            Dim myResultsPY(,) As String
            ' The P-Y criteria table comes from the selected pile's MyRes, checked against the
            ' global PileSettlementCriteria. This grid gets no coloring.
            SelectedPile(DS, iH).MyRes.GenerateSummaryTablePYcriteria(myResultsPY, PileSettlementCriteria, DS)

            'add columns
            Dim j As Integer
            Dim MyMaxN As Integer = myResultsPY.GetUpperBound(1)
            Dim T As Integer = myResultsPY.GetUpperBound(0)
            Dim MyMaxSt As Integer = T - 1

            For j = 1 To T
                D.Columns.Add("COL" + CStr(j), myResultsPY(j, 0))
                D.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next


            Dim Res(MyMaxSt) As String
            Dim i As Integer
            For i = 1 To MyMaxN
                For j = 1 To T
                    Res(j - 1) = myResultsPY(j, i)
                Next
                D.Rows.Add(Res)
                D.Rows(i - 1).HeaderCell.Value = myResultsPY(0, i)
            Next
        Catch ex As Exception

        End Try
    End Sub

    'gets results into the Single Design Section vs Extended Summary View Summary View
    Private Sub PassResultsToGridPlateResultsStage(ByRef D As DataGridView, ByRef DS As DesignSection, ByRef iH As Integer, ByRef MyN As Integer)
        Try
            D.Rows.Clear()
            D.Columns.Clear()

            Dim myResultsPlates(,) As String
            ' iH picks the pile (SelectedPile) and MyN the stage.
            Dim MyPile As Pile = SelectedPile(DS, iH)
            ' iH picks the pile and MyN the stage; the plate table is built from the pile's MyRes
            ' results and is not colored.
            MyPile.MyPile.GenerateSummaryTable_IndividualPlates(myResultsPlates, DS, MyN, MyPile.MyRes)

            'add columns
            Dim j As Integer
            Dim MyMaxN As Integer = myResultsPlates.GetUpperBound(1)
            Dim T As Integer = myResultsPlates.GetUpperBound(0)
            Dim MyMaxSt As Integer = T - 1

            For j = 1 To T
                D.Columns.Add("COL" + CStr(j), myResultsPlates(j, 0))
                D.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next


            Dim Res(MyMaxSt) As String
            Dim i As Integer
            For i = 1 To MyMaxN
                For j = 1 To T
                    Res(j - 1) = myResultsPlates(j, i)
                Next
                D.Rows.Add(Res)
                D.Rows(i - 1).HeaderCell.Value = myResultsPlates(0, i)
            Next
        Catch ex As Exception

        End Try
    End Sub

    'gets results into the Single Footing stage summary form
    Private Sub PassResultsToGridPileCapStageSummary(ByRef D As DataGridView, ByRef DS As DesignSection, ByRef iFT As Integer)
        Try
            D.Rows.Clear()

            D.Columns.Clear()
            ' Mode-0 sections carry piles directly rather than footings, so the grid is left
            ' cleared and empty.
            If DS.DaldaDexanalysisMode = 0 Then Exit Sub

            ' -1 (no footing picked) becomes footing 0. Because iFT is ByRef, VB also writes the
            ' clamped value back to the variable or property the caller passed.
            iFT = Math.Max(0, iFT)

            Dim myResults(,) As String
            ' GenerateStageSummary returns its table rather than filling an argument; the layout
            ' is the same (column, row) form.
            myResults = DS.Footings(iFT).RES.GenerateStageSummary(True, DS.ProjectInfo, False)

            'add columns
            Dim j As Integer
            Dim MyMaxN As Integer = myResults.GetUpperBound(1)
            Dim T As Integer = myResults.GetUpperBound(0)
            Dim MyMaxSt As Integer = T - 1
            For j = 1 To T
                D.Columns.Add("COL" + CStr(j), myResults(j, 0))
                D.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next


            Dim Res(MyMaxSt) As String
            Dim i As Integer

            For i = 1 To MyMaxN
                For j = 1 To T
                    Res(j - 1) = myResults(j, i)
                Next
                D.Rows.Add(Res)
                D.Rows(i - 1).HeaderCell.Value = myResults(0, i)
            Next

        Catch ex As Exception

        End Try

    End Sub

    'gets results into the Single Footing stage summary form
    Private Sub PassResultsToPileCapReinforcementSummary(ByRef D As DataGridView, ByRef DS As DesignSection, ByRef iFT As Integer)
        Try
            D.Rows.Clear()

            D.Columns.Clear()
            If DS.DaldaDexanalysisMode = 0 Then Exit Sub

            D.RowHeadersWidth = 80
            iFT = Math.Max(0, iFT)

            Dim myResults(,) As String
            ' The strip table is produced by the footing itself rather than by its results object.
            myResults = DS.Footings(iFT).GenerateSlabStripSummaryTable(DS.ProjectInfo)

            'add columns
            Dim j As Integer
            Dim MyMaxN As Integer = myResults.GetUpperBound(1)
            Dim T As Integer = myResults.GetUpperBound(0)
            Dim MyMaxSt As Integer = T - 1
            For j = 1 To T
                D.Columns.Add("COL" + CStr(j), myResults(j, 0))
                D.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            Dim Res(MyMaxSt) As String
            Dim i As Integer

            For i = 1 To MyMaxN
                For j = 1 To T
                    Res(j - 1) = myResults(j, i)
                Next
                D.Rows.Add(Res)
                D.Rows(i - 1).HeaderCell.Value = myResults(0, i)
            Next

            Dim Ty As Integer = D.Columns.Count - 1
            Dim ExamineCol(Ty) As Boolean
            Dim ColLimit(Ty) As Double
            Dim RedIfSmallerB(Ty) As Boolean

            ' Every column is set 65 wide. Columns whose header starts with "RAT" are widened to
            ' 80 and turn red at values of 1 or more. A "RAT" column at index 0 is widened but
            ' never colored, since ColZeroIsStateB True makes ColorDatagridViewCellsAllCells skip
            ' column 0.
            For j = 0 To Ty
                D.Columns(j).Width = 65
                If D.Columns(j).HeaderText.StartsWith("RAT") Then
                    ExamineCol(j) = True
                    D.Columns(j).Width = 80
                    ColLimit(j) = 1
                    RedIfSmallerB(j) = False
                End If
            Next

            ColorDatagridViewCellsAllCells(D, ExamineCol, ColLimit, RedIfSmallerB, True)
        Catch ex As Exception

        End Try

    End Sub

    'gets results into the Single Footing stage summary form
    Private Sub PassResultsToPileCapPunchingSummary(ByRef D As DataGridView, ByRef DS As DesignSection, ByRef iFT As Integer)
        Try
            D.Rows.Clear()

            D.Columns.Clear()
            If DS.DaldaDexanalysisMode = 0 Then Exit Sub

            D.RowHeadersWidth = 80
            iFT = Math.Max(0, iFT)

            Dim myResultsPunching(,) As String
            ' The punching table comes from the footing's PunchingResults.
            myResultsPunching = DS.Footings(iFT).PunchingResults.GenerateSummaryTable(DS.ProjectInfo, False)

            'add columns
            Dim j As Integer
            Dim MyMaxN As Integer = myResultsPunching.GetUpperBound(1)
            Dim T As Integer = myResultsPunching.GetUpperBound(0)
            Dim MyMaxSt As Integer = T - 1
            For j = 1 To T
                D.Columns.Add("COL" + CStr(j), myResultsPunching(j, 0))
                D.Columns(j - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            Dim Res(MyMaxSt) As String
            Dim i As Integer

            For i = 1 To MyMaxN
                For j = 1 To T
                    Res(j - 1) = myResultsPunching(j, i)
                Next
                D.Rows.Add(Res)
                D.Rows(i - 1).HeaderCell.Value = myResultsPunching(0, i)
            Next

            Dim Ty As Integer = D.Columns.Count - 1
            Dim ExamineCol(Ty) As Boolean
            Dim ColLimit(Ty) As Double
            Dim RedIfSmallerB(Ty) As Boolean

            ' Same width and "RAT" coloring rule as the reinforcement grid.
            For j = 0 To Ty
                D.Columns(j).Width = 65
                If D.Columns(j).HeaderText.StartsWith("RAT") Then
                    ExamineCol(j) = True
                    D.Columns(j).Width = 80
                    ColLimit(j) = 1
                    RedIfSmallerB(j) = False
                End If
            Next

            ColorDatagridViewCellsAllCells(D, ExamineCol, ColLimit, RedIfSmallerB, True)
        Catch ex As Exception

        End Try

    End Sub

    'colors cells in all data grid views for which the limit has been exceeded
    Private Sub ColorDatagridViewCellsAllCellsALlDS(ByRef D As DataGridView, ByRef ExamineCol() As Boolean, ByRef DS() As DesignSection, ByRef ColLimit() As Double,
                                            ByRef RedIfSmallerB() As Boolean, ByRef ColZeroIsStateB As Boolean)
        ' A flagged column's cell turns red when its value reaches ColLimit: at or below it when
        ' RedIfSmallerB is set, otherwise at or above it. Cells are only ever painted, never
        ' reset, and the fills rebuild the rows before each call.
        Dim MyColor As Color
        MyColor = System.Drawing.Color.Red

        Dim colorFlag As Boolean = False
        Dim j As Integer
        Try
            Dim MyMaxSt As Integer = D.Columns.Count - 1
            For i = 0 To D.Rows.Count - 1
                For j = 0 To MyMaxSt
                    colorFlag = False
                    If ExamineCol(j) Then
                        If j = 0 AndAlso ColZeroIsStateB Then
                            'update state
                            If DS(i).CalculationState > 1 Then
                                colorFlag = True

                            End If
                            GoTo FinishColoring
                        End If
                        Try
                            ' The cell text is converted to Double by VB's implicit conversion, in
                            ' the current culture. Text that is not a number, or an empty Value,
                            ' throws, and the inner Catch leaves that cell unpainted. With limit 1
                            ' and RedIfSmallerB False, "1.00" and "1.35" turn red while "0.99"
                            ' does not.
                            Dim d1 As Double = D(j, i).Value.ToString
                            If RedIfSmallerB(j) Then
                                If d1 <= ColLimit(j) Then
                                    colorFlag = True
                                    GoTo FinishColoring
                                End If
                            Else
                                If d1 >= ColLimit(j) Then
                                    colorFlag = True
                                    GoTo FinishColoring
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
FinishColoring:
                    If colorFlag Then
                        D.Rows(i).Cells(j).Style.BackColor = MyColor
                    End If
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub

    'colors cells in all data grid views for which the limit has been exceeded
    Private Sub ColorDatagridViewCellsAllCellsALlStages(ByRef D As DataGridView, ByRef ExamineCol() As Boolean, ByRef ST As StageHolder, ByRef ColLimit() As Double,
                                            ByRef RedIfSmallerB() As Boolean, ByRef ColZeroIsStateB As Boolean)
        Dim MyColor As Color
        MyColor = System.Drawing.Color.Red

        Dim colorFlag As Boolean = False
        Dim j As Integer
        Try
            Dim MyMaxSt As Integer = D.Columns.Count - 1
            For i = 0 To D.Rows.Count - 1
                For j = 0 To MyMaxSt
                    colorFlag = False
                    If ExamineCol(j) Then
                        If j = 0 AndAlso ColZeroIsStateB Then
                            'update state
                            If Not ST.S(i).IsCalculated Then
                                colorFlag = True

                            End If
                            GoTo FinishColoring
                        End If
                        Try
                            Dim d1 As Double = D(j, i).Value.ToString
                            If RedIfSmallerB(j) Then
                                If d1 <= ColLimit(j) Then
                                    colorFlag = True
                                    GoTo FinishColoring
                                End If
                            Else
                                If d1 >= ColLimit(j) Then
                                    colorFlag = True
                                    GoTo FinishColoring
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
FinishColoring:
                    If colorFlag Then
                        D.Rows(i).Cells(j).Style.BackColor = MyColor
                    End If
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Applies the same value rule as the other two painters but has no state source: when
    ''' ColZeroIsStateB is True, column 0 is skipped outright.
    ''' </summary>
    Private Sub ColorDatagridViewCellsAllCells(ByRef D As DataGridView, ByRef ExamineCol() As Boolean, ByRef ColLimit() As Double,
                                            ByRef RedIfSmallerB() As Boolean, ByRef ColZeroIsStateB As Boolean)
        Dim MyColor As Color
        MyColor = System.Drawing.Color.Red

        Dim colorFlag As Boolean = False
        Dim j As Integer
        Try
            Dim MyMaxSt As Integer = D.Columns.Count - 1
            For i = 0 To D.Rows.Count - 1
                For j = 0 To MyMaxSt
                    colorFlag = False
                    If ExamineCol(j) Then
                        If j = 0 AndAlso ColZeroIsStateB Then
                            Continue For
                        End If
                        Try
                            Dim d1 As Double = D(j, i).Value.ToString
                            If RedIfSmallerB(j) Then
                                If d1 <= ColLimit(j) Then
                                    colorFlag = True
                                    GoTo FinishColoring
                                End If
                            Else
                                If d1 >= ColLimit(j) Then
                                    colorFlag = True
                                    GoTo FinishColoring
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
FinishColoring:
                    If colorFlag Then
                        D.Rows(i).Cells(j).Style.BackColor = MyColor
                    End If
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Hiding the form ends the ShowDialog call in the constructor, which then disposes the form.
    ''' </summary>
    Private Sub BTN1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Each page toggle's Tag holds its index into tabPages. On a press, TabControl1 is emptied and
    ''' given only that page. The page's own Tag, read as a Boolean, decides whether the section
    ''' list and its label are shown. Reading sender.Pressed and Tag this way relies on late
    ''' binding.
    ''' </summary>
    Private Sub TOG_SUMMARY_PressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TOG_SummaryExtendedDS.PressedChanged, TOG_ExtendedOneDS.PressedChanged, TOG_PY_Response.PressedChanged, TOG_PLATE_RESULTS.PressedChanged, TOG_PileCapSummary.PressedChanged, TOG_PileCapReinforcement.PressedChanged, TOG_PILE_CAP_PUNCHING.PressedChanged
        Try
            ' The toggle being released also raises this event; only the newly pressed toggle
            ' changes the page.
            If sender.Pressed = True Then
                Dim iTab As Integer = sender.tag
                TabControl1.TabPages.Clear()
                TabControl1.TabPages.Add(tabPages(iTab))
                Dim UseList As Boolean = TabControl1.TabPages(0).Tag
                Label1.Visible = UseList
                listDesignSections.Visible = UseList
                If iTab = 1 Then UseList = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub TAB_PAGES_SelectedTabChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            Dim iTab As Integer = TabControl1.SelectedIndex

            ' With one page in the control the index is 0; -1, raised when the pages are cleared,
            ' is ignored.
            If iTab >= 0 Then
                Label1.Visible = TabControl1.TabPages(iTab).Tag
                listDesignSections.Visible = TabControl1.TabPages(iTab).Tag
                Dim UseList As Boolean = TabControl1.TabPages(iTab).Tag
                If iTab = 1 Then UseList = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Raised only by a user pick in the list. It switches nSectionCur and refills every
    ''' per-section grid; the all-sections grid does not depend on the pick and is left alone.
    ''' </summary>
    Private Sub listDS_ItemChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listDesignSections.SelectionChangeCommitted
        Try
            nSectionCur = listDesignSections.SelectedIndex


            Dim ds As DesignSection = DesignSections(nSectionCur)
            Try
                ' CBX_Caps is filled here and again inside UpdateCBXforFootingsAndPiles for
                ' footing-based sections. After either clear it has no selection, so the fills
                ' below resolve to footing 0.
                CBX_Caps.Items.Clear()
                Dim ii As Integer
                For ii = 0 To ds.Footings.Count - 1
                    CBX_Caps.Items.Add(CStr(ii + 1) & ": " & ds.Footings(ii).Name)
                Next
            Catch ex As Exception
            End Try

            UpdateCBXforFootingsAndPiles(ds)

            'update results
            DGV_ExtendedOneDS.Rows.Clear()

            If AllPiles Then
                PassResultsToGridAllDesignSectionsExtendedViewOneDSallPiles(DGV_ExtendedOneDS, DesignSections(nSectionCur))
            Else
                ' Shows pile 0 of the new section; nWall itself is not reset here.
                PassResultsToGridAllDesignSectionsExtendedViewOneDS(DGV_ExtendedOneDS, ds, 0)
            End If

            DGV_PY_Response.Rows.Clear()
            PassResultsToGridPYcriteriaOneDS(DGV_PY_Response, ds, 0)

            Try
                DGV_PileCapResults.Rows.Clear()
                ' Passes 0 directly, the first footing, which matches the cleared CBX_Caps.
                PassResultsToGridPileCapStageSummary(DGV_PileCapResults, ds, 0)
            Catch ex As Exception

            End Try
            Try
                PassResultsToPileCapReinforcementSummary(DGV_PILE_CAP_REINFORCEMENT, ds, CBX_Caps.SelectedIndex)
            Catch ex As Exception

            End Try
            Try
                PassResultsToPileCapPunchingSummary(DGV_PUNCHING, ds, CBX_Caps.SelectedIndex)
            Catch ex As Exception

            End Try


            Try
                ' Refilled with this section's stage names, so a combo index lines up with the
                ' stage index MyN used by the plate fill.
                CBX_StagesPlates.Items.Clear()

                For ii = 0 To ds.Stages.Count - 1
                    CBX_StagesPlates.Items.Add(ds.Stages(ii).Name)
                Next
            Catch ex As Exception
            End Try

            ' The plate grid restarts at pile 0, stage 0.
            PassResultsToGridPlateResultsStage(DGV_Plates, ds, 0, 0)


        Catch ex As Exception

        End Try
    End Sub

    'updates the combo box list for piles
    Private Sub UpdateCBXforFootingsAndPiles(ByRef DS As DesignSection)
        ' In mode 0 the pile list is the section's PileSupports, numbered from 1, and the cap
        ' panel is hidden. Otherwise both panels are shown, CBX_Caps lists the footings numbered
        ' from 1, and listWalls lists the piles of footing 0 by name.
        Try
            listWalls.Items.Clear()
            If DS.DaldaDexanalysisMode = 0 Then
                For i As Integer = 0 To DS.PileSupports.Count - 1
                    listWalls.Items.Add("Pile " & CStr(i + 1))
                Next

                If DS.PileSupports.Count > 0 Then
                    PAN_Pile.Visible = True
                Else
                    PAN_Pile.Visible = False
                End If
                PAN_CAPS.Visible = False

                nWall = Math.Max(nWall, 0)
                ' Keeps nWall inside the pile list: nWall 5 with three supports becomes 2. With no
                ' supports, Min gives -1.
                nWall = Math.Min(nWall, DS.PileSupports.Count - 1)
            Else
                PAN_Pile.Visible = True
                PAN_CAPS.Visible = True
                CBX_Caps.Items.Clear()
                Dim iCo As Integer = 0
                For Each footing As Footing In DS.Footings
                    iCo += 1
                    CBX_Caps.Items.Add(CStr(iCo) & ": " & footing.Name)
                Next

                ' Footing 0 is listed because the combo was just cleared and has no selection, the
                ' same fallback SelectedPile uses. A section with no footings throws here, and the
                ' Catch leaves the list as filled so far.
                For Each ft As FootingPile In DS.Footings(0).Piles
                    listWalls.Items.Add("Pile " & ft.MyPile.MyPile.Name)
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub TOG_LaunchDiagrams_PressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Raised only by a user pick. It switches nWall, then refills the single-pile extended, P-Y
    ''' and plate grids; the cap grids do not depend on the pile.
    ''' </summary>
    Private Sub listWall_ItemChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listWalls.SelectionChangeCommitted
        Try
            nWall = listWalls.SelectedIndex
            ' No selection (-1) becomes pile 0.
            nWall = Math.Max(nWall, 0)

            'update results
            DGV_ExtendedOneDS.Rows.Clear()

            If AllPiles Then
                PassResultsToGridAllDesignSectionsExtendedViewOneDSallPiles(DGV_ExtendedOneDS, DesignSections(nSectionCur))
            Else
                PassResultsToGridAllDesignSectionsExtendedViewOneDS(DGV_ExtendedOneDS, DesignSections(nSectionCur), nWall)
            End If

            DGV_PY_Response.Rows.Clear()
            PassResultsToGridPYcriteriaOneDS(DGV_PY_Response, DesignSections(nSectionCur), nWall)

            ' Setting the stage combo may raise its SelectedIndexChanged handler, which fills
            ' the plate grid for the selected pile. The fill with nWall below covers the case
            ' where the index does not change, so the chosen pile's plates are left on screen.
            If CBX_StagesPlates.Items.Count > 0 Then CBX_StagesPlates.SelectedIndex = 0

            ' The plate grid is shown at stage 0, the stage the combo was just set to.
            Dim iStage As Integer = 0
            iStage = Math.Max(iStage, 0)

            PassResultsToGridPlateResultsStage(DGV_Plates, DesignSections(nSectionCur), nWall, iStage)

        Catch ex As Exception

        End Try

    End Sub

    'transfers data into clipboard
    Private Sub BTN_CopyTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_CopyTable.Click
        Try
            ' TabControl1 only ever holds the one page the toggles put there, and each page holds
            ' exactly one grid, directly.
            Call CopyDataGridToClipBoard(TabControl1.SelectedTab.Controls.OfType(Of DataGridView)().First())
            MessageBox.Show("Data copied to clipboard.", "Note: Table Copied", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MsgBox("Data not copied to clipboard." & vbCrLf & ex.ToString, vbOKOnly, "Warning: Error or Table Empty")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the whole grid with headers: the clipboard is emptied, every cell is selected, and
    ''' the selection's clipboard content is placed on the clipboard. The grid is left fully
    ''' selected afterwards.
    ''' </summary>
    Private Sub CopyDataGridToClipBoard1(ByRef DGR As DataGridView)
        Try
            Clipboard.Clear()

            DGR.ClipboardCopyMode = Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            DGR.SelectAll()

            Clipboard.SetDataObject(DGR.GetClipboardContent())

        Catch ex As Exception
        End Try
    End Sub


    'updates form locale
    Private Sub InitFormLocale()

        ' Applies the shared localization routine to this form's controls.
        Call MOD_Localization.InitFormLocale(Me)

    End Sub


    Private Sub TOG_ShowWarnings_Clicked(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub CHK_ReportWallElements_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Rebuilds every grid for the current section with the same steps the constructor uses.
        Call PassInitialSummaryResults(nSectionCur, False)
    End Sub

    ''' <summary>
    ''' Switches to the per-section group: it releases ToggleButton3, shows the six per-section page
    ''' toggles and hides the all-sections toggle. It handles both Click and PressedChanged, so one
    ''' press can run it twice, and each run leaves the same state.
    ''' </summary>
    Private Sub ToggleButton4_PressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleButton4.PressedChanged, ToggleButton4.Click
        If ToggleButton4.Pressed Then
            Dim bV As Boolean = True
            ToggleButton3.Pressed = False
            ' When the section list is hidden, TOG_ExtendedOneDS is pressed, which swaps in the
            ' one-section page through TOG_SUMMARY_PressedChanged.
            If Not listDesignSections.Visible Then TOG_ExtendedOneDS.Pressed = True
            TOG_ExtendedOneDS.Visible = bV
            TOG_PLATE_RESULTS.Visible = bV
            TOG_PY_Response.Visible = bV
            TOG_PileCapSummary.Visible = bV
            TOG_PileCapReinforcement.Visible = bV
            TOG_PILE_CAP_PUNCHING.Visible = bV
            ' Each BringToFront moves its control to the front, so the call order fixes the
            ' z-order and ToggleButton3, called last, ends frontmost. For docked controls the
            ' z-order decides their stacking in the bar.
            Separator1.BringToFront()
            ToggleButton4.BringToFront()
            TOG_PILE_CAP_PUNCHING.BringToFront()
            TOG_PileCapReinforcement.BringToFront()
            TOG_PileCapSummary.BringToFront()
            TOG_PY_Response.BringToFront()
            TOG_PLATE_RESULTS.BringToFront()
            TOG_ExtendedOneDS.BringToFront()
            ToggleButton4.BringToFront()
            ToggleButton3.BringToFront()

            ToggleButton3.TextAlign = ContentAlignment.MiddleLeft
            ToggleButton4.TextAlign = ContentAlignment.MiddleLeft

            bV = False
            TOG_SummaryExtendedDS.Visible = bV
            ' Repaints the bar after the visibility changes.
            NavigationBar1.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Switches to the all-sections group: it releases ToggleButton4, shows TOG_SummaryExtendedDS
    ''' and hides the six per-section page toggles.
    ''' </summary>
    Private Sub ToggleButton3_PressedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleButton3.PressedChanged, ToggleButton3.Click
        If ToggleButton3.Pressed Then


            ' When the section list is visible, TOG_SummaryExtendedDS is pressed, which swaps in
            ' the all-sections page.
            If listDesignSections.Visible Then TOG_SummaryExtendedDS.Pressed = True
            ToggleButton4.Pressed = False
            Dim bV As Boolean = True


            TOG_SummaryExtendedDS.Visible = bV
            Separator1.BringToFront()
            TOG_SummaryExtendedDS.BringToFront()
            ToggleButton3.BringToFront()
            ToggleButton3.TextAlign = ContentAlignment.MiddleLeft
            ToggleButton4.TextAlign = ContentAlignment.MiddleLeft

            bV = False
            TOG_ExtendedOneDS.Visible = bV
            TOG_PLATE_RESULTS.Visible = bV
            TOG_PY_Response.Visible = bV
            TOG_PileCapSummary.Visible = bV
            TOG_PileCapReinforcement.Visible = bV
            TOG_PILE_CAP_PUNCHING.Visible = bV

            NavigationBar1.Invalidate()
        End If
    End Sub

    Private Sub CBX_StagesPlates_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_StagesPlates.SelectedIndexChanged
        ' Redraws the plate grid for the picked stage; no selection (-1) becomes stage 0.
        Dim iStage As Integer = CBX_StagesPlates.SelectedIndex
        iStage = Math.Max(iStage, 0)

        ' This draws the pile selected in listWalls, or pile 0 when none is selected, of the
        ' current section.
        PassResultsToGridPlateResultsStage(DGV_Plates, DesignSections(nSectionCur), Math.Max(listWalls.SelectedIndex, 0), iStage)

    End Sub

    Private Sub BTN_GenReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_GenReports.Click

        ' Opens the reports form modally and disposes it after it closes, then returns focus to
        ' this form.
        Dim MyFormRep As New FRM_Reports
        Try
            MyFormRep.ShowDialog()
            MyFormRep.Dispose()
        Catch ex As Exception

        End Try
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Rebuilds the pile list for the picked footing of the section selected in listDesignSections,
    ''' numbering piles from 1, and selects the first. Setting SelectedIndex in code raises no
    ''' SelectionChangeCommitted, so no grid is refilled here; CBX_Caps_SelectionChangeCommitted
    ''' does that for user picks.
    ''' </summary>
    Private Sub CBX_Caps_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Caps.SelectedIndexChanged
        Dim iStage As Integer = listDesignSections.SelectedIndex
        Dim iSF As Integer = Me.CBX_Caps.SelectedIndex
        PAN_Pile.Visible = True
        ' -1, seen while the combo is cleared, leaves the pile list untouched.
        If iSF >= 0 Then
            listWalls.Items.Clear()
            Dim counter As Integer = 0
            For Each pile As FootingPile In DesignSections(iStage).Footings(iSF).Piles
                counter += 1
                listWalls.Items.Add(CStr(counter) & ": " & pile.MyPile.MyPile.Name)
            Next
            If counter > 0 Then listWalls.SelectedIndex = 0
        End If

    End Sub

    Private Sub listDesignSections_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listDesignSections.SelectedIndexChanged


    End Sub

    ''' <summary>
    ''' On a user pick of a footing, the view resets to that footing's first pile. The single-pile,
    ''' P-Y, plate and all three cap grids are then refilled. The single-pile fills find the footing
    ''' through SelectedPile reading CBX_Caps.
    ''' </summary>
    Private Sub CBX_Caps_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles CBX_Caps.SelectionChangeCommitted
        Dim iStage As Integer = listDesignSections.SelectedIndex

        DGV_PileCapResults.Rows.Clear()

        ' With no section selected, nothing is refilled beyond clearing the cap grid.
        If iStage >= 0 Then
            nWall = 0
            DGV_ExtendedOneDS.Rows.Clear()
            If AllPiles Then
                PassResultsToGridAllDesignSectionsExtendedViewOneDSallPiles(DGV_ExtendedOneDS, DesignSections(iStage))
            Else
                PassResultsToGridAllDesignSectionsExtendedViewOneDS(DGV_ExtendedOneDS, DesignSections(iStage), nWall)
            End If
            PassResultsToGridPYcriteriaOneDS(DGV_PY_Response, DesignSections(iStage), nWall)
            ' Keeps the stage chosen in CBX_StagesPlates, or stage 0 if none.
            PassResultsToGridPlateResultsStage(DGV_Plates, DesignSections(iStage), nWall, Math.Max(CBX_StagesPlates.SelectedIndex, 0))
            Try
                PassResultsToGridPileCapStageSummary(DGV_PileCapResults, DesignSections(iStage), CBX_Caps.SelectedIndex)
            Catch ex As Exception

            End Try
            Try
                PassResultsToPileCapReinforcementSummary(DGV_PILE_CAP_REINFORCEMENT, DesignSections(iStage), CBX_Caps.SelectedIndex)
            Catch ex As Exception

            End Try
            Try
                PassResultsToPileCapPunchingSummary(DGV_PUNCHING, DesignSections(iStage), CBX_Caps.SelectedIndex)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub TOG_ALLpiles_PressedChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Keeps AllPiles in step with the check box and redraws the one-section extended grid. The
    ''' pile panel is hidden in the all-piles view, where a single-pile pick has no effect.
    ''' Unchecking returns to the pile selected in listWalls and shows the panel again.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_ShowAllPiles.CheckedChanged
        AllPiles = CHK_ShowAllPiles.Checked
        If AllPiles Then
            'update results
            DGV_ExtendedOneDS.Rows.Clear()
            PassResultsToGridAllDesignSectionsExtendedViewOneDSallPiles(DGV_ExtendedOneDS, DesignSections(nSectionCur))
            PAN_Pile.Visible = False
        Else
            nWall = listWalls.SelectedIndex
            nWall = Math.Max(nWall, 0)

            'update results
            DGV_ExtendedOneDS.Rows.Clear()

            PassResultsToGridAllDesignSectionsExtendedViewOneDS(DGV_ExtendedOneDS, DesignSections(nSectionCur), nWall)
            PAN_Pile.Visible = True
        End If
    End Sub

    Private Sub LinkLabel1_502_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1_502.LinkClicked
        ' Opens the support page with the system's default handler for web addresses.
        System.Diagnostics.Process.Start("https://www.support.example/post/stability-analysis-issue-502")
    End Sub
End Class
