Imports Elegant.Ui

Partial Class FRM_Reports
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Reports))
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.modelTree = New System.Windows.Forms.TreeView()
        Me.reportTree = New System.Windows.Forms.TreeView()
        Me.templateView = New System.Windows.Forms.ListBox()
        Me.advDetailTables = New System.Windows.Forms.GroupBox()
        Me.lblPoints = New Elegant.Ui.Label()
        Me.numStep = New Elegant.Ui.NumericUpDown()
        Me.chkDetails = New System.Windows.Forms.CheckedListBox()
        Me.chkStep = New Elegant.Ui.CheckBox()
        Me.tplSave = New Elegant.Ui.Button()
        Me.tplLoad = New Elegant.Ui.Button()
        Me.templateViewMenu = New Elegant.Ui.ContextMenu()
        Me.menuDelete = New System.Windows.Forms.Control()
        Me.btDelete = New Elegant.Ui.Button()
        Me.ContextMenuExtenderProvider1 = New Elegant.Ui.ContextMenuExtenderProvider()
        Me.advStageGraphs = New System.Windows.Forms.GroupBox()
        Me.lstStageGraphs = New System.Windows.Forms.CheckedListBox()
        Me.chkToPrint = New Elegant.Ui.CheckBox()
        Me.grLine2 = New Elegant.Ui.TextBox()
        Me.grLine1 = New Elegant.Ui.TextBox()
        Me.chkStageCurves = New System.Windows.Forms.CheckedListBox()
        Me.grDelete = New Elegant.Ui.Button()
        Me.grNew = New Elegant.Ui.Button()
        Me.advDefault = New System.Windows.Forms.GroupBox()
        Me.lblAdvMess = New System.Windows.Forms.Label()
        Me.advProjectInfo = New System.Windows.Forms.GroupBox()
        Me.lblLogoPrev = New Elegant.Ui.Label()
        Me.imgReportLogo = New System.Windows.Forms.PictureBox()
        Me.btnBrowseLogo = New Elegant.Ui.Button()
        Me.lblSelLogo = New Elegant.Ui.Label()
        Me.txtReportLogo = New Elegant.Ui.TextBox()
        Me.advBldDetails = New System.Windows.Forms.GroupBox()
        Me.chkBldWallDetails = New Elegant.Ui.CheckBox()
        Me.chkBldFootingDetails = New Elegant.Ui.CheckBox()
        Me.chkBldColumnDetails = New Elegant.Ui.CheckBox()
        Me.chkBldFloorDetails = New Elegant.Ui.CheckBox()
        Me.chkBldGeneralWallDetails = New Elegant.Ui.CheckBox()
        Me.tplSaveAs = New Elegant.Ui.Button()
        Me.lblTemplate = New Elegant.Ui.TextBox()
        Me.lblInclude = New Elegant.Ui.Label()
        Me.lblAvailable = New Elegant.Ui.Label()
        Me.lblFormat = New Elegant.Ui.Label()
        Me.lblTplFile = New Elegant.Ui.Label()
        Me.repQuick = New Elegant.Ui.SplitButton()
        Me.PopupMenu1 = New Elegant.Ui.PopupMenu()
        Me.repQuick1 = New Elegant.Ui.Button()
        Me.repQuick2 = New Elegant.Ui.Button()
        Me.repQuick3 = New Elegant.Ui.Button()
        Me.repTemplate = New Elegant.Ui.SplitButton()
        Me.PopupMenu2 = New Elegant.Ui.PopupMenu()
        Me.repTemplate1 = New Elegant.Ui.Button()
        Me.repTemplate2 = New Elegant.Ui.Button()
        Me.repTemplate3 = New Elegant.Ui.Button()
        Me.repQuickSelStage = New Elegant.Ui.Button()
        Me.repQuickCurStage = New Elegant.Ui.Button()
        Me.repDefault = New Elegant.Ui.SplitButton()
        Me.PopupMenu3 = New Elegant.Ui.PopupMenu()
        Me.repDefault1 = New Elegant.Ui.Button()
        Me.repDefault2 = New Elegant.Ui.Button()
        Me.repDefault3 = New Elegant.Ui.Button()
        Me.repComplete = New Elegant.Ui.SplitButton()
        Me.PopupMenu4 = New Elegant.Ui.PopupMenu()
        Me.repComplete1 = New Elegant.Ui.Button()
        Me.repComplete2 = New Elegant.Ui.Button()
        Me.repComplete3 = New Elegant.Ui.Button()
        Me.repExport = New Elegant.Ui.DropDown()
        Me.PopupMenu5 = New Elegant.Ui.PopupMenu()
        Me.repExport1 = New Elegant.Ui.Button()
        Me.repExport2 = New Elegant.Ui.Button()
        Me.brep1 = New Elegant.Ui.SplitButton()
        Me.PopupMenu6 = New Elegant.Ui.PopupMenu()
        Me.brep11 = New Elegant.Ui.DropDown()
        Me.PopupMenu7 = New Elegant.Ui.PopupMenu()
        Me.brep111 = New Elegant.Ui.Button()
        Me.brep112 = New Elegant.Ui.Button()
        Me.brep113 = New Elegant.Ui.Button()
        Me.brep12 = New Elegant.Ui.DropDown()
        Me.PopupMenu8 = New Elegant.Ui.PopupMenu()
        Me.brep121 = New Elegant.Ui.Button()
        Me.brep122 = New Elegant.Ui.Button()
        Me.brep123 = New Elegant.Ui.Button()
        Me.brep13 = New Elegant.Ui.DropDown()
        Me.PopupMenu9 = New Elegant.Ui.PopupMenu()
        Me.brep131 = New Elegant.Ui.Button()
        Me.brep132 = New Elegant.Ui.Button()
        Me.brep133 = New Elegant.Ui.Button()
        Me.brep2 = New Elegant.Ui.SplitButton()
        Me.PopupMenu10 = New Elegant.Ui.PopupMenu()
        Me.brep21 = New Elegant.Ui.DropDown()
        Me.PopupMenu11 = New Elegant.Ui.PopupMenu()
        Me.brep211 = New Elegant.Ui.Button()
        Me.brep212 = New Elegant.Ui.Button()
        Me.brep213 = New Elegant.Ui.Button()
        Me.brep22 = New Elegant.Ui.DropDown()
        Me.PopupMenu12 = New Elegant.Ui.PopupMenu()
        Me.brep221b = New Elegant.Ui.Button()
        Me.brep222b = New Elegant.Ui.Button()
        Me.brep223b = New Elegant.Ui.Button()
        Me.brep23 = New Elegant.Ui.DropDown()
        Me.PopupMenu13 = New Elegant.Ui.PopupMenu()
        Me.brep231 = New Elegant.Ui.Button()
        Me.brep232 = New Elegant.Ui.Button()
        Me.brep233 = New Elegant.Ui.Button()
        Me.btnSelAll = New Elegant.Ui.Button()
        Me.btnSelNot = New Elegant.Ui.Button()
        Me.btnErase = New Elegant.Ui.Button()
        Me.btnSelAllV = New Elegant.Ui.Button()
        Me.btnSelNotV = New Elegant.Ui.Button()
        Me.brep221 = New Elegant.Ui.Button()
        Me.brep222 = New Elegant.Ui.Button()
        Me.brep223 = New Elegant.Ui.Button()
        Me.BTN_Drag = New Elegant.Ui.Button()
        Me.advDetailTables.SuspendLayout()
        CType(Me.numStep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.templateViewMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.advStageGraphs.SuspendLayout()
        Me.advDefault.SuspendLayout()
        Me.advProjectInfo.SuspendLayout()
        CType(Me.imgReportLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.advBldDetails.SuspendLayout()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu13, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.AllowGlass = False
        Me.FormFrameSkinner1.Form = Me
        '
        'modelTree
        '
        Me.modelTree.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.modelTree.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.modelTree.CheckBoxes = True
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.modelTree, Nothing)
        Me.modelTree.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.modelTree.Location = New System.Drawing.Point(7, SECN_FOOTINGS)
        Me.modelTree.Name = "modelTree"
        Me.modelTree.Size = New System.Drawing.Size(256, 170)
        Me.modelTree.TabIndex = 1
        '
        'reportTree
        '
        Me.reportTree.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.reportTree.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.reportTree, Nothing)
        Me.reportTree.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.reportTree.Location = New System.Drawing.Point(278, SECN_FOOTINGS)
        Me.reportTree.Name = "reportTree"
        Me.reportTree.Size = New System.Drawing.Size(256, 310)
        Me.reportTree.TabIndex = 2
        '
        'templateView
        '
        Me.templateView.AllowDrop = True
        Me.templateView.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.templateView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.templateView, Me.templateViewMenu)
        Me.templateView.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.templateView.FormattingEnabled = True
        Me.templateView.Location = New System.Drawing.Point(582, SECN_FOOTINGS)
        Me.templateView.Name = "templateView"
        Me.templateView.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.templateView.Size = New System.Drawing.Size(256, 288)
        Me.templateView.TabIndex = 3
        '
        'advDetailTables
        '
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.advDetailTables, Nothing)
        Me.advDetailTables.Controls.Add(Me.lblPoints)
        Me.advDetailTables.Controls.Add(Me.numStep)
        Me.advDetailTables.Controls.Add(Me.chkDetails)
        Me.advDetailTables.Controls.Add(Me.chkStep)
        Me.advDetailTables.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.advDetailTables.Location = New System.Drawing.Point(677, 118)
        Me.advDetailTables.Name = "advDetailTables"
        Me.advDetailTables.Size = New System.Drawing.Size(256, 186)
        Me.advDetailTables.TabIndex = 4
        Me.advDetailTables.TabStop = False
        Me.advDetailTables.Text = "Advanced Settings - Detail Tables"
        Me.advDetailTables.Visible = False
        '
        'lblPoints
        '
        Me.lblPoints.Id = "416910bd-e737-4d39-a4c6-53fa2fa7d7b7"
        Me.lblPoints.Location = New System.Drawing.Point(168, SECN_3D_POINT_LOADS)
        Me.lblPoints.Name = "lblPoints"
        Me.lblPoints.Size = New System.Drawing.Size(SEC2_LOADS_AND_CONDITIONS, SECN_SLABS)
        Me.lblPoints.TabIndex = 8
        Me.lblPoints.Text = "points"
        '
        'numStep
        '
        Me.numStep.BackColor = System.Drawing.SystemColors.Window
        Me.numStep.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.numStep.EditorImage = Nothing
        Me.numStep.Id = "bfa0b73c-8d86-4962-94d7-d7c4ea49bcd3"
        Me.numStep.Location = New System.Drawing.Point(131, 16)
        Me.numStep.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numStep.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numStep.Name = "numStep"
        Me.numStep.Size = New System.Drawing.Size(SECN_SURCHARGE_TABLES, SECN_AREA_LOADS)
        Me.numStep.TabIndex = 7
        Me.numStep.TextEditorWidth = SEC2_STRUCTURAL_SECTIONS
        Me.numStep.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'chkDetails
        '
        Me.chkDetails.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.chkDetails, Nothing)
        Me.chkDetails.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.chkDetails.Location = New System.Drawing.Point(7, SEC2_FLOWNETS_CONTOURS)
        Me.chkDetails.Name = "chkDetails"
        Me.chkDetails.Size = New System.Drawing.Size(241, 139)
        Me.chkDetails.TabIndex = 6
        '
        'chkStep
        '
        Me.chkStep.Checked = True
        Me.chkStep.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStep.Id = "0bb60dfa-5f5e-4b39-a379-0574ba4ef907"
        Me.chkStep.Location = New System.Drawing.Point(7, SECN_VEHICLES)
        Me.chkStep.Name = "chkStep"
        Me.chkStep.Size = New System.Drawing.Size(123, 16)
        Me.chkStep.TabIndex = 0
        Me.chkStep.Text = "Print results every"
        '
        'tplSave
        '
        Me.tplSave.Id = "628cf7cb-e80a-40bb-9704-a4ea14b5974e"
        Me.tplSave.Location = New System.Drawing.Point(363, 379)
        Me.tplSave.Name = "tplSave"
        Me.tplSave.Size = New System.Drawing.Size(SECN_STAGE_LATERALRESULTS, SECN_PROJECT_INFORMATION)
        Me.tplSave.TabIndex = 5
        Me.tplSave.Text = "Save"
        '
        'tplLoad
        '
        Me.tplLoad.Id = "328ca605-f0a1-4615-b42d-aa8871bc0312"
        Me.tplLoad.Location = New System.Drawing.Point(278, 379)
        Me.tplLoad.Name = "tplLoad"
        Me.tplLoad.Size = New System.Drawing.Size(SECN_DETAILED_CALCULATIONS, SECN_PROJECT_INFORMATION)
        Me.tplLoad.TabIndex = 6
        Me.tplLoad.Text = "Load"
        '
        'templateViewMenu
        '
        Me.templateViewMenu.Items.AddRange(New System.Windows.Forms.Control() {Me.menuDelete, Me.btDelete})
        Me.templateViewMenu.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomLeft
        Me.templateViewMenu.PlacementOffset = New System.Drawing.Size(SECN_QUICK_SUMMARY, 123)
        Me.templateViewMenu.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'menuDelete
        '
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.menuDelete, Nothing)
        Me.menuDelete.Location = New System.Drawing.Point(5, 5)
        Me.menuDelete.Name = "menuDelete"
        Me.menuDelete.Size = New System.Drawing.Size(138, 0)
        Me.menuDelete.TabIndex = 2
        Me.menuDelete.Text = "Delete"
        '
        'btDelete
        '
        Me.btDelete.Id = "5ed0a624-ec82-400b-892e-5cea6e50d1b8"
        Me.btDelete.Location = New System.Drawing.Point(2, 8)
        Me.btDelete.Name = "btDelete"
        Me.btDelete.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.btDelete.TabIndex = 4
        Me.btDelete.Text = "Delete"
        '
        'advStageGraphs
        '
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.advStageGraphs, Nothing)
        Me.advStageGraphs.Controls.Add(Me.lstStageGraphs)
        Me.advStageGraphs.Controls.Add(Me.chkToPrint)
        Me.advStageGraphs.Controls.Add(Me.grLine2)
        Me.advStageGraphs.Controls.Add(Me.grLine1)
        Me.advStageGraphs.Controls.Add(Me.chkStageCurves)
        Me.advStageGraphs.Controls.Add(Me.grDelete)
        Me.advStageGraphs.Controls.Add(Me.grNew)
        Me.advStageGraphs.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.advStageGraphs.Location = New System.Drawing.Point(195, SECN_FAILUREMODE_SKETCHES)
        Me.advStageGraphs.Name = "advStageGraphs"
        Me.advStageGraphs.Size = New System.Drawing.Size(256, 186)
        Me.advStageGraphs.TabIndex = SECN_TIEBACKS
        Me.advStageGraphs.TabStop = False
        Me.advStageGraphs.Text = "Advanced Settings - Stage Graphs"
        Me.advStageGraphs.Visible = False
        '
        'lstStageGraphs
        '
        Me.lstStageGraphs.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.lstStageGraphs, Nothing)
        Me.lstStageGraphs.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.lstStageGraphs.FormattingEnabled = True
        Me.lstStageGraphs.Location = New System.Drawing.Point(7, SECN_TIEBACKS)
        Me.lstStageGraphs.Name = "lstStageGraphs"
        Me.lstStageGraphs.Size = New System.Drawing.Size(107, 139)
        Me.lstStageGraphs.TabIndex = SECN_FOOTINGS
        '
        'chkToPrint
        '
        Me.chkToPrint.Enabled = False
        Me.chkToPrint.Id = "da0c3ae8-83ef-4918-873f-7f9eb90b56f4"
        Me.chkToPrint.Location = New System.Drawing.Point(SECN_PILEGROUP_moments, 113)
        Me.chkToPrint.Name = "chkToPrint"
        Me.chkToPrint.Size = New System.Drawing.Size(107, 16)
        Me.chkToPrint.TabIndex = 16
        Me.chkToPrint.Text = "To be printed"
        Me.chkToPrint.Visible = False
        '
        'grLine2
        '
        Me.grLine2.BackColor = System.Drawing.SystemColors.Window
        Me.grLine2.Enabled = False
        Me.grLine2.Id = "c008290a-08dd-4d9c-9f34-3b07de00842e"
        Me.grLine2.Location = New System.Drawing.Point(120, SECN_SURCHARGE_TABLES)
        Me.grLine2.Name = "grLine2"
        Me.grLine2.Size = New System.Drawing.Size(129, SECN_AREA_LOADS)
        Me.grLine2.TabIndex = SECN_RAKERS
        Me.grLine2.TextEditorWidth = 123
        '
        'grLine1
        '
        Me.grLine1.BackColor = System.Drawing.SystemColors.Window
        Me.grLine1.Enabled = False
        Me.grLine1.Id = "7235ac4b-f781-494c-88c1-436493655b40"
        Me.grLine1.Location = New System.Drawing.Point(120, SECN_TIEBACKS)
        Me.grLine1.Name = "grLine1"
        Me.grLine1.Size = New System.Drawing.Size(129, SECN_AREA_LOADS)
        Me.grLine1.TabIndex = SECN_TIEBACKS
        Me.grLine1.TextEditorWidth = 123
        '
        'chkStageCurves
        '
        Me.chkStageCurves.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.chkStageCurves, Nothing)
        Me.chkStageCurves.Enabled = False
        Me.chkStageCurves.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.chkStageCurves.Location = New System.Drawing.Point(120, SECN_CONSTRUCTION_TEAM_DATA)
        Me.chkStageCurves.Name = "chkStageCurves"
        Me.chkStageCurves.ScrollAlwaysVisible = True
        Me.chkStageCurves.Size = New System.Drawing.Size(129, 124)
        Me.chkStageCurves.TabIndex = SECN_SLABS
        '
        'grDelete
        '
        Me.grDelete.Id = "857539f2-6d33-43fe-89de-ce70e6f7ed14"
        Me.grDelete.Location = New System.Drawing.Point(SECN_SCOPE, 157)
        Me.grDelete.Name = "grDelete"
        Me.grDelete.Size = New System.Drawing.Size(SECN_COST_EST_VS_TIME_GRAPH, SECN_PROJECT_INFORMATION)
        Me.grDelete.TabIndex = SECN_STRUTS
        Me.grDelete.Text = "Delete"
        '
        'grNew
        '
        Me.grNew.Id = "aeb7c08e-9725-4868-b5f7-49decfd96759"
        Me.grNew.Location = New System.Drawing.Point(7, 157)
        Me.grNew.Name = "grNew"
        Me.grNew.Size = New System.Drawing.Size(SECN_COST_EST_VS_TIME_GRAPH, SECN_PROJECT_INFORMATION)
        Me.grNew.TabIndex = SEC2_STRUCTURAL_SECTIONS
        Me.grNew.Text = "New"
        '
        'advDefault
        '
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.advDefault, Nothing)
        Me.advDefault.Controls.Add(Me.lblAdvMess)
        Me.advDefault.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.advDefault.Location = New System.Drawing.Point(7, 216)
        Me.advDefault.Name = "advDefault"
        Me.advDefault.Size = New System.Drawing.Size(256, 155)
        Me.advDefault.TabIndex = SECN_BUILDINGS
        Me.advDefault.TabStop = False
        Me.advDefault.Text = "Advanced Settings"
        '
        'lblAdvMess
        '
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.lblAdvMess, Nothing)
        Me.lblAdvMess.Location = New System.Drawing.Point(6, 16)
        Me.lblAdvMess.Name = "lblAdvMess"
        Me.lblAdvMess.Size = New System.Drawing.Size(244, 166)
        Me.lblAdvMess.TabIndex = 0
        Me.lblAdvMess.Text = "Select a report section to show its advanced settings (available for some section" & _
    "s only)."
        '
        'advProjectInfo
        '
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.advProjectInfo, Nothing)
        Me.advProjectInfo.Controls.Add(Me.lblLogoPrev)
        Me.advProjectInfo.Controls.Add(Me.imgReportLogo)
        Me.advProjectInfo.Controls.Add(Me.btnBrowseLogo)
        Me.advProjectInfo.Controls.Add(Me.lblSelLogo)
        Me.advProjectInfo.Controls.Add(Me.txtReportLogo)
        Me.advProjectInfo.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.advProjectInfo.Location = New System.Drawing.Point(256, SECN_3D_POINT_LOADS)
        Me.advProjectInfo.Name = "advProjectInfo"
        Me.advProjectInfo.Size = New System.Drawing.Size(256, 186)
        Me.advProjectInfo.TabIndex = SECN_STATISTICAL_SOIL_DATA
        Me.advProjectInfo.TabStop = False
        Me.advProjectInfo.Text = "Advanced Settings - Project Information"
        Me.advProjectInfo.Visible = False
        '
        'lblLogoPrev
        '
        Me.lblLogoPrev.Id = "30d37077-60ea-4479-90f3-a2fc5ad60883"
        Me.lblLogoPrev.Location = New System.Drawing.Point(7, SECN_SETTLEMENTS)
        Me.lblLogoPrev.Name = "lblLogoPrev"
        Me.lblLogoPrev.Size = New System.Drawing.Size(SEC2_FLOWNETS_CONTOURS, SECN_SLABS)
        Me.lblLogoPrev.TabIndex = 4
        Me.lblLogoPrev.Text = "Preview"
        '
        'imgReportLogo
        '
        Me.imgReportLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.imgReportLogo, Nothing)
        Me.imgReportLogo.Image = CType(resources.GetObject("imgReportLogo.Image"), System.Drawing.Image)
        Me.imgReportLogo.InitialImage = Nothing
        Me.imgReportLogo.Location = New System.Drawing.Point(7, SECN_STAGE_LATERALRESULTS)
        Me.imgReportLogo.Name = "imgReportLogo"
        Me.imgReportLogo.Size = New System.Drawing.Size(242, SECN_PILEGROUP_lateral_displacements)
        Me.imgReportLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgReportLogo.TabIndex = 3
        Me.imgReportLogo.TabStop = False
        '
        'btnBrowseLogo
        '
        Me.btnBrowseLogo.Id = "56b9f02f-568c-4ac3-9587-a860e261efa1"
        Me.btnBrowseLogo.Location = New System.Drawing.Point(174, SECN_INDEX)
        Me.btnBrowseLogo.Name = "btnBrowseLogo"
        Me.btnBrowseLogo.Size = New System.Drawing.Size(SECN_SOILNAIL_GRAPHS, SECN_PROJECT_INFORMATION)
        Me.btnBrowseLogo.TabIndex = 2
        Me.btnBrowseLogo.Text = "Browse"
        '
        'lblSelLogo
        '
        Me.lblSelLogo.Id = "d28a76a6-0844-4eb8-a145-2d12bf292ff3"
        Me.lblSelLogo.Location = New System.Drawing.Point(7, SECN_3D_POINT_LOADS)
        Me.lblSelLogo.Name = "lblSelLogo"
        Me.lblSelLogo.Size = New System.Drawing.Size(SECN_PLATE_RESULTS, SECN_SLABS)
        Me.lblSelLogo.TabIndex = 1
        Me.lblSelLogo.Text = "Select report logo"
        '
        'txtReportLogo
        '
        Me.txtReportLogo.BackColor = System.Drawing.SystemColors.Control
        Me.txtReportLogo.Id = "32ca44df-6035-48f0-9fc8-82e9b157736f"
        Me.txtReportLogo.Location = New System.Drawing.Point(7, SECN_SURCHARGE_TABLES)
        Me.txtReportLogo.Name = "txtReportLogo"
        Me.txtReportLogo.ReadOnly = True
        Me.txtReportLogo.Size = New System.Drawing.Size(242, SECN_AREA_LOADS)
        Me.txtReportLogo.TabIndex = 0
        Me.txtReportLogo.TextEditorWidth = 236
        '
        'advBldDetails
        '
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me.advBldDetails, Nothing)
        Me.advBldDetails.Controls.Add(Me.chkBldWallDetails)
        Me.advBldDetails.Controls.Add(Me.chkBldFootingDetails)
        Me.advBldDetails.Controls.Add(Me.chkBldColumnDetails)
        Me.advBldDetails.Controls.Add(Me.chkBldFloorDetails)
        Me.advBldDetails.Controls.Add(Me.chkBldGeneralWallDetails)
        Me.advBldDetails.ForeColor = System.Drawing.Color.FromArgb(SECN_AREA_LOADS, SECN_SEISMIC, CType(CType(139, Byte), Integer))
        Me.advBldDetails.Location = New System.Drawing.Point(715, SECN_UPLIFT_FS)
        Me.advBldDetails.Name = "advBldDetails"
        Me.advBldDetails.Size = New System.Drawing.Size(256, 186)
        Me.advBldDetails.TabIndex = SECN_PROJECT_INFORMATION
        Me.advBldDetails.TabStop = False
        Me.advBldDetails.Text = "Advanced Settings - Building Details"
        Me.advBldDetails.Visible = False
        '
        'chkBldWallDetails
        '
        Me.chkBldWallDetails.Id = "ace5a9b7-099b-4834-97d2-f63e64c6b6b6"
        Me.chkBldWallDetails.Location = New System.Drawing.Point(7, SEC_COUNT)
        Me.chkBldWallDetails.Name = "chkBldWallDetails"
        Me.chkBldWallDetails.Size = New System.Drawing.Size(235, SECN_RAKERS)
        Me.chkBldWallDetails.TabIndex = 4
        Me.chkBldWallDetails.Text = "Show wall details"
        '
        'chkBldFootingDetails
        '
        Me.chkBldFootingDetails.Id = "e57741e3-23ef-4262-8b59-b69381cb6744"
        Me.chkBldFootingDetails.Location = New System.Drawing.Point(7, SECN_STAGE_SKETCH_SETTLEMENT_ANALYSIS)
        Me.chkBldFootingDetails.Name = "chkBldFootingDetails"
        Me.chkBldFootingDetails.Size = New System.Drawing.Size(235, SECN_RAKERS)
        Me.chkBldFootingDetails.TabIndex = 3
        Me.chkBldFootingDetails.Text = "Show footing details"
        '
        'chkBldColumnDetails
        '
        Me.chkBldColumnDetails.Id = "a345b0bf-1b7d-47c7-bb77-949be2584643"
        Me.chkBldColumnDetails.Location = New System.Drawing.Point(7, SECN_BASICS_AND_UNITS)
        Me.chkBldColumnDetails.Name = "chkBldColumnDetails"
        Me.chkBldColumnDetails.Size = New System.Drawing.Size(235, SECN_RAKERS)
        Me.chkBldColumnDetails.TabIndex = 2
        Me.chkBldColumnDetails.Text = "Show column details"
        '
        'chkBldFloorDetails
        '
        Me.chkBldFloorDetails.Id = "71b03103-3f1c-470a-9307-c1cb0dd90b57"
        Me.chkBldFloorDetails.Location = New System.Drawing.Point(7, SEC2_FLOWNETS_CONTOURS)
        Me.chkBldFloorDetails.Name = "chkBldFloorDetails"
        Me.chkBldFloorDetails.Size = New System.Drawing.Size(235, SECN_RAKERS)
        Me.chkBldFloorDetails.TabIndex = 1
        Me.chkBldFloorDetails.Text = "Show floor details"
        '
        'chkBldGeneralWallDetails
        '
        Me.chkBldGeneralWallDetails.Checked = True
        Me.chkBldGeneralWallDetails.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBldGeneralWallDetails.Id = "a4dff293-803c-4f38-a7c8-84aef0e82946"
        Me.chkBldGeneralWallDetails.Location = New System.Drawing.Point(7, SECN_3D_POINT_LOADS)
        Me.chkBldGeneralWallDetails.Name = "chkBldGeneralWallDetails"
        Me.chkBldGeneralWallDetails.Size = New System.Drawing.Size(235, SECN_RAKERS)
        Me.chkBldGeneralWallDetails.TabIndex = 0
        Me.chkBldGeneralWallDetails.Text = "Show general wall details"
        '
        'tplSaveAs
        '
        Me.tplSaveAs.Id = "097ba9ea-c1fe-47eb-8a68-7ed67f783566"
        Me.tplSaveAs.Location = New System.Drawing.Point(449, 379)
        Me.tplSaveAs.Name = "tplSaveAs"
        Me.tplSaveAs.Size = New System.Drawing.Size(SECN_DETAILED_CALCULATIONS, SECN_PROJECT_INFORMATION)
        Me.tplSaveAs.TabIndex = 10
        Me.tplSaveAs.Text = "Save As"
        '
        'lblTemplate
        '
        Me.lblTemplate.BackColor = System.Drawing.SystemColors.Control
        Me.lblTemplate.Id = "77dee66a-aaba-4585-a877-ccec112d09f6"
        Me.lblTemplate.Location = New System.Drawing.Point(278, 350)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.ReadOnly = True
        Me.lblTemplate.Size = New System.Drawing.Size(256, SECN_AREA_LOADS)
        Me.lblTemplate.TabIndex = SECN_RAKERS
        Me.lblTemplate.TextEditorWidth = 250
        '
        'lblInclude
        '
        Me.lblInclude.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInclude.Id = "7073c0e0-de0a-46f5-a7e6-a58b5a342979"
        Me.lblInclude.Location = New System.Drawing.Point(7, 3)
        Me.lblInclude.Name = "lblInclude"
        Me.lblInclude.Size = New System.Drawing.Size(188, SECN_SLABS)
        Me.lblInclude.TabIndex = SECN_FOOTINGS
        Me.lblInclude.Text = "Included Design Sections-Stages"
        '
        'lblAvailable
        '
        Me.lblAvailable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAvailable.Id = "5dcb5375-f32a-4af5-9fa4-a54d53f4cb96"
        Me.lblAvailable.Location = New System.Drawing.Point(278, 3)
        Me.lblAvailable.Name = "lblAvailable"
        Me.lblAvailable.Size = New System.Drawing.Size(157, SECN_SLABS)
        Me.lblAvailable.TabIndex = SECN_VEHICLES
        Me.lblAvailable.Text = "Available Report Sections"
        '
        'lblFormat
        '
        Me.lblFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormat.Id = "26caf9a0-7030-4887-8be3-7c4861302d0a"
        Me.lblFormat.Location = New System.Drawing.Point(582, 3)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(157, SECN_SLABS)
        Me.lblFormat.TabIndex = SECN_3D_POINT_LOADS
        Me.lblFormat.Text = "Report Format"
        '
        'lblTplFile
        '
        Me.lblTplFile.Id = "9ff73077-9f57-4cfb-9fdb-eeeb1047824e"
        Me.lblTplFile.Location = New System.Drawing.Point(278, 336)
        Me.lblTplFile.Name = "lblTplFile"
        Me.lblTplFile.Size = New System.Drawing.Size(157, SECN_SLABS)
        Me.lblTplFile.TabIndex = SECN_AREA_LOADS
        Me.lblTplFile.Text = "Template file name"
        '
        'repQuick
        '
        Me.repQuick.Id = "d4c7fcf6-f27d-4ed0-b794-3a38cdf5a57a"
        Me.repQuick.Location = New System.Drawing.Point(SECN_GENERAL_ASSUMPTIONS, SECN_PILECAP_REINFORCEMENT_COMPLETE_RESULTS)
        Me.repQuick.Name = "repQuick"
        Me.repQuick.Popup = Me.PopupMenu1
        Me.repQuick.Size = New System.Drawing.Size(SEC_COUNT, SECN_3D_POINT_LOADS)
        Me.repQuick.TabIndex = 1
        Me.repQuick.Text = "Quick Summary"
        Me.repQuick.Visible = False
        '
        'PopupMenu1
        '
        Me.PopupMenu1.Items.AddRange(New System.Windows.Forms.Control() {Me.repQuick1, Me.repQuick2, Me.repQuick3})
        Me.PopupMenu1.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomLeft
        Me.PopupMenu1.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'repQuick1
        '
        Me.repQuick1.Id = "f15f5dbf-7966-456e-99fd-8e9c36d8eb62"
        Me.repQuick1.Location = New System.Drawing.Point(2, 2)
        Me.repQuick1.Name = "repQuick1"
        Me.repQuick1.Size = New System.Drawing.Size(180, SECN_PROJECT_INFORMATION)
        Me.repQuick1.TabIndex = 3
        Me.repQuick1.Text = "Current Design Section"
        '
        'repQuick2
        '
        Me.repQuick2.Id = "47598bf0-b9e2-4951-bbea-d8b5915869dd"
        Me.repQuick2.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.repQuick2.Name = "repQuick2"
        Me.repQuick2.Size = New System.Drawing.Size(180, SECN_PROJECT_INFORMATION)
        Me.repQuick2.TabIndex = 4
        Me.repQuick2.Text = "All Design Sections"
        '
        'repQuick3
        '
        Me.repQuick3.Id = "31e81c9a-5e71-498d-bda3-de6f8fd0b960"
        Me.repQuick3.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.repQuick3.Name = "repQuick3"
        Me.repQuick3.Size = New System.Drawing.Size(180, SECN_PROJECT_INFORMATION)
        Me.repQuick3.TabIndex = 5
        Me.repQuick3.Text = "Current Stage"
        '
        'repTemplate
        '
        Me.repTemplate.Id = "605509ea-57f3-4cd9-9724-9289d9fdec30"
        Me.repTemplate.Location = New System.Drawing.Point(164, SECN_PILECAP_REINFORCEMENT_COMPLETE_RESULTS)
        Me.repTemplate.Name = "repTemplate"
        Me.repTemplate.Popup = Me.PopupMenu2
        Me.repTemplate.Size = New System.Drawing.Size(SEC_COUNT, SECN_3D_POINT_LOADS)
        Me.repTemplate.TabIndex = 1
        Me.repTemplate.Text = "Template Report"
        Me.repTemplate.Visible = False
        '
        'PopupMenu2
        '
        Me.PopupMenu2.Items.AddRange(New System.Windows.Forms.Control() {Me.repTemplate1, Me.repTemplate2, Me.repTemplate3})
        Me.PopupMenu2.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomLeft
        Me.PopupMenu2.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'repTemplate1
        '
        Me.repTemplate1.Id = "d4c9493f-5816-4200-bc40-2b5eca8f1402"
        Me.repTemplate1.Location = New System.Drawing.Point(2, 2)
        Me.repTemplate1.Name = "repTemplate1"
        Me.repTemplate1.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repTemplate1.TabIndex = 3
        Me.repTemplate1.Text = "Current Design Section"
        '
        'repTemplate2
        '
        Me.repTemplate2.Id = "649427e1-0b73-4fb6-87d0-53177ece7a30"
        Me.repTemplate2.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.repTemplate2.Name = "repTemplate2"
        Me.repTemplate2.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repTemplate2.TabIndex = 4
        Me.repTemplate2.Text = "Selected Design Sections"
        '
        'repTemplate3
        '
        Me.repTemplate3.Id = "b17c1746-c607-43a7-aaa0-84b87e38479e"
        Me.repTemplate3.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.repTemplate3.Name = "repTemplate3"
        Me.repTemplate3.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repTemplate3.TabIndex = 5
        Me.repTemplate3.Text = "All Design Sections"
        '
        'repQuickSelStage
        '
        Me.repQuickSelStage.Id = "9bd592b2-964d-484c-ba3b-8905baf9e4ae"
        Me.repQuickSelStage.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.repQuickSelStage.Name = "repQuickSelStage"
        Me.repQuickSelStage.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repQuickSelStage.TabIndex = 6
        Me.repQuickSelStage.Text = "Selected Stages"
        '
        'repQuickCurStage
        '
        Me.repQuickCurStage.Id = "a78ee277-41af-4661-a9bd-4c23bf04942e"
        Me.repQuickCurStage.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.repQuickCurStage.Name = "repQuickCurStage"
        Me.repQuickCurStage.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repQuickCurStage.TabIndex = 5
        Me.repQuickCurStage.Text = "Current Stage"
        '
        'repDefault
        '
        Me.repDefault.Id = "ff56fb9d-0f04-4ced-b2af-a5c814463e8c"
        Me.repDefault.Location = New System.Drawing.Point(SECN_GENERAL_ASSUMPTIONS, 118)
        Me.repDefault.Name = "repDefault"
        Me.repDefault.Popup = Me.PopupMenu3
        Me.repDefault.Size = New System.Drawing.Size(128, SECN_3D_POINT_LOADS)
        Me.repDefault.TabIndex = 1
        Me.repDefault.Text = "Default Report"
        Me.repDefault.Visible = False
        '
        'PopupMenu3
        '
        Me.PopupMenu3.Items.AddRange(New System.Windows.Forms.Control() {Me.repDefault1, Me.repDefault2, Me.repDefault3})
        Me.PopupMenu3.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomLeft
        Me.PopupMenu3.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'repDefault1
        '
        Me.repDefault1.Id = "e764d89e-2e6a-43bb-8e90-a4bfaeba987a"
        Me.repDefault1.Location = New System.Drawing.Point(2, 2)
        Me.repDefault1.Name = "repDefault1"
        Me.repDefault1.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repDefault1.TabIndex = 3
        Me.repDefault1.Text = "Current Design Section"
        '
        'repDefault2
        '
        Me.repDefault2.Id = "59d7e11c-f034-4b5d-892d-3e119da97337"
        Me.repDefault2.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.repDefault2.Name = "repDefault2"
        Me.repDefault2.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repDefault2.TabIndex = 4
        Me.repDefault2.Text = "Selected Design Sections"
        '
        'repDefault3
        '
        Me.repDefault3.Id = "9e3df73c-b25b-41cb-9a48-1778ef28eddc"
        Me.repDefault3.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.repDefault3.Name = "repDefault3"
        Me.repDefault3.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repDefault3.TabIndex = 5
        Me.repDefault3.Text = "All Design Sections"
        '
        'repComplete
        '
        Me.repComplete.Id = "4404d7e6-48e2-49bb-b910-b25e3cdb50c5"
        Me.repComplete.Location = New System.Drawing.Point(192, 118)
        Me.repComplete.Name = "repComplete"
        Me.repComplete.Popup = Me.PopupMenu4
        Me.repComplete.Size = New System.Drawing.Size(128, SECN_3D_POINT_LOADS)
        Me.repComplete.TabIndex = 1
        Me.repComplete.Text = "Complete Report"
        Me.repComplete.Visible = False
        '
        'PopupMenu4
        '
        Me.PopupMenu4.Items.AddRange(New System.Windows.Forms.Control() {Me.repComplete1, Me.repComplete2, Me.repComplete3})
        Me.PopupMenu4.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomLeft
        Me.PopupMenu4.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'repComplete1
        '
        Me.repComplete1.Id = "10d53795-2cde-47d0-8593-c25a8bcf701b"
        Me.repComplete1.Location = New System.Drawing.Point(2, 2)
        Me.repComplete1.Name = "repComplete1"
        Me.repComplete1.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repComplete1.TabIndex = 3
        Me.repComplete1.Text = "Current Design Section"
        '
        'repComplete2
        '
        Me.repComplete2.Id = "72bd4a72-5fe6-4d1f-b9ab-37444ce443ec"
        Me.repComplete2.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.repComplete2.Name = "repComplete2"
        Me.repComplete2.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repComplete2.TabIndex = 4
        Me.repComplete2.Text = "Selected Design Sections"
        '
        'repComplete3
        '
        Me.repComplete3.Id = "763de359-7514-4ea1-a1f1-62fae70bdcf8"
        Me.repComplete3.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.repComplete3.Name = "repComplete3"
        Me.repComplete3.Size = New System.Drawing.Size(189, SECN_PROJECT_INFORMATION)
        Me.repComplete3.TabIndex = 5
        Me.repComplete3.Text = "All Design Sections"
        '
        'repExport
        '
        Me.repExport.Id = "c48f3dbe-c3e8-4156-bf64-14ac6365a092"
        Me.repExport.Location = New System.Drawing.Point(264, SECN_PILECAP_REINFORCEMENT_COMPLETE_RESULTS)
        Me.repExport.Name = "repExport"
        Me.repExport.Popup = Me.PopupMenu5
        Me.repExport.Size = New System.Drawing.Size(SECN_CONSTRUCTION_TEAM_DATA, SECN_3D_POINT_LOADS)
        Me.repExport.TabIndex = 1
        Me.repExport.Text = "Export"
        Me.repExport.Visible = False
        '
        'PopupMenu5
        '
        Me.PopupMenu5.Items.AddRange(New System.Windows.Forms.Control() {Me.repExport1, Me.repExport2})
        Me.PopupMenu5.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomLeft
        Me.PopupMenu5.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'repExport1
        '
        Me.repExport1.Id = "2f170f13-0709-4902-a07d-e2da1022c4bd"
        Me.repExport1.Location = New System.Drawing.Point(2, 2)
        Me.repExport1.Name = "repExport1"
        Me.repExport1.Size = New System.Drawing.Size(147, SECN_PROJECT_INFORMATION)
        Me.repExport1.TabIndex = 3
        Me.repExport1.Text = "PDF Document"
        '
        'repExport2
        '
        Me.repExport2.Id = "b6eb572f-b9be-4065-9672-e03abbc73c2c"
        Me.repExport2.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.repExport2.Name = "repExport2"
        Me.repExport2.Size = New System.Drawing.Size(147, SECN_PROJECT_INFORMATION)
        Me.repExport2.TabIndex = 4
        Me.repExport2.Text = "Word Document"
        '
        'brep1
        '
        Me.brep1.Id = "a764ea93-6aaa-4771-b124-bfa2b4396614"
        Me.brep1.Location = New System.Drawing.Point(266, 326)
        Me.brep1.Name = "brep1"
        Me.brep1.Popup = Me.PopupMenu6
        Me.brep1.Size = New System.Drawing.Size(128, SECN_PROJECT_INFORMATION)
        Me.brep1.TabIndex = 1
        Me.brep1.Text = "Quick Summary"
        Me.brep1.Visible = False
        '
        'PopupMenu6
        '
        Me.PopupMenu6.Items.AddRange(New System.Windows.Forms.Control() {Me.brep11, Me.brep12, Me.brep13})
        Me.PopupMenu6.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomLeft
        Me.PopupMenu6.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'brep11
        '
        Me.brep11.Id = "83aa37e7-0c1d-4447-924b-ff2afdf38fb5"
        Me.brep11.Location = New System.Drawing.Point(2, 2)
        Me.brep11.Name = "brep11"
        Me.brep11.Popup = Me.PopupMenu7
        Me.brep11.Size = New System.Drawing.Size(180, SECN_PROJECT_INFORMATION)
        Me.brep11.TabIndex = 3
        Me.brep11.Text = "Current Design Section"
        Me.brep11.TogglePopupByClickWhenOpen = False
        '
        'PopupMenu7
        '
        Me.PopupMenu7.Items.AddRange(New System.Windows.Forms.Control() {Me.brep111, Me.brep112, Me.brep113})
        Me.PopupMenu7.PlacementMode = Elegant.Ui.PopupPlacementMode.RightLeft
        Me.PopupMenu7.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'brep111
        '
        Me.brep111.Id = "efa9d9a1-f59f-43d5-b07f-63963da59284"
        Me.brep111.Location = New System.Drawing.Point(2, 2)
        Me.brep111.Name = "brep111"
        Me.brep111.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep111.TabIndex = 3
        Me.brep111.Text = "Preview"
        '
        'brep112
        '
        Me.brep112.Id = "03df5218-3471-4cd3-9baa-cca7a0020208"
        Me.brep112.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.brep112.Name = "brep112"
        Me.brep112.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep112.TabIndex = 4
        Me.brep112.Text = "Export PDF"
        '
        'brep113
        '
        Me.brep113.Id = "9c235cec-84ad-4b89-8f4a-03d9b8ee4039"
        Me.brep113.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.brep113.Name = "brep113"
        Me.brep113.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep113.TabIndex = 5
        Me.brep113.Text = "Export Word"
        '
        'brep12
        '
        Me.brep12.Id = "b0ad6758-a7a5-4452-843d-8a3e970fd042"
        Me.brep12.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.brep12.Name = "brep12"
        Me.brep12.Popup = Me.PopupMenu8
        Me.brep12.Size = New System.Drawing.Size(180, SECN_PROJECT_INFORMATION)
        Me.brep12.TabIndex = 4
        Me.brep12.Text = "All Design Sections"
        Me.brep12.TogglePopupByClickWhenOpen = False
        '
        'PopupMenu8
        '
        Me.PopupMenu8.Items.AddRange(New System.Windows.Forms.Control() {Me.brep121, Me.brep122, Me.brep123})
        Me.PopupMenu8.PlacementMode = Elegant.Ui.PopupPlacementMode.RightLeft
        Me.PopupMenu8.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'brep121
        '
        Me.brep121.Id = "c5a3f19d-85e8-46f2-8170-6e43670043d5"
        Me.brep121.Location = New System.Drawing.Point(2, 2)
        Me.brep121.Name = "brep121"
        Me.brep121.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep121.TabIndex = 3
        Me.brep121.Text = "Preview"
        '
        'brep122
        '
        Me.brep122.Id = "b04c0c2c-3d6e-4e73-a788-5125b0b1cff0"
        Me.brep122.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.brep122.Name = "brep122"
        Me.brep122.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep122.TabIndex = 4
        Me.brep122.Text = "Export PDF"
        '
        'brep123
        '
        Me.brep123.Id = "e9a8abb5-a064-4859-866d-facf036c1476"
        Me.brep123.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.brep123.Name = "brep123"
        Me.brep123.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep123.TabIndex = 5
        Me.brep123.Text = "Export Word"
        '
        'brep13
        '
        Me.brep13.Id = "a2d40931-7e7b-46de-9f61-49fbd9824ad7"
        Me.brep13.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.brep13.Name = "brep13"
        Me.brep13.Popup = Me.PopupMenu9
        Me.brep13.Size = New System.Drawing.Size(180, SECN_PROJECT_INFORMATION)
        Me.brep13.TabIndex = 5
        Me.brep13.Text = "Current Screen"
        Me.brep13.TogglePopupByClickWhenOpen = False
        '
        'PopupMenu9
        '
        Me.PopupMenu9.Items.AddRange(New System.Windows.Forms.Control() {Me.brep131, Me.brep132, Me.brep133})
        Me.PopupMenu9.PlacementMode = Elegant.Ui.PopupPlacementMode.RightLeft
        Me.PopupMenu9.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'brep131
        '
        Me.brep131.Id = "1c47ef56-f996-44f9-b230-b26dac17864a"
        Me.brep131.Location = New System.Drawing.Point(2, 2)
        Me.brep131.Name = "brep131"
        Me.brep131.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep131.TabIndex = 3
        Me.brep131.Text = "Preview"
        '
        'brep132
        '
        Me.brep132.Id = "6581f709-272f-4ac3-a06e-bb78d95a94df"
        Me.brep132.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.brep132.Name = "brep132"
        Me.brep132.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep132.TabIndex = 4
        Me.brep132.Text = "Export PDF"
        '
        'brep133
        '
        Me.brep133.Id = "77136c2d-983d-4591-95a5-9933a289bd06"
        Me.brep133.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.brep133.Name = "brep133"
        Me.brep133.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep133.TabIndex = 5
        Me.brep133.Text = "Export Word"
        '
        'brep2
        '
        Me.brep2.Id = "26755502-4a9f-4d25-b91a-b54c17ec7a64"
        Me.brep2.Location = New System.Drawing.Point(266, 348)
        Me.brep2.Name = "brep2"
        Me.brep2.Popup = Me.PopupMenu10
        Me.brep2.Size = New System.Drawing.Size(128, SECN_PROJECT_INFORMATION)
        Me.brep2.TabIndex = 1
        Me.brep2.Text = "Template Report"
        Me.brep2.Visible = False
        '
        'PopupMenu10
        '
        Me.PopupMenu10.Items.AddRange(New System.Windows.Forms.Control() {Me.brep21, Me.brep22, Me.brep23})
        Me.PopupMenu10.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomLeft
        Me.PopupMenu10.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'brep21
        '
        Me.brep21.Id = "8ac592bb-0f2c-447c-a12e-2d4c5ce7b594"
        Me.brep21.Location = New System.Drawing.Point(2, 2)
        Me.brep21.Name = "brep21"
        Me.brep21.Popup = Me.PopupMenu11
        Me.brep21.Size = New System.Drawing.Size(191, SECN_PROJECT_INFORMATION)
        Me.brep21.TabIndex = 3
        Me.brep21.Text = "Current Design Section"
        Me.brep21.TogglePopupByClickWhenOpen = False
        '
        'PopupMenu11
        '
        Me.PopupMenu11.Items.AddRange(New System.Windows.Forms.Control() {Me.brep211, Me.brep212, Me.brep213})
        Me.PopupMenu11.PlacementMode = Elegant.Ui.PopupPlacementMode.RightLeft
        Me.PopupMenu11.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'brep211
        '
        Me.brep211.Id = "5b6c2cf2-4f34-4ef5-947a-777a55a348dc"
        Me.brep211.Location = New System.Drawing.Point(2, 2)
        Me.brep211.Name = "brep211"
        Me.brep211.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep211.TabIndex = 3
        Me.brep211.Text = "Preview"
        '
        'brep212
        '
        Me.brep212.Id = "91278cb2-d2d1-4a1e-b3e1-a7a77aa7de69"
        Me.brep212.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.brep212.Name = "brep212"
        Me.brep212.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep212.TabIndex = 4
        Me.brep212.Text = "Export PDF"
        '
        'brep213
        '
        Me.brep213.Id = "55041be6-c05c-48a1-96cd-e88436a2ac8a"
        Me.brep213.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.brep213.Name = "brep213"
        Me.brep213.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep213.TabIndex = 5
        Me.brep213.Text = "Export Word"
        '
        'brep22
        '
        Me.brep22.Id = "f5aed7f2-271c-4a59-95ff-ee8b2c80cf92"
        Me.brep22.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.brep22.Name = "brep22"
        Me.brep22.Popup = Me.PopupMenu12
        Me.brep22.Size = New System.Drawing.Size(191, SECN_PROJECT_INFORMATION)
        Me.brep22.TabIndex = 4
        Me.brep22.Text = "Checked Design Sections"
        Me.brep22.TogglePopupByClickWhenOpen = False
        '
        'PopupMenu12
        '
        Me.PopupMenu12.Items.AddRange(New System.Windows.Forms.Control() {Me.brep221b, Me.brep222b, Me.brep223b})
        Me.PopupMenu12.PlacementMode = Elegant.Ui.PopupPlacementMode.RightLeft
        Me.PopupMenu12.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'brep221b
        '
        Me.brep221b.Id = "4ceb3c46-e144-4f37-9736-0f948f0969e7"
        Me.brep221b.Location = New System.Drawing.Point(2, 2)
        Me.brep221b.Name = "brep221b"
        Me.brep221b.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep221b.TabIndex = 3
        Me.brep221b.Text = "Preview"
        '
        'brep222b
        '
        Me.brep222b.Id = "a5c016e3-a6b6-4c3d-ae22-2ae2396221f5"
        Me.brep222b.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.brep222b.Name = "brep222b"
        Me.brep222b.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep222b.TabIndex = 4
        Me.brep222b.Text = "Export PDF"
        '
        'brep223b
        '
        Me.brep223b.Id = "664e07bc-ada2-4533-b041-cca075b00311"
        Me.brep223b.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.brep223b.Name = "brep223b"
        Me.brep223b.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep223b.TabIndex = 5
        Me.brep223b.Text = "Export Word"
        '
        'brep23
        '
        Me.brep23.Id = "95e3833f-9532-4396-9f06-42f98e16baf7"
        Me.brep23.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.brep23.Name = "brep23"
        Me.brep23.Popup = Me.PopupMenu13
        Me.brep23.Size = New System.Drawing.Size(191, SECN_PROJECT_INFORMATION)
        Me.brep23.TabIndex = 5
        Me.brep23.Text = "All Design Sections"
        Me.brep23.TogglePopupByClickWhenOpen = False
        '
        'PopupMenu13
        '
        Me.PopupMenu13.Items.AddRange(New System.Windows.Forms.Control() {Me.brep231, Me.brep232, Me.brep233})
        Me.PopupMenu13.PlacementMode = Elegant.Ui.PopupPlacementMode.RightLeft
        Me.PopupMenu13.Size = New System.Drawing.Size(SEC_COUNT, SEC_COUNT)
        '
        'brep231
        '
        Me.brep231.Id = "1dc15273-f185-471f-8527-1857a05d3b96"
        Me.brep231.Location = New System.Drawing.Point(2, 2)
        Me.brep231.Name = "brep231"
        Me.brep231.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep231.TabIndex = 3
        Me.brep231.Text = "Preview"
        '
        'brep232
        '
        Me.brep232.Id = "4cbe72e0-1b75-48b1-9df7-ff361f28eec0"
        Me.brep232.Location = New System.Drawing.Point(2, SECN_STAGE_SKETCH)
        Me.brep232.Name = "brep232"
        Me.brep232.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep232.TabIndex = 4
        Me.brep232.Text = "Export PDF"
        '
        'brep233
        '
        Me.brep233.Id = "6b6e1085-ac43-48fa-a01a-0b3d483679dc"
        Me.brep233.Location = New System.Drawing.Point(2, SECN_SLOPE_STABILITY_ASSUMPTIONS)
        Me.brep233.Name = "brep233"
        Me.brep233.Size = New System.Drawing.Size(138, SECN_PROJECT_INFORMATION)
        Me.brep233.TabIndex = 5
        Me.brep233.Text = "Export Word"
        '
        'btnSelAll
        '
        Me.btnSelAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelAll.Id = "826c67dd-5fb3-4eff-b391-20e253842d3a"
        Me.btnSelAll.Location = New System.Drawing.Point(7, 190)
        Me.btnSelAll.Name = "btnSelAll"
        Me.btnSelAll.Size = New System.Drawing.Size(127, SECN_PROJECT_INFORMATION)
        Me.btnSelAll.TabIndex = SECN_WALL_PROPERTIES
        Me.btnSelAll.Text = "Select All"
        '
        'btnSelNot
        '
        Me.btnSelNot.Id = "604411b5-715b-444c-b9c1-0373758317fd"
        Me.btnSelNot.Location = New System.Drawing.Point(135, 190)
        Me.btnSelNot.Name = "btnSelNot"
        Me.btnSelNot.Size = New System.Drawing.Size(128, SECN_PROJECT_INFORMATION)
        Me.btnSelNot.TabIndex = SECN_STAGE_SKETCH
        Me.btnSelNot.Text = "Unselect All"
        '
        'btnErase
        '
        Me.btnErase.Id = "bb03231d-a734-4368-a2a7-7196e939dd98"
        Me.btnErase.Location = New System.Drawing.Point(753, 308)
        Me.btnErase.Name = "btnErase"
        Me.btnErase.Size = New System.Drawing.Size(SECN_DETAILED_CALCULATIONS, SECN_VEHICLES)
        Me.btnErase.TabIndex = SECN_STAGE_ASSUMPTIONS
        Me.btnErase.Text = "Erase"
        '
        'btnSelAllV
        '
        Me.btnSelAllV.Id = "2ee3771c-6b1e-4170-9a25-392c1dae0d4e"
        Me.btnSelAllV.Location = New System.Drawing.Point(582, 308)
        Me.btnSelAllV.Name = "btnSelAllV"
        Me.btnSelAllV.Size = New System.Drawing.Size(SECN_DETAILED_CALCULATIONS, SECN_VEHICLES)
        Me.btnSelAllV.TabIndex = SECN_SUPPORT_PROPERTIES
        Me.btnSelAllV.Text = "Select All"
        '
        'btnSelNotV
        '
        Me.btnSelNotV.Id = "fa1d590c-03e8-4741-b3cc-408bf62880b4"
        Me.btnSelNotV.Location = New System.Drawing.Point(667, 308)
        Me.btnSelNotV.Name = "btnSelNotV"
        Me.btnSelNotV.Size = New System.Drawing.Size(SECN_STAGE_LATERALRESULTS, SECN_VEHICLES)
        Me.btnSelNotV.TabIndex = SECN_QUICK_SUMMARY
        Me.btnSelNotV.Text = "Unselect All"
        '
        'brep221
        '
        Me.brep221.Id = "c51fafdb-0172-4990-8290-eaeeb5712c4f"
        Me.brep221.Location = New System.Drawing.Point(582, 379)
        Me.brep221.Name = "brep221"
        Me.brep221.Size = New System.Drawing.Size(SECN_DETAILED_CALCULATIONS, SECN_PROJECT_INFORMATION)
        Me.brep221.TabIndex = SECN_TOE_STABILITY
        Me.brep221.Text = "Preview"
        '
        'brep222
        '
        Me.brep222.Id = "98f54555-1e83-46f6-ace1-b93b7b43098e"
        Me.brep222.Location = New System.Drawing.Point(667, 379)
        Me.brep222.Name = "brep222"
        Me.brep222.Size = New System.Drawing.Size(SECN_STAGE_LATERALRESULTS, SECN_PROJECT_INFORMATION)
        Me.brep222.TabIndex = SECN_DETAIL_TABLES
        Me.brep222.Text = "Export PDF"
        '
        'brep223
        '
        Me.brep223.Id = "56f330e1-4746-44e2-b92f-8b054a946a81"
        Me.brep223.Location = New System.Drawing.Point(753, 379)
        Me.brep223.Name = "brep223"
        Me.brep223.Size = New System.Drawing.Size(SECN_DETAILED_CALCULATIONS, SECN_PROJECT_INFORMATION)
        Me.brep223.TabIndex = SECN_STAGE_GRAPHS
        Me.brep223.Text = "Export Word"
        '
        'BTN_Drag
        '
        Me.BTN_Drag.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_Drag.Id = "98683ed2-d030-4f88-9c2d-c5ef4c4d0604"
        Me.BTN_Drag.Location = New System.Drawing.Point(537, 167)
        Me.BTN_Drag.Name = "BTN_Drag"
        Me.BTN_Drag.Size = New System.Drawing.Size(SECN_WATER_HEAD_SHADING, SECN_GENERAL_ASSUMPTIONS)
        Me.BTN_Drag.TabIndex = SEC2_LOADS_AND_CONDITIONS
        Me.BTN_Drag.Text = "-> Drag and drop"
        Me.BTN_Drag.WordWrap = True
        '
        'FRM_Reports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(843, 411)
        Me.ContextMenuExtenderProvider1.SetContextPopupMenu(Me, Nothing)
        Me.Controls.Add(Me.advProjectInfo)
        Me.Controls.Add(Me.BTN_Drag)
        Me.Controls.Add(Me.advStageGraphs)
        Me.Controls.Add(Me.brep223)
        Me.Controls.Add(Me.brep222)
        Me.Controls.Add(Me.brep221)
        Me.Controls.Add(Me.btnSelNotV)
        Me.Controls.Add(Me.btnSelAllV)
        Me.Controls.Add(Me.btnErase)
        Me.Controls.Add(Me.btnSelNot)
        Me.Controls.Add(Me.btnSelAll)
        Me.Controls.Add(Me.advBldDetails)
        Me.Controls.Add(Me.brep2)
        Me.Controls.Add(Me.brep1)
        Me.Controls.Add(Me.repExport)
        Me.Controls.Add(Me.repComplete)
        Me.Controls.Add(Me.repDefault)
        Me.Controls.Add(Me.repTemplate)
        Me.Controls.Add(Me.repQuick)
        Me.Controls.Add(Me.lblTplFile)
        Me.Controls.Add(Me.lblFormat)
        Me.Controls.Add(Me.lblAvailable)
        Me.Controls.Add(Me.advDefault)
        Me.Controls.Add(Me.lblInclude)
        Me.Controls.Add(Me.lblTemplate)
        Me.Controls.Add(Me.tplSaveAs)
        Me.Controls.Add(Me.tplLoad)
        Me.Controls.Add(Me.tplSave)
        Me.Controls.Add(Me.advDetailTables)
        Me.Controls.Add(Me.templateView)
        Me.Controls.Add(Me.reportTree)
        Me.Controls.Add(Me.modelTree)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Reports"
        Me.ShowInTaskbar = False
        Me.Text = "Report Manager"
        Me.advDetailTables.ResumeLayout(False)
        Me.advDetailTables.PerformLayout()
        CType(Me.numStep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.templateViewMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.advStageGraphs.ResumeLayout(False)
        Me.advStageGraphs.PerformLayout()
        Me.advDefault.ResumeLayout(False)
        Me.advProjectInfo.ResumeLayout(False)
        Me.advProjectInfo.PerformLayout()
        CType(Me.imgReportLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.advBldDetails.ResumeLayout(False)
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu13, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
