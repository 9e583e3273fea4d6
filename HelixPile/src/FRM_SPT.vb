' Dialog for editing a set of SPT boring records, each a header (name, company, operator, top
' elevation, efficiency, date, Texas cone flag) plus an array of points shown in a grid. The
' constructor copies the project's records into a working array, shows itself modally, and only on
' OK writes the copies back and remaps design-section SPT indexes. A parallel integer array holds
' each working record's original position, so adds, deletes and imports update both arrays and the
' list box together. Grid edits flow back into the selected record through the cell and row
' handlers, while a flag mutes those handlers during refills from code.
Imports System.ComponentModel

Imports Elegant
Imports Elegant.Ui

Public Class FRM_SPT
    ''' <summary>
    ''' Set only by OK; the constructor commits the working copies only when this is True after the
    ''' dialog closes.
    ''' </summary>
    Public GetValues As Boolean

    ''' <summary>
    ''' Working copies of the project's SPT records; all edits go here, so Cancel leaves the project
    ''' list untouched.
    ''' </summary>
    Private BorTemp() As SPT_Record
    ''' <summary>
    ''' True while the grid is filled from code, so CellValidated ignores those writes instead of
    ''' parsing them back into the record.
    ''' </summary>
    Private InvokeValidateB As Boolean = False
    ''' <summary>
    ''' Parallel to the working array: each entry is the record's original index in the project
    ''' list, or -1 for records added or imported in this session.
    ''' </summary>
    Private MyLST() As Integer

    ''' <summary>
    ''' Builds the working copies, shows the form modally and, once it is hidden, commits on OK. A
    ''' negative iRec selects the first record.
    ''' </summary>
    Public Sub New(ByRef nSEC As Integer, ByRef iRec As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        ' The inches-per-100-blows column starts hidden; checking the Texas cone box shows it.
        COL_INCH_PER_100BPF.Visible = False

        ' Add any initialization after the InitializeComponent() call.
        Dim UB As Integer

        If Project3D.SPT_Records IsNot Nothing Then
            UB = Project3D.SPT_Records.Count - 1
            If UB >= 0 Then
                ReDim BorTemp(UB)
                ReDim MyLST(UB)
                Dim I As Integer
                For I = 0 To Project3D.SPT_Records.Count - 1
                    BorTemp(I) = New SPT_Record
                    MyLST(I) = I
                    Project3D.SPT_Records(I).CopyTo(BorTemp(I))
                    BoringList.Items.Add(Project3D.SPT_Records(I).Name)
                Next I

                ' Setting the selection raises SelectedIndexChanged, which loads that record's
                ' fields and grid.
                BoringList.SelectedIndex = Math.Max(iRec, 0)
            End If
        End If

        Call EnableBoxes(BorTemp)
        Me.LAB_L3.Text = GeneralInfo.UnitL

        ' Blocks until OK or Cancel hides the form; execution then continues below.
        ShowDialog()

        If GetValues Then
            If (BorTemp IsNot Nothing) Then
                UB = BorTemp.GetUpperBound(0)
                ' The project list is rebuilt from the working array, so additions and deletions
                ' carry over.
                Project3D.SPT_Records.Clear()
                For I As Integer = 0 To UB
                    Project3D.SPT_Records.Add(New SPT_Record)
                    BorTemp(I).CopyTo(Project3D.SPT_Records(I))
                Next
            Else
                Project3D.SPT_Records.Clear()
            End If

            ' Remaps each design section's SPT index from original positions to positions in the
            ' rebuilt list.
            Call ExamineDSforSPT(DesignSections(), MyLST)
        End If

    End Sub

    ''' <summary>
    ''' On Error Resume Next lets one failing assignment be skipped without abandoning the remaining
    ''' fields and the grid.
    ''' </summary>
    Private Sub UpdateSPT(ByRef S As SPT_Record)
        On Error Resume Next

        TXT_Name.Text = S.Name
        TXT_Company.Text = S.MyCompany
        TXT_Operator.Text = S.MyOperator
        TXT_Z.Text = S.TopEL
        TXT_nEfficiency.Text = S.nEfficiency
        MyDate.Value = S.MyDate
        CHK_IsTexasCone.Checked = S.IsTexasCone

        Call UpdateSPTgrid(S)

    End Sub

    ''' <summary>
    ''' Grid columns are elevation, SPT, RQD, derived inches per 100 blows, and recovery.
    ''' </summary>
    Private Sub UpdateSPTgrid(ByRef S As SPT_Record)

        Dim I As Integer
        Dim aSpt As Double
        Dim RowExists As Boolean = False
        Dim Ub As Integer

        ' The flag is reset at the end even if filling fails, because the inner Try swallows
        ' errors.
        InvokeValidateB = True

        Try
            DGV.Rows.Clear()
        Catch ex As Exception
            ' If Clear fails, the existing rows are overwritten rather than re-added.
            If DGV.Rows.Count > 0 Then RowExists = True
        End Try

        Try
            For I = 0 To S.DP.GetUpperBound(0)
                Ub = DGV.Rows.Count - 1
                ' A row is added only when the grid was cleared or has no row left to overwrite.
                If RowExists = False Or I > Ub Then DGV.Rows.Add()
                DGV.Item(0, I).Value = S.DP(I).Z
                DGV.Item(1, I).Value = S.DP(I).SPT
                DGV.Item(2, I).Value = S.DP(I).RQD
                If S.DP(I).SPT > 0.0# Then
                    ' Inches per 100 blows = 12 × 100 / SPT, e.g. SPT 40 gives 1200 / 40 = 30;
                    ' zero or negative counts show N/A.
                    aSpt = 12.0# * 100.0 / S.DP(I).SPT
                    DGV.Item(3, I).Value = Math.Round(aSpt, 3)
                Else
                    DGV.Item(3, I).Value = "N/A"
                End If
                DGV.Item(4, I).Value = S.DP(I).REC
            Next I

        Catch ex As Exception

        End Try

        InvokeValidateB = False

    End Sub
    ''' <summary>
    ''' Hiding ends ShowDialog; the constructor then sees GetValues True and commits.
    ''' </summary>
    Private Sub BTNok_Click(sender As Object, e As EventArgs) Handles BTNok.Click
        GetValues = True
        Me.Hide()

    End Sub
    ''' <summary>
    ''' GetValues stays False, so nothing is written back.
    ''' </summary>
    Private Sub BTNcancel_Click(sender As Object, e As EventArgs) Handles BTNcancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Appends a record with original index -1, since it has no project counterpart, and selects
    ''' it.
    ''' </summary>
    Private Sub RBTN_Add_Click(sender As Object, e As EventArgs) Handles RBTN_Add.Click
        Dim UB As Integer = -1

        If BorTemp IsNot Nothing Then UB = BorTemp.GetUpperBound(0)
        UB = UB + 1

        ReDim Preserve BorTemp(UB)
        ReDim Preserve MyLST(UB)

        BorTemp(UB) = New SPT_Record
        MyLST(UB) = -1
        'Set default elevation to top of designsection
        BorTemp(UB).TopEL = Project3D.Borings(DesignSections(nDesignSection).BoringIndex).Z
        ' From the second record on, the previous record is copied in and its point array is then
        ' cut to the first point only.
        If UB > 0 Then
            'For convenience copy from last record
            BorTemp(UB - 1).CopyTo(BorTemp(UB))
            'But dont copy dynamic array points
            ReDim Preserve BorTemp(UB).DP(0)
        End If
        ' The default name uses the 1-based position, e.g. the third record becomes SPT 3.
        BorTemp(UB).Name = "SPT " & (UB + 1)
        BoringList.Items.Add(BorTemp(UB).Name)
        BoringList.SelectedIndex = UB

        Call EnableBoxes(BorTemp)

    End Sub

    ''' <summary>
    ''' Removes the selected record from the working array, the original-index array and the list,
    ''' keeping all three parallel.
    ''' </summary>
    Private Sub RBTN_Delete_Click(sender As Object, e As EventArgs) Handles RBTN_Delete.Click
        If BorTemp Is Nothing Then Exit Sub
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim BTemp As New SPT_Record()

        BTemp.DeleteRecord(BorTemp, iRec)
        Call Array_RemoveItem(MyLST, iRec)
        BoringList.Items.RemoveAt(iRec)
        Call EnableBoxes(BorTemp)
        ' The working array can be Nothing after the last record is deleted; there is then nothing
        ' to select.
        If BorTemp Is Nothing Then Exit Sub

        ' Selects the record before the deleted one, or the first when the first was deleted.
        iRec = Math.Max(iRec - 1, 0)
        BoringList.SelectedIndex = iRec
    End Sub
    ''' <summary>
    ''' With no records, the editing boxes, list and delete button are disabled so the handlers that
    ''' index the working array by the list selection cannot run.
    ''' </summary>
    Private Sub EnableBoxes(ByRef S() As SPT_Record)
        Dim Enb As Boolean = True
        If S Is Nothing Then Enb = False

        EfgGroupBox2.Enabled = Enb
        EfgGroupBox3.Enabled = Enb
        BoringList.Enabled = Enb
        RBTN_Delete.Enabled = Enb

    End Sub
    Private Sub BTN_DeleteLayer_Click(sender As Object, e As EventArgs) Handles BTN_DeleteLayer.Click
        Dim MyRow As Integer = DGV.CurrentRow.Index
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim NRows As Integer = DGV.Rows.Count
        Try
            ' Deletes only when the grid has more than one row and the point array's upper bound
            ' exceeds 1, i.e. at least three points.
            If NRows > 1 And MyRow >= 0 And BorTemp(iRec).DP.GetUpperBound(0) > 1 Then
                DGV.Rows.RemoveAt(MyRow)
                Call GetBoringFromDG(BorTemp(iRec), DGV)
                Call SortLayerData(BorTemp(iRec))
                Call UpdateSPTgrid(BorTemp(iRec))
            Else
                MsgBox("Boring must have atleast one layer", vbOKOnly, "Warning: cannot delete last layer")
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Inserts a point above the current row at the midpoint elevation, or appends one when the
    ''' current row is the last; on the first row it only reads the elevation. Errors jump to Out
    ''' and are dropped.
    ''' </summary>
    Private Sub BTNinsert_Click(sender As Object, e As EventArgs) Handles RBTN_Insert.Click
        Dim Z As Double

        On Error GoTo Out

        Dim MyRow As Integer = DGV.CurrentRow.Index
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim NRows As Integer = DGV.Rows.Count

        MyRow = Math.Max(0, MyRow)
        MyRow = Math.Min(MyRow, BorTemp(iRec).DP.GetUpperBound(0))
        If MyRow = 0 Then
            Z = DGV.Item(0, 0).Value
            ' Z <> Z is true only for NaN.
            If Z <> Z Then Exit Sub
        Else
            ' Midpoint of the row above and the current row, e.g. 10 and 20 give 15.
            Z = 0.5 * (DGV.Item(0, MyRow - 1).Value + DGV.Item(0, MyRow).Value)
            NRows = DGV.Rows.Count
            If MyRow < NRows - 1 Then
                Call BorTemp(iRec).InsertPoint(MyRow, Z)
            Else
                ' At the last row the point array grows by one and the new slot's stored Z plus 5
                ' becomes its elevation.
                MyRow = MyRow + 1
                ReDim Preserve BorTemp(iRec).DP(MyRow)
                Z = BorTemp(iRec).DP(MyRow).Z + 5.0#
                BorTemp(iRec).DP(MyRow).Z = Z
            End If
        End If
        If MyRow <> 0 Then Call UpdateSPTgrid(BorTemp(iRec))
        Exit Sub
Out:
    End Sub
    Private Sub DGV2_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating

        Try
            Dim iRec As Integer = BoringList.SelectedIndex + 1
        Catch ex As exception

        End Try

    End Sub
    ''' <summary>
    ''' Cell text is converted implicitly, so non-numeric input throws and the catch puts the
    ''' record's current value back into the cell.
    ''' </summary>
    Private Sub DGV2_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellValidated
        If InvokeValidateB Then Exit Sub

        Dim MyColumn, iRec, MyRow As Integer
        Dim NewValue As String
        Dim X As Double
        Try
            iRec = BoringList.SelectedIndex
            MyColumn = e.ColumnIndex
            MyRow = e.RowIndex
            ' sender is the grid; indexing it by column and row reads the edited cell.
            NewValue = sender(MyColumn, MyRow).Value.ToString()

            Select Case MyColumn
                Case 0 'Z
                    X = NewValue
                    BorTemp(iRec).DP(MyRow).Z = NewValue
                    ' An elevation edit can break the ascending order, so points are re-sorted and
                    ' the grid redrawn.
                    Call SortLayerData(BorTemp(iRec))
                    Call UpdateSPTgrid(BorTemp(iRec))

                Case 1 'SPT
                    BorTemp(iRec).DP(MyRow).SPT = NewValue
                    If BorTemp(iRec).DP(MyRow).SPT > 0 Then
                        Dim aSPT As Double = BorTemp(iRec).DP(MyRow).SPT
                        aSPT = 12.0# * 100.0 / aSPT
                        ' Keeps the derived column in step using the same 1200 / SPT formula as
                        ' the grid fill.
                        DGV.Item(3, MyRow).Value = aSPT
                    Else
                        DGV.Item(3, MyRow).Value = "N/A"
                    End If

                Case 2 'RQD
                    BorTemp(iRec).DP(MyRow).RQD = NewValue

                Case 3 'Inch per100 blows
                    Dim InchesPer100Blows As Double = NewValue
                    If InchesPer100Blows > 0 Then
                        ' Inverse of the derived column: SPT = 100 / (inches / 12), e.g. 30 inches
                        ' gives 100 / 2.5 = 40.
                        BorTemp(iRec).DP(MyRow).SPT = 100.0# / (InchesPer100Blows / 12.0#)
                        DGV.Item(1, MyRow).Value = BorTemp(iRec).DP(MyRow).SPT
                    End If

                Case 4 'Recovery
                    BorTemp(iRec).DP(MyRow).REC = NewValue

            End Select

            MyRow = MyRow
        Catch ex As Exception
            Try
                ' Restores the cell from the record; the derived column falls back to N/A.
                Select Case MyColumn

                    Case 0 'Z
                        NewValue = BorTemp(iRec).DP(MyRow).Z
                    Case 1 'SPT
                        NewValue = BorTemp(iRec).DP(MyRow).SPT

                    Case 2 'RQD
                        NewValue = BorTemp(iRec).DP(MyRow).RQD

                    Case 3
                        NewValue = "N/A"

                    Case 4 'Recovery
                        NewValue = BorTemp(iRec).DP(MyRow).REC

                End Select

                DGV.Item(MyColumn, MyRow).Value = NewValue
            Catch ex2 As Exception

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' The new point copies SPT and recovery from the point above and steps elevation by 5, or 1.5
    ''' when the unit system setting is above 1.
    ''' </summary>
    Private Sub DGV2_AddRow(sender As Object, e As DataGridViewRowEventArgs) Handles DGV.UserAddedRow
        Dim UB As Integer
        Dim MyRow As Integer = e.Row.Index
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim NRows As Integer = DGV.Rows.Count
        ' The row count also includes the grid's new-entry row, e.g. three data rows, the added
        ' row and the entry row give 5, so the new point index is 3.
        NRows = NRows - 2

        Dim Dz As Double = 5.0#
        If GeneralInfo.UnitSystem > 1 Then Dz = 1.5#
        Try
            ReDim Preserve BorTemp(iRec).DP(NRows)
            InvokeValidateB = True

            Try
                UB = NRows
                ' With no point above, this throws and the inner catch leaves the new point at its
                ' defaults.
                BorTemp(iRec).DP(UB).SPT = BorTemp(iRec).DP(UB - 1).SPT
                BorTemp(iRec).DP(UB).Z = BorTemp(iRec).DP(UB - 1).Z + Dz
                BorTemp(iRec).DP(UB).REC = BorTemp(iRec).DP(UB - 1).REC
                DGV.Item(0, UB).Value = BorTemp(iRec).DP(UB).Z
                DGV.Item(1, UB).Value = BorTemp(iRec).DP(UB).SPT
                DGV.Item(4, UB).Value = BorTemp(iRec).DP(UB).REC
            Catch ex As Exception

            End Try


        Catch ex As Exception
        End Try

        InvokeValidateB = False

    End Sub

    Private Sub DGV2_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow
        ' The grid removes the row itself; UserDeletedRow then reads the points back. Deletion is
        ' refused when the grid has only one row.
        If DGV.Rows.Count <= 1 Then e.Cancel = True
    End Sub

    Private Sub DGV2_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles DGV.UserDeletedRow
        Dim MyRow As Integer = e.Row.Index
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim NRows As Integer = DGV.Rows.Count
        ' Mono also raises UserDeletedRow when it binds the grid as the form opens, with no record.
        If iRec < 0 Then Exit Sub
        Call GetBoringFromDG(BorTemp(iRec), DGV)
        Call SortLayerData(BorTemp(iRec))
        If NRows >= 1 Then Call UpdateSPTgrid(BorTemp(iRec))
    End Sub
    ''' <summary>
    ''' Exchange sort by ascending elevation that moves SPT, RQD and recovery with each elevation so
    ''' a point's values stay together; the grid is redrawn only if a swap happened.
    ''' </summary>
    Private Sub SortLayerData(ByRef B As SPT_Record)
        Dim I, N, J As Integer
        Dim NeedsSorting As Boolean = False

        Try
            N = B.DP.GetUpperBound(0)

            If N > 0 Then
                For I = 0 To N - 1
                    For J = I + 1 To N
                        If B.DP(I).Z > B.DP(J).Z Then
                            Call SwapValues(B.DP(I).Z, B.DP(J).Z)
                            Call SwapValues(B.DP(I).SPT, B.DP(J).SPT)
                            Call SwapValues(B.DP(I).RQD, B.DP(J).RQD)
                            Call SwapValues(B.DP(I).REC, B.DP(J).REC)
                            NeedsSorting = True
                        End If
                    Next J
                Next I
            End If


        Catch ex As Exception
            MsgBox(ex)
        End Try
        I = I

        Try
            If NeedsSorting Then Call UpdateSPTgrid(B)
        Catch ex2 As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the points from the grid without its final row: 4 grid rows give points 0 to 2. The
    ''' derived column is not read.
    ''' </summary>
    Private Sub GetBoringFromDG(ByRef B As SPT_Record, ByRef DG As DataGridView)

        Try
            Dim I As Integer
            Dim Ub As Integer = DG.Rows.Count - 1

            ReDim Preserve B.DP(Ub - 1)
            For I = 0 To Ub - 1
                B.DP(I).Z = DG.Item(0, I).Value
                B.DP(I).SPT = DG.Item(1, I).Value
                B.DP(I).RQD = DG.Item(2, I).Value
                B.DP(I).REC = DG.Item(4, I).Value
            Next I
        Catch ex As Exception

        End Try

    End Sub
    Private Sub TXTZ_Validated(sender As Object, e As EventArgs) Handles TXT_Z.Validated
        ErrorProvider1.SetError(sender, "")
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim MyString As String = sender.text
        ' The text already passed the Validating check, so the implicit conversion here succeeds.
        BorTemp(iRec).TopEL = MyString
    End Sub

    Private Sub TXTZ_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Z.Validating

        Try
            ' An exception from the check or from the Double conversion cancels the focus change
            ' and shows its message beside the box.
            Call ValidatePositiveNumber(sender)
            Dim N As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub TXTZ_nEFF(sender As Object, e As EventArgs) Handles TXT_nEfficiency.Validated
        ErrorProvider1.SetError(sender, "")
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim MyString As String = sender.text
        BorTemp(iRec).nEfficiency = MyString
    End Sub

    Private Sub TXT_Neff_Validating(sender As Object, e As CancelEventArgs) Handles TXT_nEfficiency.Validating

        Try
            ' Efficiency must be a number from 0 to 100.
            Call ValidateNumber(sender, 0, 100, "%")
            Dim N As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub
    Private Sub TXTName_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        ErrorProvider1.SetError(sender, "")
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim MyString As String = sender.text
        BorTemp(iRec).Name = MyString
        ' Renames the list entry so it matches the record.
        BoringList.Items(BoringList.SelectedIndex) = BorTemp(iRec).Name
    End Sub
    Private Sub TXTOperator_Validated(sender As Object, e As EventArgs) Handles TXT_Operator.Validated
        ErrorProvider1.SetError(sender, "")
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim MyString As String = sender.text
        BorTemp(iRec).MyOperator = MyString
    End Sub
    Private Sub TXTMyCompany_Validated(sender As Object, e As EventArgs) Handles TXT_Company.Validated
        ErrorProvider1.SetError(sender, "")
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim MyString As String = sender.text
        BorTemp(iRec).MyCompany = MyString
    End Sub
    Private Sub MyDate_Validated(sender As Object, e As EventArgs) Handles MyDate.Validated
        ErrorProvider1.SetError(sender, "")
        Dim iRec As Integer = BoringList.SelectedIndex
        Dim MyString As String = sender.text
        BorTemp(iRec).MyDate = MyDate.Value
    End Sub

    Private Sub TXTName_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Name.Validating, TXT_Company.Validating, TXT_Operator.Validating

        Try
            ' Empty name, company or operator text becomes a single space.
            If sender.Text = "" Then sender.text = " "
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub
    Private Sub BoringList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BoringList.SelectedIndexChanged
        If BorTemp Is Nothing Then Exit Sub
        Dim R As Integer = BoringList.SelectedIndex
        ' A cleared selection of -1 falls back to the first record.
        R = Math.Max(R, 0)
        Call UpdateSPT(BorTemp(R))
    End Sub

    Private Sub BTN_Import_Click(sender As Object, e As EventArgs) Handles BTN_Import.Click
        Dim S As String
        ' Closes file number 109 in case it is still open; the import itself runs in the FileOk
        ' handler.
        FileClose(109)
        OpenFileDialog1.ShowDialog()

    End Sub
    ''' <summary>
    ''' Appends records from a tab-delimited file, extends the original-index array with -1 for
    ''' each, lists their names and selects the last. UB keeps the last index before the import so
    ''' the error path can cut back to it.
    ''' </summary>
    Private Sub OpenFileDialog1_Ok(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles OpenFileDialog1.FileOk

        On Error GoTo Out

        Dim I, UB, N As Integer
        Dim SPT As New SPT_Record

        If OpenFileDialog1.FileName <> "" Then

            UB = -1
            If BorTemp IsNot Nothing Then UB = BorTemp.GetUpperBound(0)

            SPT.ImportFromTabFile(109, OpenFileDialog1.FileName, BorTemp)
            ReDim Preserve MyLST(BorTemp.GetUpperBound(0))

            N = BorTemp.GetUpperBound(0)
            For I = UB + 1 To N
                BoringList.Items.Add(BorTemp(I).Name)
                MyLST(I) = -1
            Next I

            Call EnableBoxes(BorTemp)

            BoringList.SelectedIndex = BorTemp.GetUpperBound(0)

        End If

        Exit Sub

Out:
        MsgBox(Err.Description, vbOKOnly, "Import failed")
        ' Drops any records added before the error so the list and index map stay parallel.
        If BorTemp IsNot Nothing AndAlso BorTemp.GetUpperBound(0) > UB Then
            If UB < 0 Then BorTemp = Nothing Else ReDim Preserve BorTemp(UB)
        End If
        If UB < 0 Then MyLST = Nothing Else ReDim Preserve MyLST(UB)
        Do While BoringList.Items.Count > UB + 1
            BoringList.Items.RemoveAt(BoringList.Items.Count - 1)
        Loop
        Call EnableBoxes(BorTemp)
        Exit Sub

    End Sub
    Private Sub ExamineDSforSPT(ByRef DS() As DesignSection, ByRef S() As Integer)
        Dim I, UB As Integer

        UB = DS.GetUpperBound(0)

        For I = 0 To UB
            Call ExamineDSforSPT(DS(I), S)
        Next I

    End Sub
    ''' <summary>
    ''' Replaces the section's original SPT index with that record's position in the committed list.
    ''' Example: originals 0,1,2 with record 1 deleted leave {0,2}; a section at 2 becomes 1, one at
    ''' 1 becomes -1. Sections already below 0 are left alone.
    ''' </summary>
    Private Sub ExamineDSforSPT(ByRef DS As DesignSection, ByRef S() As Integer)
        Dim I, UB As Integer

        If DS.SPTindex >= 0 Then
            If S Is Nothing Then
                DS.SPTindex = -1
            Else
                UB = S.GetUpperBound(0)
                For I = 0 To UB
                    If S(I) = DS.SPTindex Then
                        DS.SPTindex = I
                        Exit Sub
                    End If
                Next I
                DS.SPTindex = -1
            End If
        End If

    End Sub

    Private Sub CHK_IsTexasCone_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_IsTexasCone.CheckedChanged
        ' Also fires when UpdateSPT loads a record's flag into the box.
        COL_INCH_PER_100BPF.Visible = CHK_IsTexasCone.Checked
    End Sub

    ''' <summary>
    ''' Click, not CheckedChanged, stores the flag, so loading a record into the box does not write
    ''' it back.
    ''' </summary>
    Private Sub CHK_IsTexasCone_Click(sender As Object, e As EventArgs) Handles CHK_IsTexasCone.Click
        Dim iRec As Integer = BoringList.SelectedIndex
        BorTemp(iRec).IsTexasCone = CHK_IsTexasCone.Checked
    End Sub
End Class
