' Drives the report window. A tree of report sections and an ordered template list let the user
' build a ReportTemplate, and a model tree marks which design sections and stages go into reports.
' Menu buttons build DevExpress reports and then either preview them or export them to PDF or
' Word. Editing handlers write straight into the shared template object, so its sections, stage
' graphs, detail results and logo are what the next build uses. The parameterless constructor
' fixes the start-up order: controls are created, panels are stacked and filled, language strings
' are loaded, and then the default template is applied.
Imports DeepEx
Imports DevExpress.XtraReports.UI

Partial Public Class FRM_Reports
    Inherits System.Windows.Forms.Form


#Region "declarations"
    ''' <summary>
    ''' Public flag passed to each template-based report builder and to the Word export of selected
    ''' design sections; the quick-summary builders take no such argument.
    ''' </summary>
    Public OptionIncludeWallElementsB As Boolean = True

    ''' <summary>
    ''' Set True only as the last step of the parameterless constructor, after the default template
    ''' has been applied.
    ''' </summary>
    Private initialized As Boolean = False

#End Region

#Region "Report Sections"
    ''' <summary>
    ''' Shows exactly one of the five stacked option panels, chosen by the section tag on the
    ''' selected node; a tag that matches none of the four known sections falls back to the default
    ''' panel. The panels overlap because initializeForm moved them onto advDefault's position.
    ''' </summary>
    Private Sub reportTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles reportTree.AfterSelect
        Dim nodeTag As Object = e.Node.Tag
        If nodeTag = SECN_DETAIL_TABLES Then
            'For advanced template
            advDefault.Hide()
            advStageGraphs.Hide()
            advDetailTables.Show()
            advProjectInfo.Hide()
            advBldDetails.Hide()
        ElseIf nodeTag = SECN_STAGE_GRAPHS Then
            'For advanced template
            advDefault.Hide()
            advStageGraphs.Show()
            advDetailTables.Hide()
            advProjectInfo.Hide()
            advBldDetails.Hide()
        ElseIf nodeTag = SECN_PROJECT_INFORMATION Then
            advDefault.Hide()
            advStageGraphs.Hide()
            advDetailTables.Hide()
            advProjectInfo.Show()
            advBldDetails.Hide()
        ElseIf nodeTag = SECN_BUILDINGS Then
            advDefault.Hide()
            advStageGraphs.Hide()
            advDetailTables.Hide()
            advProjectInfo.Hide()
            advBldDetails.Show()
        Else
            advDefault.Show()
            advStageGraphs.Hide()
            advDetailTables.Hide()
            advProjectInfo.Hide()
            advBldDetails.Hide()
        End If
    End Sub

#End Region

#Region "Drop Memmbership"

    ''' <summary>
    ''' Insertion position in templateView for dropped leaves; -1 or any index past the end of the
    ''' list means append.
    ''' </summary>
    Private indexToDrop As Integer = -1

    ''' <summary>
    ''' Starts a drag of the selected report-tree node, then adds that node's leaf elements to the
    ''' template list. DoDragDrop blocks until the drag ends, so the insertion code runs afterwards;
    ''' if nodeToDrop is Nothing at that point, nothing is added.
    ''' </summary>
    Private Sub BTN_Drag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Drag.Click
        Try
            Dim nodeSelected As TreeNode
            nodeSelected = reportTree.SelectedNode
            If nodeSelected IsNot Nothing Then
                nodeToDrop = nodeSelected
                reportTree.SelectedNode = nodeSelected
                reportTree.DoDragDrop(nodeToDrop, DragDropEffects.Copy)
                ' The node is selected again after the drag so the tree still shows the dragged
                ' node as current.
                reportTree.SelectedNode = nodeSelected
            End If
            If nodeToDrop Is Nothing Then Exit Sub
            Dim leaves() As ListElement = getNodeLeaves(nodeToDrop)
            Dim counter As Integer
            ' Leaves go in one after another from indexToDrop: with indexToDrop 2 and three
            ' leaves, they land at positions 2, 3 and 4 and push later items down.
            If indexToDrop >= 0 And indexToDrop < templateView.Items.Count Then
                For counter = leaves.GetLowerBound(0) To leaves.GetUpperBound(0)
                    templateView.Items.Insert(indexToDrop + counter, leaves(counter))
                Next
            Else
                For counter = leaves.GetLowerBound(0) To leaves.GetUpperBound(0)
                    templateView.Items.Add(leaves(counter))
                Next
            End If
            ' Selects the last leaf added. With no leaves the upper bound is -1, so this access
            ' throws and the empty Catch ends the handler before the template is rebuilt.
            templateView.SelectedItem = leaves(leaves.GetUpperBound(0))
            nodeToDrop = Nothing
            'Update template
            template.sections.clear()
            For Each le As ListElement In templateView.Items
                template.sections.addSection(le.item)
            Next
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Model Tree Selection"
    ''' <summary>
    ''' Copies a model tree check box into the design-section data that the report builders read.
    ''' The node's ModelElement carries a design-section index and a stage index; stage -1 marks the
    ''' design section's own node, and any other value marks one of its stages. Exceptions, such as
    ''' a node whose tag is no ModelElement, are ignored and the check change isn't stored.
    ''' </summary>
    Private Sub modelTree_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles modelTree.AfterCheck
        Try
            Dim nDS As Integer = CType(e.Node.Tag, ModelElement).designSection
            Dim nStage As Integer = CType(e.Node.Tag, ModelElement).stage

            If nStage = -1 Then
                designSections(nDS).IncludeInReport = e.Node.Checked
            Else
                designSections(nDS).Stages(nStage).IncludeInReport = e.Node.Checked
            End If
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Init"

    ''' <summary>
    ''' Moves and fills designer-created controls, so it must run after InitializeComponent. The
    ''' four option panels are placed on advDefault's top-left corner so that switching sections in
    ''' reportTree swaps panels in one place.
    ''' </summary>
    Public Sub initializeForm(Optional ByRef PARDIR As String = "")
        advDetailTables.Top = advDefault.Top
        advDetailTables.Left = advDefault.Left
        advStageGraphs.Top = advDefault.Top
        advStageGraphs.Left = advDefault.Left
        advProjectInfo.Top = advDefault.Top
        advProjectInfo.Left = advDefault.Left
        advBldDetails.Top = advDefault.Top
        advBldDetails.Left = advDefault.Left

        ' language path file
        If VersionRelease = False Then
            ' Outside release builds, the Language folder is found beside the source tree. The
            ' startup path is cut just after the last occurrence of the program's folder name, and
            ' that name's nine characters are why 9 is added. For example,
            ' C:\dev\HelixPile\bin\Debug becomes C:\dev\HelixPile. If the name isn't found or sits
            ' at position 0, the full startup path is kept.
            Dim langPath = Application.StartupPath
            Try
                Dim pos = langPath.LastIndexOf("HelixPile")
                If pos > 0 Then
                    langPath = langPath.Remove(pos + 9)
                End If
            Catch ex As Exception

            End Try
            langPath += "\Language\" + CurrentLanguage.name + "Report.xml"
            populateStrings(langPath)
        Else
            Dim langPath = Application.StartupPath
            ' Release builds take the language file from ParentDirectory, which must end with a
            ' path separator because none is added before Language.
            langPath = ParentDirectory + "Language\" + CurrentLanguage.name + "Report.xml"
            populateStrings(langPath)
        End If

        populateModelTree()
        populateReportTree()
        populateStageCurves()
    End Sub

    ''' <summary>
    ''' Localization-only constructor: builds the controls and writes them into the given XML node
    ''' without loading any project data or templates.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        ' This method is called by the Localization procedures only during the starting phase of the application!
        InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' Order matters here: initlialize runs before the controls exist, InitializeComponent creates
    ''' them, initializeForm positions and fills them, and only then are the logo and default
    ''' template applied.
    ''' </summary>
    Public Sub New()
        initlialize()
        ' This method is only called in the optimized version!
        InitializeComponent()
        Dim xParDir As String = ""
        initializeForm(xParDir)
        InitFormLocale()
        ' load Logo
        If logoImage IsNot Nothing Then
            ' The picture box gets a new bitmap made from a GDI handle of logoImage rather than
            ' the logoImage object itself.
            imgReportLogo.Image = Image.FromHbitmap(logoImage.GetHbitmap())
        End If
        ' Initialize default template
        If defaultTemplateInitialized = False Then
            ' The default template is created only once; the flag keeps a later form instance from
            ' replacing one already built.
            defaultTemplate = New ReportTemplate()
            defaultTemplateInitialized = True
        End If
        ' Initialize Horizontal displacements detail tables
        populateDetailResultsDefault()
        applyTemplate(defaultTemplate)
        initialized = True

    End Sub

#End Region

#Region "Advance Template"

    ''' <summary>
    ''' ItemCheck fires before the box changes, so the new state comes from e.NewValue; the
    ''' ListElement's item value identifies which detail result to switch on or off.
    ''' </summary>
    Private Sub chkDetails_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkDetails.ItemCheck
        template.detailResults.setDetail(CType(chkDetails.Items(e.Index), ListElement).item, IIf(e.NewValue = CheckState.Checked, True, False))
    End Sub

    ''' <summary>
    ''' Loads the selected stage graph's title, description, print flag and curve checks into the
    ''' editors, or disables the editors when nothing is selected. It indexes template.stageGraphs
    ''' by list position, while the edit handlers below use the ListElement item value, so the two
    ''' agree only while the list holds the graphs in array order. Changing a curve check here
    ''' raises chkStageCurves_ItemCheck, which writes the same value back through setGraph.
    ''' </summary>
    Public Sub updateStageGraphs()
        Dim ind As Integer = lstStageGraphs.SelectedIndex
        If ind >= 0 And ind < lstStageGraphs.Items.Count Then
            grLine1.Text = template.stageGraphs(ind).title
            grLine2.Text = template.stageGraphs(ind).descr
            chkToPrint.Checked = template.stageGraphs(ind).print
            For i As Integer = 0 To chkStageCurves.Items.Count - 1
                chkStageCurves.SetItemChecked(i, template.stageGraphs(ind).getGraph(i))
            Next
            chkToPrint.Enabled = True
            grLine1.Enabled = True
            grLine2.Enabled = True
            chkStageCurves.Enabled = True
        Else
            chkToPrint.Enabled = False
            grLine1.Enabled = False
            grLine2.Enabled = False
            chkStageCurves.Enabled = False
        End If
    End Sub

    Private Sub lstGraphs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstStageGraphs.SelectedIndexChanged
        updateStageGraphs()
    End Sub

    ''' <summary>
    ''' Saves the edited title and replaces the list entry with a new ListElement, because a ListBox
    ''' doesn't repaint an item whose object changed in place.
    ''' </summary>
    Private Sub grLine1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles grLine1.Validated
        Dim ind As Integer = lstStageGraphs.SelectedIndex
        If ind >= 0 And ind <= lstStageGraphs.Items.Count - 1 Then
            Dim i As Integer = CType(lstStageGraphs.SelectedItem, ListElement).item
            template.stageGraphs(i).title = grLine1.Text
            lstStageGraphs.Items(ind) = New ListElement(template.stageGraphs(i).title, i)
        End If
    End Sub

    ''' <summary>
    ''' The description and print flag, unlike the title, aren't shown in the list, so only the
    ''' template is updated.
    ''' </summary>
    Private Sub grLine2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles grLine2.Validated
        Dim ind As Integer = lstStageGraphs.SelectedIndex
        If ind >= 0 And ind <= lstStageGraphs.Items.Count - 1 Then
            Dim i As Integer = CType(lstStageGraphs.SelectedItem, ListElement).item
            template.stageGraphs(i).descr = grLine2.Text
        End If
    End Sub

    Private Sub chkToPrint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkToPrint.Validated
        Dim ind As Integer = lstStageGraphs.SelectedIndex
        If ind >= 0 And ind <= lstStageGraphs.Items.Count - 1 Then
            Dim i As Integer = CType(lstStageGraphs.SelectedItem, ListElement).item
            template.stageGraphs(i).print = chkToPrint.Checked
        End If
    End Sub

    ''' <summary>
    ''' The value returned by setGraph becomes the box's final state, so the stage graph can refuse
    ''' a change: if setGraph returns False for a box being checked, the box stays unchecked.
    ''' </summary>
    Private Sub chkStageCurves_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkStageCurves.ItemCheck
        Dim ind As Integer = lstStageGraphs.SelectedIndex
        If ind >= 0 And ind <= lstStageGraphs.Items.Count - 1 Then
            Dim i As Integer = CType(lstStageGraphs.SelectedItem, ListElement).item
            e.NewValue = IIf(template.stageGraphs(i).setGraph(e.Index, IIf(e.NewValue = CheckState.Checked, True, False)), CheckState.Checked, CheckState.Unchecked)
        End If
    End Sub

    ''' <summary>
    ''' Writes every curve check into the selected graph again when focus leaves the list. On Error
    ''' Resume Next lets the loop continue past any item that raises an error, and the loop reuses
    ''' ind once the selection check has passed.
    ''' </summary>
    Private Sub chkStageCurves_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkStageCurves.Validated
        Dim ind As Integer = lstStageGraphs.SelectedIndex
        On Error Resume Next
        If ind >= 0 And ind <= lstStageGraphs.Items.Count - 1 Then
            Dim i As Integer = CType(lstStageGraphs.SelectedItem, ListElement).item
            For ind = 0 To chkStageCurves.Items.Count - 1
                template.stageGraphs(i).setGraph(ind, chkStageCurves.Items(ind).checked)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends a graph: ReDim Preserve to the current Length adds exactly one slot, so 3 graphs
    ''' (bounds 0..2) become 4, with the new one at index 3. Its title is Untitled followed by
    ''' counter, which is then raised so the next new graph gets a different number. Curve 0 is
    ''' switched on, the list is rebuilt and the new last entry is selected.
    ''' </summary>
    Private Sub grNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grNew.Click
        If template.stageGraphs Is Nothing Then
            ReDim template.stageGraphs(0)
        Else
            ReDim Preserve template.stageGraphs(template.stageGraphs.Length)
        End If
        template.stageGraphs(template.stageGraphs.GetUpperBound(0)) = New StageGraph(True, "Untitled" & counter, "", 10)
        counter = counter + 1
        template.stageGraphs(template.stageGraphs.GetUpperBound(0)).setGraph(0, True)
        populateStageGraphs()
        If lstStageGraphs.Items.Count > 0 Then lstStageGraphs.SelectedIndex = lstStageGraphs.Items.Count - 1
        updateStageGraphs()
    End Sub

    ''' <summary>
    ''' Removes the selected graph by shifting later ones down one place and shrinking the array.
    ''' With 4 graphs and index 1 selected, graphs 2 and 3 move to 1 and 2 and the upper bound drops
    ''' to 2. Deleting the only graph leaves an empty array with upper bound -1. The list index is
    ''' used as the array index.
    ''' </summary>
    Private Sub grDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grDelete.Click
        Dim ind As Integer = lstStageGraphs.SelectedIndex
        If ind >= 0 And ind < lstStageGraphs.Items.Count Then
            For i As Integer = ind To template.stageGraphs.GetUpperBound(0) - 1
                template.stageGraphs(i) = template.stageGraphs(i + 1)
            Next
            ReDim Preserve template.stageGraphs(template.stageGraphs.GetUpperBound(0) - 1)
            populateStageGraphs()
            updateStageGraphs()
        End If
    End Sub

    Private currentTemplate As String = ""

    ''' <summary>
    ''' Both step controls write straight into the template's detail results; the Nothing check
    ''' covers events raised while no template exists.
    ''' </summary>
    Private Sub chkStep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStep.Click
        If template IsNot Nothing Then
            template.detailResults.useStep = chkStep.Checked
        End If
    End Sub

    Private Sub numStep_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numStep.TextChanged
        If template IsNot Nothing Then
            template.detailResults.steps = Convert.ToInt32(numStep.Value)
        End If
    End Sub

#End Region

#Region "Create Report - Quick Report"
    ''' <summary>
    ''' Builds the quick summary of the current design section and shows it in a modal preview.
    ''' SaveState False keeps the preview window from storing its size and position, so each preview
    ''' opens centred. No preview appears when the builder returns Nothing.
    ''' </summary>
    Private Sub brep111_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep111.Click, brep1.ButtonClick, repQuick1.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummary(nDesignSection,True,True)
        If rep IsNot Nothing Then
            Dim tool As New DevExpress.XtraReports.UI.ReportPrintTool(rep)
            tool.PreviewForm.SaveState = False
            tool.PreviewForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            tool.ShowPreviewDialog()
        End If
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub brep121_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep121.Click, repQuick2.Click
        Me.Cursor = Cursors.WaitCursor
        ' Same flow, for a summary over all design sections.
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummaryAllDS()
        If rep IsNot Nothing Then
            Dim tool As New DevExpress.XtraReports.UI.ReportPrintTool(rep)
            tool.PreviewForm.SaveState = False
            tool.PreviewForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            tool.ShowPreviewDialog()
        End If
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub brep131_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep131.Click, repQuick3.Click, repQuickCurStage.Click
        Me.Cursor = Cursors.WaitCursor
        ' Screen summary of the current design section at its current stage, StageCur.
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummaryScreen(nDesignSection, designSections(nDesignSection).StageCur)
        If rep IsNot Nothing Then
            Dim tool As New DevExpress.XtraReports.UI.ReportPrintTool(rep)
            tool.PreviewForm.SaveState = False
            tool.PreviewForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            tool.ShowPreviewDialog()
        End If
        Me.Cursor = Cursors.Arrow
    End Sub

#End Region

#Region "Create Report - Advanced Report"
    ''' <summary>
    ''' One handler serves several buttons: only repDefault1 builds from the default template, and
    ''' the others build from the template being edited.
    ''' </summary>
    Private Sub brep211_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep2.ButtonClick, brep211.Click, repTemplate1.Click, repDefault1.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportFromTemplate(If(sender Is repDefault1, defaultTemplate, template), nDesignSection,True,True,OptionIncludeWallElementsB)
        If rep IsNot Nothing Then
            Dim tool As New DevExpress.XtraReports.UI.ReportPrintTool(rep)
            tool.PreviewForm.SaveState = False
            tool.PreviewForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            tool.ShowPreviewDialog()
        End If
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Same choice between the default and the edited template, here for
    ''' createReportFromTemplateSelDS; the next handler makes the same choice for the all-sections
    ''' builder.
    ''' </summary>
    Private Sub brep221_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep221.Click, brep221b.Click, repTemplate2.Click, repDefault2.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportFromTemplateSelDS(If(sender Is repDefault2, defaultTemplate, template),OptionIncludeWallElementsB)
        If rep IsNot Nothing Then
            Dim tool As New DevExpress.XtraReports.UI.ReportPrintTool(rep)
            tool.PreviewForm.SaveState = False
            tool.PreviewForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            tool.ShowPreviewDialog()
        End If
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub brep231_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep231.Click, repTemplate3.Click, repDefault3.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportFromTemplateAllDS(If(sender Is repDefault3, defaultTemplate, template),OptionIncludeWallElementsB)
        If rep IsNot Nothing Then
            Dim tool As New DevExpress.XtraReports.UI.ReportPrintTool(rep)
            tool.PreviewForm.SaveState = False
            tool.PreviewForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            tool.ShowPreviewDialog()
        End If
        Me.Cursor = Cursors.Arrow
    End Sub

#End Region

#Region "Save Report to File"

    ''' <summary>
    ''' Asks for a target path and exports the built report as PDF; cancelling the dialog or passing
    ''' a Nothing report writes nothing.
    ''' </summary>
    Private Sub askExportPDF(ByRef report As DevExpress.XtraReports.UI.XtraReport)
        If report IsNot Nothing Then
            Dim fileSaveDialog As SaveFileDialog = New SaveFileDialog()
            fileSaveDialog.Filter = "PDF Document(*.pdf)""" & "|*.pdf"
            fileSaveDialog.FilterIndex = 0
            fileSaveDialog.AddExtension = True
            If (fileSaveDialog.ShowDialog() = DialogResult.OK) Then
                report.ExportToPdf(fileSaveDialog.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Word export of a report that is already built, handed to exportToWord with the chosen path.
    ''' </summary>
    Private Sub askExportWord(ByRef report As DevExpress.XtraReports.UI.XtraReport)
        If report IsNot Nothing Then
            Dim fileSaveDialog As SaveFileDialog = New SaveFileDialog()
            fileSaveDialog.Filter = "Word Document (TODO.doc) (*.rtf)""" & "|*.rtf"
            fileSaveDialog.FilterIndex = 0
            fileSaveDialog.AddExtension = True
            If (fileSaveDialog.ShowDialog() = DialogResult.OK) Then
                exportToWord(report, fileSaveDialog.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other Word exports, this one gets no built report: exportToWordSelDS receives the
    ''' template and the file name. A False result is turned into an exception so that both kinds of
    ''' failure show the same Office message, and the outer Catch reports any other error, such as
    ''' one from the dialog.
    ''' </summary>
    Private Sub askExportWordSelDS(ByRef templ As reportTemplate)
        If templ Is Nothing Then Exit Sub
        Try
            'Ask filename
            Dim fileSaveDialog As SaveFileDialog = New SaveFileDialog()
            fileSaveDialog.Filter = "Word Document (*.doc)""" & "|*.doc"
            fileSaveDialog.FilterIndex = 0
            fileSaveDialog.AddExtension = True
            If (fileSaveDialog.ShowDialog() = DialogResult.OK) Then
                Me.Cursor = Cursors.WaitCursor
                Try
                    If Not exportToWordSelDS(templ, fileSaveDialog.FileName, OptionIncludeWallElementsB) Then Throw (New Exception)
                Catch
                    MessageBox.Show("Error during exportation, Microsoft Office must be installed to be able to export .doc format.")
                End Try
                ' The cursor is reset after the inner Try, so it is restored whether the export
                ' succeeded or failed.
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The export handlers repeat the preview builders' calls, then hand the report to askExportPDF
    ''' or askExportWord instead of opening a preview.
    ''' </summary>
    Private Sub brep112_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep112.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummary(nDesignSection,True,True)
        askExportPDF(rep)
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub brep113_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep113.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummary(nDesignSection,True,True)
        askExportWord(rep)
        Me.Cursor = Cursors.Arrow
    End Sub

    '===========================================================================
    Private Sub brep122_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep122.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummaryAllDS()
        askExportPDF(rep)
        Me.Cursor = Cursors.Arrow
    End Sub
    Private Sub brep123_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep123.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummaryAllDS()
        askExportWord(rep)
        Me.Cursor = Cursors.Arrow
    End Sub
    '===========================================================================
    Private Sub brep132_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep132.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummaryScreen(nDesignSection, designSections(nDesignSection).StageCur)
        askExportPDF(rep)
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub brep133_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep133.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportQuickSummaryScreen(nDesignSection, designSections(nDesignSection).StageCur)
        askExportWord(rep)
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub brep212_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep212.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportFromTemplate(template, nDesignSection,True,True,OptionIncludeWallElementsB)
        askExportPDF(rep)
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub brep213_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep213.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportFromTemplate(template, nDesignSection,True,True,OptionIncludeWallElementsB)
        askExportWord(rep)
        Me.Cursor = Cursors.Arrow
    End Sub

    '============================================================================================
    Private Sub brep222_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep222b.Click, brep222.Click, repExport1.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportFromTemplateSelDS(template,OptionIncludeWallElementsB)
        askExportPDF(rep)
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Word export for selected sections goes through askExportWordSelDS, which passes the template
    ''' on rather than a built report.
    ''' </summary>
    Private Sub brep223_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep223.Click, brep223b.Click, repExport2.Click
        Me.Cursor = Cursors.WaitCursor
        askExportWordSelDS(template)
        Me.Cursor = Cursors.Arrow
    End Sub
    '============================================================================================
    Private Sub brep232_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep232.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportFromTemplateAllDS(template,OptionIncludeWallElementsB)
        askExportPDF(rep)
        Me.Cursor = Cursors.Arrow
    End Sub
    Private Sub brep233_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brep233.Click
        Me.Cursor = Cursors.WaitCursor
        Dim rep As DevExpress.XtraReports.UI.XtraReport = createReportFromTemplateAllDS(template,OptionIncludeWallElementsB)
        askExportWord(rep)
        Me.Cursor = Cursors.Arrow
    End Sub


#End Region

    ''' <summary>
    ''' Lets the user pick a JPEG logo, loads it into bmp and returns True on success; a cancelled
    ''' dialog falls through and returns False. The dialog opens in the default logo folder under My
    ''' Documents when logoDefault.jpg already exists there, otherwise in the last
    ''' reportLogoDirectory. fileName is set only when the caller passed a non-Nothing string.
    ''' </summary>
    Public Shared Function selectReportLogo(ByRef fileName As String, ByRef bmp As Bitmap) As Boolean
        Dim dialog As OpenFileDialog = New OpenFileDialog
        dialog.Filter = "Image file|*.jpg;*.jpeg"
        dialog.FilterIndex = 0
        dialog.AddExtension = True
        Dim defaultDirForImages As String = (System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)).ToString + "\" + TemporaryFilesDirectory + "Default\"
        Dim defaultFile As String = defaultDirForImages + "logoDefault.jpg"
        If My.Computer.FileSystem.DirectoryExists(defaultDirForImages) AndAlso My.Computer.FileSystem.FileExists(defaultFile) Then
            reportLogoDirectory = defaultDirForImages
        End If
        dialog.InitialDirectory = reportLogoDirectory
        If dialog.ShowDialog = DialogResult.OK And IO.File.Exists(dialog.FileName) Then
            'Try reading the image
            Try
                Dim im As Bitmap
                defaultLogoFile = extractFileName(dialog.FileName)
                If fileName IsNot Nothing Then fileName = defaultLogoFile
                im = CType(Drawing.Image.FromFile(dialog.FileName), Bitmap)
                If im IsNot Nothing Then
                    bmp = im
                End If
                ' If the file is in a different Directory copy it to the default Logo dir
                If dialog.FileName <> defaultFile Then
                    ' A file picked from elsewhere is copied over logoDefault.jpg. fileName keeps
                    ' the picked file's own name, while defaultLogoFile switches to
                    ' logoDefault.jpg.
                    System.IO.File.Copy(dialog.FileName, defaultFile, True)
                    defaultLogoFile = "logoDefault.jpg"
                End If
                Return True
            Catch ex As Exception
                ' Any failure to load or copy ends with a warning and False; bmp keeps its old
                ' value only if the load itself failed.
                Windows.Forms.MessageBox.Show("Warning: Invalid image file.", "Warning!", MessageBoxButtons.OK)
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Passing txtReportLogo.Text ByRef makes VB copy the new name back into the text box, and
    ''' logoImage is replaced in place. The template's logo file is then taken from the text box,
    ''' which stays unchanged when the dialog was cancelled.
    ''' </summary>
    Private Sub btnBrowseLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseLogo.Click
        selectReportLogo(txtReportLogo.Text, logoImage)
        If logoImage IsNot Nothing Then
            imgReportLogo.Image = Image.FromHbitmap(logoImage.GetHbitmap())
        End If
        template.logoFile = txtReportLogo.Text
    End Sub

End Class
