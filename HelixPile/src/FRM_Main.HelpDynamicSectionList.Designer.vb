Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart12()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.TOG_CF_TAB_3.Tag = "3"
        Me.TOG_CF_TAB_3.Text = "Table on bottom left of model"
        '
        'TOG_CF_TAB_MINUS
        '
        Me.TOG_CF_TAB_MINUS.Id = "960abee3-2ad4-4e42-9d73-02693046756c"
        Me.TOG_CF_TAB_MINUS.Location = New System.Drawing.Point(2, 94)
        Me.TOG_CF_TAB_MINUS.Name = "TOG_CF_TAB_MINUS"
        Me.TOG_CF_TAB_MINUS.RadioGroupName = "CF1"
        Me.TOG_CF_TAB_MINUS.Size = New System.Drawing.Size(226, 23)
        Me.TOG_CF_TAB_MINUS.TabIndex = 7
        Me.TOG_CF_TAB_MINUS.Tag = "-1"
        Me.TOG_CF_TAB_MINUS.Text = "Show table on boring"
        '
        'TOG_ShowAllFactors
        '
        Me.TOG_ShowAllFactors.Id = "037f0955-357f-4a85-9945-d6a2b4e7a439"
        Me.TOG_ShowAllFactors.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TOG_ShowAllFactors.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TOG_ShowAllFactors.Location = New System.Drawing.Point(10, 2)
        Me.TOG_ShowAllFactors.Name = "TOG_ShowAllFactors"
        Me.TOG_ShowAllFactors.Pressed = True
        Me.TOG_ShowAllFactors.Size = New System.Drawing.Size(9, 0)
        Me.TOG_ShowAllFactors.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowAllFactors.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_ShowAllFactors.TabIndex = 7
        '
        'RibbonGroup64
        '
        Me.RibbonGroup64.Controls.Add(Me.TLSTR_TopView)
        Me.RibbonGroup64.DialogLauncherButtonVisible = False
        Me.RibbonGroup64.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup64.Location = New System.Drawing.Point(539, 1)
        Me.RibbonGroup64.Name = "RibbonGroup64"
        Me.RibbonGroup64.Size = New System.Drawing.Size(85, 0)
        Me.RibbonGroup64.TabIndex = 9
        Me.RibbonGroup64.Text = "Plans"
        '
        'TLSTR_TopView
        '
        Me.TLSTR_TopView.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TLSTR_TopView.Id = "83e73657-9463-40ab-82dc-dcec15c31533"
        Me.TLSTR_TopView.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TLSTR_TopView.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TLSTR_TopView.Location = New System.Drawing.Point(12, 2)
        Me.TLSTR_TopView.Name = "TLSTR_TopView"
        Me.TLSTR_TopView.ScreenTip.Caption = "Top View of Current Design Section"
        Me.TLSTR_TopView.ScreenTip.Text = "Generates a top view (from above) for the current design section."
        Me.TLSTR_TopView.Size = New System.Drawing.Size(60, 0)
        Me.TLSTR_TopView.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TLSTR_TopView.SmallImages.Images"), System.Drawing.Image))})
        Me.TLSTR_TopView.TabIndex = 0
        Me.TLSTR_TopView.Text = "Top View"
        '
        'RibbonTabHelp
        '
        Me.RibbonTabHelp.Controls.Add(Me.RibbonGroup6)
        Me.RibbonTabHelp.Controls.Add(Me.RibbonGroup14)
        Me.RibbonTabHelp.Controls.Add(Me.RibbonGroup1)
        Me.RibbonTabHelp.Controls.Add(Me.RibbonGroupPanel1)
        Me.RibbonTabHelp.Controls.Add(Me.panelLocale)
        Me.RibbonTabHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabHelp.KeyTip = Nothing
        Me.RibbonTabHelp.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabHelp.Name = "RibbonTabHelp"
        Me.RibbonTabHelp.Size = New System.Drawing.Size(1940, 99)
        Me.RibbonTabHelp.TabIndex = 0
        Me.RibbonTabHelp.Text = "Help"
        '
        'RibbonGroup6
        '
        Me.RibbonGroup6.Controls.Add(Me.BTN_WhatIsNew)
        Me.RibbonGroup6.Controls.Add(Me.BTN_OpenHelpManual)
        Me.RibbonGroup6.Controls.Add(Me.BTN_OpenDocs)
        Me.RibbonGroup6.Controls.Add(Me.BTN_OpenTheoryMan)
        Me.RibbonGroup6.Controls.Add(Me.BTN_KnowledgeBase)
        Me.RibbonGroup6.DialogLauncherButtonVisible = False
        Me.RibbonGroup6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup6.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup6.Name = "RibbonGroup6"
        Me.RibbonGroup6.Size = New System.Drawing.Size(389, 94)
        Me.RibbonGroup6.TabIndex = 5
        Me.RibbonGroup6.Text = "Help and Manuals"
        '
        'BTN_WhatIsNew
        '
        Me.BTN_WhatIsNew.Id = "1657f2d9-43a4-41ac-8e1d-91e1e0b9ce3b"
        Me.BTN_WhatIsNew.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_WhatIsNew.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_WhatIsNew.Location = New System.Drawing.Point(97, 2)
        Me.BTN_WhatIsNew.Name = "BTN_WhatIsNew"
        Me.BTN_WhatIsNew.Size = New System.Drawing.Size(74, 0)
        Me.BTN_WhatIsNew.TabIndex = 3
        Me.BTN_WhatIsNew.Tag = "2"
        Me.BTN_WhatIsNew.Text = "What is new?"
        Me.BTN_WhatIsNew.Visible = False
        '
        'BTN_OpenHelpManual
        '
        Me.BTN_OpenHelpManual.Id = "31afbcf8-e511-40e4-b74b-1431ced1123c"
        Me.BTN_OpenHelpManual.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_OpenHelpManual.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_OpenHelpManual.Location = New System.Drawing.Point(97, 2)
        Me.BTN_OpenHelpManual.Name = "BTN_OpenHelpManual"
        Me.BTN_OpenHelpManual.Size = New System.Drawing.Size(98, 0)
        Me.BTN_OpenHelpManual.TabIndex = 4
        Me.BTN_OpenHelpManual.Tag = "2"
        Me.BTN_OpenHelpManual.Text = "Open Help Manual"
        '
        'BTN_OpenDocs
        '
        Me.BTN_OpenDocs.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BTN_OpenDocs.Id = "f055a881-503b-497a-8b2a-15e2026827a1"
        Me.BTN_OpenDocs.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_OpenDocs.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_OpenDocs.Location = New System.Drawing.Point(97, 2)
        Me.BTN_OpenDocs.Name = "BTN_OpenDocs"
        Me.BTN_OpenDocs.Size = New System.Drawing.Size(194, 0)
        Me.BTN_OpenDocs.TabIndex = 5
        Me.BTN_OpenDocs.Tag = "2"
        Me.BTN_OpenDocs.Text = "Open technical documents folder"
        Me.BTN_OpenDocs.Visible = False
        '
        'BTN_OpenTheoryMan
        '
        Me.BTN_OpenTheoryMan.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BTN_OpenTheoryMan.Id = "2d84d04e-6c4d-4e44-b6fe-74095c4c6bc6"
        Me.BTN_OpenTheoryMan.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_OpenTheoryMan.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_OpenTheoryMan.Location = New System.Drawing.Point(97, 2)
        Me.BTN_OpenTheoryMan.Name = "BTN_OpenTheoryMan"
        Me.BTN_OpenTheoryMan.Size = New System.Drawing.Size(181, 0)
        Me.BTN_OpenTheoryMan.TabIndex = 6
        Me.BTN_OpenTheoryMan.Tag = "2"
        Me.BTN_OpenTheoryMan.Text = "Open theory manuals webpage"
        '
        'BTN_KnowledgeBase
        '
        Me.BTN_KnowledgeBase.Id = "4b116511-52ce-494a-8e2e-d1f70ea6e24e"
        Me.BTN_KnowledgeBase.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_KnowledgeBase.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_KnowledgeBase.Location = New System.Drawing.Point(97, 2)
        Me.BTN_KnowledgeBase.Name = "BTN_KnowledgeBase"
        Me.BTN_KnowledgeBase.ScreenTip.Caption = "Wizard"
        Me.BTN_KnowledgeBase.ScreenTip.Text = "Launches a wizard that helps you generate basic excavation models. "
        Me.BTN_KnowledgeBase.Size = New System.Drawing.Size(88, 0)
        Me.BTN_KnowledgeBase.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_KnowledgeBase.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_KnowledgeBase.TabIndex = 8
        Me.BTN_KnowledgeBase.Text = "Knowledge base"
        '
        'RibbonGroup14
        '
        Me.RibbonGroup14.Controls.Add(Me.Button2)
        Me.RibbonGroup14.Controls.Add(Me.Button3)
        Me.RibbonGroup14.DialogLauncherButtonVisible = False
        Me.RibbonGroup14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup14.Location = New System.Drawing.Point(390, 1)
        Me.RibbonGroup14.Name = "RibbonGroup14"
        Me.RibbonGroup14.Size = New System.Drawing.Size(133, 94)
        Me.RibbonGroup14.TabIndex = 6
        Me.RibbonGroup14.Text = "Other"
        '
        'Button2
        '
        Me.Button2.Id = "34110b47-4f8a-4af2-8f75-5e122d2f6d38"
        Me.Button2.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("Button2.LargeImages.Images"), System.Drawing.Image))})
        Me.Button2.Location = New System.Drawing.Point(7, 2)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(37, 0)
        Me.Button2.TabIndex = 3
        Me.Button2.Tag = "0"
        Me.Button2.Text = "About"
        '
        'Button3
        '
        Me.Button3.Id = "a43f4c6e-a584-4409-bc9f-559f94f413e4"
        Me.Button3.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("Button3.LargeImages.Images"), System.Drawing.Image))})
        Me.Button3.Location = New System.Drawing.Point(7, 2)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(118, 0)
        Me.Button3.TabIndex = 4
        Me.Button3.Tag = "1"
        Me.Button3.Text = "E.U.L.A (Terms of Use)"
        '
        'RibbonGroup1
        '
        Me.RibbonGroup1.Controls.Add(Me.DropSave)
        Me.RibbonGroup1.Controls.Add(Me.DropOpen)
        Me.RibbonGroup1.DialogLauncherButtonVisible = False
        Me.RibbonGroup1.Location = New System.Drawing.Point(523, 1)
        Me.RibbonGroup1.Name = "RibbonGroup1"
        Me.RibbonGroup1.Size = New System.Drawing.Size(95, 94)
        Me.RibbonGroup1.TabIndex = 13
        Me.RibbonGroup1.Visible = False
        '
        'RibbonGroupPanel1
        '
        Me.RibbonGroupPanel1.Controls.Add(Me.btnSettings)
        Me.RibbonGroupPanel1.Controls.Add(Me.BTN_CheckUpdates)
        Me.RibbonGroupPanel1.DialogLauncherButtonEnabled = False
        Me.RibbonGroupPanel1.DialogLauncherButtonVisible = False
        Me.RibbonGroupPanel1.Location = New System.Drawing.Point(618, 1)
        Me.RibbonGroupPanel1.Name = "RibbonGroupPanel1"
        Me.RibbonGroupPanel1.Size = New System.Drawing.Size(112, 94)
        Me.RibbonGroupPanel1.TabIndex = 8
        Me.RibbonGroupPanel1.Text = "Settings"
        '
        'btnSettings
        '
        Me.btnSettings.Id = "20cd80f1-e618-464f-a05a-9bd55232e8d4"
        Me.btnSettings.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnSettings.LargeImages.Images"), System.Drawing.Image))})
        Me.btnSettings.Location = New System.Drawing.Point(30, 2)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.ScreenTip.Caption = "Default Settings"
        Me.btnSettings.ScreenTip.Text = "Modify options when the program starts."
        Me.btnSettings.Size = New System.Drawing.Size(47, 0)
        Me.btnSettings.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnSettings.SmallImages.Images"), System.Drawing.Image))})
        Me.btnSettings.TabIndex = 0
        Me.btnSettings.Text = "Settings"
        '
        'BTN_CheckUpdates
        '
        Me.BTN_CheckUpdates.Id = "added0ed-6d87-49a2-9b4a-0f911a9928ee"
        Me.BTN_CheckUpdates.InformativenessFixedLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.LargeImageWithText
        Me.BTN_CheckUpdates.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_CheckUpdates.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_CheckUpdates.Location = New System.Drawing.Point(30, 2)
        Me.BTN_CheckUpdates.Name = "BTN_CheckUpdates"
        Me.BTN_CheckUpdates.Size = New System.Drawing.Size(50, 0)
        Me.BTN_CheckUpdates.TabIndex = 8
        Me.BTN_CheckUpdates.Text = "Check for updates"
        '
        'panelLocale
        '
        Me.panelLocale.Controls.Add(Me.listLanguages)
        Me.panelLocale.DialogLauncherButtonEnabled = False
        Me.panelLocale.DialogLauncherButtonVisible = False
        Me.panelLocale.Location = New System.Drawing.Point(730, 1)
        Me.panelLocale.Name = "panelLocale"
        Me.panelLocale.Size = New System.Drawing.Size(196, 94)
        Me.panelLocale.TabIndex = 7
        Me.panelLocale.Text = "Locale"
        '
        'listLanguages
        '
        Me.listLanguages.Editable = False
        Me.listLanguages.FormattingEnabled = False
        Me.listLanguages.Id = "95221bf8-cc47-4db7-a00a-3ef758c132e9"
        Me.listLanguages.Items.AddRange(New Object() {"Italiano", "English"})
        Me.listLanguages.Location = New System.Drawing.Point(4, 2)
        Me.listLanguages.Name = "listLanguages"
        Me.listLanguages.Size = New System.Drawing.Size(187, 19)
        Me.listLanguages.TabIndex = 0
        Me.listLanguages.TextEditorWidth = 168
        Me.listLanguages.Visible = False
        '
        'RibbonTabPageDynamic
        '
        Me.RibbonTabPageDynamic.Controls.Add(Me.RibbonGroup39EQ)
        Me.RibbonTabPageDynamic.Controls.Add(Me.RibbonGroup34)
        Me.RibbonTabPageDynamic.Controls.Add(Me.RibbonGroupPanel_EQ1)
        Me.RibbonTabPageDynamic.Controls.Add(Me.Ribbon_Dynamic_PostProcess)
        Me.RibbonTabPageDynamic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabPageDynamic.KeyTip = Nothing
        Me.RibbonTabPageDynamic.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabPageDynamic.Name = "RibbonTabPageDynamic"
        Me.RibbonTabPageDynamic.Size = New System.Drawing.Size(1988, 99)
        Me.RibbonTabPageDynamic.TabIndex = 0
        Me.RibbonTabPageDynamic.Text = "Dynamic"
        '
        'RibbonGroup39EQ
        '
        Me.RibbonGroup39EQ.Controls.Add(Me.BTN_LEM_EQ)
        Me.RibbonGroup39EQ.DialogLauncherButtonVisible = False
        Me.RibbonGroup39EQ.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup39EQ.Name = "RibbonGroup39EQ"
        Me.RibbonGroup39EQ.Size = New System.Drawing.Size(127, 0)
        Me.RibbonGroup39EQ.TabIndex = 14
        Me.RibbonGroup39EQ.Text = "Seismic options"
        '
        'BTN_LEM_EQ
        '
        Me.BTN_LEM_EQ.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BTN_LEM_EQ.Id = "cf71e096-51a8-4cbf-b950-b4e455120e5c"
        Me.BTN_LEM_EQ.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.LargeImageWithText
        Me.BTN_LEM_EQ.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_LEM_EQ.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_LEM_EQ.Location = New System.Drawing.Point(4, 2)
        Me.BTN_LEM_EQ.Name = "BTN_LEM_EQ"
        Me.BTN_LEM_EQ.ScreenTip.Caption = "Seismic Method Options"
        Me.BTN_LEM_EQ.ScreenTip.Text = "This button launches the dialog for editing all available seismic options."
        Me.BTN_LEM_EQ.Size = New System.Drawing.Size(118, 0)
        Me.BTN_LEM_EQ.TabIndex = 2
        Me.BTN_LEM_EQ.Text = "LEM Seismic Options (sidewalls etc)"
        '
        'RibbonGroup34
        '
        Me.RibbonGroup34.Controls.Add(Me.BTN_DynamicSettings)
        Me.RibbonGroup34.Controls.Add(Me.BTN_TimeHistories)
        Me.RibbonGroup34.DialogLauncherButtonVisible = False
        Me.RibbonGroup34.Location = New System.Drawing.Point(128, 1)
        Me.RibbonGroup34.Name = "RibbonGroup34"
        Me.RibbonGroup34.Size = New System.Drawing.Size(113, 0)
        Me.RibbonGroup34.TabIndex = 1
        Me.RibbonGroup34.Text = "Dynamic Analysis"
        '
        'BTN_DynamicSettings
        '
        Me.BTN_DynamicSettings.Id = "24a2aff7-59ab-469c-8520-a2da48e9b689"
        Me.BTN_DynamicSettings.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_DynamicSettings.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_DynamicSettings.Location = New System.Drawing.Point(10, 2)
        Me.BTN_DynamicSettings.Name = "BTN_DynamicSettings"
        Me.BTN_DynamicSettings.Size = New System.Drawing.Size(91, 0)
        Me.BTN_DynamicSettings.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_DynamicSettings.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_DynamicSettings.TabIndex = 1
        Me.BTN_DynamicSettings.Text = "Dynamic Settings"
        '
        'BTN_TimeHistories
        '
        Me.BTN_TimeHistories.Id = "5facecba-381c-4093-8dd8-070e8ed54844"
        Me.BTN_TimeHistories.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_TimeHistories.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_TimeHistories.Location = New System.Drawing.Point(10, 2)
        Me.BTN_TimeHistories.Name = "BTN_TimeHistories"
        Me.BTN_TimeHistories.Size = New System.Drawing.Size(73, 0)
        Me.BTN_TimeHistories.TabIndex = 1
        Me.BTN_TimeHistories.Text = "Time histories"
        '
        'RibbonGroupPanel_EQ1
        '
        Me.RibbonGroupPanel_EQ1.Controls.Add(Me.CHK_UseSeismic)
        Me.RibbonGroupPanel_EQ1.Controls.Add(Me.PanelEQ)
        Me.RibbonGroupPanel_EQ1.DialogLauncherButtonVisible = False
        Me.RibbonGroupPanel_EQ1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroupPanel_EQ1.Enabled = False
        Me.RibbonGroupPanel_EQ1.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupInformativenessLevel.Expanded
        Me.RibbonGroupPanel_EQ1.Location = New System.Drawing.Point(241, 1)
        Me.RibbonGroupPanel_EQ1.Name = "RibbonGroupPanel_EQ1"
        Me.RibbonGroupPanel_EQ1.Size = New System.Drawing.Size(456, 0)
        Me.RibbonGroupPanel_EQ1.TabIndex = 13
        Me.RibbonGroupPanel_EQ1.Text = "Dynamic Earthquake analysis"
        '
        'CHK_UseSeismic
        '
        Me.CHK_UseSeismic.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.CHK_UseSeismic.Id = "7005a252-9230-4082-9b79-9e1a3d738ae7"
        Me.CHK_UseSeismic.Location = New System.Drawing.Point(4, 2)
        Me.CHK_UseSeismic.Name = "CHK_UseSeismic"
        Me.CHK_UseSeismic.ScreenTip.Caption = "Include Seismic"
        Me.CHK_UseSeismic.ScreenTip.Text = "Select to include seismic loads in the current stage"
        Me.CHK_UseSeismic.Size = New System.Drawing.Size(140, 0)
        Me.CHK_UseSeismic.TabIndex = 0
        Me.CHK_UseSeismic.Text = "Include Seismic Loads"
        Me.CHK_UseSeismic.WordWrap = True
        '
        'PanelEQ
        '
        Me.PanelEQ.Controls.Add(Me.CBX_bedrockTHzz)
        Me.PanelEQ.Controls.Add(Me.CBX_bedrockTHyy)
        Me.PanelEQ.Controls.Add(Me.CBX_bedrockTHxx)
        Me.PanelEQ.Controls.Add(Me.RTXT_EQ_Ay)
        Me.PanelEQ.Controls.Add(Me.Label24ay)
        Me.PanelEQ.Controls.Add(Me.Label25ay)
        Me.PanelEQ.Controls.Add(Me.RTXT_EQ_Az)
        Me.PanelEQ.Controls.Add(Me.RTXT_EQ_Ax)
        Me.PanelEQ.Controls.Add(Me.Label20)
        Me.PanelEQ.Controls.Add(Me.Label21)
        Me.PanelEQ.Controls.Add(Me.Label22)
        Me.PanelEQ.Controls.Add(Me.Label23)
        Me.PanelEQ.Enabled = False
        Me.PanelEQ.Location = New System.Drawing.Point(145, 2)
        Me.PanelEQ.Name = "PanelEQ"
        Me.PanelEQ.Size = New System.Drawing.Size(307, 72)
        Me.PanelEQ.TabIndex = 1
        Me.PanelEQ.Text = "Panel19"
        '
        'CBX_bedrockTHzz
        '
        Me.CBX_bedrockTHzz.Editable = False
        Me.CBX_bedrockTHzz.Enabled = False
        Me.CBX_bedrockTHzz.FormattingEnabled = False
        Me.CBX_bedrockTHzz.Id = "e5c3da2e-0646-4d2a-8fa4-16eb87fa1859"
        Me.CBX_bedrockTHzz.LabelText = "Timehistory az:"
        Me.CBX_bedrockTHzz.Location = New System.Drawing.Point(4, 50)
        Me.CBX_bedrockTHzz.Name = "CBX_bedrockTHzz"
        Me.CBX_bedrockTHzz.Size = New System.Drawing.Size(173, 19)
        Me.CBX_bedrockTHzz.TabIndex = 16
        '
        'CBX_bedrockTHyy
        '
        Me.CBX_bedrockTHyy.Editable = False
        Me.CBX_bedrockTHyy.Enabled = False
        Me.CBX_bedrockTHyy.FormattingEnabled = False
        Me.CBX_bedrockTHyy.Id = "59b8fc1f-abb3-4cd9-bcf6-cb20475cb314"
        Me.CBX_bedrockTHyy.LabelText = "Timehistory ay:"
        Me.CBX_bedrockTHyy.Location = New System.Drawing.Point(4, 26)
        Me.CBX_bedrockTHyy.Name = "CBX_bedrockTHyy"
        Me.CBX_bedrockTHyy.Size = New System.Drawing.Size(173, 19)
        Me.CBX_bedrockTHyy.TabIndex = 15
        '
        'CBX_bedrockTHxx
        '
        Me.CBX_bedrockTHxx.Editable = False
        Me.CBX_bedrockTHxx.Enabled = False
        Me.CBX_bedrockTHxx.FormattingEnabled = False
        Me.CBX_bedrockTHxx.Id = "bfd8d866-b12b-4834-8eb5-a5c7132cbbde"
        Me.CBX_bedrockTHxx.LabelText = "Timehistory ax:"
        Me.CBX_bedrockTHxx.Location = New System.Drawing.Point(4, 3)
        Me.CBX_bedrockTHxx.Name = "CBX_bedrockTHxx"
        Me.CBX_bedrockTHxx.Size = New System.Drawing.Size(173, 19)
        Me.CBX_bedrockTHxx.TabIndex = 14
        '
        'RTXT_EQ_Ay
        '
        Me.RTXT_EQ_Ay.BackColor = System.Drawing.SystemColors.Window
        Me.RTXT_EQ_Ay.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.RTXT_EQ_Ay.DecimalPlaces = 3
        Me.RTXT_EQ_Ay.Id = "73dcf206-4769-4fff-ba35-bd8219960bf2"
        Me.RTXT_EQ_Ay.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.RTXT_EQ_Ay.Location = New System.Drawing.Point(201, 26)
        Me.RTXT_EQ_Ay.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.RTXT_EQ_Ay.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.RTXT_EQ_Ay.Name = "RTXT_EQ_Ay"
        Me.RTXT_EQ_Ay.ScreenTip.Caption = "Horizontal Acceleration"
        Me.RTXT_EQ_Ay.Size = New System.Drawing.Size(77, 19)
        Me.RTXT_EQ_Ay.TabIndex = 7
        Me.RTXT_EQ_Ay.TextEditorWidth = 54
        '
        'Label24ay
        '
        Me.Label24ay.AutoSize = False
        Me.Label24ay.Location = New System.Drawing.Point(279, 26)
        Me.Label24ay.Name = "Label24ay"
        Me.Label24ay.Size = New System.Drawing.Size(20, 20)
        Me.Label24ay.TabIndex = 5
        Me.Label24ay.Text = "g"
        Me.Label24ay.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label25ay
        '
        Me.Label25ay.AutoSize = False
        Me.Label25ay.Location = New System.Drawing.Point(184, 26)
        Me.Label25ay.Name = "Label25ay"
        Me.Label25ay.Size = New System.Drawing.Size(16, 20)
        Me.Label25ay.TabIndex = 6
        Me.Label25ay.Text = "ay"
        Me.Label25ay.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RTXT_EQ_Az
        '
        Me.RTXT_EQ_Az.BackColor = System.Drawing.SystemColors.Window
        Me.RTXT_EQ_Az.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.RTXT_EQ_Az.DecimalPlaces = 3
        Me.RTXT_EQ_Az.Id = "80113b59-3d13-4a16-97e7-5c986376dd14"
        Me.RTXT_EQ_Az.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.RTXT_EQ_Az.Location = New System.Drawing.Point(201, 50)
        Me.RTXT_EQ_Az.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.RTXT_EQ_Az.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.RTXT_EQ_Az.Name = "RTXT_EQ_Az"
        Me.RTXT_EQ_Az.ScreenTip.Caption = "Vertical Acceleration"
        Me.RTXT_EQ_Az.ScreenTip.Text = "Vertical eartquake acceleration (+up)"
        Me.RTXT_EQ_Az.Size = New System.Drawing.Size(77, 19)
        Me.RTXT_EQ_Az.TabIndex = 4
        Me.RTXT_EQ_Az.TextEditorWidth = 54
        '
        'RTXT_EQ_Ax
        '
        Me.RTXT_EQ_Ax.BackColor = System.Drawing.SystemColors.Window
        Me.RTXT_EQ_Ax.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.RTXT_EQ_Ax.DecimalPlaces = 3
        Me.RTXT_EQ_Ax.Id = "d7401f17-a7a0-40f7-828e-e3a7f342dc56"
        Me.RTXT_EQ_Ax.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.RTXT_EQ_Ax.Location = New System.Drawing.Point(201, 2)
        Me.RTXT_EQ_Ax.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.RTXT_EQ_Ax.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.RTXT_EQ_Ax.Name = "RTXT_EQ_Ax"
        Me.RTXT_EQ_Ax.ScreenTip.Caption = "Horizontal Acceleration"
        Me.RTXT_EQ_Ax.Size = New System.Drawing.Size(77, 19)
        Me.RTXT_EQ_Ax.TabIndex = 3
        Me.RTXT_EQ_Ax.TextEditorWidth = 54
        '
        'Label20
        '
        Me.Label20.AutoSize = False
        Me.Label20.Location = New System.Drawing.Point(280, 50)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(19, 20)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "g"
        Me.Label20.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label21
        '
        Me.Label21.AutoSize = False
        Me.Label21.Location = New System.Drawing.Point(185, 52)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(14, 20)
        Me.Label21.TabIndex = 2
        Me.Label21.Text = "az"
        Me.Label21.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label22
        '
        Me.Label22.AutoSize = False
        Me.Label22.Location = New System.Drawing.Point(280, 2)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(20, 20)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "g"
        Me.Label22.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label23
        '
        Me.Label23.AutoSize = False
        Me.Label23.Location = New System.Drawing.Point(185, 2)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(16, 20)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "ax"
        Me.Label23.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Ribbon_Dynamic_PostProcess
        '
        Me.Ribbon_Dynamic_PostProcess.Controls.Add(Me.CBX_dynamicTimestepView)
        Me.Ribbon_Dynamic_PostProcess.Controls.Add(Me.BTN_dynamicShowAnalysis)
        Me.Ribbon_Dynamic_PostProcess.DialogLauncherButtonVisible = False
        Me.Ribbon_Dynamic_PostProcess.Location = New System.Drawing.Point(697, 1)
        Me.Ribbon_Dynamic_PostProcess.Name = "Ribbon_Dynamic_PostProcess"
        Me.Ribbon_Dynamic_PostProcess.Size = New System.Drawing.Size(279, 0)
        Me.Ribbon_Dynamic_PostProcess.TabIndex = 2
        Me.Ribbon_Dynamic_PostProcess.Text = "Dynamic Analysis Post Processing"
        '
        'CBX_dynamicTimestepView
        '
        Me.CBX_dynamicTimestepView.Editable = False
        Me.CBX_dynamicTimestepView.FormattingEnabled = False
        Me.CBX_dynamicTimestepView.Id = "ce24a506-1bab-4e81-8c6e-8c6734f79bf3"
        Me.CBX_dynamicTimestepView.LabelText = "Timestep "
        Me.CBX_dynamicTimestepView.Location = New System.Drawing.Point(4, 2)
        Me.CBX_dynamicTimestepView.Name = "CBX_dynamicTimestepView"
        Me.CBX_dynamicTimestepView.Size = New System.Drawing.Size(168, 19)
        Me.CBX_dynamicTimestepView.TabIndex = 2
        '
        'BTN_dynamicShowAnalysis
        '
        Me.BTN_dynamicShowAnalysis.Id = "5580f57b-3a88-407b-a9fa-100dff839498"
        Me.BTN_dynamicShowAnalysis.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_dynamicShowAnalysis.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_dynamicShowAnalysis.Location = New System.Drawing.Point(174, 2)
        Me.BTN_dynamicShowAnalysis.Name = "BTN_dynamicShowAnalysis"
        Me.BTN_dynamicShowAnalysis.Size = New System.Drawing.Size(148, 0)
        Me.BTN_dynamicShowAnalysis.TabIndex = 3
        Me.BTN_dynamicShowAnalysis.Text = "Run/Pause Dynamic analysis"
        '
        'listMeasurementUnits
        '
        Me.listMeasurementUnits.Dock = System.Windows.Forms.DockStyle.Top
        Me.listMeasurementUnits.Editable = False
        Me.listMeasurementUnits.FormattingEnabled = False
        Me.listMeasurementUnits.Id = "2e841315-3150-437a-acbb-6332ff19b2b7"
        Me.listMeasurementUnits.Items.AddRange(New Object() {"English Units (ft, inch, kips)", "SI Units (m, cm, kN)", "SI Newtons (m, mm, N)", "Metric Tons (m, cm, Tons)", "Metric kgf (m, cm, kgf)", "SI Consistent (m, m, kN) ", "SI (m, mm, kN)"})
        Me.listMeasurementUnits.Location = New System.Drawing.Point(3, 16)
        Me.listMeasurementUnits.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.listMeasurementUnits.Name = "listMeasurementUnits"
        Me.listMeasurementUnits.Size = New System.Drawing.Size(489, 21)
        Me.listMeasurementUnits.TabIndex = 2
        Me.listMeasurementUnits.TextEditorWidth = 297
        '
        'formFrameSkinner
        '
        Me.formFrameSkinner.Form = Me
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 154)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel5)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnCalcSelected)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnCalcAll)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TabControlDesignSection)
        Me.SplitContainer1.Size = New System.Drawing.Size(1932, 726)
        Me.SplitContainer1.SplitterDistance = 495
        Me.SplitContainer1.TabIndex = 2
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.TabControl1)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(0, 39)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(495, 558)
        Me.Panel5.TabIndex = 6
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(495, 558)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.Panel4)
        Me.TabPage1.Controls.Add(Me.LST_Sections)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(487, 532)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Design sections"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Panel6)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(3, 493)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(481, 36)
        Me.Panel4.TabIndex = 4
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.ButtonGroup3)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel6.Location = New System.Drawing.Point(0, 11)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(481, 25)
        Me.Panel6.TabIndex = 3
        '
        'ButtonGroup3
        '
        Me.ButtonGroup3.Controls.Add(Me.btnEditSection)
        Me.ButtonGroup3.Controls.Add(Me.btnDesignSectionView)
        Me.ButtonGroup3.Controls.Add(Me.btnDesignSectionAdd)
        Me.ButtonGroup3.Controls.Add(Me.btnDeleteSection)
        Me.ButtonGroup3.Controls.Add(Me.btnMoveUp)
        Me.ButtonGroup3.Controls.Add(Me.btnMoveDown)
        Me.ButtonGroup3.Controls.Add(Me.buttonAddBlankDS)
        Me.ButtonGroup3.Location = New System.Drawing.Point(3, 2)
        Me.ButtonGroup3.Name = "ButtonGroup3"
        Me.ButtonGroup3.Size = New System.Drawing.Size(301, 24)
        Me.ButtonGroup3.TabIndex = 8
        '
        'btnEditSection
        '
        Me.btnEditSection.Id = "25f40c03-7468-4fa4-8b17-ee16f3cc6474"
        Me.btnEditSection.Location = New System.Drawing.Point(0, 0)
        Me.btnEditSection.Name = "btnEditSection"
        Me.btnEditSection.ScreenTip.Caption = "Edit Name"
        Me.btnEditSection.ScreenTip.Text = "Edit the name of the current design section."
        Me.btnEditSection.Size = New System.Drawing.Size(22, 22)
        Me.btnEditSection.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnEditSection.SmallImages.Images"), System.Drawing.Image))})
        Me.btnEditSection.TabIndex = 4
        Me.btnEditSection.Text = "E"
        '
        'btnDesignSectionView
        '
        Me.btnDesignSectionView.Id = "b1760408-3dd7-460e-a745-547523e104db"
        Me.btnDesignSectionView.Location = New System.Drawing.Point(22, 0)
        Me.btnDesignSectionView.Name = "btnDesignSectionView"
        Me.btnDesignSectionView.ScreenTip.Caption = "View"
        Me.btnDesignSectionView.ScreenTip.Text = "Generate a new view of the current design section."
        Me.btnDesignSectionView.Size = New System.Drawing.Size(22, 22)
        Me.btnDesignSectionView.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnDesignSectionView.SmallImages.Images"), System.Drawing.Image))})
        Me.btnDesignSectionView.TabIndex = 5
        Me.btnDesignSectionView.Text = "V"
        '
        'btnDesignSectionAdd
        '
        Me.btnDesignSectionAdd.Id = "06ee4cc6-49d3-4649-b1dd-029cf4204b0a"
        Me.btnDesignSectionAdd.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Nothing)})
        Me.btnDesignSectionAdd.Location = New System.Drawing.Point(44, 0)
        Me.btnDesignSectionAdd.Name = "btnDesignSectionAdd"
        Me.btnDesignSectionAdd.ScreenTip.Caption = "Add a new design section"
        Me.btnDesignSectionAdd.ScreenTip.Text = "Generate a new design section where you can make diffent assumptions (soil layers," &
    " supports, design approach etc)."
        Me.btnDesignSectionAdd.Size = New System.Drawing.Size(22, 22)
        Me.btnDesignSectionAdd.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnDesignSectionAdd.SmallImages.Images"), System.Drawing.Image))})
        Me.btnDesignSectionAdd.TabIndex = 6
        Me.btnDesignSectionAdd.Text = "+"
        '
        'btnDeleteSection
        '
        Me.btnDeleteSection.Id = "ca6ddb5f-0b2b-405f-98c5-05c42fed195e"
        Me.btnDeleteSection.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Nothing)})
        Me.btnDeleteSection.Location = New System.Drawing.Point(66, 0)
        Me.btnDeleteSection.Name = "btnDeleteSection"
        Me.btnDeleteSection.ScreenTip.Caption = "Delete Design Section"
        Me.btnDeleteSection.ScreenTip.Text = "Delete the current design section"
        Me.btnDeleteSection.Size = New System.Drawing.Size(22, 22)
        Me.btnDeleteSection.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnDeleteSection.SmallImages.Images"), System.Drawing.Image))})
        Me.btnDeleteSection.TabIndex = 7
        Me.btnDeleteSection.Text = "-"
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Id = "52f37925-bba8-4aa8-b235-3ce7ffd6c034"
        Me.btnMoveUp.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Nothing)})
        Me.btnMoveUp.Location = New System.Drawing.Point(88, 0)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.ScreenTip.Caption = "Move design section up"
        Me.btnMoveUp.ScreenTip.Text = "Move the current design section up on the available list of design sections."
        Me.btnMoveUp.Size = New System.Drawing.Size(22, 22)
        Me.btnMoveUp.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnMoveUp.SmallImages.Images"), System.Drawing.Image))})
        Me.btnMoveUp.TabIndex = 8
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Id = "ec6612fd-1b0b-45b4-87fe-6ff1a597c643"
        Me.btnMoveDown.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Nothing)})
        Me.btnMoveDown.Location = New System.Drawing.Point(110, 0)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.ScreenTip.Caption = "Move design section down."
        Me.btnMoveDown.ScreenTip.Text = "Move the current design section down on the available list of design sections."
        Me.btnMoveDown.Size = New System.Drawing.Size(22, 22)
        Me.btnMoveDown.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnMoveDown.SmallImages.Images"), System.Drawing.Image))})
        Me.btnMoveDown.TabIndex = 9
        '
        'buttonAddBlankDS
        '
        Me.buttonAddBlankDS.Id = "4d113bcc-324e-448e-89e8-b9449b8c95f6"
        Me.buttonAddBlankDS.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Nothing)})
        Me.buttonAddBlankDS.Location = New System.Drawing.Point(132, 0)
        Me.buttonAddBlankDS.Name = "buttonAddBlankDS"
        Me.buttonAddBlankDS.ScreenTip.Caption = "Add a new design section (empty)"
        Me.buttonAddBlankDS.ScreenTip.Text = "Generate a new design section where you can make diffent assumptions (soil layers," &
    " supports, design approach etc) this section is added with only the zero stage."
        Me.buttonAddBlankDS.Size = New System.Drawing.Size(22, 22)
        Me.buttonAddBlankDS.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("buttonAddBlankDS.SmallImages.Images"), System.Drawing.Image))})
        Me.buttonAddBlankDS.TabIndex = 10
        '
        'LST_Sections
        '
        Me.LST_Sections.AutoArrange = False
        Me.LST_Sections.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7_DX, Me.ColumnHeader8_Fx, Me.ColumnHeader9_Mlat})
        Me.LST_Sections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST_Sections.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LST_Sections.FullRowSelect = True
        Me.LST_Sections.GridLines = True
        Me.LST_Sections.HideSelection = False
        Me.LST_Sections.LabelWrap = False
        Me.LST_Sections.LargeImageList = Me.SectionImages
        Me.LST_Sections.Location = New System.Drawing.Point(3, 3)
        Me.LST_Sections.MultiSelect = False
        Me.LST_Sections.Name = "LST_Sections"
        Me.LST_Sections.Size = New System.Drawing.Size(481, 526)
        Me.LST_Sections.SmallImageList = Me.SectionImages
        Me.LST_Sections.TabIndex = 2
        Me.LST_Sections.UseCompatibleStateImageBehavior = False
        Me.LST_Sections.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Design Sections"
        Me.ColumnHeader1.Width = 165
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Tag = "Fmax"
        Me.ColumnHeader2.Text = "Compression"
        Me.ColumnHeader2.Width = 70
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Tag = "Rmax"
        Me.ColumnHeader3.Text = "Capacity"
        Me.ColumnHeader3.Width = 70
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Tag = "FmaxT"
        Me.ColumnHeader4.Text = "Tension"
        Me.ColumnHeader4.Width = 70
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Tag = "RmaxT"
        Me.ColumnHeader5.Text = "Tension capacity"
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "RATmax"
        '
        'ColumnHeader7_DX
        '
        Me.ColumnHeader7_DX.Tag = "Lat. Dx"
        Me.ColumnHeader7_DX.Text = "Lateral Dx"
        '
        'ColumnHeader8_Fx
        '
        Me.ColumnHeader8_Fx.Tag = "Lat. Fx"
        Me.ColumnHeader8_Fx.Text = "Lateral Fx"
        '
        'ColumnHeader9_Mlat
        '
        Me.ColumnHeader9_Mlat.Tag = "Lat. M"
        Me.ColumnHeader9_Mlat.Text = "Lateral M"
        '
        'SectionImages
        '
        Me.SectionImages.ImageStream = CType(resources.GetObject("SectionImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SectionImages.TransparentColor = System.Drawing.Color.Transparent
        Me.SectionImages.Images.SetKeyName(0, "SectionUncalculated.bmp")
        Me.SectionImages.Images.SetKeyName(1, "SectionSuccess.bmp")
        Me.SectionImages.Images.SetKeyName(2, "WarningExclamation.png")
        Me.SectionImages.Images.SetKeyName(3, "SectionFailed.bmp")
        Me.SectionImages.Images.SetKeyName(4, "Warning_NonVital.png")
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.TREE_ALL)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(487, 532)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Tree view"
        '
        'TREE_ALL
        '
        Me.TREE_ALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TREE_ALL.ImageIndex = 0
        Me.TREE_ALL.ImageList = Me.IMGL_InfoParatie
        Me.TREE_ALL.Location = New System.Drawing.Point(3, 3)
        Me.TREE_ALL.Name = "TREE_ALL"
    End Sub

End Class
