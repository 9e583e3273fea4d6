''' <summary>
''' A modal dialog for editing a list of pile fin arrangements in a grid, with one row per
''' arrangement. The constructor works on a clone of the caller's list, shows itself modally, and
''' copies the clone back into the ByRef argument only when OK was pressed. Grid rows and entries of
''' L correspond by index, so adding, deleting and validating a row all act on the list entry at
''' that same index. The configuration dropdown holds "Not selected" followed by the project's
''' configurations in order, so dropdown index equals configuration index plus one.
''' </summary>
Public Class FRM_FIN_ARRANGEMENTS


    Public GetVals As Boolean
    Dim L As New List(Of PileFinArrangement)
    Friend Sub New(ByRef L1 As List(Of PileFinArrangement))

        ' This call is required by the designer.
        InitializeComponent()

        ' Editing a clone means that cancelled changes never reach the caller's list.
        L = PileFinArrangement.CloneList(L1)
        UpdateConfigSelect(Project3D.PileFinConfigs)
        COL_LSTART.HeaderText = COL_LSTART.HeaderText + " (" & Project3D.GeneralInfo.UnitL & ")"
        UpdateDGV(DGV, L)
        ' ShowDialog blocks until OK or Cancel hides the form, and only then is GetVals checked.
        Me.ShowDialog()
        If GetVals = True Then
            L1 = PileFinArrangement.CloneList(L)
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Dim item As New PileFinArrangement

        item.LSTART = 0
        If L.Count > 0 Then
            ' A new row copies the last arrangement and starts 5 further along, so a last LSTART
            ' of 10 gives 15; with an empty list it takes the first configuration, if any exists.
            item = L(L.Count - 1).Clone()
            item.LSTART = L(L.Count - 1).LSTART + 5
        ElseIf Project3D.PileFinConfigs.Count > 0 Then
            item.CONFIG_TAG = Project3D.PileFinConfigs(0).TAG
        End If

        L.Add(item)
        ' The row is added before it is filled, so row index i exists when UpdateDGVrow writes to
        ' it.
        DGV.Rows.Add()
        Dim i = L.Count - 1
        UpdateDGVrow(DGV, i, L(i))

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True

        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub


    Private Sub UpdateConfigSelect(ByRef v As List(Of PileFinConfiguration))
        COL_CONFIG.Items.Clear()
        COL_CONFIG.Items.Add("Not selected")

        For Each c In v
            COL_CONFIG.Items.Add(c.NAME)
        Next

    End Sub

    Private Sub UpdateDGV(ByRef D As DataGridView, ByRef v As List(Of PileFinArrangement))

        D.Rows.Clear()

        Dim i As Integer = -1
        For Each s In v
            D.Rows.Add()
            i = i + 1
            UpdateDGVrow(D, i, s)
        Next


    End Sub

    Private Sub UpdateDGVrow(ByRef D As DataGridView, ByRef i As Integer, ByRef o As PileFinArrangement)

        D.Item(0, i).Value = o.LSTART
        If o.FromBottom Then
            ' The check box column is stored as 1 or 0.
            D.Item(1, i).Value = 1
        Else
            D.Item(1, i).Value = 0
        End If
        D.Item(2, i).Value = o.THETA_DEG

        Dim indx = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, o.CONFIG_TAG)
        ' Shifted by one because dropdown item 0 is "Not selected".
        indx = indx + 1

        D.Item(3, i).Value = COL_CONFIG.Items.Item(indx)

        D.Item(4, i).Value = "Edit"
    End Sub

    Private Sub DGV_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow

        Dim k As Integer = e.Row.Index

        Try
            ' The row index is used directly as the list index; a failed removal is ignored and
            ' does not cancel the deletion.
            L.RemoveAt(k)
        Catch ex As Exception

        End Try

    End Sub


    Private Sub DGV_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellClick
        Dim j As Integer = e.ColumnIndex
        If j = 4 Then
            ' After the configuration editor reports changes, the dropdown is rebuilt and every
            ' row is redrawn, because configuration names and positions may have changed.
            Dim frm As New FRM_PileFins(Project3D.PileFinConfigs, -1)
            If frm.GetVals = True Then
                UpdateConfigSelect(Project3D.PileFinConfigs)
                For i = 0 To L.Count - 1
                    UpdateDGVrow(DGV, i, L(i))
                Next
            End If


        End If
    End Sub

    Private Sub DGV_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating
        Dim i As Integer = e.RowIndex
        ' Accepted values are written straight into L; any exception, including the bare ones
        ' thrown below, sets e.Cancel, so focus stays in the cell until the input parses.
        Try


            Dim j As Integer = e.ColumnIndex

            Select Case j

                Case 0
                    If IsNumeric(e.FormattedValue) Then
                        L(i).LSTART = CDbl(e.FormattedValue)
                    Else
                        Throw New Exception
                    End If

                Case 1
                    ' The check box's formatted value is compared as the text "True".
                    If e.FormattedValue.ToString() = "True" Then
                        L(i).FromBottom = True
                    Else
                        L(i).FromBottom = False
                    End If

                Case 2
                    If IsNumeric(e.FormattedValue) Then
                        L(i).THETA_DEG = CDbl(e.FormattedValue)
                    Else
                        Throw New Exception
                    End If

                Case 3
                    For j1 = 0 To COL_CONFIG.Items.Count - 1
                        ' Matching is done by display name, and the loop does not stop at a match,
                        ' so if names are duplicated the last match wins.
                        If e.FormattedValue = COL_CONFIG.Items.Item(j1).ToString Then
                            If j1 = 0 Then
                                L(i).CONFIG_TAG = ""
                            Else
                                L(i).CONFIG_TAG = Project3D.PileFinConfigs(j1 - 1).TAG
                            End If

                        End If
                    Next

            End Select
        Catch ex As Exception
            e.Cancel = True
        End Try

    End Sub
End Class
