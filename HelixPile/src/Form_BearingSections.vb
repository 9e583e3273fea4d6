''' <summary>
''' Bearing types of the bridge model (BearingComponents.bearings): name, height and stiffnesses.
''' Edits a copy; OK replaces the list. The caller shows the form.
''' </summary>
Public Class Form_BearingSections

    Public Sub New()
        InitializeComponent()
        Try
            ' Appends the length unit to the height header; if that fails, the plain header stays.
            DGV_Bearings.Columns(1).HeaderText &= " (" & Project3D.GeneralInfo.UnitL & ")"
        Catch ex As Exception
        End Try
        ' Rows follow the list order, so a row's index is the bearing index that connections
        ' store.
        For Each b In BearingComponents.bearings
            DGV_Bearings.Rows.Add(b.name, b.h, b.Kh, b.Kv, b.Krot)
        Next
    End Sub

    Private Sub BTN_Add_Click(sender As Object, e As EventArgs) Handles BTN_Add.Click
        Dim b As New BearingComponent
        ' A new row takes the defaults of a fresh BearingComponent and is named from the row
        ' count, for example "Bearing 4" after three rows.
        DGV_Bearings.Rows.Add("Bearing " & (DGV_Bearings.Rows.Count + 1), b.h, b.Kh, b.Kv, b.Krot)
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        ' Connections refer to bearings by index, so at least one must stay.
        If DGV_Bearings.CurrentRow Is Nothing Or DGV_Bearings.Rows.Count < 2 Then Exit Sub
        DGV_Bearings.Rows.Remove(DGV_Bearings.CurrentRow)
    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        ' Commits any cell still being edited, so its value is read below.
        DGV_Bearings.EndEdit()
        Dim L As New List(Of BearingComponent)
        For Each R As DataGridViewRow In DGV_Bearings.Rows
            Dim b As New BearingComponent
            b.name = CStr(R.Cells(0).Value)
            ' Every parse runs; a failure or a negative height stops at that row and keeps the old
            ' list, while a height of zero passes.
            If Not (Double.TryParse(CStr(R.Cells(1).Value), b.h) And Double.TryParse(CStr(R.Cells(2).Value), b.Kh) And
                    Double.TryParse(CStr(R.Cells(3).Value), b.Kv) And Double.TryParse(CStr(R.Cells(4).Value), b.Krot)) OrElse b.h < 0 Then
                MsgBox("Invalid values in row " & R.Index + 1 & ".", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
            End If
            L.Add(b)
        Next
        ' An empty grid keeps the old list and leaves the form open.
        If L.Count = 0 Then Exit Sub
        ' Later rows move down one index after a deletion, so stored bearid values then point at
        ' different bearings.
        BearingComponents.bearings = L
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub
End Class
