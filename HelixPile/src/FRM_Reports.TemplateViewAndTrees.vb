' Drives the template side of the reports form: it loads localized captions from a language XML
' file, builds a fixed tree of report sections and a tree of design sections with their stages,
' and copies a ReportTemplate into the list and check controls. The ordered section list can be
' changed in three ways: dragging report-tree nodes into it (a group node brings its leaves),
' dragging items within it, and deleting items. After each such edit, template.sections is rebuilt
' from the list order. populateStrings must run before the trees or lists are built, because they
' index reportSectionStrings. chkDetails must be filled before applyTemplate checks its items by
' position. Save, Save As and Load tie the template to .rtpl files under Report\Templates in the
' application folder, one level up when running from a bin folder.
Partial Public Class FRM_Reports
    Inherits System.Windows.Forms.Form

    Public Sub applyTemplate(ByRef tpl As ReportTemplate)
        template = tpl

        templateView.Items.Clear()
        For index = 0 To template.sections.count - 1
            ' Each list entry shows the localized caption and carries the section index itself,
            ' which the drag and delete handlers later copy back into template.sections.
            templateView.Items.Add(New ListElement(reportSectionStrings(template.sections.getSection(index)), template.sections.getSection(index)))
        Next

        chkStep.Checked = template.detailResults.useStep
        numStep.Value = template.detailResults.steps

        For index = 0 To template.detailResults.count - 1
            ' Checks items by position, so chkDetails must already hold at least
            ' template.detailResults.count entries (see populateDetailResults), or SetItemChecked
            ' throws.
            chkDetails.SetItemChecked(index, template.detailResults.getDetail(index))
        Next

        chkToPrint.Enabled = False
        grLine1.Enabled = False
        grLine2.Enabled = False
        chkStageCurves.Enabled = False


        lstStageGraphs.Items.Clear()
        If template.stageGraphs IsNot Nothing Then

            For Index = 0 To template.stageGraphs.GetUpperBound(0)
                ' The second argument sets the check box from print, and the ListElement keeps the
                ' array index so an entry maps back to its slot in template.stageGraphs.
                lstStageGraphs.Items.Add(New ListElement(template.stageGraphs(Index).title, Index), template.stageGraphs(Index).print)

            Next
        End If

        chkBldGeneralWallDetails.Checked = template.showBldGeneralWallDetails
        chkBldFloorDetails.Checked = template.showBldFloorDetails
        chkBldColumnDetails.Checked = template.showBldColumnDetails
        chkBldFootingDetails.Checked = template.showBldFootingDetails
        chkBldWallDetails.Checked = template.showBldWallDetails


        ' The previous image is kept and disposed only after a replacement has loaded, so a failed
        ' load leaves the old logo showing.
        Dim oldLogo As Image = imgReportLogo.Image
        Try
            txtReportLogo.Text = template.logoFile
            imgReportLogo.Image = Image.FromFile(reportLogoDirectory & template.logoFile)
            If oldLogo IsNot Nothing Then oldLogo.Dispose()
        Catch ex As Exception
            Try
                ' Fallback: a missing or unreadable logo is replaced by logoDefault.jpg, and the
                ' template itself takes that name so a later save records it. If this load also
                ' fails, the error is swallowed and the previous image stays.
                template.logoFile = "logoDefault.jpg"
                txtReportLogo.Text = template.logoFile
                imgReportLogo.Image = Image.FromFile(reportLogoDirectory & template.logoFile)
                If oldLogo IsNot Nothing Then oldLogo.Dispose()
            Catch ex2 As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Every caption comes from a file whose root is Language. Any missing element raises a
    ''' NullReferenceException, which the Catch turns into False, leaving the arrays partly filled.
    ''' </summary>
    Public Function populateStrings(ByRef fileName As String) As Boolean
        Try

            ' The arrays are re-created before loading, so after a failure every slot not reached
            ' yet holds Nothing.
            ReDim reportSectionStrings(SEC_COUNT - 1)
            ReDim detailResultStrings(9)
            ReDim stageGraphStrings(9)

            Dim data As New Xml.XmlDataDocument
            ' With no resolver set, external resources referenced by the file are not fetched.
            data.XmlResolver = Nothing
            data.Load(fileName)
            Dim lang As Xml.XmlNode
            Dim strs As Xml.XmlNode
            Dim frmStrings As Xml.XmlNode
            Dim node As Xml.XmlNode

            lang = data.SelectSingleNode("Language")
            Reports.strings = lang.SelectSingleNode("ReportStrings")
            Reports.sectionsStrings = lang.SelectSingleNode("FormStrings").SelectSingleNode("Sections")

            strs = Nothing
            frmStrings = data.SelectSingleNode("Language").SelectSingleNode("FormStrings")
            node = frmStrings.SelectSingleNode("Sections")

            ' Fills indices 0 through SECN_PILECAP_PUNCHING_SUMMARY from Sec0, Sec1 and so on. If
            ' that constant exceeded SEC_COUNT - 1, the out-of-range write would be caught and the
            ' function would return False.
            For index As Integer = 0 To SECN_PILECAP_PUNCHING_SUMMARY
                reportSectionStrings(index) = node.SelectSingleNode("Sec" & index).InnerText
            Next


            node = frmStrings.SelectSingleNode("DetailResults")
            ' Det0 to Det9 here, and Cur0 to Cur9 below, give exactly ten captions each, matching
            ' the fixed ReDim sizes.
            For index = 0 To 9
                detailResultStrings(index) = node.SelectSingleNode("Det" & index).InnerText
            Next

            node = frmStrings.SelectSingleNode("StageGraphs")
            For index = 0 To 9
                stageGraphStrings(index) = node.SelectSingleNode("Cur" & index).InnerText
            Next

        Catch ex As Exception
            Return False
        End Try


        Return True
    End Function

    ''' <summary>
    ''' Each Tag is a ModelElement of section index and stage index, with -1 marking the section
    ''' node itself rather than a stage.
    ''' </summary>
    Public Sub populateModelTree()
        modelTree.Nodes.Clear()
        Dim node As TreeNode = Nothing
        If designSections() IsNot Nothing Then

            For Index = designSections.GetLowerBound(0) To designSections.GetUpperBound(0)
                ' Keys follow ds{section} and, for children, ds{section}st{stage}; for example,
                ' ds2st0 is stage 0 of section 2.
                node = modelTree.Nodes.Add("ds" & Index, designSections(Index).Name)
                node.Checked = designSections(Index).IncludeInReport
                node.Tag = New ModelElement(Index, -1)
                If Not designSections(Index).IsCalculated Then
                    node.Text = node.Text & " (not calculated)"
                End If

                If designSections(Index).Stages IsNot Nothing Then
                    For index2 = 0 To designSections(Index).Stages.Count - 1
                        Dim nodeChild As TreeNode
                        nodeChild = node.Nodes.Add("ds" & Index & "st" & index2, "Stage " & index2)
                        nodeChild.Checked = designSections(Index).stages(index2).IncludeInReport
                        nodeChild.Tag = New ModelElement(Index, index2)
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The key is the section index as text and the Tag is the Integer index. getNodeLeaves copies
    ''' that Tag into list entries, so the Tag is the value that ends up in template.sections.
    ''' </summary>
    Public Function addChild(ByRef node As TreeNode, ByVal item As Integer) As TreeNode
        addChild = node.Nodes.Add(item.ToString, reportSectionStrings(item))
        addChild.Tag = item
    End Function

    ''' <summary>
    ''' Same as the TreeNode overload, but adds the node at the root of a TreeView.
    ''' </summary>
    Public Function addChild(ByRef node As TreeView, ByVal item As Integer) As TreeNode
        addChild = node.Nodes.Add(item.ToString, reportSectionStrings(item))
        addChild.Tag = item

    End Function

    ''' <summary>
    ''' Top-level nodes 5, SECN_SUMMARY_TABLES and SECN_QUICK_SUMMARY are leaves, while 0, 1, 2 and
    ''' SEC4_PILEGROUP_PILECAP are groups. Nesting stays within what getNodeLeaves flattens: a
    ''' dragged node, its children and their children.
    ''' </summary>
    Public Sub populateReportTree()
        reportTree.Nodes.Clear()
        Dim Node As TreeNode
        Dim subNode As TreeNode

        addChild(reportTree, 5)
        addChild(reportTree, SECN_SUMMARY_TABLES)
        addChild(reportTree, SECN_QUICK_SUMMARY)

        Node = addChild(reportTree, 0)
        addChild(Node, SECN_GENERAL_ASSUMPTIONS)
        addChild(Node, SECN_BASICS_AND_UNITS)
        addChild(Node, SECN_CODES)
        addChild(Node, SECN_DESIGN_PARAMETERS)
        addChild(Node, 6)
        addChild(Node, 7)
        addChild(Node, SECN_HELICAL)

        Node = addChild(reportTree, 1)
        addChild(Node, SECN_STAGE_SKETCH)
        addChild(Node, SECN_STAGE_ASSUMPTIONS)
        addChild(Node, SECN_LOADGROUP_DATA)

        Node = addChild(reportTree, 2)
        ' SEC2_SUPPORTS becomes a sub-group whose two children are added further down. Dragging
        ' group 2 puts those two children, not SEC2_SUPPORTS itself, at its place in the list.
        subNode = addChild(Node, SEC2_SUPPORTS)
        addChild(Node, SECN_FAILUREMODE_SKETCHES)
        addChild(Node, SECN_STAGE_LATERALRESULTS)
        addChild(Node, SECN_DETAILED_CALCULATIONS)
        addChild(Node, SECN_PLATE_RESULTS)
        addChild(subNode, SECN_STRESS_CHECKS)
        addChild(subNode, SECN_CAPACITIES)
        addChild(Node, SECN_STAGE_SKETCH_DEPTH_ANALYSIS)
        addChild(Node, SECN_STAGE_SKETCH_SETTLEMENT_ANALYSIS)
        addChild(Node, SECN_PY_RESPONSE_DATA)
        addChild(Node, SECN_INSTALLATION_TORQUE)
        addChild(Node, SECN_STRESS_POINTS)
        addChild(Node, SECN_STRESS_POINTS_LATERAL)
        addChild(Node, SECN_STRESS_POINTS_LATERAL_TABLE)


        Node = addChild(reportTree, SEC4_PILEGROUP_PILECAP)
        addChild(Node, SECN_PILEGROUP_Pile_cap_data)
        addChild(Node, SECN_PILEGROUP_STAGE_SUMMARY)
        addChild(Node, SECN_PILEGROUP_Lateral_result_views)
        addChild(Node, SECN_PILEGROUP_moments)
        addChild(Node, SECN_PILEGROUP_shears)
        addChild(Node, SECN_PILEGROUP_lateral_displacements)
        addChild(Node, SECN_PILEGROUP_settlements)
        addChild(Node, SECN_PILEGROUP_Individual_pile_table_results)
        addChild(Node, SECN_PILECAP_REINFORCEMENT_COMPLETE_RESULTS)
        addChild(Node, SECN_PILECAP_PUNCHING_SUMMARY)

    End Sub

    Public Sub populateDetailResults()

        ' List positions equal indices into detailResultStrings, which applyTemplate relies on
        ' when it checks items by position.
        chkDetails.Items.Clear()
        For Index = 0 To detailResultStrings.GetUpperBound(0)
            chkDetails.Items.Add(New ListElement(detailResultStrings(Index), Index))
        Next
    End Sub


    Public Sub populateDetailResultsDefault()
        ' ReDim starts all ten entries as False, so index 7, which is never assigned here, stays
        ' False.
        ReDim detailResultDefault(9)

        detailResultDefault(0) = True
        detailResultDefault(1) = False
        detailResultDefault(2) = True
        detailResultDefault(3) = True
        detailResultDefault(4) = True
        detailResultDefault(5) = True
        detailResultDefault(6) = True
        detailResultDefault(8) = False
        detailResultDefault(9) = False


        populateDetailResults()

    End Sub

    ''' <summary>
    ''' Appends to chkStageCurves without clearing it first, so any entries already present remain.
    ''' </summary>
    Public Sub populateStageCurves()
        For Index = 0 To stageGraphStrings.GetUpperBound(0)
            chkStageCurves.Items.Add(New ListElement(stageGraphStrings(Index), Index))
        Next
    End Sub


    ''' <summary>
    ''' A childless node yields itself. Otherwise the result holds each childless child, plus the
    ''' children of each child that has children, in tree order. Those grandchildren are added as
    ''' they are and are not expanded further.
    ''' </summary>
    Private Function getNodeLeaves(ByRef node As TreeNode) As ListElement()
        Dim ind As Integer = 0
        ' Starts with one slot, and ReDim Preserve leaves(ind) grows it to ind + 1 slots per leaf.
        ' For example, group 1 with three leaf children ends with indices 0 to 2.
        Dim leaves(ind) As ListElement

        If node.Nodes.Count = 0 Then
            leaves(0) = New ListElement(node.Text, node.Tag)
        Else
            For Each item As TreeNode In node.Nodes
                If item.Nodes.Count = 0 Then
                    ReDim Preserve leaves(ind)

                    leaves(ind) = New ListElement(item.Text, item.Tag)
                    ind = ind + 1
                Else
                    For Each subItem As TreeNode In item.Nodes
                        ReDim Preserve leaves(ind)
                        leaves(ind) = New ListElement(subItem.Text, subItem.Tag)
                        ind = ind + 1
                    Next
                End If
            Next
        End If

        Return leaves
    End Function

    ''' <summary>
    ''' Replaces any existing stage graphs with four defaults, each constructed with True, a title,
    ''' an empty string and 10. setGraph then turns on indices 0, 1, 2, 3 and 7 for the first graph
    ''' and 4, 6 and 5 for the others. template must already be set.
    ''' </summary>
    Sub populateStageGraphsDefault()
        ReDim template.stageGraphs(3)
        template.stageGraphs(0) = New StageGraph(True, "Lateral pressures", "", 10)
        template.stageGraphs(0).setGraph(0, True)
        template.stageGraphs(0).setGraph(1, True)

        template.stageGraphs(0).setGraph(2, True)
        template.stageGraphs(0).setGraph(3, True)
        template.stageGraphs(0).setGraph(7, True)

        template.stageGraphs(1) = New StageGraph(True, "Bending moments", "", 10)
        template.stageGraphs(1).setGraph(4, True)

        template.stageGraphs(2) = New StageGraph(True, "Lateral wall deflections", "", 10)
        template.stageGraphs(2).setGraph(6, True)

        template.stageGraphs(3) = New StageGraph(True, "Shear forces", "", 10)
        template.stageGraphs(3).setGraph(5, True)

        populateStageGraphs()
    End Sub

    Sub populateStageGraphs()
        lstStageGraphs.Items.Clear()
        If template.stageGraphs IsNot Nothing Then
            For Index = 0 To template.stageGraphs.GetUpperBound(0)
                lstStageGraphs.Items.Add(New ListElement(template.stageGraphs(Index).title, Index), template.stageGraphs(Index).print)

            Next
        End If


    End Sub

    ''' <summary>
    ''' With a current file, saves in place and reapplies the template to refresh the controls only
    ''' when save reports success. Without one, it prompts for a name like Save As.
    ''' </summary>
    Private Sub tplSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tplSave.Click
        If (currentTemplate <> "") Then
            If template.save(currentTemplate) Then
                applyTemplate(template)
            End If
        Else
            Dim SaveTemplateDialog As New System.Windows.Forms.SaveFileDialog

            SaveTemplateDialog.Filter = "Report Template(*.rtpl)" & Chr(34) & "|*.rtpl"
            SaveTemplateDialog.FilterIndex = 0
            SaveTemplateDialog.AddExtension = True
            SaveTemplateDialog.FileName = "Untitled"
            SaveTemplateDialog.InitialDirectory = Application.StartupPath
            ' Strips the four-character \bin suffix, so ...\App\bin becomes ...\App and then
            ' ...\App\Report\Templates.
            If SaveTemplateDialog.InitialDirectory.EndsWith("\bin") Then
                SaveTemplateDialog.InitialDirectory = SaveTemplateDialog.InitialDirectory.Substring(0, SaveTemplateDialog.InitialDirectory.Length - 4)
            End If

            SaveTemplateDialog.InitialDirectory += "\Report\Templates"


            If SaveTemplateDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' currentTemplate and the label change before save runs, and its result is not
                ' checked, so the label names the chosen file even if writing fails.
                currentTemplate = SaveTemplateDialog.FileName
                lblTemplate.Text = extractFileName(currentTemplate)
                template.save(SaveTemplateDialog.FileName)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Always asks for a name, prefilled with the current file name when there is one, and then
    ''' makes the chosen file current.
    ''' </summary>
    Private Sub tplSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tplSaveAs.Click
        Dim SaveTemplateDialog As New System.Windows.Forms.SaveFileDialog

        SaveTemplateDialog.Filter = "Report Template(*.rtpl)" & Chr(34) & "|*.rtpl"
        SaveTemplateDialog.FilterIndex = 0
        SaveTemplateDialog.AddExtension = True
        Dim Index = currentTemplate.LastIndexOf("\")
        If currentTemplate <> "" Then
            SaveTemplateDialog.FileName = extractFileName(currentTemplate)
        Else
            SaveTemplateDialog.FileName = "Untitled"
        End If

        SaveTemplateDialog.InitialDirectory = Application.StartupPath
        If SaveTemplateDialog.InitialDirectory.EndsWith("\bin") Then
            SaveTemplateDialog.InitialDirectory = SaveTemplateDialog.InitialDirectory.Substring(0, SaveTemplateDialog.InitialDirectory.Length - 4)
        End If

        SaveTemplateDialog.InitialDirectory += "\Report\Templates"

        If SaveTemplateDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            currentTemplate = SaveTemplateDialog.FileName
            lblTemplate.Text = extractFileName(currentTemplate)
            template.save(SaveTemplateDialog.FileName)

        End If
    End Sub

    Private Sub tplLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tplLoad.Click
        Dim LoadTemplateDialog As New System.Windows.Forms.OpenFileDialog

        LoadTemplateDialog.Filter = "Report Template(*.rtpl)" & Chr(34) & "|*.rtpl"
        LoadTemplateDialog.FilterIndex = 0
        LoadTemplateDialog.AddExtension = True
        LoadTemplateDialog.InitialDirectory = Application.StartupPath
        If LoadTemplateDialog.InitialDirectory.EndsWith("\bin") Then
            LoadTemplateDialog.InitialDirectory = LoadTemplateDialog.InitialDirectory.Substring(0, LoadTemplateDialog.InitialDirectory.Length - 4)
        End If

        LoadTemplateDialog.InitialDirectory += "\Report\Templates"

        If LoadTemplateDialog.ShowDialog() = Windows.Forms.DialogResult.OK And System.IO.File.Exists(LoadTemplateDialog.FileName) Then
            ' The file becomes current and shows in the label before load runs, so both change
            ' even when load returns False and applyTemplate is skipped.
            currentTemplate = LoadTemplateDialog.FileName
            lblTemplate.Text = extractFileName(currentTemplate)

            If template.load(LoadTemplateDialog.FileName) Then
                applyTemplate(template)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash, so Report\Templates\a.rtpl gives a.rtpl. A path
    ''' without a backslash comes back unchanged, and forward slashes are not treated as separators.
    ''' </summary>
    Public Shared Function extractFileName(ByRef path As String) As String
        Dim Index = path.LastIndexOf("\")
        If Index >= 0 Then
            Return path.Substring(Index + 1)
        End If

        Return path
    End Function

    Private Sub reportTree_MouseDown(sender As Object, e As MouseEventArgs) Handles reportTree.MouseDown

        ' Any mouse button pressed on a node starts a copy drag. The drop handlers read nodeToDrop
        ' rather than the drag data, and DoDragDrop returns only after the drag ends, so the node
        ' is selected again afterwards.
        Dim n As TreeNode = reportTree.GetNodeAt(e.X, e.Y)

        If n IsNot Nothing Then
            nodeToDrop = n
            reportTree.SelectedNode = n
            Dim _Effect As DragDropEffects = reportTree.DoDragDrop(nodeToDrop, DragDropEffects.Copy)
            reportTree.SelectedNode = n
        End If
    End Sub

    Private Sub templateView_DragEnter(sender As Object, e As DragEventArgs) Handles templateView.DragEnter
        ' Drops are accepted only while nodeToDrop is set, and DragDrop clears it after each
        ' completed drop.
        If (nodeToDrop IsNot Nothing) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub templateView_DragOver(sender As Object, e As DragEventArgs) Handles templateView.DragOver
        ' Drag coordinates are on screen and must be converted to list coordinates. Over empty
        ' space, IndexFromPoint gives -1, which also clears the selection.
        indexToDrop = templateView.IndexFromPoint(templateView.PointToClient(New Point(e.X, e.Y)))
        templateView.SelectedIndex = indexToDrop
    End Sub

    Private Sub templateView_DragDrop(sender As Object, e As DragEventArgs) Handles templateView.DragDrop
        If (nodeToDrop IsNot Nothing) Then
            Dim itemArray() As ListElement = getNodeLeaves(nodeToDrop)

            ' Leaves go in one after another from indexToDrop. For example, three leaves dropped
            ' at index 2 land at 2, 3 and 4, and the former item 2 moves to 5. A drop below the
            ' last item appends them.
            If indexToDrop >= 0 And indexToDrop < templateView.Items.Count Then
                For Index = itemArray.GetLowerBound(0) To itemArray.GetUpperBound(0)
                    templateView.Items.Insert(indexToDrop + Index, itemArray(Index))
                Next
            Else
                For Index = itemArray.GetLowerBound(0) To itemArray.GetUpperBound(0)
                    templateView.Items.Add(itemArray(Index))
                Next
            End If

            ' getNodeLeaves always returns at least one element, so this upper bound is valid.
            templateView.SelectedItem = itemArray(itemArray.GetUpperBound(0))

            nodeToDrop = Nothing

            ' Rebuilt in list order from each entry's item, which is the section index that came
            ' from the tree node Tag.
            template.sections.clear()

            For Each item As ListElement In templateView.Items
                template.sections.addSection(item.item)
            Next


        End If
    End Sub

    Private Sub templateView_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles templateView.MouseDown
        Try
            ' Items(-1) throws when the press is not on an item, and the Catch turns that into no
            ' moving item.
            movingItem = templateView.Items(templateView.IndexFromPoint(e.X, e.Y))

        Catch ex As Exception
            movingItem = Nothing

        End Try
        If movingItem IsNot Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                moving = True
                templateView.Cursor = Cursors.Hand
            End If
        End If
    End Sub

    Private Sub templateView_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles templateView.MouseMove
        If moving Then
            moved = True

            Dim ind As Integer = -1
            Try
                ind = templateView.IndexFromPoint(e.X, e.Y)
            Catch ex As Exception

            End Try
            ' The item is removed and reinserted only when the pointer reaches a different row
            ' than on the previous move, so it follows the pointer row by row. Over empty space it
            ' goes to the end.
            If ind <> lastInd Then
                templateView.Items.Remove(movingItem)
                If ind = -1 Then
                    templateView.Items.Add(movingItem)
                Else
                    templateView.Items.Insert(ind, movingItem)
                End If
                lastInd = ind

            End If
        End If
    End Sub

    Private Sub templateView_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles templateView.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            moving = False
            movingItem = Nothing
            templateView.Cursor = Cursors.Arrow
            moved = False
        End If

        ' Runs on every mouse-up, whichever button, so the template order matches the list after
        ' an in-list move.
        template.sections.clear()

        For Each item As ListElement In templateView.Items
            template.sections.addSection(item.item)
        Next

    End Sub

    Private Sub removeSelectedSections()
        Dim ind As Integer = templateView.Items.Count - 1
        Dim selected(ind) As Boolean
        ' Selection flags are read before any removal, because each removal shifts the indices
        ' after it.
        For index = 0 To ind
            selected(index) = templateView.GetSelected(index)
        Next

        templateView.BeginUpdate()
        ' Walks from the last index down, so a removal never shifts an index not yet visited. For
        ' example, with 1 and 3 selected, 3 goes first and 1 still points at the right item. An
        ' empty list gives ind = -1 and skips everything.
        While ind >= 0
            If selected(ind) Then
                templateView.Items.RemoveAt(ind)
            End If
            ind = ind - 1
        End While
        templateView.EndUpdate()

        template.sections.clear()

        For Each item As ListElement In templateView.Items
            template.sections.addSection(item.item)
        Next

        templateView.ClearSelected()
    End Sub

    Private Sub templateView_KeyUp(sender As Object, e As KeyEventArgs) Handles templateView.KeyUp
        If e.KeyCode = Keys.Delete Then
            removeSelectedSections()

        End If
    End Sub

    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDelete.Click
        ' Removes only SelectedItem, the first selected entry, unlike the Delete key, which
        ' removes every selected one.
        If templateView.SelectedItem IsNot Nothing Then

            Dim ind As Integer = templateView.SelectedIndex
            templateView.Items.Remove(templateView.SelectedItem)

            template.sections.clear()

            For Each item As ListElement In templateView.Items
                template.sections.addSection(item.item)
            Next
            ' Keeps the selection at the same position, so repeated clicks delete the following
            ' items. When the last entry was removed, it moves back one: with three items,
            ' deleting index 2 selects index 1. An empty list ends with no selection.
            If ind < templateView.Items.Count Then
                templateView.SelectedIndex = ind
            ElseIf ind - 1 >= 0 And ind - 1 < templateView.Items.Count Then
                templateView.SelectedIndex = ind - 1
            Else
                templateView.SelectedIndex = -1
            End If
        End If
    End Sub

End Class
