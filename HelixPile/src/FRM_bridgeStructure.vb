''' <summary>
''' A dialog that edits a working copy of a bridge model and writes it back into the caller's model
''' only when OK is pressed. The constructor either fills the working copy with defaults from the
''' design section or takes a copy of the caller's model, then shows it through LoadBridgeonForm.
''' Each geometry field's Validated handler resets bad input, pushes the form into the working copy
''' with loadBridgeGeoOnModel, reloads the form from it and redraws the plan and elevation views.
''' Button cells in the grids open sub-editors on the spans and abutments of the working copy.
''' </summary>
Class FRM_bridgeStructure

    ''' <summary>
    ''' Working copy that every handler reads, edits and draws; it is replaced in the constructor
    ''' when the caller's model is already defined.
    ''' </summary>
    Public bridgemodelTEMP As New BridgeModel

    ''' <summary>
    ''' Caller's model, written only in BTNOk_Click.
    ''' </summary>
    Public bridgemodel As BridgeModel
    Public Sub New(ByRef DS As DesignSection, ByRef bridgemodel As BridgeModel)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.bridgemodel = bridgemodel
        ' An undefined model gets fresh defaults built from DS; a defined one is copied, so edits
        ' go to the object copyMe returns until OK.
        If Not bridgemodel.isDefined Then
            ''This is the default if bridgeModel has not changed form default
            bridgemodelTEMP.createDefaultNEW(DS)
        Else
            bridgemodelTEMP = bridgemodel.copyMe
        End If

        LoadBridgeonForm(Me, bridgemodelTEMP)

    End Sub

    Private Sub addpierlocation_Click(sender As Object, e As EventArgs) Handles addpierlocation.Click
        ' RowCount is read before the add, so with two rows the new one is "Pier 3" at location 0;
        ' after deleting "Pier 2" of three, the next add is also named "Pier 3".
        DGV_pierlocations.Rows.Add({"Pier " & DGV_pierlocations.RowCount + 1, "0"})
    End Sub

    Private Sub deletepierlocation_Click(sender As Object, e As EventArgs) Handles deletepierlocation.Click
        ' Removing in descending index order keeps the indices still to be removed pointing at the
        ' same rows.
        For Each rowIndex As Integer In SelectedRowsHighestFirst(DGV_pierlocations)
            DGV_pierlocations.Rows.RemoveAt(rowIndex)
        Next
    End Sub

    Private Sub DataGridView_Validated(sender As Object, e As EventArgs) Handles DGV_pierlocations.Validated
        Dim warning As Boolean = False

        For i = 0 To DGV_pierlocations.Rows.Count - 1

            ' Column 1 holds the location; zero passes, while a negative or non-numeric value is
            ' reset to 0 and all bad rows share one warning.
            If IsNumeric(DGV_pierlocations.Rows(i).Cells(1).Value) Then
                If Not DGV_pierlocations.Rows(i).Cells(1).Value >= 0 Then
                    warning = True
                    DGV_pierlocations.Rows(i).Cells(1).Value = 0
                End If

            Else
                warning = True
                DGV_pierlocations.Rows(i).Cells(1).Value = 0
            End If

        Next
        If warning Then
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
        End If

        ' The model is rebuilt from the grid, then the form is reloaded so it shows what the model
        ' holds.
        loadBridgeGeoOnModel(Me, bridgemodelTEMP)
        LoadBridgeonForm(Me, bridgemodelTEMP)
    End Sub

    ''' <summary>
    ''' Draws at once through CreateGraphics; the Paint handlers below redraw the same views
    ''' whenever the boxes repaint.
    ''' </summary>
    Public Sub GraphicsUpdateGeom()

        If Not IsNothing(bridgemodelTEMP) Then

            Using g As System.Drawing.Graphics = PICB_horizontal.CreateGraphics
                bridgemodelTEMP.Deck.DeckPlanGeometry.Draw2DSection(PICB_horizontal, g)
            End Using

        End If
        If Not IsNothing(bridgemodelTEMP) Then
            Using g As System.Drawing.Graphics = PCB_vertical.CreateGraphics
                ' The elevation view is scaled by the deck length taken from the plan geometry.
                bridgemodelTEMP.Deck.DeckVerticalGeometry.Draw2DSection(PCB_vertical, g, bridgemodelTEMP.Deck.DeckPlanGeometry.decklength)
            End Using
        End If

    End Sub

    Private Sub lengthdeck_Validated(sender As Object, e As EventArgs) Handles lengthdeck.Validated
        If IsNumeric(lengthdeck.Text) Then
            ' The Text string is converted for the comparison, so zero and negatives both fall
            ' back to 100.
            If lengthdeck.Text <= 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                lengthdeck.Text = 100
            End If
        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            lengthdeck.Text = 100
        End If
        loadBridgeGeoOnModel(Me, bridgemodelTEMP)
        LoadBridgeonForm(Me, bridgemodelTEMP)

        GraphicsUpdateGeom()
    End Sub

    Private Sub deckcurvature_Validated(sender As Object, e As EventArgs) Handles deckcurvature.Validated
        If IsNumeric(deckcurvature.Text) Then
            ' Unlike the length, zero curvature is accepted; only negative or non-numeric text
            ' resets to 0.
            If deckcurvature.Text < 0 Then
                MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
                deckcurvature.Text = 0
            End If
        Else
            MsgBox("A positive numeric value is required", MsgBoxStyle.Critical)
            deckcurvature.Text = 0
        End If
        loadBridgeGeoOnModel(Me, bridgemodelTEMP)
        LoadBridgeonForm(Me, bridgemodelTEMP)

        GraphicsUpdateGeom()
    End Sub

    ''' <summary>
    ''' Runs on Validated despite its name, and any number, including a negative one, is accepted.
    ''' </summary>
    Private Sub deckelevation_TextChanged(sender As Object, e As EventArgs) Handles deckelevation.Validated
        If Not IsNumeric(deckelevation.Text) Then
            MsgBox("A numeric value is required", MsgBoxStyle.Critical)
            deckelevation.Text = 0
        End If
        loadBridgeGeoOnModel(Me, bridgemodelTEMP)
        LoadBridgeonForm(Me, bridgemodelTEMP)

        GraphicsUpdateGeom()
    End Sub

    Private Sub PICB_horizontal_Paint(sender As Object, e As PaintEventArgs) Handles PICB_horizontal.Paint
        If Not IsNothing(bridgemodelTEMP) Then

            bridgemodelTEMP.Deck.DeckPlanGeometry.Draw2DSection(PICB_horizontal, e.Graphics)

        End If
    End Sub

    Private Sub PCB_vertical_paint(sender As Object, e As PaintEventArgs) Handles PCB_vertical.Paint
        If Not IsNothing(bridgemodelTEMP) Then
            bridgemodelTEMP.Deck.DeckVerticalGeometry.Draw2DSection(PCB_vertical, e.Graphics, bridgemodelTEMP.Deck.DeckPlanGeometry.decklength)
        End If
    End Sub

    Private Sub DGV_spans_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_spans.CellContentClick
        If TypeOf sender.Columns(e.ColumnIndex) Is DataGridViewButtonColumn Then
            ' Row index -1 is the header row.
            If e.RowIndex > -1 Then
                Using frm As New Form_spanEdit(bridgemodelTEMP.Deck.spans(e.RowIndex))

                    frm.ShowDialog()
                End Using
            End If

        End If
    End Sub

    Private Sub DGV_piers_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_piers.CellContentClick
        If TypeOf sender.Columns(e.ColumnIndex) Is DataGridViewButtonColumn Then
            If e.RowIndex > -1 Then
                Dim id As Integer = 0
                ' The editor always gets id 0, whichever pier row was clicked.
                Dim frm As New Form_pierComponentEdit(id)
                frm.ShowDialog()
            End If

        End If
    End Sub

    Private Sub DGV_abutments_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_abutments.CellContentClick
        If TypeOf sender.Columns(e.ColumnIndex) Is DataGridViewButtonColumn Then
            ' Row 0 edits abutment A and row 1 abutment B; any other row does nothing.
            If e.RowIndex = 0 Then
                Dim frm As New Form_AbutmentEdit(bridgemodelTEMP.abutmentA)

                frm.ShowDialog()
            ElseIf e.RowIndex = 1 Then
                Dim frm As New Form_AbutmentEdit(bridgemodelTEMP.abutmentB)

                frm.ShowDialog()
            End If
        End If

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Marking it defined makes the next opening of this dialog copy the model instead of
        ' building defaults.
        bridgemodel.isDefined = True
        bridgemodel.copyFromExisting(bridgemodelTEMP)
        Me.Close()

    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub
End Class
