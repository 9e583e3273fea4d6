Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        CType(Me.RibbonTab_Results, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonTab_Results.SuspendLayout()
        CType(Me.RGB_3D_FEM_RESULTS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RGB_3D_FEM_RESULTS.SuspendLayout()
        CType(Me.RGB_HelicalResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RGB_HelicalResults.SuspendLayout()
        CType(Me.RibbonGroup3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup3.SuspendLayout()
        CType(Me.RBTN_Results_Lateral, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RBTN_Results_Lateral.SuspendLayout()
        CType(Me.RibbonGroup36, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup36.SuspendLayout()
        CType(Me.RibbonTabReport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonTabReport.SuspendLayout()
        CType(Me.RibbonGroup44, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup44.SuspendLayout()
        CType(Me.RibbonGroup45, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup45.SuspendLayout()
        CType(Me.RibbonGroup46, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup46.SuspendLayout()
        CType(Me.RibbonTabView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonTabView.SuspendLayout()
        CType(Me.RibbonGroup4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup4.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.RibbonGroup61, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup61.SuspendLayout()
        CType(Me.RibbonGroup62, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup62.SuspendLayout()
        CType(Me.RibbonGroup63, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup63.SuspendLayout()
        CType(Me.PopupMenu14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonGroup64, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup64.SuspendLayout()
        CType(Me.RibbonTabHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonTabHelp.SuspendLayout()
        CType(Me.RibbonGroup6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup6.SuspendLayout()
        CType(Me.RibbonGroup14, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup14.SuspendLayout()
        CType(Me.RibbonGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup1.SuspendLayout()
        CType(Me.RibbonGroupPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroupPanel1.SuspendLayout()
        CType(Me.panelLocale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelLocale.SuspendLayout()
        CType(Me.RibbonTabPageDynamic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonTabPageDynamic.SuspendLayout()
        CType(Me.RibbonGroup39EQ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup39EQ.SuspendLayout()
        CType(Me.RibbonGroup34, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroup34.SuspendLayout()
        CType(Me.RibbonGroupPanel_EQ1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RibbonGroupPanel_EQ1.SuspendLayout()
        Me.PanelEQ.SuspendLayout()
        CType(Me.RTXT_EQ_Ay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RTXT_EQ_Az, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RTXT_EQ_Ax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Ribbon_Dynamic_PostProcess, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Ribbon_Dynamic_PostProcess.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.ButtonGroup3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.CNTM_Sections.SuspendLayout()
        Me.CNTM_Tab.SuspendLayout()
        CType(Me.PopupMenu8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'recentDocumentControl
        '
        Me.recentDocumentControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.recentDocumentControl.Id = "006dd412-93eb-46f3-a553-ce70e6fc2468"
        Me.recentDocumentControl.Location = New System.Drawing.Point(0, 0)
        Me.recentDocumentControl.Name = "recentDocumentControl"
        Me.recentDocumentControl.Size = New System.Drawing.Size(0, 0)
        Me.recentDocumentControl.TabIndex = 0
        Me.recentDocumentControl.UseVisualThemeForBackground = False
        '
        'RibbonMain
        '
        Me.RibbonMain.ApplicationButtonImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RibbonMain.ApplicationButtonImages.Images"), System.Drawing.Image))})
        Me.RibbonMain.ApplicationButtonPopup = Me.ApplicationMenu1
        Me.RibbonMain.CurrentTabPage = Me.RibbonTabPage1
        Me.RibbonMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.RibbonMain.Id = "397e5093-8dd3-4483-99a0-1d7eabaae9a9"
        Me.RibbonMain.Location = New System.Drawing.Point(0, 0)
        Me.RibbonMain.Name = "RibbonMain"
        Me.RibbonMain.QuickAccessToolbarControls.AddRange(New Elegant.Ui.Control() {Me.DropOpen, Me.DropSave})
        Me.RibbonMain.Size = New System.Drawing.Size(1932, 154)
        Me.RibbonMain.TabIndex = 0
        Me.RibbonMain.TabPages.AddRange(New Elegant.Ui.RibbonTabPage() {Me.RibbonTabPage1, Me.RibbonTabPage2, Me.RibbonTabPage_Analysis, Me.RibbonTab_Settings, Me.RibbonTabDesign, Me.RibbonTab_PY, Me.RTAB_Lateral, Me.RibbonTabPagePileCaps, Me.RibbonTab_SuperStructure, Me.RibbonTab_Results, Me.RibbonTabReport, Me.RibbonTabView, Me.RibbonTabHelp, Me.RibbonTabPageDynamic})
        Me.RibbonMain.Text = "General"
        '
        'ApplicationMenu1
        '
        Me.ApplicationMenu1.ContentMinimumHeight = 0
        Me.ApplicationMenu1.Items.AddRange(New System.Windows.Forms.Control() {Me.ButtonNew, Me.DRP_Save, Me.BTN_RecentFiles, Me.DropDownImportDB, Me.BTN_CloseProgram})
        Me.ApplicationMenu1.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.ApplicationMenu1.MinimumItemHeight = 30
        Me.ApplicationMenu1.PlacementMode = Elegant.Ui.PopupPlacementMode.ExpandDown
        Me.ApplicationMenu1.Size = New System.Drawing.Size(100, 100)
        '
        'ButtonNew
        '
        Me.ButtonNew.Id = "d3dd0ae9-53e2-418b-af2c-5340a62192de"
        Me.ButtonNew.Location = New System.Drawing.Point(0, 0)
        Me.ButtonNew.Name = "ButtonNew"
        Me.ButtonNew.Size = New System.Drawing.Size(179, 30)
        Me.ButtonNew.TabIndex = 3
        Me.ButtonNew.Text = "New project"
        '
        'DRP_Save
        '
        Me.DRP_Save.Id = "4d0c0090-046d-423e-92b7-9ff749c2942c"
        Me.DRP_Save.Location = New System.Drawing.Point(0, 30)
        Me.DRP_Save.Name = "DRP_Save"
        Me.DRP_Save.Popup = Me.ApplicationMenuRightPanePopupMenu1
        Me.DRP_Save.Size = New System.Drawing.Size(179, 30)
        Me.DRP_Save.TabIndex = 7
        Me.DRP_Save.Text = "Save project"
        Me.DRP_Save.TogglePopupByClickWhenOpen = False
        '
        'ApplicationMenuRightPanePopupMenu1
        '
        Me.ApplicationMenuRightPanePopupMenu1.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_SaveAs})
        Me.ApplicationMenuRightPanePopupMenu1.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.ApplicationMenuRightPanePopupMenu1.PlacementMode = Elegant.Ui.PopupPlacementMode.ExpandRight
        Me.ApplicationMenuRightPanePopupMenu1.Size = New System.Drawing.Size(100, 100)
        '
        'BTN_SaveAs
        '
        Me.BTN_SaveAs.Id = "67e2df8d-9c74-48c4-978f-9bcac187ecae"
        Me.BTN_SaveAs.Location = New System.Drawing.Point(2, 2)
        Me.BTN_SaveAs.Name = "BTN_SaveAs"
        Me.BTN_SaveAs.Size = New System.Drawing.Size(296, 23)
        Me.BTN_SaveAs.TabIndex = 3
        Me.BTN_SaveAs.Text = "Save as"
        '
        'BTN_RecentFiles
        '
        Me.BTN_RecentFiles.Id = "aac86ba7-429c-4cf6-8b68-5fe7a3b08e66"
        Me.BTN_RecentFiles.Location = New System.Drawing.Point(0, 60)
        Me.BTN_RecentFiles.Name = "BTN_RecentFiles"
        Me.BTN_RecentFiles.Popup = Me.RecentFilesPopup
        Me.BTN_RecentFiles.Size = New System.Drawing.Size(179, 30)
        Me.BTN_RecentFiles.TabIndex = 5
        Me.BTN_RecentFiles.Text = "Recent files"
        Me.BTN_RecentFiles.TogglePopupByClickWhenOpen = False
        '
        'RecentFilesPopup
        '
        Me.RecentFilesPopup.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.RecentFilesPopup.PlacementMode = Elegant.Ui.PopupPlacementMode.ExpandRight
        Me.RecentFilesPopup.Size = New System.Drawing.Size(100, 100)
        '
        'DropDownImportDB
        '
        Me.DropDownImportDB.Id = "4fe2eac3-6e78-4632-85d3-3605f672b709"
        Me.DropDownImportDB.Location = New System.Drawing.Point(0, 90)
        Me.DropDownImportDB.Name = "DropDownImportDB"
        Me.DropDownImportDB.Popup = Me.ApplicationMenuRightPanePopupMenu2
        Me.DropDownImportDB.Size = New System.Drawing.Size(179, 30)
        Me.DropDownImportDB.TabIndex = 9
        Me.DropDownImportDB.Text = "Import from databases"
        Me.DropDownImportDB.TogglePopupByClickWhenOpen = False
        '
        'ApplicationMenuRightPanePopupMenu2
        '
        Me.ApplicationMenuRightPanePopupMenu2.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_ImportDingo, Me.BTN_ImportDingoExcel, Me.BTN_ImportMultipleDingo, Me.BTN_DingoImportMult, Me.btn_ImportFHWAdb, Me.BTN_BatchImportFHWA, Me.BTN_PilotDBbrowse, Me.BTN_PILOT_Import_Multiple})
        Me.ApplicationMenuRightPanePopupMenu2.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.ApplicationMenuRightPanePopupMenu2.PlacementMode = Elegant.Ui.PopupPlacementMode.ExpandRight
        Me.ApplicationMenuRightPanePopupMenu2.Size = New System.Drawing.Size(100, 100)
        '
        'BTN_ImportDingo
        '
        Me.BTN_ImportDingo.Id = "21fba780-ab15-4941-ab5e-5f756d35939c"
        Me.BTN_ImportDingo.Location = New System.Drawing.Point(2, 2)
        Me.BTN_ImportDingo.Name = "BTN_ImportDingo"
        Me.BTN_ImportDingo.Size = New System.Drawing.Size(296, 23)
        Me.BTN_ImportDingo.TabIndex = 3
        Me.BTN_ImportDingo.Text = "Import from Dingo csv"
        '
        'BTN_ImportDingoExcel
        '
        Me.BTN_ImportDingoExcel.Id = "34ec00d5-faaa-4c44-b482-ea44c188c3e2"
        Me.BTN_ImportDingoExcel.Location = New System.Drawing.Point(2, 25)
        Me.BTN_ImportDingoExcel.Name = "BTN_ImportDingoExcel"
        Me.BTN_ImportDingoExcel.Size = New System.Drawing.Size(296, 23)
        Me.BTN_ImportDingoExcel.TabIndex = 5
        Me.BTN_ImportDingoExcel.Text = "Import from Dingo Excel file"
        '
        'BTN_ImportMultipleDingo
        '
        Me.BTN_ImportMultipleDingo.Id = "fbf84d29-9d4d-4797-88ca-55603185c225"
        Me.BTN_ImportMultipleDingo.Location = New System.Drawing.Point(2, 48)
        Me.BTN_ImportMultipleDingo.Name = "BTN_ImportMultipleDingo"
        Me.BTN_ImportMultipleDingo.Size = New System.Drawing.Size(296, 23)
        Me.BTN_ImportMultipleDingo.TabIndex = 7
        Me.BTN_ImportMultipleDingo.Text = "Import multiple Dingo files and calibrate"
        '
        'BTN_DingoImportMult
        '
        Me.BTN_DingoImportMult.Id = "5551c7ad-35aa-4199-a191-0c26b173c00e"
        Me.BTN_DingoImportMult.Location = New System.Drawing.Point(2, 71)
        Me.BTN_DingoImportMult.Name = "BTN_DingoImportMult"
        Me.BTN_DingoImportMult.Size = New System.Drawing.Size(296, 23)
        Me.BTN_DingoImportMult.TabIndex = 13
        Me.BTN_DingoImportMult.Text = "Import multiple Dingo files (no calbiration)"
        '
        'btn_ImportFHWAdb
        '
        Me.btn_ImportFHWAdb.Id = "bd07b649-8239-46f4-969a-2fb94913679f"
        Me.btn_ImportFHWAdb.Location = New System.Drawing.Point(2, 94)
        Me.btn_ImportFHWAdb.Name = "btn_ImportFHWAdb"
        Me.btn_ImportFHWAdb.Size = New System.Drawing.Size(296, 23)
        Me.btn_ImportFHWAdb.TabIndex = 9
        Me.btn_ImportFHWAdb.Text = "FHWA Database browse"
        '
        'BTN_BatchImportFHWA
        '
        Me.BTN_BatchImportFHWA.Id = "8b8b81fe-2094-4d19-9da0-e2b41a407daf"
        Me.BTN_BatchImportFHWA.Location = New System.Drawing.Point(2, 117)
        Me.BTN_BatchImportFHWA.Name = "BTN_BatchImportFHWA"
        Me.BTN_BatchImportFHWA.Size = New System.Drawing.Size(296, 23)
        Me.BTN_BatchImportFHWA.TabIndex = 11
        Me.BTN_BatchImportFHWA.Text = "FHWA Database batch import"
        '
        'BTN_PilotDBbrowse
        '
        Me.BTN_PilotDBbrowse.Id = "18e70fcf-a0b6-48a7-8625-61794df57acc"
        Me.BTN_PilotDBbrowse.Location = New System.Drawing.Point(2, 140)
        Me.BTN_PilotDBbrowse.Name = "BTN_PilotDBbrowse"
        Me.BTN_PilotDBbrowse.Size = New System.Drawing.Size(296, 23)
        Me.BTN_PilotDBbrowse.TabIndex = 15
        Me.BTN_PilotDBbrowse.Text = "Pilot Database browse"
        '
        'BTN_PILOT_Import_Multiple
        '
        Me.BTN_PILOT_Import_Multiple.Id = "b7df6ce3-b601-41cb-8d82-957ac95cdba5"
        Me.BTN_PILOT_Import_Multiple.Location = New System.Drawing.Point(2, 163)
        Me.BTN_PILOT_Import_Multiple.Name = "BTN_PILOT_Import_Multiple"
        Me.BTN_PILOT_Import_Multiple.Size = New System.Drawing.Size(296, 23)
        Me.BTN_PILOT_Import_Multiple.TabIndex = 17
        Me.BTN_PILOT_Import_Multiple.Text = "Import multiple Pilot Database files"
        '
        'BTN_CloseProgram
        '
        Me.BTN_CloseProgram.Id = "bf5c2248-fc17-42af-a2cb-b08891593b59"
        Me.BTN_CloseProgram.Location = New System.Drawing.Point(0, 120)
        Me.BTN_CloseProgram.Name = "BTN_CloseProgram"
        Me.BTN_CloseProgram.Size = New System.Drawing.Size(179, 30)
        Me.BTN_CloseProgram.TabIndex = 4
        Me.BTN_CloseProgram.Text = "Exit program"
        '
        'RibbonTabPage1
        '
        Me.RibbonTabPage1.Controls.Add(Me.panelInfo)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroupPanel19)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup8)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroupPanel7)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup16)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup11)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup_Loads)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup30)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup2)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroupPanel18)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup34_GEN_TYPE)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup37)
        Me.RibbonTabPage1.Controls.Add(Me.RibbonGroup34W)
        Me.RibbonTabPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabPage1.KeyTip = Nothing
        Me.RibbonTabPage1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabPage1.Name = "RibbonTabPage1"
        Me.RibbonTabPage1.Size = New System.Drawing.Size(1932, 99)
        Me.RibbonTabPage1.TabIndex = 0
        Me.RibbonTabPage1.Text = "General"
        '
        'panelInfo
        '
        Me.panelInfo.Controls.Add(Me.btnProjectInfo)
        Me.panelInfo.Controls.Add(Me.RBTN_Wizard)
        Me.panelInfo.Controls.Add(Me.SPLT_AI_CHAT)
        Me.panelInfo.DialogLauncherButtonEnabled = False
        Me.panelInfo.DialogLauncherButtonVisible = False
        Me.panelInfo.Location = New System.Drawing.Point(1, 1)
        Me.panelInfo.Name = "panelInfo"
        Me.panelInfo.Size = New System.Drawing.Size(158, 94)
        Me.panelInfo.TabIndex = 5
        Me.panelInfo.Text = "Info"
        '
        'btnProjectInfo
        '
        Me.btnProjectInfo.Id = "3060af7e-d6ad-40ea-8086-bf55aef384b3"
        Me.btnProjectInfo.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnProjectInfo.LargeImages.Images"), System.Drawing.Image))})
        Me.btnProjectInfo.Location = New System.Drawing.Point(4, 2)
        Me.btnProjectInfo.Name = "btnProjectInfo"
        Me.btnProjectInfo.ScreenTip.Caption = "Project Information"
        Me.btnProjectInfo.ScreenTip.Text = "Specify the project name, number, and select to run in a fixed design code mode."
        Me.btnProjectInfo.Size = New System.Drawing.Size(42, 72)
        Me.btnProjectInfo.TabIndex = 0
        Me.btnProjectInfo.Text = "Project Info"
        '
        'RBTN_Wizard
        '
        Me.RBTN_Wizard.Id = "cd70d772-7183-4465-b08d-efa73a019415"
        Me.RBTN_Wizard.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Wizard.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Wizard.Location = New System.Drawing.Point(48, 2)
        Me.RBTN_Wizard.Name = "RBTN_Wizard"
        Me.RBTN_Wizard.ScreenTip.Caption = "Wizard"
        Me.RBTN_Wizard.ScreenTip.Text = "Launches a wizard that helps you generate basic excavation models. "
        Me.RBTN_Wizard.Size = New System.Drawing.Size(42, 72)
        Me.RBTN_Wizard.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Wizard.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Wizard.TabIndex = 1
        Me.RBTN_Wizard.Text = "Model Wizard"
        '
        'SPLT_AI_CHAT
        '
        Me.SPLT_AI_CHAT.DescriptionText = Nothing
        Me.SPLT_AI_CHAT.Id = "e1b8335f-e735-46a5-83fb-7b5b69e44035"
        Me.SPLT_AI_CHAT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_AI_CHAT.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_AI_CHAT.Location = New System.Drawing.Point(92, 2)
        Me.SPLT_AI_CHAT.Name = "SPLT_AI_CHAT"
        Me.SPLT_AI_CHAT.Size = New System.Drawing.Size(61, 72)
        Me.SPLT_AI_CHAT.TabIndex = 4
        Me.SPLT_AI_CHAT.Text = "AI Assistant"
        '
        'RibbonGroupPanel19
        '
        Me.RibbonGroupPanel19.Controls.Add(Me.BTN_MoveModel)
        Me.RibbonGroupPanel19.Controls.Add(Me.btnDesignSectionInfo)
        Me.RibbonGroupPanel19.DialogLauncherButtonVisible = False
        Me.RibbonGroupPanel19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroupPanel19.Location = New System.Drawing.Point(159, 1)
        Me.RibbonGroupPanel19.Name = "RibbonGroupPanel19"
        Me.RibbonGroupPanel19.Size = New System.Drawing.Size(146, 94)
        Me.RibbonGroupPanel19.TabIndex = 6
        Me.RibbonGroupPanel19.Text = "Model Limits"
        '
        'BTN_MoveModel
        '
        Me.BTN_MoveModel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BTN_MoveModel.Id = "439beb87-fa25-40c1-9de5-16d4e3b68b0f"
        Me.BTN_MoveModel.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:LargeImageWithText"
        Me.BTN_MoveModel.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_MoveModel.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_MoveModel.Location = New System.Drawing.Point(4, 2)
        Me.BTN_MoveModel.Name = "BTN_MoveModel"
        Me.BTN_MoveModel.ScreenTip.Caption = "Move Elevations"
        Me.BTN_MoveModel.ScreenTip.Text = "You can move all the project coordinates up or down."
        Me.BTN_MoveModel.Size = New System.Drawing.Size(67, 72)
        Me.BTN_MoveModel.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Nothing)})
        Me.BTN_MoveModel.TabIndex = 1
        Me.BTN_MoveModel.Text = "Move Model Elev."
        Me.RibbonGroupPanel19.SetVerticallyDistributed(Me.BTN_MoveModel, True)
        '
        'btnDesignSectionInfo
        '
        Me.btnDesignSectionInfo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnDesignSectionInfo.Id = "8e9c65f4-7a75-4ab2-b547-dff67bd715a2"
        Me.btnDesignSectionInfo.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:LargeImageWithText"
        Me.btnDesignSectionInfo.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnDesignSectionInfo.LargeImages.Images"), System.Drawing.Image))})
        Me.btnDesignSectionInfo.Location = New System.Drawing.Point(73, 2)
        Me.btnDesignSectionInfo.Name = "btnDesignSectionInfo"
        Me.btnDesignSectionInfo.ScreenTip.Caption = "Model Dimensions"
        Me.btnDesignSectionInfo.ScreenTip.Text = "You can change the model dimensions (left, right, top, bottom)"
        Me.btnDesignSectionInfo.Size = New System.Drawing.Size(68, 72)
        Me.btnDesignSectionInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Nothing)})
        Me.btnDesignSectionInfo.TabIndex = 0
        Me.btnDesignSectionInfo.Text = "Model Dim.-Limits"
        Me.RibbonGroupPanel19.SetVerticallyDistributed(Me.btnDesignSectionInfo, True)
        '
        'RibbonGroup8
        '
        Me.RibbonGroup8.Controls.Add(Me.SPLT_SOILS)
        Me.RibbonGroup8.DialogLauncherButtonVisible = False
        Me.RibbonGroup8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup8.Location = New System.Drawing.Point(305, 1)
        Me.RibbonGroup8.Name = "RibbonGroup8"
        Me.RibbonGroup8.Size = New System.Drawing.Size(72, 94)
        Me.RibbonGroup8.TabIndex = 5
        Me.RibbonGroup8.Text = "Soil Types"
        '
        'SPLT_SOILS
        '
        Me.SPLT_SOILS.DescriptionText = Nothing
        Me.SPLT_SOILS.Id = "b05a89e3-1f75-4126-842e-1ebc2a2125ed"
        Me.SPLT_SOILS.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_SOILS.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_SOILS.Location = New System.Drawing.Point(14, 2)
        Me.SPLT_SOILS.Name = "SPLT_SOILS"
        Me.SPLT_SOILS.Popup = Me.PopupMenu29
        Me.SPLT_SOILS.Size = New System.Drawing.Size(42, 72)
        Me.SPLT_SOILS.TabIndex = 1
        Me.SPLT_SOILS.Text = "Soil types"
        '
        'PopupMenu29
        '
        Me.PopupMenu29.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_SuProfileLists, Me.BTN_ImportSoils})
        Me.PopupMenu29.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu29.PlacementMode = Elegant.Ui.PopupPlacementMode.ExpandDown
        Me.PopupMenu29.Size = New System.Drawing.Size(100, 100)
        '
        'BTN_SuProfileLists
        '
        Me.BTN_SuProfileLists.DescriptionText = "You can edit Su profiles with elevation to model more complex conditions. Once def" &
    "ined they can be assigned to any design section."
        Me.BTN_SuProfileLists.Id = "f2162352-b381-4610-8641-e97401058664"
        Me.BTN_SuProfileLists.InformativenessMinimumLevel = "Elegant.Ui.PopupMenuButtonInformativenessLevel:LargeWithDescription"
        Me.BTN_SuProfileLists.Location = New System.Drawing.Point(2, 2)
        Me.BTN_SuProfileLists.Name = "BTN_SuProfileLists"
        Me.BTN_SuProfileLists.Size = New System.Drawing.Size(423, 55)
        Me.BTN_SuProfileLists.TabIndex = 3
        Me.BTN_SuProfileLists.Text = "User defined Su Profile Lists"
        '
        'BTN_ImportSoils
        '
        Me.BTN_ImportSoils.Id = "bd1aefbb-fc95-4d11-9277-6fda94e3d0c3"
        Me.BTN_ImportSoils.Location = New System.Drawing.Point(2, 57)
        Me.BTN_ImportSoils.Name = "BTN_ImportSoils"
        Me.BTN_ImportSoils.Size = New System.Drawing.Size(423, 23)
        Me.BTN_ImportSoils.TabIndex = 5
        Me.BTN_ImportSoils.Text = "Import soils and borings from exiting file"
        '
        'RibbonGroupPanel7
        '
        Me.RibbonGroupPanel7.Controls.Add(Me.ListBoringDS)
        Me.RibbonGroupPanel7.Controls.Add(Me.RBTN_EditBoring2)
        Me.RibbonGroupPanel7.Controls.Add(Me.BTN_CustomLayers)
        Me.RibbonGroupPanel7.DialogLauncherButtonVisible = False
        Me.RibbonGroupPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroupPanel7.Location = New System.Drawing.Point(377, 1)
        Me.RibbonGroupPanel7.Name = "RibbonGroupPanel7"
        Me.RibbonGroupPanel7.Size = New System.Drawing.Size(145, 94)
        Me.RibbonGroupPanel7.TabIndex = 5
        Me.RibbonGroupPanel7.Text = "Use Boring"
        '
        'ListBoringDS
        '
        Me.ListBoringDS.Editable = False
        Me.ListBoringDS.FormattingEnabled = False
        Me.ListBoringDS.Id = "ae4acb1b-27bb-4f65-bd13-940e58e9ce24"
        Me.ListBoringDS.Location = New System.Drawing.Point(4, 2)
        Me.ListBoringDS.Name = "ListBoringDS"
        Me.ListBoringDS.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.ListBoringDS.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.ListBoringDS.Size = New System.Drawing.Size(136, 24)
        Me.ListBoringDS.TabIndex = 0
        Me.ListBoringDS.TextEditorWidth = 117
        Me.RibbonGroupPanel7.SetVerticallyDistributed(Me.ListBoringDS, True)
        '
        'RBTN_EditBoring2
        '
        Me.RBTN_EditBoring2.Id = "f2205dcc-4404-45d3-ba5f-67ff737588cd"
        Me.RBTN_EditBoring2.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_EditBoring2.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_EditBoring2.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_EditBoring2.Location = New System.Drawing.Point(4, 26)
        Me.RBTN_EditBoring2.Name = "RBTN_EditBoring2"
        Me.RBTN_EditBoring2.ScreenTip.Caption = "Edit boring"
        Me.RBTN_EditBoring2.ScreenTip.Text = "Edit the boring used in the current design section."
        Me.RBTN_EditBoring2.Size = New System.Drawing.Size(83, 24)
        Me.RBTN_EditBoring2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_EditBoring2.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_EditBoring2.TabIndex = 1
        Me.RBTN_EditBoring2.Text = "Edit Boring"
        Me.RibbonGroupPanel7.SetVerticallyDistributed(Me.RBTN_EditBoring2, True)
        '
        'BTN_CustomLayers
        '
        Me.BTN_CustomLayers.DescriptionText = Nothing
        Me.BTN_CustomLayers.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BTN_CustomLayers.Id = "945d53c2-4604-4f14-adcc-32c199c2c24a"
        Me.BTN_CustomLayers.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_CustomLayers.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_CustomLayers.Location = New System.Drawing.Point(4, 50)
        Me.BTN_CustomLayers.Name = "BTN_CustomLayers"
        Me.BTN_CustomLayers.Popup = Me.PopupMenu4
        Me.BTN_CustomLayers.Size = New System.Drawing.Size(113, 24)
        Me.BTN_CustomLayers.TabIndex = 2
        Me.BTN_CustomLayers.Text = "Custom layers"
        '
        'PopupMenu4
        '
        Me.PopupMenu4.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_customLayers, Me.Separator1, Me.BTN_ResetCustomLayers, Me.Separator9, Me.TOG_DrawCustomLayerLine})
        Me.PopupMenu4.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu4.PlacementMode = Elegant.Ui.PopupPlacementMode.ExpandDown
        Me.PopupMenu4.Size = New System.Drawing.Size(100, 100)
        '
        'TOG_customLayers
        '
        Me.TOG_customLayers.Id = "0e130d77-c00f-4407-99a9-df142949878e"
        Me.TOG_customLayers.Location = New System.Drawing.Point(2, 2)
        Me.TOG_customLayers.Name = "TOG_customLayers"
        Me.TOG_customLayers.Size = New System.Drawing.Size(230, 23)
        Me.TOG_customLayers.TabIndex = 4
        Me.TOG_customLayers.Text = "Use custom layers"
        '
        'Separator1
        '
        Me.Separator1.Id = "1a0853d6-207f-434d-ac1e-08cd5bc0c92e"
        Me.Separator1.Location = New System.Drawing.Point(2, 25)
        Me.Separator1.Name = "Separator1"
        Me.Separator1.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator1.Size = New System.Drawing.Size(230, 5)
        Me.Separator1.TabIndex = 5
        Me.Separator1.Text = "Separator1"
        '
        'BTN_ResetCustomLayers
        '
        Me.BTN_ResetCustomLayers.Id = "00959c2e-c6c0-4bd0-8d15-f3b73cd7d122"
        Me.BTN_ResetCustomLayers.Location = New System.Drawing.Point(2, 30)
        Me.BTN_ResetCustomLayers.Name = "BTN_ResetCustomLayers"
        Me.BTN_ResetCustomLayers.Size = New System.Drawing.Size(230, 23)
        Me.BTN_ResetCustomLayers.TabIndex = 8
        Me.BTN_ResetCustomLayers.Text = "Reset custom layers from boring"
        '
        'Separator9
        '
        Me.Separator9.Id = "2d7ee721-d0a8-4ac1-a04a-36b5b5cbc3bc"
        Me.Separator9.Location = New System.Drawing.Point(2, 53)
        Me.Separator9.Name = "Separator9"
        Me.Separator9.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator9.Size = New System.Drawing.Size(230, 5)
        Me.Separator9.TabIndex = 6
        Me.Separator9.Text = "Separator9"
        '
        'TOG_DrawCustomLayerLine
        '
        Me.TOG_DrawCustomLayerLine.Id = "cc8021cf-2df2-4ff5-80e9-463020a3f2f3"
        Me.TOG_DrawCustomLayerLine.Location = New System.Drawing.Point(2, 58)
        Me.TOG_DrawCustomLayerLine.Name = "TOG_DrawCustomLayerLine"
        Me.TOG_DrawCustomLayerLine.Size = New System.Drawing.Size(230, 23)
        Me.TOG_DrawCustomLayerLine.TabIndex = 3
        Me.TOG_DrawCustomLayerLine.Text = "Draw a soi layer line"
        '
        'RibbonGroup16
        '
        Me.RibbonGroup16.Controls.Add(Me.Separator6)
        Me.RibbonGroup16.Controls.Add(Me.Panel8)
        Me.RibbonGroup16.DialogLauncherButtonVisible = False
        Me.RibbonGroup16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup16.Location = New System.Drawing.Point(522, 1)
        Me.RibbonGroup16.Name = "RibbonGroup16"
        Me.RibbonGroup16.Size = New System.Drawing.Size(164, 94)
        Me.RibbonGroup16.TabIndex = 6
        Me.RibbonGroup16.Text = "Elevations"
        '
        'Separator6
        '
        Me.Separator6.Id = "6561a4be-132e-4860-8645-8c34142dc925"
        Me.Separator6.Location = New System.Drawing.Point(5, 6)
        Me.Separator6.Name = "Separator6"
        Me.Separator6.Size = New System.Drawing.Size(3, 61)
        Me.Separator6.TabIndex = 4
        Me.Separator6.Text = "Separator6"
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.LAB_W_L)
        Me.Panel8.Controls.Add(Me.RTXT_Water_Left)
        Me.Panel8.Controls.Add(Me.Label8)
        Me.Panel8.Controls.Add(Me.RTXT_SurfaceEL_EL)
        Me.Panel8.Location = New System.Drawing.Point(10, 2)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(150, 69)
        Me.Panel8.TabIndex = 5
        Me.Panel8.Text = "Panel8"
        '
        'LAB_W_L
        '
        Me.LAB_W_L.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LAB_W_L.Location = New System.Drawing.Point(3, 24)
        Me.LAB_W_L.Name = "LAB_W_L"
        Me.LAB_W_L.Size = New System.Drawing.Size(73, 22)
        Me.LAB_W_L.TabIndex = 3
        Me.LAB_W_L.Text = "Water"
        Me.LAB_W_L.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'RTXT_Water_Left
        '
        Me.RTXT_Water_Left.BackColor = System.Drawing.SystemColors.Window
        Me.RTXT_Water_Left.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.RTXT_Water_Left.DecimalPlaces = 2
        Me.RTXT_Water_Left.Id = "150886d8-4334-46c6-9387-eaff40361777"
        Me.RTXT_Water_Left.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.RTXT_Water_Left.Location = New System.Drawing.Point(83, 22)
        Me.RTXT_Water_Left.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.RTXT_Water_Left.Minimum = New Decimal(New Integer() {1215752192, 23, 0, -2147483648})
        Me.RTXT_Water_Left.Name = "RTXT_Water_Left"
        Me.RTXT_Water_Left.ScreenTip.Caption = "Left Side Water Elevation"
        Me.RTXT_Water_Left.ScreenTip.Text = "Change water elevation at the left side. "
        Me.RTXT_Water_Left.Size = New System.Drawing.Size(67, 21)
        Me.RTXT_Water_Left.TabIndex = 0
        Me.RTXT_Water_Left.TextEditorWidth = 44
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label8.Location = New System.Drawing.Point(3, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(75, 24)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Ground"
        Me.Label8.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'RTXT_SurfaceEL_EL
        '
        Me.RTXT_SurfaceEL_EL.BackColor = System.Drawing.SystemColors.Window
        Me.RTXT_SurfaceEL_EL.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.RTXT_SurfaceEL_EL.DecimalPlaces = 2
        Me.RTXT_SurfaceEL_EL.Id = "0b3987dd-2fa2-42ce-9d99-8d028a3c7580"
        Me.RTXT_SurfaceEL_EL.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.RTXT_SurfaceEL_EL.Location = New System.Drawing.Point(83, 1)
        Me.RTXT_SurfaceEL_EL.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.RTXT_SurfaceEL_EL.Minimum = New Decimal(New Integer() {1215752192, 23, 0, -2147483648})
        Me.RTXT_SurfaceEL_EL.Name = "RTXT_SurfaceEL_EL"
        Me.RTXT_SurfaceEL_EL.ScreenTip.Caption = "Left Surface Elevation"
        Me.RTXT_SurfaceEL_EL.ScreenTip.Text = "Change the elevation for the left surface."
        Me.RTXT_SurfaceEL_EL.Size = New System.Drawing.Size(67, 21)
        Me.RTXT_SurfaceEL_EL.TabIndex = 0
        Me.RTXT_SurfaceEL_EL.TextEditorWidth = 44
        '
        'RibbonGroup11
        '
        Me.RibbonGroup11.Controls.Add(Me.BTN_EditPile)
        Me.RibbonGroup11.Controls.Add(Me.BTN_Helical)
        Me.RibbonGroup11.Controls.Add(Me.BTN_PileSections)
        Me.RibbonGroup11.DialogLauncherButtonVisible = False
        Me.RibbonGroup11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup11.Location = New System.Drawing.Point(686, 1)
        Me.RibbonGroup11.Name = "RibbonGroup11"
        Me.RibbonGroup11.Size = New System.Drawing.Size(182, 94)
        Me.RibbonGroup11.TabIndex = 7
        Me.RibbonGroup11.Text = "Pile Sections"
        '
        'BTN_EditPile
        '
        Me.BTN_EditPile.Id = "0b8d1228-3493-4987-b698-e53ad80df9e5"
        Me.BTN_EditPile.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EditPile.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_EditPile.Location = New System.Drawing.Point(4, 2)
        Me.BTN_EditPile.Name = "BTN_EditPile"
        Me.BTN_EditPile.Size = New System.Drawing.Size(42, 72)
        Me.BTN_EditPile.TabIndex = 4
        Me.BTN_EditPile.Text = "Edit pile"
        '
        'BTN_Helical
        '
        Me.BTN_Helical.Id = "c1ed3bd7-d68e-4ca1-acca-3fa4ace78113"
        Me.BTN_Helical.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Helical.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_Helical.Location = New System.Drawing.Point(48, 2)
        Me.BTN_Helical.Name = "BTN_Helical"
        Me.BTN_Helical.ScreenTip.Caption = "Helical Pile Section Database"
        Me.BTN_Helical.ScreenTip.Text = "Edits the helical pile section types. Then you can reuse on any design section or " &
    "pile."
        Me.BTN_Helical.Size = New System.Drawing.Size(80, 72)
        Me.BTN_Helical.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Helical.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Helical.TabIndex = 3
        Me.BTN_Helical.Text = "Helical anchor sections"
        '
        'BTN_PileSections
        '
        Me.BTN_PileSections.Id = "930288fb-7986-484a-88df-c170463bd5fa"
        Me.BTN_PileSections.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_PileSections.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_PileSections.Location = New System.Drawing.Point(130, 2)
        Me.BTN_PileSections.Name = "BTN_PileSections"
        Me.BTN_PileSections.ScreenTip.Caption = "Helical Pile Section Database"
        Me.BTN_PileSections.ScreenTip.Text = "Edits the helical pile section types. Then you can reuse on any design section or " &
    "pile."
        Me.BTN_PileSections.Size = New System.Drawing.Size(47, 72)
        Me.BTN_PileSections.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_PileSections.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_PileSections.TabIndex = 5
        Me.BTN_PileSections.Text = "Pile sections"
        '
        'RibbonGroup_Loads
        '
        Me.RibbonGroup_Loads.Controls.Add(Me.BTN_EditLoads)
        Me.RibbonGroup_Loads.Controls.Add(Me.DRP_Loads)
        Me.RibbonGroup_Loads.Controls.Add(Me.SPL_IMPORT_LOADS)
        Me.RibbonGroup_Loads.DialogLauncherButtonVisible = False
        Me.RibbonGroup_Loads.Location = New System.Drawing.Point(868, 1)
        Me.RibbonGroup_Loads.Name = "RibbonGroup_Loads"
        Me.RibbonGroup_Loads.Size = New System.Drawing.Size(152, 94)
        Me.RibbonGroup_Loads.TabIndex = 10
        Me.RibbonGroup_Loads.Text = "External loads"
        '
        'BTN_EditLoads
        '
        Me.BTN_EditLoads.Id = "81e41b5f-a418-4bd1-883e-f42c5cbd0fb7"
        Me.BTN_EditLoads.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EditLoads.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_EditLoads.Location = New System.Drawing.Point(4, 2)
        Me.BTN_EditLoads.Name = "BTN_EditLoads"
        Me.BTN_EditLoads.ScreenTip.Caption = "Edit pile loads"
        Me.BTN_EditLoads.ScreenTip.Text = "You can define a number of loads on each pile. The loads can be changed at any sta" &
    "ge."
        Me.BTN_EditLoads.Size = New System.Drawing.Size(55, 72)
        Me.BTN_EditLoads.TabIndex = 0
        Me.BTN_EditLoads.Text = "Edit / add pile loads"
        '
        'DRP_Loads
        '
        Me.DRP_Loads.Id = "68460df2-a9a1-4d2f-8d08-d0467421073e"
        Me.DRP_Loads.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("DRP_Loads.LargeImages.Images"), System.Drawing.Image))})
        Me.DRP_Loads.Location = New System.Drawing.Point(61, 2)
        Me.DRP_Loads.Name = "DRP_Loads"
        Me.DRP_Loads.Popup = Me.PopupMenu26
        Me.DRP_Loads.Size = New System.Drawing.Size(42, 72)
        Me.DRP_Loads.TabIndex = 1
        Me.DRP_Loads.Text = "Draw loads"
        '
        'PopupMenu26
        '
        Me.PopupMenu26.Items.AddRange(New System.Windows.Forms.Control() {Me.Separator26, Me.btnAddStripSurcharge2})
        Me.PopupMenu26.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu26.PlacementMode = Elegant.Ui.PopupPlacementMode.ExpandDown
        Me.PopupMenu26.Size = New System.Drawing.Size(100, 100)
        '
        'Separator26
        '
        Me.Separator26.Id = "e7c0fe61-614c-4233-8ad1-cdb2d9fc4090"
        Me.Separator26.InformativenessFixedLevel = "Elegant.Ui.PopupMenuSeparatorInformativenessLevel:SeparatorWithText"
        Me.Separator26.Location = New System.Drawing.Point(2, 2)
        Me.Separator26.Name = "Separator26"
        Me.Separator26.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator26.Size = New System.Drawing.Size(252, 20)
        Me.Separator26.TabIndex = 3
        Me.Separator26.Text = "Surcharges applied to surface and model"
        '
        'btnAddStripSurcharge2
        '
        Me.btnAddStripSurcharge2.Id = "29ebb9c0-5f90-4c59-8e1a-4b41af2c3ebe"
        Me.btnAddStripSurcharge2.Location = New System.Drawing.Point(2, 22)
        Me.btnAddStripSurcharge2.Name = "btnAddStripSurcharge2"
        Me.btnAddStripSurcharge2.Size = New System.Drawing.Size(252, 23)
        Me.btnAddStripSurcharge2.TabIndex = 4
        Me.btnAddStripSurcharge2.Text = "Draw 2D surface load"
        '
        'SPL_IMPORT_LOADS
        '
        Me.SPL_IMPORT_LOADS.DescriptionText = Nothing
        Me.SPL_IMPORT_LOADS.Id = "39247881-0cfb-4854-bfd7-1962b0ef65ed"
        Me.SPL_IMPORT_LOADS.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPL_IMPORT_LOADS.LargeImages.Images"), System.Drawing.Image))})
        Me.SPL_IMPORT_LOADS.Location = New System.Drawing.Point(105, 2)
        Me.SPL_IMPORT_LOADS.Name = "SPL_IMPORT_LOADS"
        Me.SPL_IMPORT_LOADS.Popup = Me.PopupMenu28
        Me.SPL_IMPORT_LOADS.Size = New System.Drawing.Size(42, 72)
        Me.SPL_IMPORT_LOADS.TabIndex = 3
        Me.SPL_IMPORT_LOADS.Text = "Import loads"
        '
        'PopupMenu28
        '
        Me.PopupMenu28.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_IMPORT_LOADS_SAP, Me.BTN_ImportSAP2000_TAB, Me.BTN_IMPORT_LOADS_ETABS, Me.BTN_IMPORT_LOADS_ETABS_TAB, Me.BTN_IMPORT_LOADS_ROBOT, Me.BTN_ADD_NEW_LOADIMPORTER})
        Me.PopupMenu28.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu28.PlacementMode = Elegant.Ui.PopupPlacementMode.ExpandDown
        Me.PopupMenu28.Size = New System.Drawing.Size(100, 100)
        '
        'BTN_IMPORT_LOADS_SAP
        '
        Me.BTN_IMPORT_LOADS_SAP.Id = "f983cd0a-c7e8-4784-a07e-a32dab24bebf"
        Me.BTN_IMPORT_LOADS_SAP.Location = New System.Drawing.Point(2, 2)
    End Sub
End Class
