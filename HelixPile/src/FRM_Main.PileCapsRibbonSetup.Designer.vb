Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart8()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.CBX_MomentXX.Id = "25d3711f-d5eb-4f17-9c07-8d2df66f888d"
        Me.CBX_MomentXX.Items.AddRange(New Object() {"Clockwise", "Not defined", "Counter clock."})
        CType(Me.CBX_MomentXX, Elegant.Ui.TextEditorBasedControl(Of System.Windows.Forms.TextBox)).LabelText = "+Mxx direction"
        Me.CBX_MomentXX.Location = New System.Drawing.Point(182, 2)
        Me.CBX_MomentXX.Name = "CBX_MomentXX"
        Me.CBX_MomentXX.Size = New System.Drawing.Size(190, 19)
        Me.CBX_MomentXX.TabIndex = 2
        '
        'CBX_MomentYY
        '
        Me.CBX_MomentYY.Editable = False
        Me.CBX_MomentYY.FormattingEnabled = False
        Me.CBX_MomentYY.Id = "3f7b4716-1e8b-429b-a06d-b29b1aff54c7"
        Me.CBX_MomentYY.Items.AddRange(New Object() {"Clockwise", "Not defined", "Counter clock."})
        CType(Me.CBX_MomentYY, Elegant.Ui.TextEditorBasedControl(Of System.Windows.Forms.TextBox)).LabelText = "+Myy direction"
        Me.CBX_MomentYY.Location = New System.Drawing.Point(374, 2)
        Me.CBX_MomentYY.Name = "CBX_MomentYY"
        Me.CBX_MomentYY.Size = New System.Drawing.Size(190, 19)
        Me.CBX_MomentYY.TabIndex = 3
        '
        'RibbonGroup25
        '
        Me.RibbonGroup25.Controls.Add(Me.CBX_LAT_LOADTYPE)
        Me.RibbonGroup25.Controls.Add(Me.TXT_LAT_NoCycles)
        Me.RibbonGroup25.DialogLauncherButtonVisible = False
        Me.RibbonGroup25.Location = New System.Drawing.Point(518, 1)
        Me.RibbonGroup25.Name = "RibbonGroup25"
        Me.RibbonGroup25.Size = New System.Drawing.Size(186, 0)
        Me.RibbonGroup25.TabIndex = 3
        Me.RibbonGroup25.Text = "Loading type"
        '
        'CBX_LAT_LOADTYPE
        '
        Me.CBX_LAT_LOADTYPE.Editable = False
        Me.CBX_LAT_LOADTYPE.FormattingEnabled = False
        Me.CBX_LAT_LOADTYPE.Id = "ec59c81a-4232-4f0d-8afb-7fa0f54f8c06"
        Me.CBX_LAT_LOADTYPE.Items.AddRange(New Object() {"Static", "Cyclic"})
        CType(Me.CBX_LAT_LOADTYPE, Elegant.Ui.TextEditorBasedControl(Of System.Windows.Forms.TextBox)).LabelText = "Loading is"
        Me.CBX_LAT_LOADTYPE.Location = New System.Drawing.Point(4, 2)
        Me.CBX_LAT_LOADTYPE.Name = "CBX_LAT_LOADTYPE"
        Me.CBX_LAT_LOADTYPE.Size = New System.Drawing.Size(170, 19)
        Me.CBX_LAT_LOADTYPE.TabIndex = 0
        '
        'TXT_LAT_NoCycles
        '
        Me.TXT_LAT_NoCycles.Id = "35cce11e-2a75-40ca-bb43-9145d45b085b"
        CType(Me.TXT_LAT_NoCycles, Elegant.Ui.TextEditorBasedControl(Of System.Windows.Forms.TextBox)).LabelText = "No. of cycles"
        Me.TXT_LAT_NoCycles.Location = New System.Drawing.Point(176, 2)
        Me.TXT_LAT_NoCycles.Name = "TXT_LAT_NoCycles"
        Me.TXT_LAT_NoCycles.Size = New System.Drawing.Size(171, 19)
        Me.TXT_LAT_NoCycles.TabIndex = 1
        Me.TXT_LAT_NoCycles.Text = "1000"
        Me.TXT_LAT_NoCycles.Visible = False
        '
        'RibbonGroup26
        '
        Me.RibbonGroup26.Controls.Add(Me.CBX_LateralLoadTest)
        Me.RibbonGroup26.Controls.Add(Me.BTN_LatTests)
        Me.RibbonGroup26.DialogLauncherButtonVisible = False
        Me.RibbonGroup26.Location = New System.Drawing.Point(704, 1)
        Me.RibbonGroup26.Name = "RibbonGroup26"
        Me.RibbonGroup26.Size = New System.Drawing.Size(159, 0)
        Me.RibbonGroup26.TabIndex = 11
        Me.RibbonGroup26.Text = "Lateral Load  test data"
        '
        'CBX_LateralLoadTest
        '
        Me.CBX_LateralLoadTest.Editable = False
        Me.CBX_LateralLoadTest.FormattingEnabled = False
        Me.CBX_LateralLoadTest.Id = "48dd6d0e-bfd9-402d-865b-28fdc7ec23df"
        Me.CBX_LateralLoadTest.Location = New System.Drawing.Point(4, 2)
        Me.CBX_LateralLoadTest.Name = "CBX_LateralLoadTest"
        Me.CBX_LateralLoadTest.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_LateralLoadTest.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_LateralLoadTest.Size = New System.Drawing.Size(112, 19)
        Me.CBX_LateralLoadTest.TabIndex = 0
        CType(Me.CBX_LateralLoadTest, Elegant.Ui.InputControlWithLabel).TextEditorWidth = 93
        Me.RibbonGroup26.SetVerticallyDistributed(Me.CBX_LateralLoadTest, True)
        '
        'BTN_LatTests
        '
        Me.BTN_LatTests.Id = "cc4d605a-6820-45c2-8358-e861e4a69264"
        Me.BTN_LatTests.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_LatTests.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_LatTests.Location = New System.Drawing.Point(118, 2)
        Me.BTN_LatTests.Name = "BTN_LatTests"
        Me.BTN_LatTests.Size = New System.Drawing.Size(122, 0)
        Me.BTN_LatTests.TabIndex = 1
        Me.BTN_LatTests.Text = "Lateral load test records"
        CType(Me.BTN_LatTests, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'RibbonTabPagePileCaps
        '
        Me.RibbonTabPagePileCaps.Controls.Add(Me.RibbonGroup9)
        Me.RibbonTabPagePileCaps.Controls.Add(Me.RibbonGroupPC1)
        Me.RibbonTabPagePileCaps.Controls.Add(Me.RibbonGroup_PileSettings)
        Me.RibbonTabPagePileCaps.Controls.Add(Me.RibbonGroup28)
        Me.RibbonTabPagePileCaps.Controls.Add(Me.RGB_CAP_RESULTS)
        Me.RibbonTabPagePileCaps.Controls.Add(Me.GRB_REINF)
        Me.RibbonTabPagePileCaps.Controls.Add(Me.RibbonGroup31_ViewY)
        Me.RibbonTabPagePileCaps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabPagePileCaps.KeyTip = Nothing
        Me.RibbonTabPagePileCaps.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabPagePileCaps.Name = "RibbonTabPagePileCaps"
        Me.RibbonTabPagePileCaps.Size = New System.Drawing.Size(1940, 99)
        Me.RibbonTabPagePileCaps.TabIndex = 0
        Me.RibbonTabPagePileCaps.Text = "Pile Caps"
        '
        'RibbonGroup9
        '
        Me.RibbonGroup9.Controls.Add(Me.TOG_ANALYSIS_SINGLE_PILE)
        Me.RibbonGroup9.Controls.Add(Me.TOG_ANALYSIS_PILE_CAP)
        Me.RibbonGroup9.Controls.Add(Me.TOG_ANALYSIS_STRUCTURE)
        Me.RibbonGroup9.DialogLauncherButtonVisible = False
        Me.RibbonGroup9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup9.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup9.Name = "RibbonGroup9"
        Me.RibbonGroup9.Size = New System.Drawing.Size(168, 94)
        Me.RibbonGroup9.TabIndex = 7
        Me.RibbonGroup9.Text = "Software Mode"
        '
        'TOG_ANALYSIS_SINGLE_PILE
        '
        Me.TOG_ANALYSIS_SINGLE_PILE.Dock = System.Windows.Forms.DockStyle.Top
        Me.TOG_ANALYSIS_SINGLE_PILE.Id = "e794678e-8854-4d17-b94b-d75e915bb422"
        Me.TOG_ANALYSIS_SINGLE_PILE.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ANALYSIS_SINGLE_PILE.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_ANALYSIS_SINGLE_PILE.Location = New System.Drawing.Point(35, 2)
        Me.TOG_ANALYSIS_SINGLE_PILE.Name = "TOG_ANALYSIS_SINGLE_PILE"
        Me.TOG_ANALYSIS_SINGLE_PILE.Pressed = True
        Me.TOG_ANALYSIS_SINGLE_PILE.RadioGroupName = "GENERAL_MODE"
        Me.TOG_ANALYSIS_SINGLE_PILE.ScreenTip.Caption = "Single pile analysis mode"
        Me.TOG_ANALYSIS_SINGLE_PILE.ScreenTip.Text = "In this mode the program analyzes a single pile"
        Me.TOG_ANALYSIS_SINGLE_PILE.Size = New System.Drawing.Size(97, 0)
        Me.TOG_ANALYSIS_SINGLE_PILE.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ANALYSIS_SINGLE_PILE.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_ANALYSIS_SINGLE_PILE.TabIndex = 0
        Me.TOG_ANALYSIS_SINGLE_PILE.Tag = "0"
        Me.TOG_ANALYSIS_SINGLE_PILE.Text = "Single pile analysis"
        '
        'TOG_ANALYSIS_PILE_CAP
        '
        Me.TOG_ANALYSIS_PILE_CAP.Dock = System.Windows.Forms.DockStyle.Top
        Me.TOG_ANALYSIS_PILE_CAP.Id = "eaf977d8-880e-4994-9ee2-2a92fa38fa0f"
        Me.TOG_ANALYSIS_PILE_CAP.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ANALYSIS_PILE_CAP.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_ANALYSIS_PILE_CAP.Location = New System.Drawing.Point(35, 2)
        Me.TOG_ANALYSIS_PILE_CAP.Name = "TOG_ANALYSIS_PILE_CAP"
        Me.TOG_ANALYSIS_PILE_CAP.RadioGroupName = "GENERAL_MODE"
        Me.TOG_ANALYSIS_PILE_CAP.ScreenTip.Caption = "Pile cap analysis"
        Me.TOG_ANALYSIS_PILE_CAP.ScreenTip.Text = "In this mode the program analyzes all pile caps (not the single pile case)"
        Me.TOG_ANALYSIS_PILE_CAP.Size = New System.Drawing.Size(87, 0)
        Me.TOG_ANALYSIS_PILE_CAP.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ANALYSIS_PILE_CAP.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_ANALYSIS_PILE_CAP.TabIndex = 1
        Me.TOG_ANALYSIS_PILE_CAP.Tag = "1"
        Me.TOG_ANALYSIS_PILE_CAP.Text = "Pile cap analysis"
        '
        'TOG_ANALYSIS_STRUCTURE
        '
        Me.TOG_ANALYSIS_STRUCTURE.Dock = System.Windows.Forms.DockStyle.Top
        Me.TOG_ANALYSIS_STRUCTURE.Id = "dfe06d75-1dd3-4e96-a025-c157183be777"
        Me.TOG_ANALYSIS_STRUCTURE.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ANALYSIS_STRUCTURE.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_ANALYSIS_STRUCTURE.Location = New System.Drawing.Point(35, 2)
        Me.TOG_ANALYSIS_STRUCTURE.Name = "TOG_ANALYSIS_STRUCTURE"
        Me.TOG_ANALYSIS_STRUCTURE.RadioGroupName = "GENERAL_MODE"
        Me.TOG_ANALYSIS_STRUCTURE.ScreenTip.Caption = "Pile cap analysis"
        Me.TOG_ANALYSIS_STRUCTURE.ScreenTip.Text = "In this mode the program analyzes all pile caps (not the single pile case)"
        Me.TOG_ANALYSIS_STRUCTURE.Size = New System.Drawing.Size(93, 0)
        Me.TOG_ANALYSIS_STRUCTURE.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ANALYSIS_STRUCTURE.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_ANALYSIS_STRUCTURE.TabIndex = 2
        Me.TOG_ANALYSIS_STRUCTURE.Tag = "2"
        Me.TOG_ANALYSIS_STRUCTURE.Text = "Structure Analysis"
        Me.TOG_ANALYSIS_STRUCTURE.Visible = False
        '
        'RibbonGroupPC1
        '
        Me.RibbonGroupPC1.Controls.Add(Me.BTN_Pile_CapWiz)
        Me.RibbonGroupPC1.Controls.Add(Me.BTN_EDIT_PILE_CAP)
        Me.RibbonGroupPC1.DialogLauncherButtonVisible = False
        Me.RibbonGroupPC1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroupPC1.Location = New System.Drawing.Point(169, 1)
        Me.RibbonGroupPC1.Name = "RibbonGroupPC1"
        Me.RibbonGroupPC1.Size = New System.Drawing.Size(114, 94)
        Me.RibbonGroupPC1.TabIndex = 6
        Me.RibbonGroupPC1.Text = "Edit-add pile caps"
        '
        'BTN_Pile_CapWiz
        '
        Me.BTN_Pile_CapWiz.Id = "0ca6e2db-98c0-4fde-b402-5d8795405e97"
        Me.BTN_Pile_CapWiz.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Pile_CapWiz.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_Pile_CapWiz.Location = New System.Drawing.Point(14, 2)
        Me.BTN_Pile_CapWiz.Name = "BTN_Pile_CapWiz"
        Me.BTN_Pile_CapWiz.ScreenTip.Caption = "Wizard"
        Me.BTN_Pile_CapWiz.ScreenTip.Text = "Launches a wizard that helps you generate basic pile cap models. "
        Me.BTN_Pile_CapWiz.Size = New System.Drawing.Size(84, 0)
        Me.BTN_Pile_CapWiz.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Pile_CapWiz.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Pile_CapWiz.TabIndex = 2
        Me.BTN_Pile_CapWiz.Text = "Pile Cap Wizard"
        '
        'BTN_EDIT_PILE_CAP
        '
        Me.BTN_EDIT_PILE_CAP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BTN_EDIT_PILE_CAP.Id = "a3cf6c57-85ac-42b9-b57f-97cb08ada5ed"
        Me.BTN_EDIT_PILE_CAP.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EDIT_PILE_CAP.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_EDIT_PILE_CAP.Location = New System.Drawing.Point(14, 2)
        Me.BTN_EDIT_PILE_CAP.Name = "BTN_EDIT_PILE_CAP"
        Me.BTN_EDIT_PILE_CAP.ScreenTip.Caption = "Edit pile cap"
        Me.BTN_EDIT_PILE_CAP.ScreenTip.Text = "Edit pile cap"
        Me.BTN_EDIT_PILE_CAP.Size = New System.Drawing.Size(75, 0)
        Me.BTN_EDIT_PILE_CAP.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EDIT_PILE_CAP.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_EDIT_PILE_CAP.TabIndex = 0
        Me.BTN_EDIT_PILE_CAP.Text = "Edit pile cap"
        '
        'RibbonGroup_PileSettings
        '
        Me.RibbonGroup_PileSettings.Controls.Add(Me.Panel20)
        Me.RibbonGroup_PileSettings.Controls.Add(Me.CHK_UsePileAnalysisProfiles)
        Me.RibbonGroup_PileSettings.DialogLauncherButtonEnabled = False
        Me.RibbonGroup_PileSettings.DialogLauncherButtonVisible = False
        Me.RibbonGroup_PileSettings.Location = New System.Drawing.Point(283, 1)
        Me.RibbonGroup_PileSettings.Name = "RibbonGroup_PileSettings"
        Me.RibbonGroup_PileSettings.Size = New System.Drawing.Size(221, 94)
        Me.RibbonGroup_PileSettings.TabIndex = 9
        Me.RibbonGroup_PileSettings.Text = "Pile analysis profiles"
        '
        'Panel20
        '
        Me.Panel20.Controls.Add(Me.CBX_PileAnalysisProfile)
        Me.Panel20.Controls.Add(Me.BTN_EditPileAnalysisProfile)
        Me.Panel20.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel20.Location = New System.Drawing.Point(3, 2)
        Me.Panel20.Name = "Panel20"
        Me.Panel20.Size = New System.Drawing.Size(214, 24)
        Me.Panel20.TabIndex = 2
        Me.Panel20.Text = "Panel20"
        '
        'CBX_PileAnalysisProfile
        '
        Me.CBX_PileAnalysisProfile.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_PileAnalysisProfile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CBX_PileAnalysisProfile.Editable = False
        Me.CBX_PileAnalysisProfile.FormattingEnabled = False
        Me.CBX_PileAnalysisProfile.Id = "28036da1-252e-4263-8011-a9b4488cfe16"
        Me.CBX_PileAnalysisProfile.InformativenessFixedLevel = "Elegant.Ui.ComboBoxInformativenessLevel:ComboBoxWithLabel"
        Me.CBX_PileAnalysisProfile.Location = New System.Drawing.Point(0, 0)
        Me.CBX_PileAnalysisProfile.Name = "CBX_PileAnalysisProfile"
        Me.CBX_PileAnalysisProfile.Size = New System.Drawing.Size(187, 19)
        Me.CBX_PileAnalysisProfile.TabIndex = 2
        CType(Me.CBX_PileAnalysisProfile, Elegant.Ui.InputControlWithLabel).TextEditorWidth = 152
        '
        'BTN_EditPileAnalysisProfile
        '
        Me.BTN_EditPileAnalysisProfile.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_EditPileAnalysisProfile.Id = "f1c6543f-b8a7-4254-86a4-d86efefc6d1c"
        Me.BTN_EditPileAnalysisProfile.Location = New System.Drawing.Point(187, 0)
        Me.BTN_EditPileAnalysisProfile.Name = "BTN_EditPileAnalysisProfile"
        Me.BTN_EditPileAnalysisProfile.Size = New System.Drawing.Size(27, 24)
        Me.BTN_EditPileAnalysisProfile.TabIndex = 0
        Me.BTN_EditPileAnalysisProfile.Text = "Edit"
        '
        'CHK_UsePileAnalysisProfiles
        '
        Me.CHK_UsePileAnalysisProfiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_UsePileAnalysisProfiles.Id = "51e8242f-bef3-47cc-bba9-55ed0df0c3ed"
        Me.CHK_UsePileAnalysisProfiles.Location = New System.Drawing.Point(4, 26)
        Me.CHK_UsePileAnalysisProfiles.Name = "CHK_UsePileAnalysisProfiles"
        Me.CHK_UsePileAnalysisProfiles.ScreenTip.Text = "Pile analysis profiles can be used when many different piles have to "
        Me.CHK_UsePileAnalysisProfiles.Size = New System.Drawing.Size(193, 0)
        Me.CHK_UsePileAnalysisProfiles.TabIndex = 3
        Me.CHK_UsePileAnalysisProfiles.Text = "Use pile analysis profiles (see above)"
        '
        'RibbonGroup28
        '
        Me.RibbonGroup28.Controls.Add(Me.BTN_DS_PLAN)
        Me.RibbonGroup28.Controls.Add(Me.TOG_ADD_PILE)
        Me.RibbonGroup28.Controls.Add(Me.TOG_PileCap_Draw)
        Me.RibbonGroup28.DialogLauncherButtonVisible = False
        Me.RibbonGroup28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup28.Location = New System.Drawing.Point(504, 1)
        Me.RibbonGroup28.Name = "RibbonGroup28"
        Me.RibbonGroup28.Size = New System.Drawing.Size(158, 94)
        Me.RibbonGroup28.TabIndex = 10
        Me.RibbonGroup28.Text = "Plans"
        '
        'BTN_DS_PLAN
        '
        Me.BTN_DS_PLAN.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BTN_DS_PLAN.Id = "caa561ef-051c-48c5-af04-a29966eddd6b"
        Me.BTN_DS_PLAN.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_DS_PLAN.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_DS_PLAN.Location = New System.Drawing.Point(12, 2)
        Me.BTN_DS_PLAN.Name = "BTN_DS_PLAN"
        Me.BTN_DS_PLAN.ScreenTip.Caption = "Top View of Current Design Section"
        Me.BTN_DS_PLAN.ScreenTip.Text = "Generates a top view (from above) for the current design section."
        Me.BTN_DS_PLAN.Size = New System.Drawing.Size(60, 0)
        Me.BTN_DS_PLAN.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_DS_PLAN.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_DS_PLAN.TabIndex = 0
        Me.BTN_DS_PLAN.Text = "Top View"
        '
        'TOG_ADD_PILE
        '
        Me.TOG_ADD_PILE.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ADD_PILE.Id = "30c3cd05-6ab8-4473-870b-e6c1e68275b1"
        Me.TOG_ADD_PILE.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ADD_PILE.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ADD_PILE.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_ADD_PILE.Location = New System.Drawing.Point(12, 2)
        Me.TOG_ADD_PILE.Name = "TOG_ADD_PILE"
        Me.TOG_ADD_PILE.RadioGroupName = "CAP_RES"
        Me.TOG_ADD_PILE.ScreenTip.Caption = "Add a pile"
        Me.TOG_ADD_PILE.ScreenTip.Text = "Draw a pile on a 2D view"
        Me.TOG_ADD_PILE.Size = New System.Drawing.Size(133, 0)
        Me.TOG_ADD_PILE.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ADD_PILE.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_ADD_PILE.TabIndex = 1
        Me.TOG_ADD_PILE.Tag = "6"
        Me.TOG_ADD_PILE.Text = "Add pile (draw on plan)"
        '
        'TOG_PileCap_Draw
        '
        Me.TOG_PileCap_Draw.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_PileCap_Draw.Id = "58639bd1-55cf-439d-8a26-374c2706e11b"
        Me.TOG_PileCap_Draw.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_PileCap_Draw.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_PileCap_Draw.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_PileCap_Draw.Location = New System.Drawing.Point(12, 2)
        Me.TOG_PileCap_Draw.Name = "TOG_PileCap_Draw"
        Me.TOG_PileCap_Draw.RadioGroupName = "CAP_RES"
        Me.TOG_PileCap_Draw.ScreenTip.Caption = "Draw pile cap"
        Me.TOG_PileCap_Draw.ScreenTip.Text = "Draw a pile cap with a user perimeter on the plan view"
        Me.TOG_PileCap_Draw.Size = New System.Drawing.Size(88, 0)
        Me.TOG_PileCap_Draw.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_PileCap_Draw.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_PileCap_Draw.TabIndex = 2
        Me.TOG_PileCap_Draw.Tag = "6"
        Me.TOG_PileCap_Draw.Text = "Draw a pile cap"
        '
        'RGB_CAP_RESULTS
        '
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_RES_CAP_Mxx)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_CAP_RES_Myy)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_RES_CAP_DXX)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_RES_CAP_Vxx)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_CAP_RES_Vyy)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_RES_CAP_DYY)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_DeformedMesh)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_RES_CAP_PRESS)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_RES_CAP_DZZ)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_RES_CAP_AXIAL)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.DRP_CAP_PLAN_REACT)
        Me.RGB_CAP_RESULTS.Controls.Add(Me.TOG_FE_ORIGINAL_MESH)
        Me.RGB_CAP_RESULTS.DialogLauncherButtonVisible = False
        Me.RGB_CAP_RESULTS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RGB_CAP_RESULTS.Location = New System.Drawing.Point(662, 1)
        Me.RGB_CAP_RESULTS.Name = "RGB_CAP_RESULTS"
        Me.RGB_CAP_RESULTS.Size = New System.Drawing.Size(244, 94)
        Me.RGB_CAP_RESULTS.TabIndex = 11
        Me.RGB_CAP_RESULTS.Text = "Pile Cap Results"
        '
        'TOG_RES_CAP_Mxx
        '
        Me.TOG_RES_CAP_Mxx.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_CAP_Mxx.Id = "c61a7c4b-640b-4a3c-b61f-2b22aaebbf66"
        Me.TOG_RES_CAP_Mxx.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_CAP_Mxx.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_Mxx.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_Mxx.Location = New System.Drawing.Point(93, 2)
        Me.TOG_RES_CAP_Mxx.Name = "TOG_RES_CAP_Mxx"
        Me.TOG_RES_CAP_Mxx.RadioGroupName = "CAP_RES"
        Me.TOG_RES_CAP_Mxx.ScreenTip.Caption = "Pile Cap Moment x-x"
        Me.TOG_RES_CAP_Mxx.ScreenTip.Text = "Shows the calculated cap shear forces in x-x"
        Me.TOG_RES_CAP_Mxx.Size = New System.Drawing.Size(32, 0)
        Me.TOG_RES_CAP_Mxx.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_Mxx.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_Mxx.TabIndex = 0
        Me.TOG_RES_CAP_Mxx.Tag = "6"
        Me.TOG_RES_CAP_Mxx.Text = "Mxx"
        '
        'TOG_CAP_RES_Myy
        '
        Me.TOG_CAP_RES_Myy.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_CAP_RES_Myy.Id = "b5ba540a-5d1a-4c48-a161-cef72e038533"
        Me.TOG_CAP_RES_Myy.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_CAP_RES_Myy.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CAP_RES_Myy.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_CAP_RES_Myy.Location = New System.Drawing.Point(93, 2)
        Me.TOG_CAP_RES_Myy.Name = "TOG_CAP_RES_Myy"
        Me.TOG_CAP_RES_Myy.RadioGroupName = "CAP_RES"
        Me.TOG_CAP_RES_Myy.ScreenTip.Caption = "Pile Cap Moment y-y"
        Me.TOG_CAP_RES_Myy.ScreenTip.Text = "Shows the calculated wall bending moments."
        Me.TOG_CAP_RES_Myy.Size = New System.Drawing.Size(32, 0)
        Me.TOG_CAP_RES_Myy.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CAP_RES_Myy.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_CAP_RES_Myy.TabIndex = 7
        Me.TOG_CAP_RES_Myy.Tag = "7"
        Me.TOG_CAP_RES_Myy.Text = "Myy"
        '
        'TOG_RES_CAP_DXX
        '
        Me.TOG_RES_CAP_DXX.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_CAP_DXX.Id = "2272d9bf-9576-40ff-962e-c933c229fb78"
        Me.TOG_RES_CAP_DXX.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_CAP_DXX.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_DXX.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_DXX.Location = New System.Drawing.Point(93, 2)
        Me.TOG_RES_CAP_DXX.Name = "TOG_RES_CAP_DXX"
        Me.TOG_RES_CAP_DXX.RadioGroupName = "CAP_RES"
        Me.TOG_RES_CAP_DXX.ScreenTip.Caption = "x-x displacements"
        Me.TOG_RES_CAP_DXX.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TOG_RES_CAP_DXX.Size = New System.Drawing.Size(23, 0)
        Me.TOG_RES_CAP_DXX.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_DXX.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_DXX.TabIndex = 2
        Me.TOG_RES_CAP_DXX.Tag = "1"
        Me.TOG_RES_CAP_DXX.Text = "Dx"
        '
        'TOG_RES_CAP_Vxx
        '
        Me.TOG_RES_CAP_Vxx.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_CAP_Vxx.Id = "f1b1dd80-229e-4acb-bb9f-dc5aec9a8dd5"
        Me.TOG_RES_CAP_Vxx.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_CAP_Vxx.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_Vxx.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_Vxx.Location = New System.Drawing.Point(93, 2)
        Me.TOG_RES_CAP_Vxx.Name = "TOG_RES_CAP_Vxx"
        Me.TOG_RES_CAP_Vxx.RadioGroupName = "CAP_RES"
        Me.TOG_RES_CAP_Vxx.ScreenTip.Caption = "Pile Cap Shear x-x"
        Me.TOG_RES_CAP_Vxx.ScreenTip.Text = "Shows the calculated cap shear forces in x-x"
        Me.TOG_RES_CAP_Vxx.Size = New System.Drawing.Size(57, 0)
        Me.TOG_RES_CAP_Vxx.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_Vxx.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_Vxx.TabIndex = 1
        Me.TOG_RES_CAP_Vxx.Tag = "4"
        Me.TOG_RES_CAP_Vxx.Text = "Shear x-x"
        '
        'TOG_CAP_RES_Vyy
        '
        Me.TOG_CAP_RES_Vyy.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_CAP_RES_Vyy.Id = "f29201c6-152c-47f6-9897-9f5a52efde95"
        Me.TOG_CAP_RES_Vyy.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_CAP_RES_Vyy.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CAP_RES_Vyy.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_CAP_RES_Vyy.Location = New System.Drawing.Point(93, 2)
        Me.TOG_CAP_RES_Vyy.Name = "TOG_CAP_RES_Vyy"
        Me.TOG_CAP_RES_Vyy.RadioGroupName = "CAP_RES"
        Me.TOG_CAP_RES_Vyy.ScreenTip.Caption = "Pile Cap Shear y-y"
        Me.TOG_CAP_RES_Vyy.ScreenTip.Text = "Shows the calculated cap shear forces in y-y"
        Me.TOG_CAP_RES_Vyy.Size = New System.Drawing.Size(57, 0)
        Me.TOG_CAP_RES_Vyy.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CAP_RES_Vyy.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_CAP_RES_Vyy.TabIndex = 8
        Me.TOG_CAP_RES_Vyy.Tag = "5"
        Me.TOG_CAP_RES_Vyy.Text = "Shear y-y"
        '
        'TOG_RES_CAP_DYY
        '
        Me.TOG_RES_CAP_DYY.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_CAP_DYY.Id = "9782ddc4-8eb2-4e88-a5b9-ecce80fac5f6"
        Me.TOG_RES_CAP_DYY.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_CAP_DYY.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_DYY.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_DYY.Location = New System.Drawing.Point(93, 2)
        Me.TOG_RES_CAP_DYY.Name = "TOG_RES_CAP_DYY"
        Me.TOG_RES_CAP_DYY.RadioGroupName = "CAP_RES"
        Me.TOG_RES_CAP_DYY.ScreenTip.Caption = "y-y displacements"
        Me.TOG_RES_CAP_DYY.ScreenTip.Text = "Displays horizontal pile cap displacement contours on y direction"
        Me.TOG_RES_CAP_DYY.Size = New System.Drawing.Size(23, 0)
        Me.TOG_RES_CAP_DYY.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_DYY.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_DYY.TabIndex = 9
        Me.TOG_RES_CAP_DYY.Tag = "2"
        Me.TOG_RES_CAP_DYY.Text = "Dy"
        '
        'TOG_DeformedMesh
        '
        Me.TOG_DeformedMesh.Id = "1bc0b5e4-fe59-4888-a982-c856077938c1"
        Me.TOG_DeformedMesh.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_DeformedMesh.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DeformedMesh.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_DeformedMesh.Location = New System.Drawing.Point(93, 2)
        Me.TOG_DeformedMesh.Name = "TOG_DeformedMesh"
        Me.TOG_DeformedMesh.ScreenTip.Caption = "Show deformed mesh"
        Me.TOG_DeformedMesh.ScreenTip.Text = "Shows the deformed mesh on an exagerated scale"
        Me.TOG_DeformedMesh.Size = New System.Drawing.Size(35, 0)
        Me.TOG_DeformedMesh.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DeformedMesh.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_DeformedMesh.TabIndex = 10
        Me.TOG_DeformedMesh.Tag = ""
        Me.TOG_DeformedMesh.Text = "Mesh"
        '
        'TOG_RES_CAP_PRESS
        '
        Me.TOG_RES_CAP_PRESS.Id = "21535834-88f7-43cc-806a-bc5b84b3d5d3"
        Me.TOG_RES_CAP_PRESS.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_CAP_PRESS.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_PRESS.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_PRESS.Location = New System.Drawing.Point(93, 2)
        Me.TOG_RES_CAP_PRESS.Name = "TOG_RES_CAP_PRESS"
        Me.TOG_RES_CAP_PRESS.RadioGroupName = "CAP_RES"
        Me.TOG_RES_CAP_PRESS.ScreenTip.Caption = "Surface Settlements"
        Me.TOG_RES_CAP_PRESS.ScreenTip.Text = "Displays the estimate surface settlements on the model."
        Me.TOG_RES_CAP_PRESS.Size = New System.Drawing.Size(9, 0)
        Me.TOG_RES_CAP_PRESS.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_PRESS.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_PRESS.TabIndex = 11
        Me.TOG_RES_CAP_PRESS.Tag = "8"
        '
        'TOG_RES_CAP_DZZ
        '
        Me.TOG_RES_CAP_DZZ.Id = "9d9d7ea4-bc4f-4e04-b357-f71e3502cb8b"
        Me.TOG_RES_CAP_DZZ.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_CAP_DZZ.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_DZZ.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_DZZ.Location = New System.Drawing.Point(93, 2)
        Me.TOG_RES_CAP_DZZ.Name = "TOG_RES_CAP_DZZ"
        Me.TOG_RES_CAP_DZZ.RadioGroupName = "CAP_RES"
        Me.TOG_RES_CAP_DZZ.ScreenTip.Caption = "Vertical displacements"
        Me.TOG_RES_CAP_DZZ.ScreenTip.Text = "Displays the vertical displacements"
        Me.TOG_RES_CAP_DZZ.Size = New System.Drawing.Size(22, 0)
        Me.TOG_RES_CAP_DZZ.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_DZZ.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_DZZ.TabIndex = 5
        Me.TOG_RES_CAP_DZZ.Tag = "3"
        Me.TOG_RES_CAP_DZZ.Text = "Dz"
        '
        'TOG_RES_CAP_AXIAL
        '
        Me.TOG_RES_CAP_AXIAL.Id = "fe6de514-7bc6-415c-9b96-a7bc45a86abe"
        Me.TOG_RES_CAP_AXIAL.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_CAP_AXIAL.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_AXIAL.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_AXIAL.Location = New System.Drawing.Point(93, 2)
        Me.TOG_RES_CAP_AXIAL.Name = "TOG_RES_CAP_AXIAL"
        Me.TOG_RES_CAP_AXIAL.RadioGroupName = "CAP_RES"
        Me.TOG_RES_CAP_AXIAL.ScreenTip.Caption = "Axial Wall Load"
        Me.TOG_RES_CAP_AXIAL.ScreenTip.Text = "Displays the calculated axial load on each wall."
        Me.TOG_RES_CAP_AXIAL.Size = New System.Drawing.Size(31, 0)
        Me.TOG_RES_CAP_AXIAL.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_CAP_AXIAL.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_CAP_AXIAL.TabIndex = 6
        Me.TOG_RES_CAP_AXIAL.Tag = "9"
        Me.TOG_RES_CAP_AXIAL.Text = "Axial"
        Me.TOG_RES_CAP_AXIAL.Visible = False
        '
        'DRP_CAP_PLAN_REACT
        '
        Me.DRP_CAP_PLAN_REACT.Id = "94abac44-d3ea-4c31-83fb-5ccc2c5483e3"
        Me.DRP_CAP_PLAN_REACT.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.DRP_CAP_PLAN_REACT.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.DRP_CAP_PLAN_REACT.Location = New System.Drawing.Point(93, 2)
        Me.DRP_CAP_PLAN_REACT.Name = "DRP_CAP_PLAN_REACT"
        Me.DRP_CAP_PLAN_REACT.Popup = Me.PopupMenu17
        Me.DRP_CAP_PLAN_REACT.Size = New System.Drawing.Size(25, 0)
        Me.DRP_CAP_PLAN_REACT.TabIndex = 12
        Me.DRP_CAP_PLAN_REACT.Text = "R"
        '
        'PopupMenu17
        '
        Me.PopupMenu17.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_CAP_PILE_R_NotVisib, Me.TOG_CAP_PILE_R_Total, Me.TOG_CAP_PILE_R_XY, Me.TOG_CAP_PILE_R_X, Me.TOG_CAP_PILE_R_Y, Me.TOG_CAP_PILE_R_LocalXY, Me.TOG_ShowPileXDirection, Me.TOG_CAP_PILE_R_Z, Me.TOG_DRAW_SHOW_LOADS, Me.TOG_PILERES_LOCAL_REACT})
        Me.PopupMenu17.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu17.PlacementMode = Elegant.Ui.PopupPlacementMode.Left
        Me.PopupMenu17.Size = New System.Drawing.Size(100, 100)
        '
        'TOG_CAP_PILE_R_NotVisib
        '
        Me.TOG_CAP_PILE_R_NotVisib.Id = "c36b16c1-56f7-4df8-a028-784792f887dc"
        Me.TOG_CAP_PILE_R_NotVisib.Location = New System.Drawing.Point(2, 2)
        Me.TOG_CAP_PILE_R_NotVisib.Name = "TOG_CAP_PILE_R_NotVisib"
        Me.TOG_CAP_PILE_R_NotVisib.RadioGroupName = "PILE_R_PLAN"
        Me.TOG_CAP_PILE_R_NotVisib.Size = New System.Drawing.Size(194, 23)
        Me.TOG_CAP_PILE_R_NotVisib.TabIndex = 3
        Me.TOG_CAP_PILE_R_NotVisib.Tag = "0"
        Me.TOG_CAP_PILE_R_NotVisib.Text = "Reactions not visible"
        '
        'TOG_CAP_PILE_R_Total
        '
        Me.TOG_CAP_PILE_R_Total.Id = "efebf304-c037-49e0-8273-2990fe7b78f2"
        Me.TOG_CAP_PILE_R_Total.Location = New System.Drawing.Point(2, 25)
        Me.TOG_CAP_PILE_R_Total.Name = "TOG_CAP_PILE_R_Total"
        Me.TOG_CAP_PILE_R_Total.RadioGroupName = "PILE_R_PLAN"
        Me.TOG_CAP_PILE_R_Total.Size = New System.Drawing.Size(194, 23)
        Me.TOG_CAP_PILE_R_Total.TabIndex = 4
        Me.TOG_CAP_PILE_R_Total.Tag = "1"
        Me.TOG_CAP_PILE_R_Total.Text = "Combined reaction"
        '
        'TOG_CAP_PILE_R_XY
        '
        Me.TOG_CAP_PILE_R_XY.Id = "d8c03ec8-9ca2-4ea6-b660-bf0df4bed59a"
        Me.TOG_CAP_PILE_R_XY.Location = New System.Drawing.Point(2, 48)
        Me.TOG_CAP_PILE_R_XY.Name = "TOG_CAP_PILE_R_XY"
        Me.TOG_CAP_PILE_R_XY.RadioGroupName = "PILE_R_PLAN"
        Me.TOG_CAP_PILE_R_XY.Size = New System.Drawing.Size(194, 23)
        Me.TOG_CAP_PILE_R_XY.TabIndex = 5
        Me.TOG_CAP_PILE_R_XY.Tag = "2"
        Me.TOG_CAP_PILE_R_XY.Text = "Reactions in X and Y"
        '
        'TOG_CAP_PILE_R_X
        '
        Me.TOG_CAP_PILE_R_X.Id = "741bf7d4-bf64-4a67-9f91-0069f4b897c7"
        Me.TOG_CAP_PILE_R_X.Location = New System.Drawing.Point(2, 71)
        Me.TOG_CAP_PILE_R_X.Name = "TOG_CAP_PILE_R_X"
        Me.TOG_CAP_PILE_R_X.RadioGroupName = "PILE_R_PLAN"
        Me.TOG_CAP_PILE_R_X.Size = New System.Drawing.Size(194, 23)
        Me.TOG_CAP_PILE_R_X.TabIndex = 6
        Me.TOG_CAP_PILE_R_X.Tag = "3"
        Me.TOG_CAP_PILE_R_X.Text = "Reactions in X"
        '
        'TOG_CAP_PILE_R_Y
        '
        Me.TOG_CAP_PILE_R_Y.Id = "ecb9844e-bab8-401f-87f4-5e0ccf711b04"
        Me.TOG_CAP_PILE_R_Y.Location = New System.Drawing.Point(2, 94)
        Me.TOG_CAP_PILE_R_Y.Name = "TOG_CAP_PILE_R_Y"
        Me.TOG_CAP_PILE_R_Y.RadioGroupName = "PILE_R_PLAN"
        Me.TOG_CAP_PILE_R_Y.Size = New System.Drawing.Size(194, 23)
        Me.TOG_CAP_PILE_R_Y.TabIndex = 7
        Me.TOG_CAP_PILE_R_Y.Tag = "4"
        Me.TOG_CAP_PILE_R_Y.Text = "Reactions in Y"
        '
        'TOG_CAP_PILE_R_LocalXY
        '
        Me.TOG_CAP_PILE_R_LocalXY.Id = "3901400a-cd0c-4c6e-b4b6-693d0271ba55"
        Me.TOG_CAP_PILE_R_LocalXY.Location = New System.Drawing.Point(2, 117)
        Me.TOG_CAP_PILE_R_LocalXY.Name = "TOG_CAP_PILE_R_LocalXY"
        Me.TOG_CAP_PILE_R_LocalXY.RadioGroupName = "PILE_R_PLAN"
        Me.TOG_CAP_PILE_R_LocalXY.Size = New System.Drawing.Size(194, 23)
        Me.TOG_CAP_PILE_R_LocalXY.TabIndex = 9
        Me.TOG_CAP_PILE_R_LocalXY.Tag = "5"
        Me.TOG_CAP_PILE_R_LocalXY.Text = "Reactions local x-y"
        '
        'TOG_ShowPileXDirection
        '
        Me.TOG_ShowPileXDirection.Id = "d72d7e7f-990a-4cd1-a02e-26cf2ada1def"
        Me.TOG_ShowPileXDirection.Location = New System.Drawing.Point(2, 140)
        Me.TOG_ShowPileXDirection.Name = "TOG_ShowPileXDirection"
        Me.TOG_ShowPileXDirection.Size = New System.Drawing.Size(194, 23)
        Me.TOG_ShowPileXDirection.TabIndex = 11
        Me.TOG_ShowPileXDirection.Text = "Show pile x-x direction"
        '
        'TOG_CAP_PILE_R_Z
        '
        Me.TOG_CAP_PILE_R_Z.Id = "24ef1522-0eb5-45f1-8989-6670e361d75b"
        Me.TOG_CAP_PILE_R_Z.Location = New System.Drawing.Point(2, 163)
        Me.TOG_CAP_PILE_R_Z.Name = "TOG_CAP_PILE_R_Z"
        Me.TOG_CAP_PILE_R_Z.RadioGroupName = "PILE_R_PLAN"
        Me.TOG_CAP_PILE_R_Z.Size = New System.Drawing.Size(194, 23)
        Me.TOG_CAP_PILE_R_Z.TabIndex = 13
        Me.TOG_CAP_PILE_R_Z.Tag = "6"
        Me.TOG_CAP_PILE_R_Z.Text = "Reactions in Z"
        '
        'TOG_DRAW_SHOW_LOADS
        '
        Me.TOG_DRAW_SHOW_LOADS.Id = "e7ad3327-817b-4229-bb96-a7378df4d8e9"
        Me.TOG_DRAW_SHOW_LOADS.Location = New System.Drawing.Point(2, 186)
        Me.TOG_DRAW_SHOW_LOADS.Name = "TOG_DRAW_SHOW_LOADS"
        Me.TOG_DRAW_SHOW_LOADS.Pressed = True
        Me.TOG_DRAW_SHOW_LOADS.Size = New System.Drawing.Size(194, 23)
        Me.TOG_DRAW_SHOW_LOADS.TabIndex = 15
        Me.TOG_DRAW_SHOW_LOADS.Text = "Show/Hide external loads"
        '
        'TOG_PILERES_LOCAL_REACT
        '
        Me.TOG_PILERES_LOCAL_REACT.Id = "272af3ef-429d-487f-8c21-4c8c550539b2"
        Me.TOG_PILERES_LOCAL_REACT.Location = New System.Drawing.Point(2, 209)
        Me.TOG_PILERES_LOCAL_REACT.Name = "TOG_PILERES_LOCAL_REACT"
        Me.TOG_PILERES_LOCAL_REACT.Size = New System.Drawing.Size(194, 23)
        Me.TOG_PILERES_LOCAL_REACT.TabIndex = 17
        Me.TOG_PILERES_LOCAL_REACT.Text = "Show local pile reactions"
        '
        'TOG_FE_ORIGINAL_MESH
        '
        Me.TOG_FE_ORIGINAL_MESH.Id = "580950b1-67d9-46de-acac-827b490126b9"
        Me.TOG_FE_ORIGINAL_MESH.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_FE_ORIGINAL_MESH.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_FE_ORIGINAL_MESH.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_FE_ORIGINAL_MESH.Location = New System.Drawing.Point(93, 2)
        Me.TOG_FE_ORIGINAL_MESH.Name = "TOG_FE_ORIGINAL_MESH"
        Me.TOG_FE_ORIGINAL_MESH.Size = New System.Drawing.Size(35, 0)
        Me.TOG_FE_ORIGINAL_MESH.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_FE_ORIGINAL_MESH.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_FE_ORIGINAL_MESH.TabIndex = 13
        Me.TOG_FE_ORIGINAL_MESH.Tag = "10"
        Me.TOG_FE_ORIGINAL_MESH.Text = "Mesh"
        '
        'GRB_REINF
        '
        Me.GRB_REINF.Controls.Add(Me.SPLT_FOOT_R)
        Me.GRB_REINF.Controls.Add(Me.TOG_ShowSlabStrips)
        Me.GRB_REINF.Controls.Add(Me.TOG_STRIPS_Mxx)
        Me.GRB_REINF.Controls.Add(Me.TOG_STRIP_RES_Vxx)
        Me.GRB_REINF.Controls.Add(Me.TOG_STRIP_RES_NONE)
        Me.GRB_REINF.DialogLauncherButtonVisible = False
    End Sub

End Class
