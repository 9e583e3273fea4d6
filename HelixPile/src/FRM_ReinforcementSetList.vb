' A modal dialog for editing a list of reinforcement sets. The constructor clones the caller's
' list into L, fills the grid from it and shows the dialog. On OK the caller's list is replaced by
' L; on Cancel it is left unchanged. Cell edits, added rows and deleted rows all work on L by grid
' row index, so the grid rows and L must stay in the same order.
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_ConcreteSections

Public Class FRM_ReinforcementSetList
    Public GetVALS As Boolean
    Dim L As New List(Of ReinforcementSet)
    ''' <summary>
    ''' ShowDialog runs inside the constructor, so creating the form blocks until OK or Cancel hides
    ''' it. The rebar choices come from the first design section's size standard.
    ''' </summary>
    Friend Sub New(ByRef o As List(Of ReinforcementSet))

        ' This call is required by the designer.
        InitializeComponent()
        Dim S As Integer
        S = DesignSections(0).SizeStandard
        Call UploadARebarCBX(COL_R, Rebars(), S, 0)

        ' Edits go to the clones, so cancelling leaves the caller's objects untouched.
        For Each element In o
            L.Add(element.clone)
        Next

        Call UpdateDGV(L, DGV)

        ' Add any initialization after the InitializeComponent() call.
        ShowDialog()
        If GetVALS Then
            ' This refills the caller's own list object rather than assigning a new one.
            o.Clear()
            o.AddRange(L)
        End If

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Me.GetVALS = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub UpdateDGVrow(ByRef i As Integer, ByRef o As ReinforcementSet, ByRef D As DataGridView)
        Dim go As Boolean = True
        D(0, i).Value = COL_R.Items(COL_R.Items.IndexOf(o.R.Name)).ToString()
        D(1, i).Value = o.C
        Select Case o.UseSpacing
            Case False
                D(2, i).Value = 0
            ' go is True, so UseSpacing is shown as 1 when true and 0 when false.
            Case go
                D(2, i).Value = 1
        End Select
        D(3, i).Value = o.Space
        D(4, i).Value = o.N
        D(5, i).Value = o.OffsetX

    End Sub
    Private Sub UpdateDGV(ByRef o As List(Of ReinforcementSet), ByRef D As DataGridView)
        D.Rows.Clear()
        For i = 0 To o.Count - 1
            D.Rows.Add()
            Call UpdateDGVrow(i, o(i), D)
        Next
    End Sub

    ''' <summary>
    ''' If a value cannot be converted, an exception is thrown and the catch cancels validation, so
    ''' the bad value never reaches L.
    ''' </summary>
    Private Sub DGV_CellValueCommited(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating
        Dim i As Integer = e.RowIndex
        Try
            Dim ii As Integer = e.ColumnIndex
            Select Case ii
                Case 0
                    Dim R As New Rebar
                    R = RebarFrom(Rebars(), e.FormattedValue)
                    L(i).R = New Rebar With {.Ast = R.Ast, .IsMesh = R.IsMesh, .Name = R.Name, .Standard = R.Standard, .D = R.D}
                Case 1
                    L(i).C = e.FormattedValue
                Case 2
                    Select Case e.FormattedValue
                        Case 0
                            L(i).UseSpacing = False
                        ' -1 is accepted because True converts to -1 in VB.
                        Case 1, -1
                            L(i).UseSpacing = True
                    End Select
                Case 3
                    L(i).Space = e.FormattedValue
                Case 4
                    L(i).N = e.FormattedValue
                Case 5
                    L(i).OffsetX = e.FormattedValue
            End Select

        Catch ex As Exception
            e.Cancel = True
        End Try
    End Sub

    Private Sub BTN_SET_NEW_Click(sender As Object, e As EventArgs) Handles BTN_SET_NEW.Click
        Dim o As New ReinforcementSet
        o.R = Rebars(0)
        ' A new row copies the last set, or uses the first rebar when the list is empty.
        If L.Count > 0 Then
            o = L(L.Count - 1).clone
        End If
        L.Add(o)
        DGV.Rows.Add()
        Call UpdateDGVrow(DGV.Rows.Count - 1, o, DGV)
    End Sub

    Private Sub DGV_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow
        Try
            ' If removal fails, the row deletion is cancelled so the grid and L stay aligned.
            L.RemoveAt(e.Row.Index)
        Catch ex As Exception
            e.Cancel = True
        End Try

    End Sub
End Class
