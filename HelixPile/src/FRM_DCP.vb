' Edits the project's DCP records through a working copy and commits them only if the user
' confirms. The constructor copies each record of Project3D.DCP_Records into BorTemp with CopyTo,
' shows the form modally, and after OK copies BorTemp back and remaps the design sections' DCP
' indices. MyLST runs parallel to BorTemp and is kept aligned by add, delete and import. Selecting
' an entry in BoringList loads that record into the text boxes and grid, and each Validated or
' grid handler writes edits back to the selected record. The InvokeValidateB flag mutes
' CellValidated while code refills the grid.
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_DCP
Public Class FRM_DCP
    ''' <summary>
    ''' Set to True only by the OK button; the constructor reads it after ShowDialog returns to
    ''' decide whether to write BorTemp back to the project.
    ''' </summary>
    Public GetValues As Boolean
#Region "General Sub and functions "
    ''' <summary>
    ''' Working copy of the records. Every handler edits this list, so Project3D is untouched until
    ''' OK is confirmed.
    ''' </summary>
    Dim BorTemp As New List(Of DCP_Record)
    ''' <summary>
    ''' True while UpdateDCPgrid or DGV2_AddRow write cells. CellValidated then returns at once, so
    ''' filling the grid does not write values back or re-sort mid-refill.
    ''' </summary>
    Dim InvokeValidateB As Boolean = False
    ''' <summary>
    ''' For each BorTemp position, the index the record had in Project3D.DCP_Records when the form
    ''' opened, or -1 for records added or imported here; ExamineDSforDCP uses it to remap design
    ''' sections.
    ''' </summary>
    Dim MyLST() As Integer
    Private Sub UpdateDCP(ByRef S As DCP_Record)
        ' A field that fails to assign is skipped and the remaining fields still load, which
        ' matters for values like TYPE that may not fit the combo's range.
        On Error Resume Next
        Me.TXT_Name.Text = S.Name
        TXT_Company.Text = S.MyCompany
        TXT_Operator.Text = S.MyOperator
        TXT_Z.Text = S.TopEL
        TXT_nEfficiency.Text = S.nEfficiency
        Me.MyDate.Value = S.MyDate
        CBX_TYPE.SelectedIndex = S.TYPE
        UpdateDCPgrid(S)
    End Sub
    ''' <summary>
    ''' Writes one grid row per point of S, with Z in column 0 and N10 in column 1.
    ''' </summary>
    Private Sub UpdateDCPgrid(ByRef S As DCP_Record)
        Dim i As Integer
        Dim FirstUpdate As Boolean = False
        InvokeValidateB = True
        Dim n As Integer
        Try
            DGV.Rows.Clear()
        Catch ex As System.Exception
            ' If Clear throws while rows remain, those rows are overwritten in place and new rows
            ' are added only for indices past the current last row.
            If DGV.Rows.Count > 0 Then FirstUpdate = True
        End Try
        Try
            For i = 0 To S.DP.Count - 1
                n = DGV.Rows.Count - 1
                If Not FirstUpdate Or i > n Then DGV.Rows.Add()
                DGV.Item(0, i).Value = S.DP(i).Z
                DGV.Item(1, i).Value = S.DP(i).N10
            Next
        Catch ex As Exception
        End Try
        ' Re-enables CellValidated so the user's own edits are written back again.
        InvokeValidateB = False
    End Sub
    ''' <summary>
    ''' Blocking constructor: building the form shows it and, on OK, commits the edits. iRec picks
    ''' the record selected first, and a negative value becomes 0.
    ''' </summary>
    Public Sub New(ByRef nSEC As Int32, ByRef iRec As Int32)
        MyBase.New()
        Dim i As Integer
        Dim j As Integer
        Dim I_Max As Integer
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        'Copy arrays for safety
        If Project3D.DCP_Records.Count <> 0 Then
            I_Max = Project3D.DCP_Records.Count - 1
            If I_Max >= 0 Then
                ReDim MyLST(I_Max)
                For i = 0 To Project3D.DCP_Records.Count - 1
                    ' Starts as identity, so every record initially maps to its own project
                    ' position.
                    MyLST(i) = i
                    BorTemp.Add(New DCP_Record)
                    Project3D.DCP_Records(i).CopyTo(BorTemp(i))
                    BoringList.Items.Add(Project3D.DCP_Records(i).Name)
                Next
                ' Setting SelectedIndex raises SelectedIndexChanged, which loads that record into
                ' the controls.
                BoringList.SelectedIndex = Math.Max(iRec, 0)
            End If
        End If
        EnableBoxes(BorTemp)
        LAB_L3.Text = GeneralInfo.UnitL
        ' Blocks until OK or Cancel hides the form. Both buttons hide it, and only OK sets
        ' GetValues.
        ShowDialog()
        If GetValues Then
            If BorTemp.Count <> 0 Then
                I_Max = BorTemp.Count - 1
                ' The project list is rebuilt from scratch in BorTemp order, so deleted records
                ' disappear and records may change position.
                Project3D.DCP_Records.Clear()
                For i = 0 To I_Max
                    Project3D.DCP_Records.Add(New DCP_Record)
                    BorTemp(i).CopyTo(Project3D.DCP_Records(i))
                Next
            Else
                Project3D.DCP_Records.Clear()
            End If
            ' Runs after the copy because positions may have shifted. If MyLST ends as {1,2}, a
            ' section that pointed at record 2 now points at 1 and one that pointed at 0 gets -1.
            ExamineDSforDCP(DesignSections, MyLST)
        End If

    End Sub

    Private Sub BTNok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNok.Click
        GetValues = True
        Me.Hide()
    End Sub

    Private Sub BTNcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNcancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Appends a new record with -1 in MyLST. Except for the first record, it copies the previous
    ''' record and then clears the points, so the header fields carry over.
    ''' </summary>
    Private Sub RBTN_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_Add.Click
        Dim i As Int32 = -1
        If BorTemp IsNot Nothing Then i = BorTemp.Count - 1
        i = i + 1
        Dim B As New DCP_Record
        ReDim Preserve MyLST(i)
        BorTemp.Add(B)
        i = BorTemp.Count - 1
        MyLST(i) = -1
        BorTemp(i).TopEL = Project3D.Borings(DesignSections(nDesignSection).BoringIndex).Z
        If i > 0 Then
            BorTemp(i - 1).CopyTo(BorTemp(i))
            BorTemp(i).DP.Clear()
        End If
        ' The name comes from the record count. With "DCP 1" and "DCP 2", deleting the first and
        ' adding one produces a second "DCP 2".
        BorTemp(i).Name = "DCP " & CStr(i + 1)
        Me.BoringList.Items.Add(BorTemp(i).Name)
        BoringList.SelectedIndex = i
        EnableBoxes(BorTemp)
    End Sub

    ''' <summary>
    ''' Removes the same index from BorTemp, MyLST and BoringList so the three stay aligned.
    ''' </summary>
    Private Sub RBTN_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_Delete.Click
        Dim i As Int32
        If BorTemp IsNot Nothing Then
            i = BoringList.SelectedIndex
            Dim B As New DCP_Record
            BorTemp.RemoveAt(i)
            Array_RemoveItem(MyLST, i)
            BoringList.Items.RemoveAt(i)
            EnableBoxes(BorTemp)
            If BorTemp IsNot Nothing AndAlso BorTemp.Count > 0 Then
                ' Selects the previous record, or the new first record when the first one was
                ' deleted.
                i = Math.Max(i - 1, 0)
                BoringList.SelectedIndex = i
            End If
        End If
    End Sub
    ''' <summary>
    ''' Disables the edit groups, the list and Delete when there are no records, so the index-based
    ''' handlers have no record to act on.
    ''' </summary>
    Private Sub EnableBoxes(ByRef S As List(Of DCP_Record))
        Dim B As Boolean = True

        If S Is Nothing Then B = False

        If S.Count = 0 Then B = False

        EfgGroupBox2.Enabled = B
        EfgGroupBox3.Enabled = B
        BoringList.Enabled = B
        Me.RBTN_Delete.Enabled = B
    End Sub
    Private Sub BTN_DeleteLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DeleteLayer.Click
        Dim Ri As Integer
        Dim Ci As Integer
        Dim MyRows As Integer
        Ri = DGV.CurrentRow.Index
        Ci = BoringList.SelectedIndex
        MyRows = DGV.Rows.Count
        Try
            ' Deletion proceeds only when the record has at least three points. Otherwise the
            ' warning is shown.
            If MyRows > 1 And Ri >= 0 And BorTemp(Ci).DP.Count - 1 > 1 Then
                DGV.Rows.RemoveAt(Ri)
                ' The points are rebuilt from the grid after the row is removed, then sorted and
                ' redrawn.
                GetDCPFromDG(BorTemp(Ci), DGV)
                SortLayerData(BorTemp(Ci))
                UpdateDCPgrid(BorTemp(Ci))
            Else
                MsgBox("Boring must have atleast one layer", MsgBoxStyle.OkOnly, "Warning: cannot delete last layer")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BTNinsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_Insert.Click
        Dim i As Integer
        Dim j As Integer
        Dim Ri As Integer
        Dim Ci As Integer
        Dim MyRows As Integer
        Dim MyEL As Double
        Dim TopRowEL As Double
        ' Any runtime error jumps to L2, and the click then does nothing more.
        On Error GoTo L2
        Ri = DGV.CurrentRow.Index
        Ci = BoringList.SelectedIndex
        MyRows = DGV.Rows.Count
        Ri = Math.Max(0, Ri)
        ' Clamps the current row into the range of existing points.
        Ri = Math.Min(Ri, BorTemp(Ci).DP.Count - 1)
        ' On the first row no point is added: the code either exits or falls past the update.
        If Ri = 0 Then
            TopRowEL = DGV.Item(0, 0).Value
            If MyEL = TopRowEL Then Exit Sub
        Else
            ' Uses the midpoint elevation. With rows at Z 1.0 and 2.0 and Ri = 1, the point is
            ' inserted at 1.5 before row 1.
            MyEL = 0.5 * (DGV.Item(0, Ri - 1).Value + DGV.Item(0, Ri).Value)
            MyRows = DGV.Rows.Count
            If Ri < MyRows - 1 Then
                BorTemp(Ci).InsertPoint(Ri, MyEL)
            Else
                Ri = Ri + 1
                BorTemp(Ci).DP.Add(New DCP_Point)
                Ri = BorTemp(Ci).DP.Count - 1
                ' At the end of the list the appended point gets its default Z plus 0.1.
                MyEL = BorTemp(Ci).DP(Ri).Z + 0.1
                BorTemp(Ci).DP(Ri).Z = MyEL
            End If
        End If
        If Ri <> 0 Then UpdateDCPgrid(BorTemp(Ci))
L2:
    End Sub

    ''' <summary>
    ''' e.Cancel is never set here, so no cell edit is rejected. Bad input is handled in
    ''' CellValidated instead.
    ''' </summary>
    Private Sub DGV2_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating
        Dim Ci As Int32
        Try
            Ci = BoringList.SelectedIndex + 1
        Catch ex As Exception
        End Try
    End Sub
    Private Sub DGV2_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV.CellValidated
        Dim ColIndex As Int32
        Dim j As Int32
        Dim b As Int32
        Dim S As String
        ' Skipped during programmatic refills.
        If InvokeValidateB Then Exit Sub
        Try
            b = BoringList.SelectedIndex
            ColIndex = e.ColumnIndex
            j = e.RowIndex
            ' sender is the grid, and its default indexer takes (column, row).
            S = sender(ColIndex, j).Value.ToString
            Select Case (ColIndex)

                Case 0
                    ' Converting to Double makes non-numeric text throw into the Catch block.
                    Dim x As Double = S
                    BorTemp(b).DP(j).Z = S
                    ' A new Z can change the point's depth order, so the data is re-sorted and
                    ' redrawn. An N10 edit needs neither.
                    SortLayerData(BorTemp(b))
                    UpdateDCPgrid(BorTemp(b))
                Case 1
                    BorTemp(b).DP(j).N10 = S
            End Select
        Catch
            ' Restores the stored value into the cell when the entered text could not be applied.
            Try
                Select Case (ColIndex)

                    Case 0
                        S = BorTemp(b).DP(j).Z
                    Case 1
                        S = BorTemp(b).DP(j).N10
                End Select
                DGV.Item(ColIndex, j).Value = S
            Catch
            End Try
        End Try
    End Sub
    Private Sub DGV2_AddRow(sender As Object, e As DataGridViewRowEventArgs) Handles DGV.UserAddedRow
        Dim i As Integer = e.Row.Index
        Dim Ci As Integer = BoringList.SelectedIndex
        Dim MyRows As Integer = DGV.Rows.Count - 2
        Dim MyUnit As String
        Dim j As Int32
        ' Gap for a new row: 4/12 times ft_m, rounded to three decimals, or 0.1 when UnitSystem is
        ' above 1.
        Dim MaxGap As Double = Math.Round((4 / 12) * ft_m, 3)
        If GeneralInfo.UnitSystem > 1 Then MaxGap = 0.1
        Try
            BorTemp(Ci).DP.Add(New DCP_Point)
            ' Muted so writing the Z cell below does not trigger a re-sort during the add.
            InvokeValidateB = True
            Try
                j = BorTemp(Ci).DP.Count - 1
                ' The new point copies the previous N10 and sits one gap deeper. With no previous
                ' point, the index j-1 fails and the inner Catch leaves the new point at its
                ' defaults.
                BorTemp(Ci).DP(j).N10 = BorTemp(Ci).DP(j - 1).N10
                BorTemp(Ci).DP(j).Z = BorTemp(Ci).DP(j - 1).Z + MaxGap
                DGV.Item(0, j).Value = BorTemp(Ci).DP(j).Z
            Catch err As Exception

            End Try
        Catch ex As Exception
        End Try
        InvokeValidateB = False
    End Sub
    ''' <summary>
    ''' Cancels the grid's own deletion and removes the row in code, then rebuilds from the grid.
    ''' When only one point remains, the deletion is simply cancelled.
    ''' </summary>
    Private Sub DGV2_UserDeletingRow(sender As Object, e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow
        Dim i As Integer = e.Row.Index
        Dim Ci As Integer = BoringList.SelectedIndex
        Dim MyUnit As String
        If BorTemp(Ci).DP.Count > 1 Then
            DGV.Rows.RemoveAt(i)
            e.Cancel = True
            GetDCPFromDG(BorTemp(Ci), DGV)
            SortLayerData(BorTemp(Ci))
            UpdateDCPgrid(BorTemp(Ci))
        Else
            e.Cancel = True
        End If
    End Sub
    Private Sub DGV2_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles DGV.UserDeletedRow
        Dim i As Integer = e.Row.Index
        Dim Ci As Integer = BoringList.SelectedIndex
        Dim MyRows As Integer = DGV.Rows.Count
        ' Mono also raises UserDeletedRow when it binds the grid as the form opens, with no record.
        If Ci < 0 Then Exit Sub
        ' Resyncs the record from the grid after a completed user deletion.
        GetDCPFromDG(BorTemp(Ci), DGV)
        SortLayerData(BorTemp(Ci))
        If MyRows >= 1 Then UpdateDCPgrid(BorTemp(Ci))
    End Sub
    ''' <summary>
    ''' Exchange sort by ascending Z. Z and N10 are swapped together so each blow count stays with
    ''' its depth, e.g. Z {2,1,3} becomes {1,2,3}.
    ''' </summary>
    Private Sub SortLayerData(ByRef B As DCP_Record)
        Dim I_Max As Int32
        Dim i As Int32
        Dim j As Int32
        Dim SomethingChanged As Boolean = False
        Try
            I_Max = B.DP.Count - 1
            'bubblesort
            If I_Max > 0 Then
                For i = 0 To I_Max - 1
                    For j = i + 1 To I_Max
                        If B.DP(i).Z > B.DP(j).Z Then
                            SwapValues(B.DP(i).Z, B.DP(j).Z)
                            SwapValues(B.DP(i).N10, B.DP(j).N10)
                            SomethingChanged = True
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            MsgBox(ex)
        End Try
        Try
            ' The grid is redrawn only when something moved.
            If SomethingChanged = True Then UpdateDCPgrid(B)
        Catch
        End Try
    End Sub

    Private Sub GetDCPFromDG(ByRef B As DCP_Record, ByRef DG As DataGridView)
        ' THIS FUNCTION RETRIEVES DCP POINTS FROM A DATA GRID
        Dim iRows As Int32
        Dim i As Int32
        Try
            ' The loop stops before the grid's last row, which is not read.
            iRows = DG.Rows.Count - 1
            ' DP is cleared first, so a conversion error mid-loop leaves only the rows read before
            ' it.
            B.DP.Clear()
            For i = 0 To iRows - 1
                Dim D As New DCP_Point
                D.Z = DG.Item(0, i).Value
                D.N10 = DG.Item(1, i).Value
                B.DP.Add(D)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TXTZ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Z.Validated
        Dim i As Integer
        Dim SID As String
        ErrorProvider1.SetError(sender, "")
        i = BoringList.SelectedIndex
        SID = sender.text
        ' Validating has already accepted the text, and it is converted to the TopEL number here.
        BorTemp(i).TopEL = SID
    End Sub

    Private Sub TXTZ_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Z.Validating
        Dim i As Double
        Try
            ValidatePositiveNumber(sender)
            ' Assigning to a Double throws on non-numeric text. Cancel keeps the focus on the box
            ' and shows the message.
            i = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXTZ_nEFF(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_nEfficiency.Validated

        Dim i As Integer
        Dim SID As String
        ErrorProvider1.SetError(sender, "")
        i = BoringList.SelectedIndex
        SID = sender.text
        BorTemp(i).nEfficiency = SID
    End Sub
    Private Sub TXT_Neff_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_nEfficiency.Validating
        Dim i As Double
        Try
            ' Accepts efficiency values from 0 to 100.
            ValidateNumber(sender, 0, 100, "%")
            i = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXTName_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Name.Validated
        Dim b As Int32
        Dim SID As String
        ErrorProvider1.SetError(sender, "")
        b = Me.BoringList.SelectedIndex
        SID = sender.text
        BorTemp(b).Name = SID
        ' Refreshes the list entry so BoringList shows the edited name.
        BoringList.Items(BoringList.SelectedIndex) = BorTemp(b).Name
    End Sub

    Private Sub TXTOperator_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Operator.Validated
        Dim b As Int32
        Dim SID As String
        ErrorProvider1.SetError(sender, "")
        b = BoringList.SelectedIndex
        SID = sender.text
        BorTemp(b).MyOperator = SID
    End Sub

    Private Sub TXTMyCompany_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Company.Validated
        Dim b As Int32
        Dim SID As String
        ErrorProvider1.SetError(sender, "")
        b = BoringList.SelectedIndex
        SID = sender.text
        BorTemp(b).MyCompany = SID
    End Sub

    Private Sub MyDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyDate.Validated
        Dim b As Int32
        Dim SID As String
        ErrorProvider1.SetError(sender, "")
        b = BoringList.SelectedIndex
        SID = sender.text
        BorTemp(b).MyDate = MyDate.Value
    End Sub

    ''' <summary>
    ''' Shared by the name, company and operator boxes. Empty text becomes a single space, so the
    ''' stored value is never an empty string.
    ''' </summary>
    Private Sub TXTName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles TXT_Name.Validating, TXT_Company.Validating, TXT_Operator.Validating
        Dim S As String
        Try
            S = sender.Text
            If S = "" Then sender.text = " "
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub BoringList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoringList.SelectedIndexChanged
        Dim C As Int32
        C = BoringList.SelectedIndex
        If BorTemp.Count = 0 Then Exit Sub
        ' With no selection (-1), record 0 is shown.
        C = Math.Max(C, 0)
        UpdateDCP(BorTemp(C))
    End Sub
#End Region


#Region "DCP Data retrievial"
    Private Sub BTN_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Import.Click
        ' Releases file number 109, which ImportFromTabFile reuses, in case it is still open. The
        ' import itself runs in FileOk.
        FileClose(109)
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub OpenFileDialog1_Ok(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        On Error GoTo L0
        If OpenFileDialog1.FileName = "" Then Exit Sub
        Dim B As New DCP_Record
        Dim n0 As Integer = -1
        Dim i As Integer
        If BorTemp IsNot Nothing Then n0 = BorTemp.Count - 1
        B.ImportFromTabFile(109, OpenFileDialog1.FileName, BorTemp)
        ReDim Preserve MyLST(BorTemp.Count - 1)
        ' Records appended by the import get list entries and -1 in MyLST, and the last one is
        ' selected.
        For i = n0 + 1 To BorTemp.Count - 1
            BoringList.Items.Add(BorTemp(i).Name)
            MyLST(i) = -1
        Next
        EnableBoxes(BorTemp)
        BoringList.SelectedIndex = BorTemp.Count - 1
L0:
    End Sub
    Private Sub ExamineDSforDCP(ByRef DS() As DesignSection, ByRef S() As Integer)
        Dim i As Integer
        Dim N As Integer
        N = DS.GetUpperBound(0)
        For i = 0 To N
            ExamineDSforDCP(DS(i), S)
        Next i
    End Sub
    ''' <summary>
    ''' Sections with no DCP (index below 0) are left as they are. Otherwise the old index is
    ''' replaced by the position where it appears in S, or by -1 when no entry matches, as for a
    ''' deleted record.
    ''' </summary>
    Private Sub ExamineDSforDCP(ByRef DS As DesignSection, ByRef S() As Integer)
        Dim i As Integer
        If DS.DCP_Index < 0 Then Exit Sub
        If S Is Nothing Then
            DS.DCP_Index = -1
            Exit Sub
        End If
        For i = 0 To S.GetUpperBound(0)
            If S(i) = DS.DCP_Index Then
                DS.DCP_Index = i
                Exit Sub
            End If
        Next
        DS.DCP_Index = -1
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only on user choice, not when UpdateDCP sets SelectedIndex,
    ''' so loading a record does not write TYPE back.
    ''' </summary>
    Private Sub CBX_TYPE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_TYPE.SelectionChangeCommitted
        Dim i As Int32
        i = BoringList.SelectedIndex
        If i >= 0 Then BorTemp(i).TYPE = CBX_TYPE.SelectedIndex

    End Sub
#End Region

End Class
