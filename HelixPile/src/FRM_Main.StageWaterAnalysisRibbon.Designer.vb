Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.BTN_IMPORT_LOADS_SAP.Name = "BTN_IMPORT_LOADS_SAP"
        Me.BTN_IMPORT_LOADS_SAP.Size = New System.Drawing.Size(243, 23)
        Me.BTN_IMPORT_LOADS_SAP.TabIndex = 3
        Me.BTN_IMPORT_LOADS_SAP.Text = "Import loads from SAP2000"
        Me.BTN_ImportSAP2000_TAB.Id = New System.Guid("98d0b645-c5dd-491b-98cf-add9a8e27cb2")
        Me.BTN_ImportSAP2000_TAB.Location = New System.Drawing.Point(2, 25)
        Me.BTN_ImportSAP2000_TAB.Name = "BTN_ImportSAP2000_TAB"
        Me.BTN_ImportSAP2000_TAB.Size = New System.Drawing.Size(243, 23)
        Me.BTN_ImportSAP2000_TAB.TabIndex = 5
        Me.BTN_ImportSAP2000_TAB.Text = "Import loads from SAP2000 tab file"
        '
        'BTN_IMPORT_LOADS_ETABS
        '
        Me.BTN_IMPORT_LOADS_ETABS.Id = New System.Guid("7eefed8e-9abd-47bb-87b9-95df0fa54249")
        Me.BTN_IMPORT_LOADS_ETABS.Location = New System.Drawing.Point(2, 48)
        Me.BTN_IMPORT_LOADS_ETABS.Name = "BTN_IMPORT_LOADS_ETABS"
        Me.BTN_IMPORT_LOADS_ETABS.Size = New System.Drawing.Size(243, 23)
        Me.BTN_IMPORT_LOADS_ETABS.TabIndex = 9
        Me.BTN_IMPORT_LOADS_ETABS.Text = "Import loads from ETABS 22"
        '
        'BTN_IMPORT_LOADS_ETABS_TAB
        '
        Me.BTN_IMPORT_LOADS_ETABS_TAB.Id = New System.Guid("009b13a5-1616-4447-b75b-9b48ecc3a007")
        Me.BTN_IMPORT_LOADS_ETABS_TAB.Location = New System.Drawing.Point(2, 71)
        Me.BTN_IMPORT_LOADS_ETABS_TAB.Name = "BTN_IMPORT_LOADS_ETABS_TAB"
        Me.BTN_IMPORT_LOADS_ETABS_TAB.Size = New System.Drawing.Size(243, 23)
        Me.BTN_IMPORT_LOADS_ETABS_TAB.TabIndex = 10
        Me.BTN_IMPORT_LOADS_ETABS_TAB.Text = "Import loads from ETABS tab file"
        '
        'BTN_IMPORT_LOADS_ROBOT
        '
        Me.BTN_IMPORT_LOADS_ROBOT.Id = New System.Guid("5fe41efd-e5df-4725-9a9f-cbd68d4c744e")
        Me.BTN_IMPORT_LOADS_ROBOT.Location = New System.Drawing.Point(2, 94)
        Me.BTN_IMPORT_LOADS_ROBOT.Name = "BTN_IMPORT_LOADS_ROBOT"
        Me.BTN_IMPORT_LOADS_ROBOT.Size = New System.Drawing.Size(243, 23)
        Me.BTN_IMPORT_LOADS_ROBOT.TabIndex = 12
        Me.BTN_IMPORT_LOADS_ROBOT.Text = "Import loads from Robot structural"
        '
        'BTN_ADD_NEW_LOADIMPORTER
        '
        Me.BTN_ADD_NEW_LOADIMPORTER.Id = New System.Guid("618bd673-4bff-4e3d-a393-c8bf0f5ad3cc")
        Me.BTN_ADD_NEW_LOADIMPORTER.Location = New System.Drawing.Point(2, 117)
        Me.BTN_ADD_NEW_LOADIMPORTER.Name = "BTN_ADD_NEW_LOADIMPORTER"
        Me.BTN_ADD_NEW_LOADIMPORTER.Size = New System.Drawing.Size(243, 23)
        Me.BTN_ADD_NEW_LOADIMPORTER.TabIndex = 7
        Me.BTN_ADD_NEW_LOADIMPORTER.Text = "Add new load importer"
        '
        'RibbonGroup30
        '
        Me.RibbonGroup30.Controls.Add(Me.RibbonDrop_DrainedMode)
        Me.RibbonGroup30.DialogLauncherButtonVisible = False
        Me.RibbonGroup30.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupInformativenessLevel.Expanded
        Me.RibbonGroup30.Location = New System.Drawing.Point(1020, 1)
        Me.RibbonGroup30.Name = "RibbonGroup30"
        Me.RibbonGroup30.Size = New System.Drawing.Size(51, 94)
        Me.RibbonGroup30.TabIndex = 12
        Me.RibbonGroup30.Text = "Clays"
        '
        'RibbonDrop_DrainedMode
        '
        Me.RibbonDrop_DrainedMode.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.RibbonDrop_DrainedMode.Id = New System.Guid("bd7200b4-79ec-4172-aabe-2d80e9fe5367")
        Me.RibbonDrop_DrainedMode.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.LargeImageWithText
        Me.RibbonDrop_DrainedMode.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RibbonDrop_DrainedMode.LargeImages.Images"), System.Drawing.Image))})
        Me.RibbonDrop_DrainedMode.Location = New System.Drawing.Point(4, 2)
        Me.RibbonDrop_DrainedMode.Name = "RibbonDrop_DrainedMode"
        Me.RibbonDrop_DrainedMode.Popup = Me.PopupMenu5
        Me.RibbonDrop_DrainedMode.ScreenTip.Caption = "Clay Behaviour"
        Me.RibbonDrop_DrainedMode.ScreenTip.Text = "Select how clays behave in this stage. Undrained behaviour is for short term (quic" &
    "k) loadings while drained is for long term conditions. Please refer to the theory" &
    " manual for important limitations."
        Me.RibbonDrop_DrainedMode.Size = New System.Drawing.Size(42, 72)
        Me.RibbonDrop_DrainedMode.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RibbonDrop_DrainedMode.SmallImages.Images"), System.Drawing.Image))})
        Me.RibbonDrop_DrainedMode.TabIndex = 2
        Me.RibbonDrop_DrainedMode.Tag = "Clays:"
        Me.RibbonDrop_DrainedMode.Text = "Clays:"
        '
        'PopupMenu5
        '
        Me.PopupMenu5.Items.AddRange(New System.Windows.Forms.Control() {Me.RBTM_Drained_Drained, Me.RBTM_Drained_Undrained, Me.RBTM_Drained_SelectUndrained, Me.Separator20C, Me.TOG_PERFORM_CONSOLIDATION, Me.BTN_EDIT_CONSOLIDATATION_DATES})
        Me.PopupMenu5.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu5.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu5.Size = New System.Drawing.Size(100, 100)
        '
        'RBTM_Drained_Drained
        '
        Me.RBTM_Drained_Drained.Id = New System.Guid("62d474b4-65b4-43a3-a6d8-b654027bb7d3")
        Me.RBTM_Drained_Drained.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_Drained_Drained.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTM_Drained_Drained.Location = New System.Drawing.Point(2, 2)
        Me.RBTM_Drained_Drained.Name = "RBTM_Drained_Drained"
        Me.RBTM_Drained_Drained.Size = New System.Drawing.Size(300, 27)
        Me.RBTM_Drained_Drained.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_Drained_Drained.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_Drained_Drained.TabIndex = 3
        Me.RBTM_Drained_Drained.Tag = "Drained"
        Me.RBTM_Drained_Drained.Text = "Drained conditions (c'-friction)"
        '
        'RBTM_Drained_Undrained
        '
        Me.RBTM_Drained_Undrained.Id = New System.Guid("30ff8192-e782-4b3a-bd4e-f8af0b0aefd9")
        Me.RBTM_Drained_Undrained.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_Drained_Undrained.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTM_Drained_Undrained.Location = New System.Drawing.Point(2, 29)
        Me.RBTM_Drained_Undrained.Name = "RBTM_Drained_Undrained"
        Me.RBTM_Drained_Undrained.Size = New System.Drawing.Size(300, 27)
        Me.RBTM_Drained_Undrained.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_Drained_Undrained.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_Drained_Undrained.TabIndex = 4
        Me.RBTM_Drained_Undrained.Text = "Undrained conditions (Su)"
        '
        'RBTM_Drained_SelectUndrained
        '
        Me.RBTM_Drained_SelectUndrained.Id = New System.Guid("e139bd07-aaf5-4fd1-aca9-686b42cb2ea1")
        Me.RBTM_Drained_SelectUndrained.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_Drained_SelectUndrained.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTM_Drained_SelectUndrained.Location = New System.Drawing.Point(2, 56)
        Me.RBTM_Drained_SelectUndrained.Name = "RBTM_Drained_SelectUndrained"
        Me.RBTM_Drained_SelectUndrained.Size = New System.Drawing.Size(300, 27)
        Me.RBTM_Drained_SelectUndrained.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_Drained_SelectUndrained.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_Drained_SelectUndrained.TabIndex = 5
        Me.RBTM_Drained_SelectUndrained.Text = "Default behavior (see soil dialog)"
        '
        'Separator20C
        '
        Me.Separator20C.Id = New System.Guid("2037d2f4-965a-42a6-8eee-8e02df2ce4c6")
        Me.Separator20C.InformativenessFixedLevel = Elegant.Ui.PopupMenuSeparatorInformativenessLevel.SeparatorWithText
        Me.Separator20C.Location = New System.Drawing.Point(2, 83)
        Me.Separator20C.Name = "Separator20C"
        Me.Separator20C.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator20C.Size = New System.Drawing.Size(300, 20)
        Me.Separator20C.TabIndex = 7
        Me.Separator20C.Text = "Consolidation Options (FEM)"
        '
        'TOG_PERFORM_CONSOLIDATION
        '
        Me.TOG_PERFORM_CONSOLIDATION.Id = New System.Guid("e6482297-c902-4653-8342-80934abfec67")
        Me.TOG_PERFORM_CONSOLIDATION.Location = New System.Drawing.Point(2, 103)
        Me.TOG_PERFORM_CONSOLIDATION.Name = "TOG_PERFORM_CONSOLIDATION"
        Me.TOG_PERFORM_CONSOLIDATION.Size = New System.Drawing.Size(300, 23)
        Me.TOG_PERFORM_CONSOLIDATION.TabIndex = 8
        Me.TOG_PERFORM_CONSOLIDATION.Text = "Perform consolidation analysis for this stage"
        '
        'BTN_EDIT_CONSOLIDATATION_DATES
        '
        Me.BTN_EDIT_CONSOLIDATATION_DATES.Id = New System.Guid("b70c946f-a9a3-45c5-a0b0-de8644818e20")
        Me.BTN_EDIT_CONSOLIDATATION_DATES.Location = New System.Drawing.Point(2, 126)
        Me.BTN_EDIT_CONSOLIDATATION_DATES.Name = "BTN_EDIT_CONSOLIDATATION_DATES"
        Me.BTN_EDIT_CONSOLIDATATION_DATES.Size = New System.Drawing.Size(300, 23)
        Me.BTN_EDIT_CONSOLIDATATION_DATES.TabIndex = 9
        Me.BTN_EDIT_CONSOLIDATATION_DATES.Text = "Edit stage duration"
        '
        'RibbonGroup2
        '
        Me.RibbonGroup2.Controls.Add(Me.BTN_AnalysisSettings)
        Me.RibbonGroup2.Controls.Add(Me.Separator11)
        Me.RibbonGroup2.Controls.Add(Me.Panel3)
        Me.RibbonGroup2.DialogLauncherButtonVisible = False
        Me.RibbonGroup2.Location = New System.Drawing.Point(1071, 1)
        Me.RibbonGroup2.Name = "RibbonGroup2"
        Me.RibbonGroup2.Size = New System.Drawing.Size(244, 94)
        Me.RibbonGroup2.TabIndex = 7
        Me.RibbonGroup2.Text = "Analysis settings"
        '
        'BTN_AnalysisSettings
        '
        Me.BTN_AnalysisSettings.Id = New System.Guid("ae3e80f9-80c2-4d27-be12-e8b7563ac338")
        Me.BTN_AnalysisSettings.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_AnalysisSettings.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_AnalysisSettings.Location = New System.Drawing.Point(4, 2)
        Me.BTN_AnalysisSettings.Name = "BTN_AnalysisSettings"
        Me.BTN_AnalysisSettings.ScreenTip.Caption = "Helical pile analysis settings"
        Me.BTN_AnalysisSettings.ScreenTip.Text = "Helical pile analysis settings can be changed from this button. Many options are a" &
    "lso available in the Analysis tab."
        Me.BTN_AnalysisSettings.Size = New System.Drawing.Size(47, 72)
        Me.BTN_AnalysisSettings.TabIndex = 0
        Me.BTN_AnalysisSettings.Text = "Analysis settings"
        '
        'Separator11
        '
        Me.Separator11.Id = New System.Guid("e0be0f42-fa27-479c-bb3f-c482c847deb6")
        Me.Separator11.Location = New System.Drawing.Point(54, 6)
        Me.Separator11.Name = "Separator11"
        Me.Separator11.Size = New System.Drawing.Size(3, 61)
        Me.Separator11.TabIndex = 5
        Me.Separator11.Text = "Separator11"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LAB_L2)
        Me.Panel3.Controls.Add(Me.LAB_L1)
        Me.Panel3.Controls.Add(Me.CHK_OptimizeDepth)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.TXT_DepthStep)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.TXT_MaxDepth)
        Me.Panel3.Location = New System.Drawing.Point(59, 2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(181, 78)
        Me.Panel3.TabIndex = 6
        Me.Panel3.Text = "Panel3"
        '
        'LAB_L2
        '
        Me.LAB_L2.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LAB_L2.Location = New System.Drawing.Point(143, 51)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(22, 30)
        Me.LAB_L2.TabIndex = 9
        Me.LAB_L2.Text = "ft"
        Me.LAB_L2.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_L1
        '
        Me.LAB_L1.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LAB_L1.Location = New System.Drawing.Point(143, 26)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(21, 30)
        Me.LAB_L1.TabIndex = 8
        Me.LAB_L1.Text = "ft"
        Me.LAB_L1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHK_OptimizeDepth
        '
        Me.CHK_OptimizeDepth.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_OptimizeDepth.Id = New System.Guid("7c43f9e3-6c7e-4b68-bd39-acefb6b46ec4")
        Me.CHK_OptimizeDepth.Location = New System.Drawing.Point(0, 0)
        Me.CHK_OptimizeDepth.Name = "CHK_OptimizeDepth"
        Me.CHK_OptimizeDepth.Size = New System.Drawing.Size(181, 21)
        Me.CHK_OptimizeDepth.TabIndex = 7
        Me.CHK_OptimizeDepth.Text = "Optimize pile length"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(1, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 22)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Step"
        Me.Label1.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DepthStep
        '
        Me.TXT_DepthStep.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_DepthStep.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.TXT_DepthStep.DecimalPlaces = 2
        Me.TXT_DepthStep.Enabled = False
        Me.TXT_DepthStep.Id = New System.Guid("afa8a197-1c60-4eba-ae75-baf9835850a8")
        Me.TXT_DepthStep.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.TXT_DepthStep.Location = New System.Drawing.Point(83, 49)
        Me.TXT_DepthStep.Maximum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.TXT_DepthStep.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.TXT_DepthStep.Name = "TXT_DepthStep"
        Me.TXT_DepthStep.ScreenTip.Caption = "Left Side Water Elevation"
        Me.TXT_DepthStep.ScreenTip.Text = "Change water elevation at the left side. "
        Me.TXT_DepthStep.Size = New System.Drawing.Size(57, 21)
        Me.TXT_DepthStep.TabIndex = 0
        Me.TXT_DepthStep.TextEditorWidth = 34
        Me.TXT_DepthStep.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(1, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 22)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Max. Depth"
        Me.Label2.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_MaxDepth
        '
        Me.TXT_MaxDepth.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_MaxDepth.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.TXT_MaxDepth.DecimalPlaces = 2
        Me.TXT_MaxDepth.Enabled = False
        Me.TXT_MaxDepth.Id = New System.Guid("0fa59aa1-c9ac-499b-a83e-eed47d2f225e")
        Me.TXT_MaxDepth.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.TXT_MaxDepth.Location = New System.Drawing.Point(82, 25)
        Me.TXT_MaxDepth.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.TXT_MaxDepth.Minimum = New Decimal(New Integer() {3, 0, 0, 65536})
        Me.TXT_MaxDepth.Name = "TXT_MaxDepth"
        Me.TXT_MaxDepth.ScreenTip.Caption = "Left Surface Elevation"
        Me.TXT_MaxDepth.ScreenTip.Text = "Change the elevation for the left surface."
        Me.TXT_MaxDepth.Size = New System.Drawing.Size(58, 21)
        Me.TXT_MaxDepth.TabIndex = 0
        Me.TXT_MaxDepth.TextEditorWidth = 35
        Me.TXT_MaxDepth.Value = New Decimal(New Integer() {3, 0, 0, 65536})
        '
        'RibbonGroupPanel18
        '
        Me.RibbonGroupPanel18.Controls.Add(Me.DRP_Stages)
        Me.RibbonGroupPanel18.Controls.Add(Me.btnWater)
        Me.RibbonGroupPanel18.DialogLauncherButtonVisible = False
        Me.RibbonGroupPanel18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroupPanel18.Location = New System.Drawing.Point(1315, 1)
        Me.RibbonGroupPanel18.Name = "RibbonGroupPanel18"
        Me.RibbonGroupPanel18.Size = New System.Drawing.Size(107, 94)
        Me.RibbonGroupPanel18.TabIndex = 8
        Me.RibbonGroupPanel18.Text = "Stages"
        '
        'DRP_Stages
        '
        Me.DRP_Stages.Id = New System.Guid("531450be-80a5-4827-b0d7-5ee43c2e3cdb")
        Me.DRP_Stages.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("DRP_Stages.LargeImages.Images"), System.Drawing.Image))})
        Me.DRP_Stages.Location = New System.Drawing.Point(4, 2)
        Me.DRP_Stages.Name = "DRP_Stages"
        Me.DRP_Stages.Popup = Me.PopupMenu12
        Me.DRP_Stages.Size = New System.Drawing.Size(42, 72)
        Me.DRP_Stages.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("DRP_Stages.SmallImages.Images"), System.Drawing.Image))})
        Me.DRP_Stages.TabIndex = 12
        Me.DRP_Stages.Text = "Stages"
        '
        'PopupMenu12
        '
        Me.PopupMenu12.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_Stage_Add, Me.BTN_Stage_Delete, Me.BTN_Stage_Insert, Me.BTN_Stage_Copy, Me.BTN_Stage_Paste})
        Me.PopupMenu12.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu12.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu12.Size = New System.Drawing.Size(100, 100)
        '
        'BTN_Stage_Add
        '
        Me.BTN_Stage_Add.Id = New System.Guid("05ff5592-b7f6-4b9a-a116-8c51c6a4fd53")
        Me.BTN_Stage_Add.Location = New System.Drawing.Point(2, 2)
        Me.BTN_Stage_Add.Name = "BTN_Stage_Add"
        Me.BTN_Stage_Add.Size = New System.Drawing.Size(134, 27)
        Me.BTN_Stage_Add.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Stage_Add.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Stage_Add.TabIndex = 3
        Me.BTN_Stage_Add.Text = "Add stage"
        '
        'BTN_Stage_Delete
        '
        Me.BTN_Stage_Delete.Id = New System.Guid("b8aacd36-df3e-473f-b8cb-fac29150f94d")
        Me.BTN_Stage_Delete.Location = New System.Drawing.Point(2, 29)
        Me.BTN_Stage_Delete.Name = "BTN_Stage_Delete"
        Me.BTN_Stage_Delete.Size = New System.Drawing.Size(134, 27)
        Me.BTN_Stage_Delete.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Stage_Delete.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Stage_Delete.TabIndex = 4
        Me.BTN_Stage_Delete.Text = "Delete stage"
        '
        'BTN_Stage_Insert
        '
        Me.BTN_Stage_Insert.Id = New System.Guid("f5bbd802-b780-4582-b985-139ecc8e236f")
        Me.BTN_Stage_Insert.Location = New System.Drawing.Point(2, 56)
        Me.BTN_Stage_Insert.Name = "BTN_Stage_Insert"
        Me.BTN_Stage_Insert.Size = New System.Drawing.Size(134, 27)
        Me.BTN_Stage_Insert.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Stage_Insert.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Stage_Insert.TabIndex = 5
        Me.BTN_Stage_Insert.Text = "Insert stage"
        '
        'BTN_Stage_Copy
        '
        Me.BTN_Stage_Copy.Id = New System.Guid("752d1fec-1ce1-466d-9610-ac09aa9d3e2b")
        Me.BTN_Stage_Copy.Location = New System.Drawing.Point(2, 83)
        Me.BTN_Stage_Copy.Name = "BTN_Stage_Copy"
        Me.BTN_Stage_Copy.Size = New System.Drawing.Size(134, 23)
        Me.BTN_Stage_Copy.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Stage_Copy.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Stage_Copy.TabIndex = 6
        Me.BTN_Stage_Copy.Text = "Copy stage"
        '
        'BTN_Stage_Paste
        '
        Me.BTN_Stage_Paste.Id = New System.Guid("d9d3d105-8f95-490c-a6f9-1123dfb4baea")
        Me.BTN_Stage_Paste.Location = New System.Drawing.Point(2, 106)
        Me.BTN_Stage_Paste.Name = "BTN_Stage_Paste"
        Me.BTN_Stage_Paste.Size = New System.Drawing.Size(134, 23)
        Me.BTN_Stage_Paste.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Stage_Paste.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Stage_Paste.TabIndex = 7
        Me.BTN_Stage_Paste.Text = "Paste stage"
        '
        'btnWater
        '
        Me.btnWater.DescriptionText = Nothing
        Me.btnWater.Id = New System.Guid("50cd69a4-8b7a-4313-840c-e47618a686ea")
        Me.btnWater.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnWater.LargeImages.Images"), System.Drawing.Image))})
        Me.btnWater.Location = New System.Drawing.Point(48, 2)
        Me.btnWater.Name = "btnWater"
        Me.btnWater.Popup = Me.PopupMenu24
        Me.btnWater.Size = New System.Drawing.Size(54, 72)
        Me.btnWater.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnWater.SmallImages.Images"), System.Drawing.Image))})
        Me.btnWater.TabIndex = 11
        Me.btnWater.Text = "Water options"
        '
        'PopupMenu24
        '
        Me.PopupMenu24.Items.AddRange(New System.Windows.Forms.Control() {Me.Separator24, Me.BTN_WaveOptions, Me.TOG_WAVE_IsFlooding, Me.Separator25, Me.BTN_FloodAnalysisSettings, Me.TOG_FLOW_ISFLOODING})
        Me.PopupMenu24.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu24.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu24.Size = New System.Drawing.Size(100, 100)
        '
        'Separator24
        '
        Me.Separator24.Id = New System.Guid("9cae154e-1eb0-4883-a67f-1a3cadff3b05")
        Me.Separator24.InformativenessFixedLevel = Elegant.Ui.PopupMenuSeparatorInformativenessLevel.SeparatorWithText
        Me.Separator24.Location = New System.Drawing.Point(2, 2)
        Me.Separator24.Name = "Separator24"
        Me.Separator24.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator24.Size = New System.Drawing.Size(500, 20)
        Me.Separator24.TabIndex = 3
        Me.Separator24.Text = "Wave Pressure Options"
        '
        'BTN_WaveOptions
        '
        Me.BTN_WaveOptions.Id = New System.Guid("5e226b52-21cb-491f-9373-957eb1122855")
        Me.BTN_WaveOptions.Location = New System.Drawing.Point(2, 22)
        Me.BTN_WaveOptions.Name = "BTN_WaveOptions"
        Me.BTN_WaveOptions.Size = New System.Drawing.Size(500, 23)
        Me.BTN_WaveOptions.TabIndex = 4
        Me.BTN_WaveOptions.Text = "Wave pressure options"
        '
        'TOG_WAVE_IsFlooding
        '
        Me.TOG_WAVE_IsFlooding.DescriptionText = "Only affects the wave pressures above the ground surface. By selecting this optio" &
    "n these loads are applied with the flood load factor when load combinations are " &
    "used."
        Me.TOG_WAVE_IsFlooding.Id = New System.Guid("0cf5ae9e-133a-453e-a4be-d781065d33d3")
        Me.TOG_WAVE_IsFlooding.InformativenessMinimumLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_WAVE_IsFlooding.Location = New System.Drawing.Point(2, 45)
        Me.TOG_WAVE_IsFlooding.Name = "TOG_WAVE_IsFlooding"
        Me.TOG_WAVE_IsFlooding.Size = New System.Drawing.Size(500, 55)
        Me.TOG_WAVE_IsFlooding.TabIndex = 8
        Me.TOG_WAVE_IsFlooding.Text = "Wave pressures are from flooding"
        '
        'Separator25
        '
        Me.Separator25.Id = New System.Guid("a150aca0-bdff-423e-9969-7653c3677e88")
        Me.Separator25.InformativenessFixedLevel = Elegant.Ui.PopupMenuSeparatorInformativenessLevel.SeparatorWithText
        Me.Separator25.Location = New System.Drawing.Point(2, 100)
        Me.Separator25.Name = "Separator25"
        Me.Separator25.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator25.Size = New System.Drawing.Size(500, 20)
        Me.Separator25.TabIndex = 5
        Me.Separator25.Text = "Water flow and debris (ASCE 7-22 etc)"
        '
        'BTN_FloodAnalysisSettings
        '
        Me.BTN_FloodAnalysisSettings.Id = New System.Guid("deb6147f-f0c0-45dc-8bfe-34850a2de64d")
        Me.BTN_FloodAnalysisSettings.Location = New System.Drawing.Point(2, 120)
        Me.BTN_FloodAnalysisSettings.Name = "BTN_FloodAnalysisSettings"
        Me.BTN_FloodAnalysisSettings.Size = New System.Drawing.Size(500, 23)
        Me.BTN_FloodAnalysisSettings.TabIndex = 6
        Me.BTN_FloodAnalysisSettings.Text = "Water stream and flood analysis settings"
        '
        'TOG_FLOW_ISFLOODING
        '
        Me.TOG_FLOW_ISFLOODING.DescriptionText = "Only affects the water flow pressures above the ground surface. By selecting this" &
    " option these loads are applied as flood loads when load combinations are used."
        Me.TOG_FLOW_ISFLOODING.Id = New System.Guid("f3b8d86f-6c75-47f8-8796-58c72df2f6af")
        Me.TOG_FLOW_ISFLOODING.InformativenessMinimumLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_FLOW_ISFLOODING.Location = New System.Drawing.Point(2, 143)
        Me.TOG_FLOW_ISFLOODING.Name = "TOG_FLOW_ISFLOODING"
        Me.TOG_FLOW_ISFLOODING.Size = New System.Drawing.Size(500, 55)
        Me.TOG_FLOW_ISFLOODING.TabIndex = 7
        Me.TOG_FLOW_ISFLOODING.Text = "Water stream and flow from flooding"
        '
        'RibbonGroup34_GEN_TYPE
        '
        Me.RibbonGroup34_GEN_TYPE.Controls.Add(Me.TOG_ANALYSIS_WINKLER)
        Me.RibbonGroup34_GEN_TYPE.Controls.Add(Me.TOG_ANALYSIS_3D_FEM)
        Me.RibbonGroup34_GEN_TYPE.DialogLauncherButtonVisible = False
        Me.RibbonGroup34_GEN_TYPE.Location = New System.Drawing.Point(1422, 1)
        Me.RibbonGroup34_GEN_TYPE.Name = "RibbonGroup34_GEN_TYPE"
        Me.RibbonGroup34_GEN_TYPE.Size = New System.Drawing.Size(142, 94)
        Me.RibbonGroup34_GEN_TYPE.TabIndex = 13
        Me.RibbonGroup34_GEN_TYPE.Text = "Analysis Method"
        '
        'TOG_ANALYSIS_WINKLER
        '
        Me.TOG_ANALYSIS_WINKLER.Id = New System.Guid("7dbd2d5c-2c3d-4f45-a4b9-2282ff8a0e32")
        Me.TOG_ANALYSIS_WINKLER.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ANALYSIS_WINKLER.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_ANALYSIS_WINKLER.Location = New System.Drawing.Point(4, 2)
        Me.TOG_ANALYSIS_WINKLER.Name = "TOG_ANALYSIS_WINKLER"
        Me.TOG_ANALYSIS_WINKLER.Pressed = True
        Me.TOG_ANALYSIS_WINKLER.RadioGroupName = "GEN_ANALYSIS_TYPE"
        Me.TOG_ANALYSIS_WINKLER.Size = New System.Drawing.Size(81, 72)
        Me.TOG_ANALYSIS_WINKLER.TabIndex = 13
        Me.TOG_ANALYSIS_WINKLER.Tag = "0"
        Me.TOG_ANALYSIS_WINKLER.Text = "Winkler Spring Analysis"
        '
        'TOG_ANALYSIS_3D_FEM
        '
        Me.TOG_ANALYSIS_3D_FEM.Id = New System.Guid("c7f14a10-94c1-41c0-9811-2a3e7f9c30f2")
        Me.TOG_ANALYSIS_3D_FEM.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ANALYSIS_3D_FEM.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_ANALYSIS_3D_FEM.Location = New System.Drawing.Point(87, 2)
        Me.TOG_ANALYSIS_3D_FEM.Name = "TOG_ANALYSIS_3D_FEM"
        Me.TOG_ANALYSIS_3D_FEM.RadioGroupName = "GEN_ANALYSIS_TYPE"
        Me.TOG_ANALYSIS_3D_FEM.Size = New System.Drawing.Size(50, 72)
        Me.TOG_ANALYSIS_3D_FEM.TabIndex = 14
        Me.TOG_ANALYSIS_3D_FEM.Tag = "1"
        Me.TOG_ANALYSIS_3D_FEM.Text = "3D Finite Element"
        '
        'RibbonGroup37
        '
        Me.RibbonGroup37.Controls.Add(Me.SPLT_LAT_ANALYSIS_TYPE)
        Me.RibbonGroup37.Controls.Add(Me.BTN_MeshOptions)
        Me.RibbonGroup37.DialogLauncherButtonEnabled = False
        Me.RibbonGroup37.Location = New System.Drawing.Point(1564, 1)
        Me.RibbonGroup37.Name = "RibbonGroup37"
        Me.RibbonGroup37.Size = New System.Drawing.Size(114, 94)
        Me.RibbonGroup37.TabIndex = 14
        Me.RibbonGroup37.Text = "Analysis Type"
        '
        'SPLT_LAT_ANALYSIS_TYPE
        '
        Me.SPLT_LAT_ANALYSIS_TYPE.DescriptionText = Nothing
        Me.SPLT_LAT_ANALYSIS_TYPE.Id = New System.Guid("d0a9ff29-a2ca-4eab-9938-142b2afc7332")
        Me.SPLT_LAT_ANALYSIS_TYPE.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_LAT_ANALYSIS_TYPE.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_LAT_ANALYSIS_TYPE.Location = New System.Drawing.Point(4, 2)
        Me.SPLT_LAT_ANALYSIS_TYPE.Name = "SPLT_LAT_ANALYSIS_TYPE"
        Me.SPLT_LAT_ANALYSIS_TYPE.Popup = Me.PopupMenu21
        Me.SPLT_LAT_ANALYSIS_TYPE.Size = New System.Drawing.Size(57, 72)
        Me.SPLT_LAT_ANALYSIS_TYPE.TabIndex = 1
        Me.SPLT_LAT_ANALYSIS_TYPE.Text = "Static Analysis"
        '
        'PopupMenu21
        '
        Me.PopupMenu21.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_LAT_DEFINED, Me.TOG_LAT_PUSHOVER, Me.TOG_LAT_DYNAMIC, Me.TOG_LAT_CONSOLIDATION})
        Me.PopupMenu21.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu21.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu21.Size = New System.Drawing.Size(100, 100)
        '
        'TOG_LAT_DEFINED
        '
        Me.TOG_LAT_DEFINED.Id = New System.Guid("7673662a-e04c-45c9-8f25-70e08c5428ad")
        Me.TOG_LAT_DEFINED.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_LAT_DEFINED.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_LAT_DEFINED.Location = New System.Drawing.Point(2, 2)
        Me.TOG_LAT_DEFINED.Name = "TOG_LAT_DEFINED"
        Me.TOG_LAT_DEFINED.RadioGroupName = "LAT"
        Me.TOG_LAT_DEFINED.Size = New System.Drawing.Size(166, 33)
        Me.TOG_LAT_DEFINED.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_LAT_DEFINED.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_LAT_DEFINED.TabIndex = 3
        Me.TOG_LAT_DEFINED.Tag = "0"
        Me.TOG_LAT_DEFINED.Text = " Static Analysis"
        '
        'TOG_LAT_PUSHOVER
        '
        Me.TOG_LAT_PUSHOVER.Id = New System.Guid("0ce419ad-5c71-458e-84ec-c310678dabb0")
        Me.TOG_LAT_PUSHOVER.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_LAT_PUSHOVER.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_LAT_PUSHOVER.Location = New System.Drawing.Point(2, 35)
        Me.TOG_LAT_PUSHOVER.Name = "TOG_LAT_PUSHOVER"
        Me.TOG_LAT_PUSHOVER.RadioGroupName = "LAT"
        Me.TOG_LAT_PUSHOVER.Size = New System.Drawing.Size(166, 33)
        Me.TOG_LAT_PUSHOVER.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_LAT_PUSHOVER.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_LAT_PUSHOVER.TabIndex = 4
        Me.TOG_LAT_PUSHOVER.Tag = "1"
        Me.TOG_LAT_PUSHOVER.Text = "Pushover analysis"
        '
        'TOG_LAT_DYNAMIC
        '
        Me.TOG_LAT_DYNAMIC.Id = New System.Guid("5051ca2e-36ad-4e2c-9540-8c4b1cf65996")
        Me.TOG_LAT_DYNAMIC.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_LAT_DYNAMIC.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_LAT_DYNAMIC.Location = New System.Drawing.Point(2, 68)
        Me.TOG_LAT_DYNAMIC.Name = "TOG_LAT_DYNAMIC"
        Me.TOG_LAT_DYNAMIC.RadioGroupName = "LAT"
        Me.TOG_LAT_DYNAMIC.Size = New System.Drawing.Size(166, 33)
        Me.TOG_LAT_DYNAMIC.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_LAT_DYNAMIC.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_LAT_DYNAMIC.TabIndex = 5
        Me.TOG_LAT_DYNAMIC.Tag = "2"
        Me.TOG_LAT_DYNAMIC.Text = "Dynamic analysis"
        '
        'TOG_LAT_CONSOLIDATION
        '
        Me.TOG_LAT_CONSOLIDATION.Id = New System.Guid("79eafe3b-232d-4bea-bdaa-92eaa25ec4c3")
        Me.TOG_LAT_CONSOLIDATION.Location = New System.Drawing.Point(2, 101)
        Me.TOG_LAT_CONSOLIDATION.Name = "TOG_LAT_CONSOLIDATION"
        Me.TOG_LAT_CONSOLIDATION.RadioGroupName = "LAT"
        Me.TOG_LAT_CONSOLIDATION.Size = New System.Drawing.Size(166, 23)
        Me.TOG_LAT_CONSOLIDATION.TabIndex = 7
        Me.TOG_LAT_CONSOLIDATION.Tag = "3"
        Me.TOG_LAT_CONSOLIDATION.Text = "Consolidation"
        Me.TOG_LAT_CONSOLIDATION.Visible = False
        '
        'BTN_MeshOptions
        '
        Me.BTN_MeshOptions.Id = New System.Guid("3949e987-e0aa-4afe-bf6f-fcb94dde5890")
        Me.BTN_MeshOptions.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_MeshOptions.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_MeshOptions.Location = New System.Drawing.Point(63, 2)
        Me.BTN_MeshOptions.Name = "BTN_MeshOptions"
        Me.BTN_MeshOptions.ScreenTip.Caption = "Helical Pile Section Database"
        Me.BTN_MeshOptions.ScreenTip.Text = "Edits the helical pile section types. Then you can reuse on any design section or" &
    " pile."
        Me.BTN_MeshOptions.Size = New System.Drawing.Size(46, 72)
        Me.BTN_MeshOptions.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_MeshOptions.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_MeshOptions.TabIndex = 6
        Me.BTN_MeshOptions.Text = "Mesh Options"
        '
        'RibbonGroup34W
        '
        Me.RibbonGroup34W.Controls.Add(Me.BTN_Workshops)
        Me.RibbonGroup34W.DialogLauncherButtonVisible = False
        Me.RibbonGroup34W.Location = New System.Drawing.Point(1678, 1)
        Me.RibbonGroup34W.Name = "RibbonGroup34W"
        Me.RibbonGroup34W.Size = New System.Drawing.Size(70, 94)
        Me.RibbonGroup34W.TabIndex = 15
        Me.RibbonGroup34W.Text = "Learn"
        '
        'BTN_Workshops
        '
        Me.BTN_Workshops.Id = New System.Guid("0a85ed2a-3dac-4dd1-a972-b2b8097a8fb2")
        Me.BTN_Workshops.InformativenessFixedLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.LargeImageWithText
        Me.BTN_Workshops.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Workshops.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_Workshops.Location = New System.Drawing.Point(4, 2)
        Me.BTN_Workshops.Name = "BTN_Workshops"
        Me.BTN_Workshops.Size = New System.Drawing.Size(61, 72)
        Me.BTN_Workshops.TabIndex = 9
        Me.BTN_Workshops.Text = "Upcoming workshops"
        '
        'DropOpen
        '
        Me.DropOpen.Id = New System.Guid("1d54d451-b920-4880-afda-12bc47db874f")
        Me.DropOpen.Location = New System.Drawing.Point(15, 2)
        Me.DropOpen.Name = "DropOpen"
        Me.DropOpen.Popup = Me.PopupMenu10
        Me.DropOpen.Size = New System.Drawing.Size(59, 0)
        Me.DropOpen.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("DropOpen.SmallImages.Images"), System.Drawing.Image))})
        Me.DropOpen.TabIndex = 3
        Me.DropOpen.Text = "Open file"
        '
        'PopupMenu10
        '
        Me.PopupMenu10.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_Open})
        Me.PopupMenu10.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu10.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu10.Size = New System.Drawing.Size(100, 100)
        '
        'BTN_Open
        '
        Me.BTN_Open.Id = New System.Guid("27094eeb-08b5-4e56-97a9-23f4a7411d57")
        Me.BTN_Open.Location = New System.Drawing.Point(2, 2)
        Me.BTN_Open.Name = "BTN_Open"
        Me.BTN_Open.Size = New System.Drawing.Size(107, 23)
        Me.BTN_Open.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Open.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Open.TabIndex = 10
        Me.BTN_Open.Text = "Open file"
        '
        'DropSave
        '
        Me.DropSave.Id = New System.Guid("41306488-3829-43b7-b09c-d26221115461")
        Me.DropSave.Location = New System.Drawing.Point(15, 2)
        Me.DropSave.Name = "DropSave"
        Me.DropSave.Popup = Me.PopupMenu9
        Me.DropSave.Size = New System.Drawing.Size(63, 0)
        Me.DropSave.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("DropSave.SmallImages.Images"), System.Drawing.Image))})
        Me.DropSave.TabIndex = 2
        Me.DropSave.Text = "Save files"
        '
        'PopupMenu9
        '
        Me.PopupMenu9.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_Save})
        Me.PopupMenu9.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu9.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu9.Size = New System.Drawing.Size(100, 100)
        '
        'BTN_Save
        '
        Me.BTN_Save.Id = New System.Guid("461d7641-d899-4d94-9696-7fc46d9fd48d")
        Me.BTN_Save.Location = New System.Drawing.Point(2, 2)
        Me.BTN_Save.Name = "BTN_Save"
        Me.BTN_Save.Size = New System.Drawing.Size(102, 23)
        Me.BTN_Save.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Save.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Save.TabIndex = 6
        Me.BTN_Save.Text = "Save file"
        '
        'RibbonTabPage2
        '
        Me.RibbonTabPage2.Controls.Add(Me.RibbonGroup27)
        Me.RibbonTabPage2.Controls.Add(Me.RibbonGroup7)
        Me.RibbonTabPage2.Controls.Add(Me.RibbonGroup39)
        Me.RibbonTabPage2.Controls.Add(Me.RibbonGroup12)
        Me.RibbonTabPage2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabPage2.KeyTip = Nothing
        Me.RibbonTabPage2.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabPage2.Name = "RibbonTabPage2"
        Me.RibbonTabPage2.Size = New System.Drawing.Size(2012, 99)
        Me.RibbonTabPage2.TabIndex = 0
        Me.RibbonTabPage2.Text = "Properties"
        '
        'RibbonGroup27
        '
        Me.RibbonGroup27.Controls.Add(Me.TOG_CPT_qt)
        Me.RibbonGroup27.Controls.Add(Me.TOG_CPT_SBTn)
        Me.RibbonGroup27.Controls.Add(Me.TOG_CPT_u2)
        Me.RibbonGroup27.Controls.Add(Me.TOG_CPT_fs)
        Me.RibbonGroup27.Controls.Add(Me.BTN_CPT)
        Me.RibbonGroup27.Controls.Add(Me.Separator18)
        Me.RibbonGroup27.Controls.Add(Me.CBX_CPTs)
        Me.RibbonGroup27.Controls.Add(Me.Panel17)
        Me.RibbonGroup27.Controls.Add(Me.Separator19)
        Me.RibbonGroup27.Controls.Add(Me.CBX_CPT_SideMethod)
        Me.RibbonGroup27.Controls.Add(Me.CBX_CPT_TipMethod)
        Me.RibbonGroup27.Controls.Add(Me.Panel18)
        Me.RibbonGroup27.DialogLauncherButtonVisible = False
        Me.RibbonGroup27.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupInformativenessLevel.Expanded
        Me.RibbonGroup27.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup27.Name = "RibbonGroup27"
        Me.RibbonGroup27.Size = New System.Drawing.Size(587, 94)
        Me.RibbonGroup27.TabIndex = 10
        Me.RibbonGroup27.Text = "CPT"
        '
        'TOG_CPT_qt
        '
        Me.TOG_CPT_qt.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TOG_CPT_qt.ForeColor = System.Drawing.Color.Red
        Me.TOG_CPT_qt.Id = New System.Guid("321ef577-cd0d-4a7a-beec-77260cc37f44")
        Me.TOG_CPT_qt.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImage
        Me.TOG_CPT_qt.Location = New System.Drawing.Point(18, 2)
        Me.TOG_CPT_qt.Name = "TOG_CPT_qt"
        Me.TOG_CPT_qt.Pressed = True
        Me.TOG_CPT_qt.Size = New System.Drawing.Size(6, 0)
        Me.TOG_CPT_qt.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CPT_qt.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_CPT_qt.TabIndex = 0
        Me.TOG_CPT_qt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TOG_CPT_SBTn
        '
        Me.TOG_CPT_SBTn.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TOG_CPT_SBTn.ForeColor = System.Drawing.Color.Red
        Me.TOG_CPT_SBTn.Id = New System.Guid("7be1e694-4851-4f53-9255-876fda50d66f")
        Me.TOG_CPT_SBTn.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImage
        Me.TOG_CPT_SBTn.KeyTip = "CPT SBTN GRAPH"
        Me.TOG_CPT_SBTn.Location = New System.Drawing.Point(18, 2)
        Me.TOG_CPT_SBTn.Name = "TOG_CPT_SBTn"
        Me.TOG_CPT_SBTn.Pressed = True
        Me.TOG_CPT_SBTn.Size = New System.Drawing.Size(6, 0)
        Me.TOG_CPT_SBTn.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CPT_SBTn.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_CPT_SBTn.TabIndex = 3
        Me.TOG_CPT_SBTn.Text = "SBTn"
        Me.TOG_CPT_SBTn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TOG_CPT_u2
        '
        Me.TOG_CPT_u2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TOG_CPT_u2.ForeColor = System.Drawing.Color.Red
        Me.TOG_CPT_u2.Id = New System.Guid("5e6d898d-c12f-4cd6-bd66-c2c163d3c717")
        Me.TOG_CPT_u2.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImage
        Me.TOG_CPT_u2.Location = New System.Drawing.Point(18, 2)
        Me.TOG_CPT_u2.Name = "TOG_CPT_u2"
        Me.TOG_CPT_u2.Size = New System.Drawing.Size(6, 0)
    End Sub
End Class
