' Shows the bridge model's two abutments in a grid, where each row's button opens an editor for
' that abutment. On construction it places abutment A at the deck point for distance 0 and
' abutment B at the last span's Lf. In wizard mode, Ok and PreviousStep move the model's
' wizardStep forward or back before closing.
Imports DevExpress.XtraReports
Partial Class Form_Abutment
    Public mainModelRef As BridgeModel
    Public wizard As Boolean
    Public Sub New(ByRef model As BridgeModel, Optional ByRef wizard As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()
        mainModelRef = model
        ' Add any initialization after the InitializeComponent() call.
        Me.DataGridView2.Rows.Add()
        Me.DataGridView2.Rows(0).Cells(0).Value = "Abutment  A: "
        Me.DataGridView2.Rows(0).Cells(1).Value = "edit"

        Me.DataGridView2.Rows.Add()
        Me.DataGridView2.Rows(1).Cells(0).Value = "Abutment  B: "
        Me.DataGridView2.Rows(1).Cells(1).Value = "edit"

        model.abutmentA.modifyStartingPosition(model.Deck.getxyFromLi(0))
        ' Abutment B goes at the Lf of the last span. With an empty span list it keeps its
        ' current position.
        If model.Deck.spans.Count > 0 Then
            model.abutmentB.modifyStartingPosition(model.Deck.getxyFromLi(model.Deck.spans(model.Deck.spans.Count - 1).Lf))
        End If
        Me.wizard = wizard
        ' In wizard mode this form acts as the last step: it is centred on screen and offers a way
        ' back.
        If Me.wizard Then
            Me.Ok.Text = "Finish"
            Me.StartPosition = FormStartPosition.CenterScreen

            Me.PreviousStep.Visible = True
        End If
    End Sub

    Private Sub DataGridView2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView2.CellContentClick
        Dim dGview = CType(sender, DataGridView)
        Dim column = dGview.Columns.Item(e.ColumnIndex)
        ' Only clicks in the button column open an editor, so clicks on the label column are
        ' ignored.
        If TypeOf column Is DataGridViewButtonColumn Then
            If e.RowIndex = 0 Then
                ' The editor is shown modally and disposed when it returns.
                Using ss As New Form_AbutmentEdit(mainModelRef.abutmentA)
                    ss.ShowDialog()
                End Using
            ElseIf e.RowIndex = 1 Then
                Using ss As New Form_AbutmentEdit(mainModelRef.abutmentB)
                    ss.ShowDialog()
                End Using
            End If
        End If
    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        If wizard Then
            ' Outside wizard mode the step counter is left unchanged and the form just closes.
            mainModelRef.wizardStep += 1

        End If
        Me.Close()
    End Sub

    Private Sub PreviousStep_Click(sender As Object, e As EventArgs) Handles PreviousStep.Click
        If wizard Then
            mainModelRef.wizardStep -= 1
        End If
        Me.Close()
    End Sub
End Class
