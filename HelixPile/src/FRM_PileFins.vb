''' <summary>
''' Dialog for editing a list of pile fin configurations, run entirely from its constructor. The
''' constructor clones the caller's list into the field L, fills the list box with names and shows
''' the form modally. Only when OK has set GetVals does it replace the caller's list with a clone of
''' the edited copy, so Cancel discards every change. Selecting an entry loads its values into the
''' controls through UpdateFRM, and each control's validation or commit handler writes its value
''' back into the entry at LST.SelectedIndex. For that to work, list box positions and indexes in L
''' must stay aligned. FormIsUpdating is raised while controls are being filled, so handlers that
''' check it do not write those values back.
''' </summary>
Public Class FRM_PileFins
    ''' <summary>
    ''' Set to True only by OK; the constructor reads it after ShowDialog returns to decide whether
    ''' to copy the edits back.
    ''' </summary>
    Public GetVals As Boolean

    ''' <summary>
    ''' Working copy that every handler edits; its order matches the items in LST.
    ''' </summary>
    Dim L As New List(Of PileFinConfiguration)
    ''' <summary>
    ''' Raised during UpdateFRM so that cell validation and some combo box handlers skip storing
    ''' values that the code itself is loading.
    ''' </summary>
    Dim FormIsUpdating As Boolean = False
    ''' <summary>
    ''' Initialize a form for Modifying/Creating a list of pile fin configurations
    ''' </summary>
    Friend Sub New(ByRef L1 As List(Of PileFinConfiguration), Optional ByVal SelectIndx As Integer = -1)
        InitializeComponent()
        ' Appends the unit to the grid column headers, so it may run only once per form instance
        ' or the suffix would repeat.
        UpdateUnits(Project3D.GeneralInfo)
        L = PileFinConfiguration.CloneList(L1)
        UpdateFinList(L, LST)
        ' An index past the end selects nothing, and a negative index selects the first entry when
        ' the list is not empty; setting SelectedIndex fires LST_SelectedIndexChanged, which loads
        ' that entry.
        If SelectIndx >= 0 Then
            If LST.Items.Count - 1 >= SelectIndx Then

                LST.SelectedIndex = SelectIndx
            End If
        Else
            If LST.Items.Count > 0 Then
                LST.SelectedIndex = 0
            End If
        End If
        If LST.Items.Count > 0 Then LST.Enabled = True
        ' Blocks until OK or Cancel hides the form.
        Me.ShowDialog()
        If GetVals Then
            ' Because L1 is ByRef, the caller's variable ends up referring to a fresh clone, and
            ' the list object it referred to before is emptied first.
            L1.Clear()
            L1 = PileFinConfiguration.CloneList(L)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list box items from configuration names in list order and enables Delete only
    ''' when at least one configuration exists.
    ''' </summary>
    Private Sub UpdateFinList(ByRef L As List(Of PileFinConfiguration), ByRef c As ListBox)
        c.Items.Clear()
        For Each o As PileFinConfiguration In L
            c.Items.Add(o.NAME)
        Next
        If L.Count = 0 Then
            LST.Enabled = False
            RBTN_Delete1.Enabled = False
        Else
            LST.Enabled = False
            RBTN_Delete1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Update all the unit labels for the form
    ''' </summary>
    Private Sub UpdateUnits(ByRef MyI As ProjectInformation)
        COL_X.HeaderText &= "(" & MyI.UnitD & ")"
        COL_Z.HeaderText &= "(" & MyI.UnitD & ")"
        LAB_D1.Text = MyI.UnitD
        LAB_D2.Text = MyI.UnitD
        LAB_D3.Text = MyI.UnitD
        LAB_D4.Text = MyI.UnitD
    End Sub

    ''' <summary>
    ''' Copies every property of a configuration into the editors and the point grid; assigning
    ''' combo box indexes here fires their change handlers, which is why FormIsUpdating is raised
    ''' around the whole load.
    ''' </summary>
    Private Sub UpdateFRM(ByRef o As PileFinConfiguration)
        FormIsUpdating = True
        TXT_Name.Text = o.NAME
        TXT_Dp.Text = o.D
        TXT_Tp.Text = o.t
        TXT_L.Text = o.L
        CBX_PLATES.Text = o.NPLATES
        CBX_TYPE.SelectedIndex = o.PROFILE_TYPE
        TXT_Bf.Text = o.Bf
        CBX_SHAPE.SelectedIndex = o.SECTION_TYPE
        UpdateFinGrid(o, DGV)
        FormIsUpdating = False
    End Sub

    ''' <summary>
    ''' Adds one row per point of PT in order, so grid row i always corresponds to PT(i).
    ''' </summary>
    Private Sub UpdateFinGrid(ByRef o As PileFinConfiguration, ByRef D As DataGridView)
        D.Rows.Clear()
        Dim iROW = -1
        For Each p As Node3D In o.PT
            iROW += 1
            D.Rows.Add()
            UpdateFinRow(p, D, iROW)
        Next
    End Sub
    Private Sub UpdateFinRow(ByRef p As Node3D, ByRef D As DataGridView, ByRef iROW As Integer)
        D.Item(0, iROW).Value = p.X
        D.Item(1, iROW).Value = p.Z
    End Sub

    ''' <summary>
    ''' Index 0 shows GRB_RECT and hides GRB_USER, index 1 does the reverse, and any other index
    ''' leaves both unchanged.
    ''' </summary>
    Private Sub CBX_TYPE_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_TYPE.SelectedIndexChanged
        Select Case CBX_TYPE.SelectedIndex
            Case 0
                GRB_RECT.Visible = True
                GRB_USER.Visible = False
            Case 1
                GRB_RECT.Visible = False
                GRB_USER.Visible = True
        End Select
    End Sub
    ''' <summary>
    ''' SelectionChangeCommitted fires only for user choices, so loading PROFILE_TYPE in UpdateFRM
    ''' does not write it back.
    ''' </summary>
    Private Sub CBX_TYPE_SelectedValCom(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_TYPE.SelectionChangeCommitted
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 Then Exit Sub
        L(iSelectedObject).PROFILE_TYPE = CBX_TYPE.SelectedIndex
    End Sub
    ''' <summary>
    ''' Runs after validation succeeds; text that does not convert restores the stored plate count.
    ''' The stored count is clamped to at least 2, e.g. typing 1 stores 2.
    ''' </summary>
    Private Sub CBX_PLATES_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_PLATES.Validated
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 Then Exit Sub
        Try
            Dim nVal = CInt(CBX_PLATES.Text)
            L(iSelectedObject).NPLATES = Math.Max(nVal, 2)
            CBX_PLATES.Text = nVal
        Catch ex As Exception
            CBX_PLATES.Text = L(iSelectedObject).NPLATES
        End Try
 
    End Sub

    ''' <summary>
    ''' Cancelling on text that does not convert to an integer keeps focus in the combo box until a
    ''' whole number is entered.
    ''' </summary>
    Private Sub CBX_PLATES_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CBX_PLATES.Validating
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 Then Exit Sub
        Try
            Dim nVal = CInt(sender.Text)
            L(iSelectedObject).NPLATES = Math.Max(nVal, 2)
            CBX_PLATES.Text = nVal
        Catch ex As Exception
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the list box caption in step with the edited name.
    ''' </summary>
    Private Sub TXT_Name_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Name.Validated
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 Then Exit Sub
        L(iSelectedObject).NAME = TXT_Name.Text
        LST.Items(iSelectedObject) = TXT_Name.Text
    End Sub
    ''' <summary>
    ''' Any exception from ValidatePositiveNumber cancels leaving the box and shows its message
    ''' beside it; on success the error mark is cleared before the value is stored in the selected
    ''' entry.
    ''' </summary>
    Private Sub TXT_Dp_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Dp.Validating
        Try
            ValidatePositiveNumber(sender)
            ErrorProvider1.SetError(sender, "")
            Dim iSelectedObject = LST.SelectedIndex
            If iSelectedObject < 0 Then Exit Sub
            L(iSelectedObject).D = TXT_Dp.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub
    Private Sub TXT_Tp_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Tp.Validating
        Try
            ValidatePositiveNumber(sender)
            ErrorProvider1.SetError(sender, "")
            Dim iSelectedObject = LST.SelectedIndex
            If iSelectedObject < 0 Then Exit Sub
            L(iSelectedObject).t = TXT_Tp.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_L_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_L.Validating
        Try
            ValidatePositiveNumber(sender)
            ErrorProvider1.SetError(sender, "")
            Dim iSelectedObject = LST.SelectedIndex
            If iSelectedObject < 0 Then Exit Sub
            L(iSelectedObject).L = TXT_L.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' A negative index, as after clearing the list, disables the edit group instead of loading an
    ''' entry.
    ''' </summary>
    Private Sub LST_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LST.SelectedIndexChanged
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 Then
            GRB.Enabled = False
            Exit Sub
        End If
        GRB.Enabled = True
        UpdateFRM(L(iSelectedObject))
    End Sub

    ''' <summary>
    ''' The name numbering follows the count, e.g. with two entries the new one is "Fin Config. 3";
    ''' selecting it loads it into the editors.
    ''' </summary>
    Private Sub RBTN_New1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_New1.Click
        Dim newO As New PileFinConfiguration(True)
        newO.NAME = "Fin Config. " & (L.Count + 1)
        L.Add(newO)
        LST.Items.Add(newO.NAME)
        LST.SelectedIndex = LST.Items.Count - 1
        LST.Enabled = True

    End Sub
    ''' <summary>
    ''' Removes every configuration from the working copy only; the caller's list changes only if OK
    ''' follows.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        L.Clear()
        LST.Items.Clear()
        LST.Enabled = False
        RBTN_Delete1.Enabled = False
    End Sub
    ''' <summary>
    ''' Hiding without setting GetVals returns control to the constructor, which then leaves the
    ''' caller's list untouched.
    ''' </summary>
    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The edited row may be one past the end of PT, so a blank point is appended to make the index
    ''' valid. X must be numeric; Z must be numeric and not negative, e.g. -1 is rejected.
    ''' Cancelling keeps the cell in edit mode.
    ''' </summary>
    Private Sub DGV_Validating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating
        If FormIsUpdating Then GoTo Leave1

        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 OrElse DGV.Rows(e.RowIndex).IsNewRow Then GoTo Leave1
        Dim iROW = e.RowIndex
        If iROW = L(iSelectedObject).PT.Count Then L(iSelectedObject).PT.Add(New Node3D)
        Select Case e.ColumnIndex
            Case 0
                Try
                    If Not IsNumeric(e.FormattedValue) Then Throw New Exception
                    L(iSelectedObject).PT(iROW).X = e.FormattedValue
                Catch ex As Exception
                    e.Cancel = True
                End Try
            Case 1
                Try
                    If Not IsNumeric(e.FormattedValue) Then Throw New Exception
                    If CDbl(e.FormattedValue) < 0 Then Throw New Exception
                    L(iSelectedObject).PT(iROW).Z = e.FormattedValue
                Catch ex As Exception
                    e.Cancel = True
                End Try
            Case Else
                Exit Sub
        End Select
Leave1:
    End Sub
    ''' <summary>
    ''' The grid row index equals the PT index, so removing the same position keeps the grid and
    ''' points aligned; the placeholder new row has no point and is skipped.
    ''' </summary>
    Private Sub DGV_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 OrElse DGV.Rows(e.Row.Index).IsNewRow Then Exit Sub
        L(iSelectedObject).PT.RemoveAt(e.Row.Index)
    End Sub
    ''' <summary>
    ''' Each row the user adds gets a default point. The first is at X = 0 and Z = 0.5 × ConvLD, and
    ''' later ones copy the last point with Z increased by 0.5 × ConvLD. For example, with ConvLD =
    ''' 1 and the last point at Z = 2, the new point has Z = 2.5. The grid row at the new last index
    ''' then shows it.
    ''' </summary>
    Private Sub DGV_UserAddedRow(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGV.UserAddedRow
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 Then Exit Sub
        Dim iROW = L(iSelectedObject).PT.Count - 1
        If iROW < 0 Then
            Dim p = New Node3D
            p.X = 0
            p.Z = Project3D.GeneralInfo.ConvLD * 0.5
            L(iSelectedObject).PT.Add(p)
        Else
            Dim p = New Node3D
            p = L(iSelectedObject).PT(iROW).Clone
            p.Z += Project3D.GeneralInfo.ConvLD * 0.5
            L(iSelectedObject).PT.Add(p)
        End If


        iROW = L(iSelectedObject).PT.Count - 1
        UpdateFinRow(L(iSelectedObject).PT(iROW), DGV, iROW)

    End Sub

    ''' <summary>
    ''' Picking a listed value stores it directly, without the minimum of 2 that is applied when
    ''' typed text is validated.
    ''' </summary>
    Private Sub CBX_PLATES_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_PLATES.SelectedIndexChanged
        If FormIsUpdating Then Exit Sub
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 Then Exit Sub
        Dim iSelectedIndex As Integer = CBX_PLATES.SelectedIndex
        If iSelectedIndex < 0 Then Exit Sub
        L(iSelectedObject).NPLATES = CInt(CBX_PLATES.Items(iSelectedIndex))
    End Sub

    ''' <summary>
    ''' Index 1 shows PAN_FLANGE, index 0 hides it, and other indexes leave it as it is.
    ''' </summary>
    Private Sub CBX_SHAPE_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_SHAPE.SelectedIndexChanged
        Select Case CBX_SHAPE.SelectedIndex
            Case 0
                PAN_FLANGE.Visible = False
            Case 1
                PAN_FLANGE.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Stores only user-committed choices, and also skips storing while the form is loading an
    ''' entry.
    ''' </summary>
    Private Sub CBX_SHAPE_SelectedCCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_SHAPE.SelectionChangeCommitted
        If FormIsUpdating Then Exit Sub
        Dim iSelectedObject = LST.SelectedIndex
        If iSelectedObject < 0 Then Exit Sub
        L(iSelectedObject).SECTION_TYPE = CBX_SHAPE.SelectedIndex
    End Sub

    ''' <summary>
    ''' Follows the same validate, clear error, then store pattern as the other positive-number
    ''' boxes, writing into Bf.
    ''' </summary>
    Private Sub TXT_Bf_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Bf.Validating
        Try
            ValidatePositiveNumber(sender)
            ErrorProvider1.SetError(sender, "")
            Dim iSelectedObject = LST.SelectedIndex
            If iSelectedObject < 0 Then Exit Sub
            L(iSelectedObject).Bf = TXT_Bf.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

End Class
