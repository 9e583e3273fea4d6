''' <summary>
''' Edits a cloned copy of a SlabStrip's segment list in a modal grid and writes it back to the
''' caller's reference only after OK. The constructor clones the input, fills one row per segment,
''' then blocks in ShowDialog until BTNOk sets GetVals and hides the form. Row deletions, added rows
''' and validated cell edits go to the cloned Strips list by row index, so grid rows and list
''' entries must keep the same order.
''' </summary>
Public Class FRM_SlabStrip
    Public GetVals As Boolean
    Private MyL As New SlabStrip

    Friend Sub New(ByRef o As SlabStrip)
        InitializeComponent()
        MyL = o.Clone
        UpdateDGV(MyL, DGV)
        ' ShowDialog blocks until the form is hidden or closed, so closing without OK leaves
        ' GetVals False and o unchanged.
        Me.ShowDialog()
        If GetVals Then
            o = MyL.Clone
        End If
    End Sub
    Private Sub UpdateDGV(ByRef o As SlabStrip, ByRef D As DataGridView)
        D.Rows.Clear()
        Dim i As Integer = -1
        For Each st In o.Strips
            i += 1
            D.Rows.Add()
            UpdateDVGrow(i, st, D)
        Next
    End Sub
    Private Sub UpdateDVGrow(ByRef i As Integer, ByRef o As SlabStripSegment, ByRef D As DataGridView)
        ' PlacementType is used as an index into the combo column's item list.
        D(0, i).Value = COL_Placement.Items(o.PlacementType)
        D(1, i).Value = o.GetReinfDescribeTop(Project3D.GeneralInfo)
        D(2, i).Value = o.GetReinfDescribebot(Project3D.GeneralInfo)
        D(3, i).Value = o.L1
        D(4, i).Value = o.L2
    End Sub
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub
    Private Sub DGV_DeletedRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow
        Dim i = e.Row.Index
        Try
            MyL.Strips.RemoveAt(i)
        Catch ex As Exception
            ' If removal throws, the row deletion is cancelled so the grid and Strips keep the
            ' same count.
            e.Cancel = True
        End Try
    End Sub

    Private Sub BTN_SET_NEW_Click(sender As Object, e As EventArgs) Handles BTN_SET_NEW.Click
        Dim D As New SlabStripSegment
        MyL.Strips.Add(D)
        Dim i = MyL.Strips.Count
        ' A new segment copies the previous last one when it exists; with two strips before, Count
        ' becomes 3 and Strips(2) gets Strips(1).Clone.
        If i > 1 Then
            MyL.Strips(i - 1) = MyL.Strips(i - 2).Clone
        End If
        DGV.Rows.Add()
        i -= 1
        UpdateDVGrow(i, MyL.Strips(i), DGV)
    End Sub
    Private Sub DGV_CellValueCommited(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating
        Dim i = e.RowIndex
        Dim ii = MyL.Strips(i)
        Try

            Select Case e.ColumnIndex
                Case 0
                    ii.PlacementType = COL_Placement.Items.IndexOf(e.FormattedValue)
                Case 3
                    ii.L1 = CDbl(e.FormattedValue)
                Case 4
                    ii.L2 = CType(e.FormattedValue, Double)

            End Select
        Catch ex As Exception
            ' A value that fails conversion cancels validation, keeping the edit in the cell.
            e.Cancel = True
        End Try
    End Sub

    Private Sub DGV_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellContentClick
        Dim i = e.RowIndex
        ' A header cell reports row index -1, which has no matching segment.
        If i < 0 Then Exit Sub
        Dim ii = MyL.Strips(i)
        Select Case e.ColumnIndex
            Case 1
                Dim FR = New FRM_ReinforcementSetList(ii.RTOP)
                If FR.GetVALS Then

                End If
            Case 2
                Dim FR = New FRM_ReinforcementSetList(ii.RBOT)
                If FR.GetVALS Then

                End If
        End Select
    End Sub

End Class
