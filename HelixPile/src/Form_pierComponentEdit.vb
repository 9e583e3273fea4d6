' Edits the project's pier components on a working list of copyMe results taken from
' PierComponents.Piers, so nothing reaches the shared list until OK clears it and refills it from
' the working list. Cancel just closes. The list box selection picks the working pier.
' LoadPierToForm pushes that pier's flags and bent coordinates into the controls, and
' loadFormToPier reads them back after each checkbox or grid edit. The isLoadingPier flag stops
' the change events raised during a load from writing half-loaded control state back into the
' pier. Sub-forms edit the cap beam, bents and deck connection using objects of the selected
' working pier.
Imports Elegant.Ui

Friend Class Form_pierComponentEdit
    ''' <summary>
    ''' Working list that every edit targets; its order matches the list box items, so the list box
    ''' index is also the index here.
    ''' </summary>
    Private piercomponentsTemp As New List(Of Pier)
    ''' <summary>
    ''' True only while LoadPierToForm sets controls, so loadFormToPier returns early for events
    ''' fired by that load.
    ''' </summary>
    Private isLoadingPier As Boolean

    ''' <summary>
    ''' inputs the index of the current selected pier component
    ''' </summary>
    ''' <param name="SelectedInd"></param>
    Public Sub New(ByRef SelectedInd As Integer)
        InitializeComponent()

        ' SelectedInd must be a valid index into Piers, because it is used as the list box
        ' selection and then to index the working list.
        For n As Integer = 0 To PierComponents.Piers.Count - 1
            piercomponentsTemp.Add(PierComponents.Piers(n).copyMe())
        Next
        'populates the listbox
        For n As Integer = 0 To piercomponentsTemp.Count - 1
            ' Setting SelectedIndex below raises SelectedIndexChanged, which fills the name box
            ' and loads the pier; the explicit load after it repeats that load.
            Me.LSB_piercomponents.Items.Add(piercomponentsTemp(n).name)
        Next
        LSB_piercomponents.SelectedIndex = SelectedInd

        LoadPierToForm(piercomponentsTemp(LSB_piercomponents.SelectedIndex))


    End Sub

    ''' <summary>
    ''' Commits the working list by replacing the shared list's contents with fresh copyMe results.
    ''' </summary>
    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        'updates the original components and closes form
        PierComponents.Piers.Clear()
        For n As Integer = 0 To piercomponentsTemp.Count - 1
            PierComponents.Piers.Add(piercomponentsTemp(n).copyMe())
        Next
        Close()
    End Sub

    ''' <summary>
    ''' Discards all edits, since the working list is never written back here.
    ''' </summary>
    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Close()
    End Sub

    Private Sub BTN_editCapBeam_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_editCapBeam.Click
        Using editform As New Form_capEdit(piercomponentsTemp(LSB_piercomponents.SelectedIndex).capbeam)
            editform.ShowDialog()
        End Using
    End Sub

    Private Sub BTN_editCommonFoundation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_editCommonFoundation.Click
        Dim FooForm As New FRM_Footing(1, piercomponentsTemp(LSB_piercomponents.SelectedIndex).commonfoundation, Project3D.DesignSections(nDesignSection).MyInfo.UnitSystem, Project3D.DesignSections(nDesignSection).StageCur, False, -1, -1, -1, nDesignSection)

    End Sub

    ''' <summary>
    ''' Only enables or disables the angle entry and saves the flag; the angle text itself is not
    ''' read back into the pier here.
    ''' </summary>
    Private Sub CHBX_AlignWithDeck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHBX_AlignWithDeck.CheckedChanged
        If CHBX_AlignWithDeck.Checked = True Then
            LBL_angle.Enabled = False
            TXB_pierangle.Enabled = False
        Else
            LBL_angle.Enabled = True
            TXB_pierangle.Enabled = True
        End If
        loadFormToPier()
    End Sub

    Private Sub CHBX_hasCapBeam_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHBX_hasCapBeam.CheckedChanged
        If CHBX_hasCapBeam.Checked Then
            BTN_editCapBeam.Enabled = True
        Else
            BTN_editCapBeam.Enabled = False
        End If
        loadFormToPier()
    End Sub

    Private Sub CHBX_commonFoundation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHBX_commonFoundation.CheckedChanged
        If CHBX_commonFoundation.Checked Then
            BTN_editCommonFoundation.Enabled = True
            LBL_boring.Enabled = True
            CBX_CommonBoring.Enabled = True
        Else
            BTN_editCommonFoundation.Enabled = False
            LBL_boring.Enabled = False
            CBX_CommonBoring.Enabled = False
        End If
        loadFormToPier()
    End Sub

    ''' <summary>
    ''' Column 0 holds the y coordinate. A non-numeric value is reset to 0 before loadFormToPier
    ''' converts each cell with CType to Double.
    ''' </summary>
    Private Sub DGV_columns_CellValidate(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_columns.CellValidated
        If e.ColumnIndex = 0 Then validateCoordinate(DGV_columns, e.RowIndex, e.ColumnIndex)
        loadFormToPier()
    End Sub
    Private Sub DGV_columns_CellContentClick(ByVal sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_columns.CellContentClick
        ' Clicks on headers report -1 indexes and are ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        If TypeOf CType(sender, System.Windows.Forms.DataGridView).Columns(e.ColumnIndex) Is DataGridViewButtonColumn Then
            ' Grid row n corresponds to Bents(n) and Bentfoundations(n) of the selected pier.
            ' Column 1 edits the bent, and column 2 the foundation.
            If e.ColumnIndex = 1 Then
                Using editform As New Form_pierEdit(piercomponentsTemp(LSB_piercomponents.SelectedIndex).Bents(e.RowIndex))
                    editform.ShowDialog()
                End Using
            ElseIf e.ColumnIndex = 2 Then
                Dim editForm As New FRM_Footing(1, piercomponentsTemp(LSB_piercomponents.SelectedIndex).Bentfoundations(e.RowIndex), Project3D.DesignSections(nDesignSection).MyInfo.UnitSystem, Project3D.DesignSections(nDesignSection).StageCur, False, -1, -1, -1, nDesignSection)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Grid row i is written into Bents(i), so the grid must never have more rows than the pier has
    ''' bents.
    ''' </summary>
    Public Sub loadFormToPier()
        If isLoadingPier Then Exit Sub
        piercomponentsTemp(LSB_piercomponents.SelectedIndex).isfixed = CHBX_fixedFoundation.Checked
        piercomponentsTemp(LSB_piercomponents.SelectedIndex).hascapbeam = CHBX_hasCapBeam.Checked
        piercomponentsTemp(LSB_piercomponents.SelectedIndex).hasCommonFoundation = CHBX_commonFoundation.Checked
        piercomponentsTemp(LSB_piercomponents.SelectedIndex).alignedWithDeck = CHBX_AlignWithDeck.Checked
        For i As Integer = 0 To DGV_columns.RowCount - 1
            piercomponentsTemp(LSB_piercomponents.SelectedIndex).Bents(i).startpoint.y = CType(DGV_columns.Rows(i).Cells(0).Value, Double)
        Next
    End Sub
    ''' <summary>
    ''' The flag is reset in Finally so that an exception while loading cannot leave loadFormToPier
    ''' permanently disabled.
    ''' </summary>
    Public Sub LoadPierToForm(ByVal Pier As Pier)
        isLoadingPier = True
        Try
            CHBX_fixedFoundation.Checked = Pier.isfixed
            CHBX_hasCapBeam.Checked = Pier.hascapbeam
            If CHBX_hasCapBeam.Checked Then
                BTN_editCapBeam.Enabled = True
            Else
                BTN_editCapBeam.Enabled = False
            End If
            CHBX_commonFoundation.Checked = Pier.hasCommonFoundation
            If CHBX_commonFoundation.Checked Then
                BTN_editCommonFoundation.Enabled = True
                LBL_boring.Enabled = True
                CBX_CommonBoring.Enabled = True
            Else
                BTN_editCommonFoundation.Enabled = False
                LBL_boring.Enabled = False
                CBX_CommonBoring.Enabled = False
            End If
            CHBX_AlignWithDeck.Checked = Pier.alignedWithDeck
            If CHBX_AlignWithDeck.Checked = True Then
                LBL_angle.Enabled = False
                TXB_pierangle.Enabled = False
            Else
                LBL_angle.Enabled = True
                TXB_pierangle.Enabled = True
                ' The text is only refreshed when the pier is not aligned with the deck; otherwise
                ' the disabled box keeps whatever the previous pier showed.
                TXB_pierangle.Text = Pier.DifferentAngle
            End If
            ' The grid is rebuilt so that row index equals bent index, with "edit" placed in both
            ' button columns.
            DGV_columns.Rows.Clear()
            For n As Integer = 0 To Pier.Bents.Count - 1
                DGV_columns.Rows.Add(New String() {Pier.Bents(n).startpoint.y, "edit", "edit"})
            Next
        Finally
            isLoadingPier = False
        End Try
    End Sub

    Private Sub BTN_editPierDeckConn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_editPierDeckConn.Click
        Using editform As New Form_PierToDeckConnection(piercomponentsTemp(LSB_piercomponents.SelectedIndex))
            editform.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Rejects a name already used by any other pier. Example: names "P1","P2" with index 1
    ''' selected and "P1" typed; i=0 matches, a message shows, and the text reverts to "P2". The
    ''' list item is set afterwards either way, so on rejection it gets the old name back.
    ''' </summary>
    Private Sub TXT_sectionName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_sectionName.Validated
        Dim noDuplicates As Boolean = True

        For i As Integer = 0 To piercomponentsTemp.Count - 1
            If Me.TXT_sectionName.Text = piercomponentsTemp(i).name And i <> Me.LSB_piercomponents.SelectedIndex Then
                noDuplicates = False
            End If
        Next
        If noDuplicates = False Then
            MsgBox("Name exists on another section!", MsgBoxStyle.Critical)
            Me.TXT_sectionName.Text = piercomponentsTemp(Me.LSB_piercomponents.SelectedIndex).name
        Else
            piercomponentsTemp(Me.LSB_piercomponents.SelectedIndex).name = Me.TXT_sectionName.Text
        End If
        Me.LSB_piercomponents.Items(Me.LSB_piercomponents.SelectedIndex) = Me.TXT_sectionName.Text

    End Sub

    ''' <summary>
    ''' The new name is read from the still-selected original, for example "Pier A" becomes "Pier
    ''' Acopy", and then the copy is selected.
    ''' </summary>
    Private Sub addpiercopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles addpiercopy.Click
        If Me.LSB_piercomponents.SelectedIndex > -1 Then
            piercomponentsTemp.Add(piercomponentsTemp(Me.LSB_piercomponents.SelectedIndex).copyMe())
            piercomponentsTemp(piercomponentsTemp.Count - 1).name = piercomponentsTemp(Me.LSB_piercomponents.SelectedIndex).name + "copy"
            updateListBox(piercomponentsTemp.Count - 1)
        Else
            MsgBox("select a pier component to copy.")
        End If
    End Sub
    Private Sub AddSection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddSection.Click
        ' The default name uses the count before adding, so with 3 piers the new one is "new
        ' Pier3".
        piercomponentsTemp.Add(New Pier("new Pier" & piercomponentsTemp.Count))
        updateListBox(piercomponentsTemp.Count - 1)
    End Sub
    Private Sub DeleteSection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteSection.Click
        ' Keeps at least one pier, so selecting index 0 afterwards is always valid.
        If piercomponentsTemp.Count = 1 Then
            MsgBox("Section list cannot be empty!", MsgBoxStyle.Critical)
        Else
            piercomponentsTemp.RemoveAt(LSB_piercomponents.SelectedIndex)
            updateListBox(0)
        End If
    End Sub

    ''' <summary>
    ''' Items.Clear drops the selection to -1, which the change handler ignores. Setting index then
    ''' always raises SelectedIndexChanged and loads that pier.
    ''' </summary>
    Public Sub updateListBox(ByVal index)
        LSB_piercomponents.Items.Clear()
        'populates the listbox
        For n As Integer = 0 To piercomponentsTemp.Count - 1
            LSB_piercomponents.Items.Add(piercomponentsTemp(n).name)
        Next
        LSB_piercomponents.SelectedIndex = index
    End Sub

    Private Sub LSB_piercomponents_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LSB_piercomponents.SelectedIndexChanged
        ' -1 occurs while the list is cleared and refilled.
        If LSB_piercomponents.SelectedIndex > -1 Then
            Me.TXT_sectionName.Text = piercomponentsTemp(Me.LSB_piercomponents.SelectedIndex).name
            LoadPierToForm(piercomponentsTemp(LSB_piercomponents.SelectedIndex))
        End If
    End Sub

    Private Sub CHBX_fixedFoundation_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHBX_fixedFoundation.CheckedChanged
        loadFormToPier()
    End Sub

    ''' <summary>
    ''' With no cell selected, a default bent is appended. Otherwise only the first selected cell's
    ''' row bent is copied, because of Exit For. The pier reload at the end rebuilds the grid from
    ''' Bents anyway.
    ''' </summary>
    Private Sub BTN_addColumn_Click(sender As System.Object, e As System.EventArgs) Handles BTN_addColumn.Click
        If DGV_columns.SelectedCells.Count < 1 Then
            piercomponentsTemp(LSB_piercomponents.SelectedIndex).Bents.Add(New Bent(New pointLornetia(0, 0, 0, 0), 10.0, 0))
        Else
            For Each cell As Object In DGV_columns.SelectedCells
                piercomponentsTemp(LSB_piercomponents.SelectedIndex).Bents.Add(CType(piercomponentsTemp(LSB_piercomponents.SelectedIndex).Bents(cell.RowIndex).copyMe, Bent))
                Exit For
            Next
        End If
        DGV_columns.Rows.Add(New String() {0, "edit", "edit"})

        Me.LoadPierToForm(piercomponentsTemp(LSB_piercomponents.SelectedIndex))
    End Sub

    Private Sub BTN_deleteColumn_Click(sender As System.Object, e As System.EventArgs) Handles BTN_deleteColumn.Click
        ' Each index is removed from both Bents and the grid, which keeps row n matched to
        ' Bents(n).
        For Each rowIndex As Integer In SelectedRowsHighestFirst(DGV_columns)
            piercomponentsTemp(LSB_piercomponents.SelectedIndex).Bents.RemoveAt(rowIndex)
            DGV_columns.Rows.RemoveAt(rowIndex)
        Next
    End Sub
    ''' <summary>
    ''' A value that is not numeric, including an empty cell, triggers a message and is replaced by
    ''' 0. For example, "abc" becomes 0, while "2.5" is kept.
    ''' </summary>
    Public Sub validateCoordinate(ByVal dgv As System.Windows.Forms.DataGridView, ByVal row As Integer, ByVal column As Integer)
        If Not IsNumeric(dgv.Rows(row).Cells(column).Value) Then
            MsgBox("A numeric value is required", MsgBoxStyle.Critical)
            dgv.Rows(row).Cells(column).Value = 0
        End If
    End Sub


End Class
