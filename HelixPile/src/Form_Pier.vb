''' <summary>
''' Lists the bridge model's piers in a grid, one row per pier, and opens a modal editor for the
''' pier whose button cell is clicked. In wizard mode, the two buttons raise or lower the model's
''' wizard step by one before closing. Otherwise they just close the form.
''' </summary>
Friend Class Form_Pier
    Public mainModelRef As BridgeModel
    Public wizard As Boolean
    Public Sub New(ByRef model As BridgeModel, Optional ByRef wizard As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mainModelRef = model
        For i As Integer = 0 To model.piers.Count - 1
            Me.DataGridView2.Rows.Add()
            ' Row i holds piers(i), so the click handler can use the row index directly; e.g. a
            ' start point of (3.456, 0) shows "Pier 1, x: 3.46 m , y:0 m ".
            Me.DataGridView2.Rows(i).Cells(0).Value = "Pier " & i + 1 & ", x: " & Math.Round(model.piers(i).startpoint.x, 2) & " m , y:" & Math.Round(model.piers(i).startpoint.y, 2) & " m "
            Me.DataGridView2.Rows(i).Cells(1).Value = "edit"
        Next
        Me.wizard = wizard
        If Me.wizard Then
            Ok.Text = "next step"
            Me.StartPosition = FormStartPosition.CenterScreen
            PreviousStep.Visible = True
        End If
    End Sub


    Private Sub DataGridView2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView2.CellContentClick
        Dim senderGrid = DirectCast(sender, DataGridView)

        ' Header clicks report RowIndex -1 and are skipped, and only the button column opens the
        ' editor.
        If TypeOf senderGrid.Columns(e.ColumnIndex) Is DataGridViewButtonColumn AndAlso e.RowIndex > -1 Then

            Using myEdit As New Form_pierEdit(mainModelRef.piers(e.RowIndex))
                myEdit.ShowDialog()
            End Using
        End If
    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        If Me.wizard Then
            mainModelRef.wizardStep += 1
        End If
        Me.Close()
    End Sub

    Private Sub PreviousStep_Click(sender As Object, e As EventArgs) Handles PreviousStep.Click
        If Me.wizard Then
            mainModelRef.wizardStep -= 1
        End If
        Me.Close()
    End Sub
End Class
