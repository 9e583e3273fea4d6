' Keeps the report settings in step with the report form's controls. Checkbox handlers copy each
' box's checked state into a show flag on template. The tree handlers write check states into the
' IncludeInReport flags of DESIGNSECTIONS entries and their stages. A top-level node whose
' ModelElement has stage -1 stands for a whole design section, and its children stand for that
' section's stages. The list handlers select or clear every templateView row, and write graph-list
' checks into template.stageGraphs.
Partial Public Class FRM_Reports
    Inherits System.Windows.Forms.Form

#Region "report selection"

    ''' <summary>
    ''' Runs on both CheckedChanged and Click, so one click writes the flag twice with the same
    ''' Checked value. While template is Nothing nothing is stored, so a template assigned later
    ''' keeps its own value until the box changes again.
    ''' </summary>
    Private Sub chkBldWallDetails_CheckedChanged(sender As Object, e As EventArgs) Handles chkBldGeneralWallDetails.CheckedChanged, chkBldGeneralWallDetails.Click
        If template IsNot Nothing Then
            template.showBldGeneralWallDetails = CType(sender, Elegant.Ui.CheckBox).Checked
        End If
    End Sub

    Private Sub chkBldFloorDetails_CheckedChanged(sender As Object, e As EventArgs) Handles chkBldFloorDetails.CheckedChanged, chkBldFloorDetails.Click
        If template IsNot Nothing Then
            template.showBldFloorDetails = CType(sender, Elegant.Ui.CheckBox).Checked
        End If
    End Sub

    Private Sub chkBldColumnDetails_CheckedChanged(sender As Object, e As EventArgs) Handles chkBldColumnDetails.CheckedChanged, chkBldColumnDetails.Click
        If template IsNot Nothing Then
            template.showBldColumnDetails = CType(sender, Elegant.Ui.CheckBox).Checked
        End If
    End Sub

    Private Sub chkBldFootingDetails_CheckedChanged(sender As Object, e As EventArgs) Handles chkBldFootingDetails.CheckedChanged, chkBldFootingDetails.Click
        If template IsNot Nothing Then
            template.showBldFootingDetails = CType(sender, Elegant.Ui.CheckBox).Checked
        End If
    End Sub

    ''' <summary>
    ''' The Handles clause decides which flag is set: this handler serves chkBldWallDetails and sets
    ''' showBldWallDetails, while the handler above serves chkBldGeneralWallDetails.
    ''' </summary>
    Private Sub chkBldWallDetails_CheckedChanged_1(sender As Object, e As EventArgs) Handles chkBldWallDetails.CheckedChanged, chkBldWallDetails.Click
        If template IsNot Nothing Then
            template.showBldWallDetails = CType(sender, Elegant.Ui.CheckBox).Checked
        End If
    End Sub


#End Region

#Region "selections"

    ''' <summary>
    ''' Sets the section flag first and then every stage flag under it. Top-level nodes not tagged
    ''' with stage -1 are skipped together with their children. Each child's designSection and stage
    ''' index DESIGNSECTIONS and its Stages array directly.
    ''' </summary>
    Private Sub btnSelAll_Click(sender As Object, e As EventArgs) Handles btnSelAll.Click
        For Each node As TreeNode In modelTree.Nodes
            Dim me0 As ModelElement = CType(node.Tag, ModelElement)
            If me0.stage = -1 Then
                DESIGNSECTIONS(me0.designSection).IncludeInReport = True
                For Each cnode As TreeNode In node.Nodes
                    Dim me1 As ModelElement = CType(cnode.Tag, ModelElement)
                    DESIGNSECTIONS(me1.designSection).Stages(me1.stage).IncludeInReport = True
                    cnode.Checked = True
                Next cnode
                node.Checked = True
            End If
        Next node
    End Sub

    ''' <summary>
    ''' Mirrors btnSelAll_Click with False, over the same stage -1 section nodes.
    ''' </summary>
    Private Sub btnSelNot_Click(sender As Object, e As EventArgs) Handles btnSelNot.Click
        For Each node As TreeNode In modelTree.Nodes
            Dim me0 As ModelElement = CType(node.Tag, ModelElement)
            If me0.stage = -1 Then
                DESIGNSECTIONS(me0.designSection).IncludeInReport = False
                For Each cnode As TreeNode In node.Nodes
                    Dim me1 As ModelElement = CType(cnode.Tag, ModelElement)
                    DESIGNSECTIONS(me1.designSection).Stages(me1.stage).IncludeInReport = False
                    cnode.Checked = False
                Next cnode
                node.Checked = False
            End If
        Next node
    End Sub

    ''' <summary>
    ''' A right-click on a section node toggles all its stages as a group. The first child's current
    ''' flag picks the direction: if stage 0 is included, every child is excluded, otherwise every
    ''' child is included. The section's own IncludeInReport and its node check are left unchanged.
    ''' </summary>
    Private Sub modelTree_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles modelTree.NodeMouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If CType(e.Node.Tag, ModelElement).stage = -1 Then
                ' Reads child 0 without a check, so a section node must have at least one stage
                ' child.
                Dim meT As ModelElement = CType(e.Node.Nodes.Item(0).Tag, ModelElement)
                If DESIGNSECTIONS(meT.designSection).Stages(meT.stage).IncludeInReport Then
                    For Each node As TreeNode In e.Node.Nodes
                        Dim me0 As ModelElement = CType(node.Tag, ModelElement)
                        DESIGNSECTIONS(me0.designSection).Stages(me0.stage).IncludeInReport = False
                        node.Checked = False
                    Next node
                Else
                    For Each node As TreeNode In e.Node.Nodes
                        Dim me0 As ModelElement = CType(node.Tag, ModelElement)
                        DESIGNSECTIONS(me0.designSection).Stages(me0.stage).IncludeInReport = True
                        node.Checked = True
                    Next node
                End If
            End If
        End If
    End Sub

#End Region

#Region "Localization"

    ''' <summary>
    ''' Hands the whole form to the shared localization routine.
    ''' </summary>
    Private Sub InitFormLocale()

        MOD_Localization.InitFormLocale(Me)

    End Sub

#End Region

#Region "sections"

    Private Sub btnErase_Click(sender As Object, e As EventArgs) Handles btnErase.Click
        removeSelectedSections()
    End Sub


    ''' <summary>
    ''' Selects rows one index at a time, so a multi-select templateView ends with every row
    ''' selected.
    ''' </summary>
    Private Sub btnSelAllV_Click(sender As Object, e As EventArgs) Handles btnSelAllV.Click
        For I As Integer = 0 To templateView.Items.Count - 1
            templateView.SetSelected(I, True)
        Next I
    End Sub

    Private Sub btnSelNotV_Click(sender As Object, e As EventArgs) Handles btnSelNotV.Click
        For I As Integer = 0 To templateView.Items.Count - 1
            templateView.SetSelected(I, False)
        Next I
    End Sub
#End Region

#Region "stage details"

    ''' <summary>
    ''' ItemCheck fires before the box changes, so the new state comes from e.NewValue and not from
    ''' the list. Each row is a ListElement whose item is an index into template.stageGraphs, so a
    ''' row's position need not match its graph: row 2 holding 5 sets stageGraphs(5).print. CBool of
    ''' CheckState gives Unchecked (0) False, and Checked (1) or Indeterminate (2) True.
    ''' </summary>
    Private Sub lstStageGraphs_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstStageGraphs.ItemCheck
        If Me.initialized Then 'den eiani kaliptra tin epanaxorisi tis timis k otan kanei initialize
            Dim ind As Integer = e.Index
            If ind >= 0 And ind <= lstStageGraphs.Items.Count - 1 Then
                Dim index As Integer = CType(CType(lstStageGraphs.Items(e.Index), ListElement).item, Integer)
                template.stageGraphs(index).print = CBool(e.NewValue)

            End If
        End If
    End Sub

    Private Sub chkStageCurves_SelectedIndexChanged(sender As Object, e As EventArgs) Handles chkStageCurves.SelectedIndexChanged

    End Sub

#End Region

End Class
