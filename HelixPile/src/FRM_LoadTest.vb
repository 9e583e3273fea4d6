''' <summary>
''' Edits a working copy of the project's axial or lateral load test records in a modal dialog, and
''' writes it back only when OK is pressed. Each constructor copies the project array into BorTemp,
''' fills BoringList, calls ShowDialog itself, and after the form is hidden copies BorTemp back to
''' Project3D and remaps the design-section stage links. MyLST runs parallel to BorTemp and holds
''' each working record's original index, or -1 for a record added or imported as new; the remapping
''' relies on it. The list selection decides which BorTemp entry the text boxes and the grid of P
''' and y points show and edit. InvokeValidateB is raised while code fills the grid, so the
''' cell-validation handler ignores those writes.
''' </summary>
Public Class FRM_LoadTest
    ''' <summary>
    ''' Set only by the OK button; the constructors read it after ShowDialog returns to decide
    ''' whether to save.
    ''' </summary>
    Public GetValues As Boolean
    Private BorTemp() As MOD_LoadTest.LoadTest
    Private MyLST() As Integer
    Private InvokeValidateB As Boolean = False
    ''' <summary>
    ''' Axial editor; iRec picks the record selected at start, and a negative value selects the
    ''' first one.
    ''' </summary>
    Public Sub New(ByRef nSEC As Integer, ByRef iRec As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        DGV.Columns(0).HeaderText = DGV.Columns(0).HeaderText & "(" & GeneralInfo.UnitF & ")"
        DGV.Columns(1).HeaderText = DGV.Columns(1).HeaderText & "(" & GeneralInfo.UnitD & ")"

        Dim NBor, i As Integer
        If LoadTestRecords() IsNot Nothing Then
            NBor = LoadTestRecords.GetUpperBound(0)
            If NBor >= 0 Then
                ' MyLST starts as the identity mapping (0, 1, 2 …), because every working record
                ' starts as a copy of the project record at the same index.
                ReDim MyLST(NBor)
                ReDim BorTemp(NBor)
                For i = 0 To LoadTestRecords.GetUpperBound(0)
                    MyLST(i) = i
                    BorTemp(i) = New MOD_LoadTest.LoadTest
                    LoadTestRecords(i).CopyTo(BorTemp(i))
                    BoringList.Items.Add(LoadTestRecords(i).Name)
                Next
                ' Setting SelectedIndex raises SelectedIndexChanged, which loads that record into
                ' the controls, so BorTemp must already be filled here.
                BoringList.SelectedIndex = Math.Max(iRec, 0)
            End If
        End If
        ' With no records, BorTemp stays Nothing and the editing controls are disabled until Add
        ' or an import creates one.
        EnableBoxes(BorTemp)
        ' Blocks until OK or Cancel hides the form; the save step below runs only after that.
        Me.ShowDialog()
        If GetValues = True Then
            If BorTemp IsNot Nothing Then
                NBor = BorTemp.GetUpperBound(0)
                ' The project array is rebuilt from scratch, so deletions and additions made in
                ' BorTemp carry over in their new order.
                Project3D.LoadTestRecords = New MOD_LoadTest.LoadTest(NBor) {}
                For i = 0 To NBor
                    Project3D.LoadTestRecords(i) = New MOD_LoadTest.LoadTest
                    BorTemp(i).CopyTo(LoadTestRecords(i))
                Next
            Else
                ' With every record deleted, MyLST is cleared too, so the remapping sets every
                ' linked stage index to -1.
                Project3D.LoadTestRecords = Nothing
                MyLST = Nothing
            End If
            ' Renumbers stage links to the new order, e.g. with records 0,1,2 and record 1
            ' deleted, MyLST is {0,2}: a stage on 2 becomes 1 and a stage on 1 becomes -1.
            ExamineDSforLST(DesignSections, MyLST)
        End If
    End Sub
    ''' <summary>
    ''' Lateral editor, following the same flow against LoadTestRecordsLat; OptLateral only selects
    ''' this overload.
    ''' </summary>
    Public Sub New(ByRef nSEC As Integer, ByRef iRec As Integer, ByVal OptLateral As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Lateral load test records"
        COL_OCR.HeaderText = "Lateral displacement (" & GeneralInfo.UnitD & ")"

        Dim NBor, i As Integer
        If LoadTestRecordsLat() IsNot Nothing Then
            NBor = LoadTestRecordsLat.GetUpperBound(0)
            If NBor >= 0 Then
                ReDim MyLST(NBor)
                ReDim BorTemp(NBor)
                For i = 0 To LoadTestRecordsLat.GetUpperBound(0)
                    MyLST(i) = i
                    BorTemp(i) = New MOD_LoadTest.LoadTest
                    LoadTestRecordsLat(i).CopyTo(BorTemp(i))
                    BoringList.Items.Add(LoadTestRecordsLat(i).Name)
                Next
                BoringList.SelectedIndex = Math.Max(iRec, 0)
            End If
        End If
        EnableBoxes(BorTemp)
        Me.ShowDialog()
        If GetValues = True Then
            If BorTemp IsNot Nothing Then
                NBor = BorTemp.GetUpperBound(0)
                Project3D.LoadTestRecordsLat = New MOD_LoadTest.LoadTest(NBor) {}
                For i = 0 To NBor
                    Project3D.LoadTestRecordsLat(i) = New MOD_LoadTest.LoadTest
                    ' Every saved record is flagged as lateral before it is copied into the
                    ' project array.
                    BorTemp(i).IsLateralLoadTest = True
                    BorTemp(i).CopyTo(Project3D.LoadTestRecordsLat(i))
                Next
            Else
                Project3D.LoadTestRecordsLat = Nothing
                MyLST = Nothing
            End If
            ' Passing True makes the remap work on the stages' LateralLoadIndex instead of
            ' LoadTestIndex.
            ExamineDSforLST(DesignSections, MyLST, True)
        End If
    End Sub

    Private Sub UpdateSPT(ByRef S As LoadTest)

        ' Any failing assignment (for instance a LoadTestType outside the combo's range) is
        ' skipped, and the remaining fields are still filled.
        On Error Resume Next
        TXT_Name.Text = S.Name
        TXT_Company.Text = S.MyCompany
        TXT_Operator.Text = S.MyOperator
        MyDate.Value = S.MyDate
        CBX_LoadTestType.SelectedIndex = S.LoadTestType
        CHK_IsTension.Checked = S.IsTensionTest
        UpdateSPTgrid(S)
    End Sub
    Private Sub UpdateSPTgrid(ByRef S As MOD_LoadTest.LoadTest)
        Dim t, iRow As Integer, Nogrid As Boolean = False
        ' Keeps DGV2_CellValidated from writing the grid's own refresh back into the record.
        InvokeValidateB = True
        Try
            DGV.Rows.Clear()
        Catch ex As Exception
            ' If Clear fails and rows remain, those rows are reused and rows are only added past
            ' the last existing one.
            If DGV.Rows.Count > 0 Then Nogrid = True
        End Try
        Try
            ' A record with no points makes GetUpperBound throw; the catch leaves the grid empty.
            For t = 0 To S.PY.P.GetUpperBound(0)
                iRow = DGV.Rows.Count - 1
                If Not Nogrid Or t > iRow Then
                    DGV.Rows.Add()
                End If
                DGV.Item(0, t).Value = S.PY.P(t)
                DGV.Item(1, t).Value = S.PY.y(t)
            Next
        Catch ex As Exception
        End Try
        InvokeValidateB = False
    End Sub 'Updates data grid of selected load test

    Private Sub BTNok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNok.Click
        ' Hiding ends ShowDialog, so the constructor resumes and saves because GetValues is True.
        GetValues = True
        Me.Hide()
    End Sub

    Private Sub BTNcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNcancel.Click
        ' GetValues stays False, so the constructor leaves the project records untouched.
        Me.Hide()
    End Sub

    Private Sub RBTN_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_Add.Click
        Dim NBor As Integer = -1
        If BorTemp Is Nothing = False Then NBor = BorTemp.GetUpperBound(0)
        NBor = NBor + 1
        ReDim Preserve BorTemp(NBor)
        BorTemp(NBor) = New MOD_LoadTest.LoadTest
        ReDim Preserve MyLST(NBor)
        ' -1 marks a record with no original, so no stage link can be remapped to it.
        MyLST(NBor) = -1

        If NBor > 0 Then
            ' A new record inherits the previous record's fields, then keeps only its first point.
            BorTemp(NBor - 1).CopyTo(BorTemp(NBor))
            ReDim Preserve BorTemp(NBor).PY.P(0)
            ReDim Preserve BorTemp(NBor).PY.y(0)
        End If

        ' With two records already present NBor is 2, giving "TEST 3".
        BorTemp(NBor).Name = "TEST " & CType(NBor + 1, String)
        BoringList.Items.Add(BorTemp(NBor).Name)
        BoringList.SelectedIndex = NBor
        EnableBoxes(BorTemp)
    End Sub

    Private Sub RBTN_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_Delete.Click
        If BorTemp Is Nothing Then Exit Sub
        Dim Removei As Integer
        Removei = BoringList.SelectedIndex
        ' RemoveAt receives BorTemp itself and updates it.
        BorTemp(0).RemoveAt(Removei, BorTemp)
        BoringList.Items.RemoveAt(Removei)
        ' Keeps MyLST parallel to BorTemp, so the surviving records keep their original indices
        ' for the remap.
        Array_RemoveItem(MyLST, Removei)
        EnableBoxes(BorTemp)
        ' If the removal leaves BorTemp Nothing, there is nothing to select, and EnableBoxes has
        ' already disabled the list.
        If BorTemp Is Nothing Then Exit Sub
        ' Selection moves to the previous record, or to the first when the first was removed.
        Removei = Math.Max(Removei - 1, 0)
        BoringList.SelectedIndex = Removei

    End Sub

    Private Sub EnableBoxes(ByRef S() As MOD_LoadTest.LoadTest)
        Dim EN As Boolean = True
        ' The Add and import controls are not touched, so a record can still be created when none
        ' exist.
        If S Is Nothing Then EN = False
        EfgGroupBox2.Enabled = EN
        EfgGroupBox3.Enabled = EN
        BoringList.Enabled = EN
        RBTN_Delete.Enabled = EN
    End Sub

    Private Sub BTN_DeleteLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DeleteLayer.Click
        Dim RowRemovei As Integer = DGV.CurrentRow.Index
        Dim Removei As Integer = BoringList.SelectedIndex
        Dim n As Integer = DGV.Rows.Count
        ' Tells DGV2_UserDeletingRow not to act while this button removes the row itself.
        IsDeletingRow = True

        Try
            ' Deletes only when the grid has more than one row and the record's upper bound is
            ' above 1; otherwise it warns.
            If n > 1 And RowRemovei >= 0 And BorTemp(Removei).PY.P.GetUpperBound(0) > 1 Then
                BorTemp(Removei).DeletePoint(RowRemovei)
                DGV.Rows.RemoveAt(RowRemovei)
            Else
                MsgBox("Load test record must have atleast one point", , "Warning: cannot delete last record")
            End If
        Catch ex As Exception
        End Try
        IsDeletingRow = False
    End Sub

    Private Sub BTNinsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_Insert.Click
        Dim RowRemovei As Integer = DGV.CurrentRow.Index
        Dim Removei As Integer = BoringList.SelectedIndex
        Dim n As Integer = DGV.Rows.Count
        Dim eL As Double
        Dim OCR As Double
        Dim n2 As Integer
        Dim Removei3 As Integer
        Removei3 = BoringList.SelectedIndex
        ' The current row is clamped into 0 to the record's last point index.
        RowRemovei = Math.Max(0, RowRemovei)
        If BorTemp(Removei3).PY.P Is Nothing Then Exit Sub
        RowRemovei = Math.Min(RowRemovei, BorTemp(Removei3).PY.P.GetUpperBound(0))
        ' At the first row nothing is inserted; the method returns or falls through without
        ' redrawing the grid.
        If RowRemovei = 0 Then
            OCR = DGV.Item(0, 0).Value
            If eL = OCR Then Exit Sub
        Else
            ' The new point is the midpoint of the previous row and the current row, e.g. P 10 and
            ' 20 with y 0.1 and 0.3 give 15 and 0.2.
            eL = 0.5 * (DGV.Item(0, RowRemovei - 1).Value + DGV.Item(0, RowRemovei).Value)
            OCR = 0.5 * (DGV.Item(1, RowRemovei - 1).Value + DGV.Item(1, RowRemovei).Value)
            n2 = DGV.Rows.Count
            ' Rows.Count includes the grid's new-row placeholder when shown, so only rows before
            ' the last grid row insert the midpoint.
            If RowRemovei < n2 - 1 Then
                BorTemp(Removei).InsertPoint(RowRemovei, eL, OCR)
            Else
                RowRemovei += 1
                ' On the last row the arrays just grow by one element, and the added point keeps
                ' the Double default of zero.
                ReDim Preserve BorTemp(Removei).PY.P(RowRemovei)
                ReDim Preserve BorTemp(Removei).PY.y(RowRemovei)
            End If
        End If
        If RowRemovei <> 0 Then UpdateSPTgrid(BorTemp(Removei))
    End Sub


    Private Sub DGV2_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating

        Dim Removei, i As Integer
        Try
            Removei = BoringList.SelectedIndex
            i = Removei + 1
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGV2_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV.CellValidated
        Dim Removei, iColumn, iRow As Integer
        Dim S As String
        ' Only user edits are handled; code that fills the grid sets InvokeValidateB first.
        If InvokeValidateB = False Then
            Try
                Removei = BoringList.SelectedIndex
                iColumn = e.ColumnIndex : iRow = e.RowIndex
                S = CType(sender(iColumn, iRow).Value.ToString, String)
                Select Case iColumn
                    Case 0
                        ' Non-numeric text fails the implicit conversion to Double and jumps to
                        ' the catch, leaving the record unchanged.
                        Dim MyV As Double = S
                        BorTemp(Removei).PY.P(iRow) = S
                        UpdateSPTgrid(BorTemp(Removei))
                    Case 1
                        BorTemp(Removei).PY.y(iRow) = S
                End Select
            Catch ex As Exception
                ' On failure the cell is overwritten with the value still stored in the record,
                ' undoing the bad edit.
                Try
                    Select Case iColumn
                        Case 0
                            S = BorTemp(Removei).PY.P(iRow)
                        Case 1
                            S = BorTemp(Removei).PY.y(iRow)
                    End Select
                    DGV.Item(iColumn, iRow).Value = S
                Catch ex2 As Exception
                End Try
            End Try
        End If
    End Sub

    Private Sub DGV2_AddRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DGV.UserAddedRow
        Dim RowRemovei As Integer = e.Row.Index
        Dim Removei As Integer = BoringList.SelectedIndex
        Dim n As Integer = DGV.Rows.Count
        Dim i As Integer
        Dim ni As Double = 5
        ' Rows.Count counts the added row and the fresh new-row placeholder, so with three
        ' existing points Count is 5 and n is 3, the added row's index.
        n = n - 2
        ' New loads step by 5, or by 10 when UnitSystem is above 1.
        If GeneralInfo.UnitSystem > 1 Then ni = 10
        Try
            ReDim Preserve BorTemp(Removei).PY.P(n)
            ReDim Preserve BorTemp(Removei).PY.y(n)
            InvokeValidateB = True
            Try
                i = n
                ' P is the previous load plus the step and y repeats the previous displacement;
                ' for the very first row P(i - 1) throws, the catch skips the rest, and the arrays
                ' keep one zero point.
                BorTemp(Removei).PY.P(i) = BorTemp(Removei).PY.P(i - 1) + ni
                BorTemp(Removei).PY.y(i) = BorTemp(Removei).PY.y(i - 1)
                DGV.Item(0, i).Value = BorTemp(Removei).PY.P(i)
                DGV.Item(1, i).Value = BorTemp(Removei).PY.y(i)
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
        InvokeValidateB = False
    End Sub

    ''' <summary>
    ''' Raised by BTN_DeleteLayer so the UserDeletingRow handler does not delete the same point
    ''' again.
    ''' </summary>
    Public IsDeletingRow As Boolean = False
    Private Sub DGV2_UserDeletingRow(sender As Object, e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow
        If IsDeletingRow = False Then
            Dim RowRemovei As Integer = e.Row.Index
            Dim Removei As Integer = BoringList.SelectedIndex
            ' The last remaining point is never removed this way.
            If BorTemp(Removei).PY.P.GetUpperBound(0) > 0 Then
                BorTemp(Removei).DeletePoint(RowRemovei)
                DGV.Rows.RemoveAt(RowRemovei)
            End If
            ' The grid's own deletion is always cancelled, because the handler has already removed
            ' the row whenever it removed the point.
            e.Cancel = True
        End If
    End Sub

    Private Sub DGV2_UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DGV.UserDeletedRow
        Dim RowRemovei As Integer = e.Row.Index
        Dim Removei As Integer = BoringList.SelectedIndex
        Dim n As Integer = DGV.Rows.Count

    End Sub

    Private Sub GetBoringFromDG(ByRef B As MOD_LoadTest.LoadTest, ByRef DG As DataGridView)
        Try
            Dim i, NumLay As Integer
            NumLay = DG.Rows.Count - 1
            ' The placeholder new row holds no point and is left out of the count.
            If DG.Rows.Item(NumLay).IsNewRow = True Then NumLay = NumLay - 1
            ReDim Preserve B.PY.P(NumLay)
            ReDim Preserve B.PY.y(NumLay)
            For i = 0 To NumLay - 1
                B.PY.P(i) = DG.Item(0, i).Value
                B.PY.y(i) = DG.Item(1, i).Value
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TXTName_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Name.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Removei As Integer = BoringList.SelectedIndex
        Dim S As String
        S = sender.text
        BorTemp(Removei).Name = S
        ' The list entry is refreshed so the renamed record shows at once.
        BoringList.Items(BoringList.SelectedIndex) = BorTemp(Removei).Name
    End Sub
    Private Sub TXTOperator_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Operator.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Removei As Integer = BoringList.SelectedIndex
        Dim S As String
        S = sender.text
        BorTemp(Removei).MyOperator = S
    End Sub

    Private Sub TXTMyCompany_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Company.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Removei As Integer = BoringList.SelectedIndex
        Dim S As String
        S = sender.text
        BorTemp(Removei).MyCompany = S
    End Sub
    Private Sub MyDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyDate.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Removei As Integer = BoringList.SelectedIndex
        Dim S As String
        S = sender.text
        BorTemp(Removei).MyDate = MyDate.Value
    End Sub
    Private Sub TXTName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Name.Validating, TXT_Operator.Validating, TXT_Company.Validating
        Try
            ' An emptied name, company or operator box is stored as a single space.
            If sender.Text = "" Then sender.text = " "
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub BoringList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoringList.SelectedIndexChanged
        Dim Removei As Integer = BoringList.SelectedIndex
        If BorTemp Is Nothing Then Exit Sub
        ' SelectedIndex can be -1 while items change, so it is clamped to the first record.
        Removei = Math.Max(BoringList.SelectedIndex, 0)
        UpdateSPT(BorTemp(Removei))
    End Sub

    Private Sub BTN_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Import.Click
        ' Frees file number 110, which the import below reuses.
        FileClose(110)
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenFileDialog1.FileOk

        ' Any error during the import ends the handler silently, leaving BorTemp as it was.
        On Error GoTo L0
        If OpenFileDialog1.FileName = "" Then Exit Sub
        Dim NBor, i As Integer
        Dim MyBoring As New LoadTest
        NBor = -1
        If BorTemp Is Nothing = False Then NBor = BorTemp.GetUpperBound(0)
        MyBoring.ImportFromTabFile(110, OpenFileDialog1.FileName, MyBoring)
        ' Yes appends the file as a new record; No overwrites the selected record.
        If MsgBox("Would you like to add this test as a new record?", MsgBoxStyle.YesNo, MyProgName & ": New Load test import") = MsgBoxResult.Yes Then
            NBor = NBor + 1
            ReDim Preserve BorTemp(NBor)
            ReDim Preserve MyLST(NBor)
            ' Imported as new, the record has no original, so stages cannot point to it.
            MyLST(NBor) = -1
            MyBoring.CopyTo(BorTemp(NBor))
            i = BorTemp.GetUpperBound(0)
            BoringList.Items.Add(BorTemp(i).Name)
            BoringList.SelectedIndex = BorTemp.GetUpperBound(0)
        Else
            ' Replacing keeps the record's MyLST entry, so stages linked to it stay linked.
            NBor = BoringList.SelectedIndex
            MyBoring.CopyTo(BorTemp(NBor))
            BoringList.Items(NBor) = BorTemp(NBor).Name
            BoringList.SelectedIndex = NBor
            UpdateSPT(BorTemp(NBor))
        End If
        EnableBoxes(BorTemp)
L0:
    End Sub
    ''' <summary>
    ''' Walks every design section; the overloads below descend to each stage's index and rewrite it
    ''' in place.
    ''' </summary>
    Private Sub ExamineDSforLST(ByRef DS() As MOD_DesignSection.DesignSection, ByRef S() As Integer, Optional ByVal OptLateral As Boolean = False)
        For i As Integer = 0 To DS.GetUpperBound(0)
            ExamineDSforLST(DS(i), S, OptLateral)
        Next
    End Sub
    
    Private Sub ExamineDSforLST(ByRef DS As DesignSection, ByRef S() As Integer, Optional ByVal OptLateral As Boolean = False)
        Dim i As Integer
        For i = 0 To DS.Stages.Count - 1
            ' The lateral editor's list maps the stages' lateral links, the axial one their axial links.
            If OptLateral Then ExamineDSforLST(DS.Stages(i).LateralLoadIndex, S) Else ExamineDSforLST(DS.Stages(i).LoadTestIndex, S)
        Next
    End Sub
    ''' <summary>
    ''' Rewrites one stage index ByRef to the position in S whose original index matches it.
    ''' </summary>
    Private Sub ExamineDSforLST(ByRef LoadTestIndex As Integer, ByRef S() As Integer)
        ' Negative indices mean no link and are left as they are.
        If LoadTestIndex >= 0 Then
            Dim i As Integer
            If S Is Nothing Then
                LoadTestIndex = -1
                Exit Sub
            End If
            For i = 0 To S.GetUpperBound(0)
                If S(i) = LoadTestIndex Then
                    LoadTestIndex = i
                    Exit Sub
                End If
            Next
            ' The linked record was deleted, so the link is cleared.
            LoadTestIndex = -1
        End If
    End Sub

    Private Sub BTN_DeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DeleteAll.Click
        Dim Removei As Integer = BoringList.SelectedIndex
        ' With P set to Nothing, Insert then exits at once, and a paste allocates new arrays.
        BorTemp(Removei).PY.P = Nothing
        BorTemp(Removei).PY.y = Nothing
        DGV.Rows.Clear()
    End Sub


    ''' <summary>
    ''' Each of these buttons applies one transformation to the selected record's points and then
    ''' redraws the grid; with no selection nothing happens.
    ''' </summary>
    Private Sub BTN_MoveTo0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_MoveTo0.Click
        Dim i As Integer = BoringList.SelectedIndex
        If i >= 0 Then
            Dim S As LoadTest = BorTemp(i)
            S.MoveToZeroPt()
            UpdateSPTgrid(S)
        End If
    End Sub

    Private Sub BTN_ReverseY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ReverseY.Click
        Dim i As Integer = BoringList.SelectedIndex
        If i >= 0 Then
            Dim S As LoadTest = BorTemp(i)
            S.ReverseY()
            UpdateSPTgrid(S)
        End If
    End Sub

    Private Sub BTN_ReverseP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ReverseP.Click
        Dim i As Integer = BoringList.SelectedIndex
        If i >= 0 Then
            Dim S As LoadTest = BorTemp(i)
            S.ReverseP()
            UpdateSPTgrid(S)
        End If
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only for user choices, so UpdateSPT setting SelectedIndex
    ''' does not write back.
    ''' </summary>
    Private Sub CBX_LoadTestType_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_LoadTestType.SelectionChangeCommitted
        Dim i As Integer = BoringList.SelectedIndex
        If i >= 0 Then
            BorTemp(i).LoadTestType = CBX_LoadTestType.SelectedIndex
        End If
    End Sub

    ''' <summary>
    ''' Handling Click rather than CheckedChanged means setting Checked from UpdateSPT does not
    ''' write back to the record.
    ''' </summary>
    Private Sub CHK_IsTension_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_IsTension.Click
        Dim i As Integer
        i = BoringList.SelectedIndex
        If i >= 0 Then
            BorTemp(i).IsTensionTest = CHK_IsTension.Checked
        End If
    End Sub

    Private Sub DGV_KeyDown(sender As Object, e As KeyEventArgs) Handles DGV.KeyDown
        If e.Control AndAlso e.KeyCode = Keys.V Then
            PasteFromClipboard()
            ' Marking the key handled stops the grid's default Ctrl+V handling.
            e.Handled = True
        End If
    End Sub
    Private Sub PasteFromClipboard()
        Try

            If Not Clipboard.ContainsText Then Exit Sub
            ' Lines split on CRLF or LF, and blank lines are dropped.
            Dim lines As String() = Clipboard.GetText().Split(New String() {vbCrLf, vbLf},
                                                          StringSplitOptions.RemoveEmptyEntries)
            Dim startRow As Integer = 0
            If DGV.CurrentCell IsNot Nothing Then startRow = DGV.CurrentCell.RowIndex
            InvokeValidateB = True
            Dim Removei As Integer = BoringList.SelectedIndex
            If Removei < 0 Then Exit Sub

            With BorTemp(Removei)
                ' The arrays must reach startRow plus the number of lines, e.g. pasting 4 lines at
                ' row 3 needs upper bound 6; they only grow, never shrink.
                Dim index2 As Integer = startRow + lines.Length
                If .PY.P Is Nothing Then
                    ReDim .PY.P(index2 - 1)
                    ReDim .PY.y(index2 - 1)

                Else
                    Dim index1 As Integer = .PY.P.GetUpperBound(0) + 1
                    If index2 > index1 Then
                        ReDim Preserve .PY.P(index2 - 1)
                        ReDim Preserve .PY.y(index2 - 1)
                    End If
                End If

                For i As Integer = 0 To lines.Length - 1
                    ' Split with comma or tab
                    Dim values As String() = lines(i).Split(ControlChars.Tab, ","c)
                    Dim rowIndex As Integer = startRow + i
                    ' Grid rows are added until the target row exists.
                    Do While DGV.Rows.Count <= rowIndex
                        DGV.Rows.Add()
                    Loop
                    ' A field that is missing or not numeric leaves the stored value in that slot
                    ' unchanged.
                    If values.Length > 0 AndAlso IsNumeric(values(0).Trim()) Then
                        Dim v As Double = CDbl(values(0).Trim())
                        .PY.P(rowIndex) = v

                    End If
                    If values.Length > 1 AndAlso IsNumeric(values(1).Trim()) Then
                        Dim v As Double = CDbl(values(1).Trim())
                        .PY.y(rowIndex) = v
                    End If
                Next

            End With
            InvokeValidateB = False
            ' The grid is rebuilt from the record, so it shows the pasted values.
            UpdateSPTgrid(BorTemp(Removei))
        Catch ex As Exception
            MessageBox.Show("Error pasting data: " & ex.Message, "Paste Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            InvokeValidateB = False
        End Try

    End Sub

    ''' <summary>
    ''' Removes repeated consecutive points from the selected record and redraws the grid.
    ''' </summary>
    Private Sub BTN_CONS_Click(sender As Object, e As EventArgs) Handles BTN_CONS.Click
        Dim i As Integer = BoringList.SelectedIndex
        If i >= 0 Then
            Dim S As LoadTest = BorTemp(i)
            S.RemoveDuplicateConsecutivePoints()
            UpdateSPTgrid(S)
        End If
    End Sub

End Class
