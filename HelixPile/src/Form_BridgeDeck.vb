''' <summary>
''' Edits a bridge model's deck length, plan curvature, inclination and pier locations in a dialog.
''' The constructor fills the text boxes and the pier grid from the model passed in. Field handlers
''' replace bad entries with defaults as the user leaves a field or types. OK writes the values to
''' the model held in mainModelRef, creating the deck and piers the first time and adjusting them
''' afterwards. In wizard mode, OK moves the model's wizardStep forward and Cancel moves it back.
''' </summary>
Friend Class Form_BridgeDeck
    Public tempBridgeModel As BridgeModel
    Public mainModelRef As BridgeModel
    Public wizard As Boolean = False
    Public Sub New(ByRef model As BridgeModel, Optional ByRef Wizard As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Use a temporary copy of the main model 
        mainModelRef = model
        tempBridgeModel = model.copyMe
        lengthdeck.Text = model.Deck.DeckPlanGeometry.Length
        ' 1/radius less the 1e-7 that OK adds back, so a saved radius reloads unchanged and the
        ' 1e7 radius of a straight deck shows 0.
        deckcurvature.Text = (1 / model.Deck.DeckPlanGeometry.RadiusCurv - 10 ^ (-7)).ToString("G15")
        ' A zero radius would otherwise show Infinity, so 0 is shown instead.
        If model.Deck.DeckPlanGeometry.RadiusCurv = 0 Then deckcurvature.Text = 0
        deckelevation.Text = model.Deck.DeckVerticalGeometry.inclination
        ' A deck with n spans gets n-1 pier rows, so three spans show Pier 1 and Pier 2.
        For i As Integer = 0 To model.Deck.spans.Count - 2
            DataGridView1.Rows.Add()
            DataGridView1.Rows(i).Cells.Item(0).Value = "Pier " & i + 1
            DataGridView1.Rows(i).Cells.Item(1).Value = model.Deck.spans(i).Lf
        Next
        ' The flag is kept so that OK and Cancel know whether to move wizardStep.
        Me.wizard = Wizard
        If Wizard = True Then
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.Ok.Text = "Next Step"
        End If
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        ' Closing without saving in wizard mode steps the wizard back by one.
        If wizard = True Then mainModelRef.wizardStep -= 1
        Me.Close()

    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        ' Only checks that each value is numeric. Sign checks are left to the Validated handlers,
        ' which have already reset bad entries.
        If IsNumeric(lengthdeck.Text) And IsNumeric(deckcurvature.Text) And IsNumeric(deckelevation.Text) Then
            Dim plocations As New List(Of Double)
            For k = 0 To DataGridView1.Rows.Count - 1
                plocations.Add(DataGridView1.Rows(k).Cells(1).Value)
            Next
            If mainModelRef.Deck.DeckIsDefined = False Then 'the deck was not defined so it is added 
                ' The curvature box holds 1/radius. Adding 1e-7 before inverting avoids dividing
                ' by zero, so a curvature of 0 gives a radius of 1e7. The inclination is divided
                ' by 100, so an entry of 2 is stored as 0.02.
                mainModelRef.addDeckProperties(New XYdeckGeometry(1 / (CDbl(deckcurvature.Text) + 10 ^ (-7)), lengthdeck.Text), New VerticalGeometry(CDbl(deckelevation.Text) / 100), plocations, True)
                ' The deck properties must exist before the zero section and the piers are built
                ' from the same location list.
                mainModelRef.Deck.AddZeroSection()
                mainModelRef.addPiers(plocations.Count, plocations)
            Else 'the deck was already defined and only adjusted
                mainModelRef.addDeckPropertiesAdjustExisting(CDbl(lengthdeck.Text), 1 / (CDbl(deckcurvature.Text) + 10 ^ (-7)), CDbl(deckelevation.Text) / 100, plocations, True)
                mainModelRef.adjustPiers(plocations)
            End If

            ' Set after either branch, so the next opening of this form takes the adjust path.
            mainModelRef.Deck.DeckIsDefined = True
            If wizard = True Then mainModelRef.wizardStep += 1
            Me.Close()
        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            Exit Sub
        End If

    End Sub

    Private Sub lengthdeck_Validated(sender As Object, e As EventArgs) Handles lengthdeck.Validated
        If IsNumeric(lengthdeck.Text) Then
            If CDbl(lengthdeck.Text) <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                ' A non-positive or non-numeric length falls back to 100.
                lengthdeck.Text = 100
            End If
        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            lengthdeck.Text = 100
        End If
    End Sub

    Private Sub deckcurvature_Validated(sender As Object, e As EventArgs) Handles deckcurvature.Validated
        If IsNumeric(deckcurvature.Text) Then
            If CDbl(deckcurvature.Text) < 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                ' A curvature of 0 is allowed and gives the near-straight 1e7 radius on OK.
                deckcurvature.Text = 0
            End If
        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            deckcurvature.Text = 0
        End If

    End Sub

    Private Sub deckelevation_TextChanged(sender As Object, e As EventArgs) Handles deckelevation.TextChanged
        If IsNumeric(deckelevation.Text) = False Then
            MsgBox("A numeric value is required", MsgBoxStyle.Critical)
            ' This runs on every keystroke, so any text that is not numeric, such as an emptied
            ' box, is replaced by 0 immediately.
            deckelevation.Text = 0
        End If
    End Sub

    Private Sub addpierlocation_Click(sender As Object, e As EventArgs) Handles addpierlocation.Click
        ' The new pier is named after the current row count and starts at location 0.
        DataGridView1.Rows.Add(New String() {"Pier " & DataGridView1.RowCount + 1, "0"})

    End Sub

    Private Sub deletepierlocation_Click(sender As Object, e As EventArgs) Handles deletepierlocation.Click
        For Each rowIndex As Integer In SelectedRowsHighestFirst(DataGridView1)
            DataGridView1.Rows.RemoveAt(rowIndex)
        Next
    End Sub

    Private Sub DataGridView1_Validated(sender As Object, e As EventArgs) Handles DataGridView1.Validated
        Dim errorEvent As Boolean = False
        For i = 0 To DataGridView1.Rows.Count - 1
            If IsNumeric(DataGridView1.Rows(i).Cells(1).Value) Then
                ' The Boolean result is compared with 0, so this is true only for negative values.
                ' For example, -5 >= 0 is False, and False = 0 is True, so that cell is reset to
                ' 0.
                If DataGridView1.Rows(i).Cells(1).Value >= 0 = 0 Then
                    errorEvent = True
                    DataGridView1.Rows(i).Cells(1).Value = 0
                End If
            Else
                errorEvent = True
                DataGridView1.Rows(i).Cells(1).Value = 0
            End If
        Next
        If errorEvent = True Then
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub
End Class
