Public Class FRM_SelectFromList
    ''' <summary>
    ''' Stays -1 on Cancel, on closing the window, or on OK with nothing selected.
    ''' </summary>
    Public val As Int32 = -1
    ''' <summary>
    ''' Modal from the constructor; read val after New returns.
    ''' </summary>
    Public Sub New(ByRef S() As String, ByRef nSelect As Int32, Optional Title As String = "")

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim n As Int32 = S.GetUpperBound(0)
        For i As Int32 = 0 To n
            Me.CBX.Items.Add(S(i))
        Next

        If Title <> "" Then Me.Text = Title
        ' An nSelect past the last item throws; it is ignored and nothing is preselected.
        Try
            If nSelect >= 0 Then
                Me.CBX.SelectedIndex = nSelect
            End If
        Catch ex As Exception

        End Try

        Me.ShowDialog()

    End Sub
    Public Sub New(ByRef S As List(Of String), ByRef nSelect As Int32, Optional Title As String = "")

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim n As Int32 = S.Count - 1
        For i As Int32 = 0 To n
            Me.CBX.Items.Add(S(i))
        Next

        If Title <> "" Then Me.Text = Title
        Try
            If nSelect >= 0 Then
                Me.CBX.SelectedIndex = nSelect
            End If
        Catch ex As Exception

        End Try

        Me.ShowDialog()

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        val = Me.CBX.SelectedIndex
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        val = -1
        Me.Hide()
    End Sub
End Class
