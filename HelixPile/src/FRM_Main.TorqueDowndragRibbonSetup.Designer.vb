Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.RibbonGroup17.Size = New System.Drawing.Size(260, 94)
        Me.RibbonGroup17.TabIndex = 13
        Me.RibbonGroup17.Text = "Reductions on side c'"
        Me.CBX_Creductions.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_Creductions.Editable = False
        Me.CBX_Creductions.FormattingEnabled = False
        Me.CBX_Creductions.Id = "92d9a557-99d4-4827-bf3f-957c7315dad2"
        Me.CBX_Creductions.Items.AddRange(New Object() {"Trilinear c' or Su", "Single Factor", "Hyperbolic", "FHWA GEC8-CFA piles", "FHWA GEC10-Drilled piles, caissons", "FHWA-AASHTO: Driven Piles", "Randolph-Murphy 1985: Driven piles", "Semple 1984: Driven offshore", "Bowles 1997", "Sladen 1992: 0.4 (Su/Sv)^-0.45 drill, 0.5 driven", "Oneil-Reise 1987: Drilled", "USACE 1991", "FHWA-1999-O'Neil-Reese Drilled Piles", "IS 2911 (2010)", "RIL 230/070 254/2016 (Finland)"})
        Me.CBX_Creductions.LabelText = "Factors on c'"
        Me.CBX_Creductions.Location = New System.Drawing.Point(4, 2)
        Me.CBX_Creductions.Name = "CBX_Creductions"
        Me.CBX_Creductions.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_Creductions.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_Creductions.Size = New System.Drawing.Size(216, 19)
        Me.CBX_Creductions.TabIndex = 5
        Me.CBX_Creductions.TextEditorWidth = 133
        Me.PAN_SingleFactorC.Controls.Add(Me.Label5)
        Me.PAN_SingleFactorC.Controls.Add(Me.TXT_Cdens)
        Me.PAN_SingleFactorC.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_SingleFactorC.Location = New System.Drawing.Point(3, 21)
        Me.PAN_SingleFactorC.Name = "PAN_SingleFactorC"
        Me.PAN_SingleFactorC.Size = New System.Drawing.Size(253, 24)
        Me.PAN_SingleFactorC.TabIndex = 6
        Me.PAN_SingleFactorC.Text = "Panel10"
        Me.Label5.Location = New System.Drawing.Point(1, 3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(171, 20)
        Me.Label5.TabIndex = 61
        Me.Label5.Text = "Single factor on c'"
        Me.TXT_Cdens.Id = "87f0a6a5-64bb-4fdd-a9cf-291d7bc9d906"
        Me.TXT_Cdens.Location = New System.Drawing.Point(176, 2)
        Me.TXT_Cdens.Name = "TXT_Cdens"
        Me.TXT_Cdens.Size = New System.Drawing.Size(47, 19)
        Me.TXT_Cdens.TabIndex = 60
        Me.TXT_Cdens.Text = "1"
        Me.Panel11.Controls.Add(Me.CHK_UseShaftDisturb)
        Me.Panel11.Controls.Add(Me.TXT_ShaftDisturbC)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel11.Location = New System.Drawing.Point(3, 45)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(253, 24)
        Me.Panel11.TabIndex = 7
        Me.Panel11.Text = "Panel11"
        Me.CHK_UseShaftDisturb.Id = "f9509c73-0969-4f2a-8641-ddc94a540d4e"
        Me.CHK_UseShaftDisturb.Location = New System.Drawing.Point(2, -1)
        Me.CHK_UseShaftDisturb.Name = "CHK_UseShaftDisturb"
        Me.CHK_UseShaftDisturb.Size = New System.Drawing.Size(170, 32)
        Me.CHK_UseShaftDisturb.TabIndex = 62
        Me.CHK_UseShaftDisturb.Text = "Additional factor at shaft"
        Me.TXT_ShaftDisturbC.Id = "dcee818c-fb8a-46c5-a8d9-019125ef46c4"
        Me.TXT_ShaftDisturbC.Location = New System.Drawing.Point(176, 2)
        Me.TXT_ShaftDisturbC.Name = "TXT_ShaftDisturbC"
        Me.TXT_ShaftDisturbC.Size = New System.Drawing.Size(47, 19)
        Me.TXT_ShaftDisturbC.TabIndex = 61
        Me.TXT_ShaftDisturbC.Text = "1"
        Me.TXT_ShaftDisturbC.TextEditorWidth = 41
        Me.TXT_ShaftDisturbC.Visible = False
        Me.RibbonGroup18.Controls.Add(Me.CBX_CylinderMethod)
        Me.RibbonGroup18.Controls.Add(Me.CBX_DrilledPile_MethodSideRock)
        Me.RibbonGroup18.Controls.Add(Me.CBX_Helical_Su_Disturbance)
        Me.RibbonGroup18.DialogLauncherButtonEnabled = False
        Me.RibbonGroup18.DialogLauncherButtonVisible = False
        Me.RibbonGroup18.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupInformativenessLevel.Expanded
        Me.RibbonGroup18.Location = New System.Drawing.Point(853, 1)
        Me.RibbonGroup18.Name = "RibbonGroup18"
        Me.RibbonGroup18.Size = New System.Drawing.Size(302, 94)
        Me.RibbonGroup18.TabIndex = 14
        Me.RibbonGroup18.Text = "Cylinder method"
        Me.CBX_CylinderMethod.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_CylinderMethod.Editable = False
        Me.CBX_CylinderMethod.FormattingEnabled = False
        Me.CBX_CylinderMethod.Id = "be486a4f-ed6e-4dce-a164-391a74248bc5"
        Me.CBX_CylinderMethod.Items.AddRange(New Object() {"Ko: At-rest earth pressures", "Mitsch-Clemence 0.09 e^(0.08 fr)", "FHWA-GEC8 - CFA Piles (N60)", "FHWA-GEC10- Drilled piles, caissons", "AASHTO-Norlund, Driven Piles", "FHWA-GEC8 - CFA (Alt. USA, Mississippi, LA) ", "FHWA-GEC8 - Drilled-In-Displacement", "FHWA-1999-O'Neil-Reese Drilled Piles", "CALTRANS LRFD 8th (2019) drilled piles", "RIL 230/070 254/2016 (Finland)"})
        Me.CBX_CylinderMethod.LabelText = "method"
        Me.CBX_CylinderMethod.Location = New System.Drawing.Point(5, 2)
        Me.CBX_CylinderMethod.Name = "CBX_CylinderMethod"
        Me.CBX_CylinderMethod.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_CylinderMethod.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_CylinderMethod.Size = New System.Drawing.Size(283, 19)
        Me.CBX_CylinderMethod.TabIndex = 6
        Me.CBX_CylinderMethod.TextEditorWidth = 226
        Me.CBX_DrilledPile_MethodSideRock.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_DrilledPile_MethodSideRock.Editable = False
        Me.CBX_DrilledPile_MethodSideRock.FormattingEnabled = False
        Me.CBX_DrilledPile_MethodSideRock.Id = "447763ba-fbd2-4180-afcf-7bc83823e183"
        Me.CBX_DrilledPile_MethodSideRock.InformativenessMinimumLevel = Elegant.Ui.ComboBoxInformativenessLevel.ComboBoxWithLabel
        Me.CBX_DrilledPile_MethodSideRock.Items.AddRange(New Object() {"Standard approach, c, and PHI", "Use specified soil bond", "FHWA GEC10 - RQD and Qu", "FHWA-1999-O'Neil-Reese RQD-Qu", "Salman 2024 (Qu, RQD, REC, MC)", "FDOT 22 Soils Manual for Limestone"})
        Me.CBX_DrilledPile_MethodSideRock.LabelText = "Rock"
        Me.CBX_DrilledPile_MethodSideRock.Location = New System.Drawing.Point(5, 21)
        Me.CBX_DrilledPile_MethodSideRock.Name = "CBX_DrilledPile_MethodSideRock"
        Me.CBX_DrilledPile_MethodSideRock.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_DrilledPile_MethodSideRock.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_DrilledPile_MethodSideRock.Size = New System.Drawing.Size(290, 19)
        Me.CBX_DrilledPile_MethodSideRock.TabIndex = 7
        Me.CBX_DrilledPile_MethodSideRock.TextEditorWidth = 242
        Me.CBX_Helical_Su_Disturbance.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_Helical_Su_Disturbance.Editable = False
        Me.CBX_Helical_Su_Disturbance.FormattingEnabled = False
        Me.CBX_Helical_Su_Disturbance.Id = "8e4a4489-1183-4c07-803e-572b18061775"
        Me.CBX_Helical_Su_Disturbance.Items.AddRange(New Object() {"Default (user defined, Bearing Cap Method)", "Trilinear c' or Su", "Single Factor", "Hyperbolic", "FHWA GEC8-CFA piles", "FHWA GEC10-Drilled piles, caissons", "FHWA-AASHTO: Driven Piles", "Randolph-Murphy 1985: Driven piles", "Semple 1984: Driven offshore", "Bowles 1997", "Sladen 1992: 0.4 (Su/Sv)^-0.45 drill, 0.5 driven", "Oneil-Reise 1987: Drilled", "USACE 1991", "FHWA-1999-O'Neil-Reese Drilled Piles"})
        Me.CBX_Helical_Su_Disturbance.LabelText = "Disturbance on Su (plates)"
        Me.CBX_Helical_Su_Disturbance.Location = New System.Drawing.Point(5, 40)
        Me.CBX_Helical_Su_Disturbance.Name = "CBX_Helical_Su_Disturbance"
        Me.CBX_Helical_Su_Disturbance.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_Helical_Su_Disturbance.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_Helical_Su_Disturbance.Size = New System.Drawing.Size(280, 19)
        Me.CBX_Helical_Su_Disturbance.TabIndex = 8
        Me.CBX_Helical_Su_Disturbance.TextEditorWidth = 133
        Me.RibbonGroup34_lims.Controls.Add(Me.CBX_LimitShaftResistance)
        Me.RibbonGroup34_lims.Controls.Add(Me.BTN_ConeUplift)
        Me.RibbonGroup34_lims.DialogLauncherButtonVisible = False
        Me.RibbonGroup34_lims.Location = New System.Drawing.Point(1155, 1)
        Me.RibbonGroup34_lims.Name = "RibbonGroup34_lims"
        Me.RibbonGroup34_lims.Size = New System.Drawing.Size(284, 94)
        Me.RibbonGroup34_lims.TabIndex = 15
        Me.RibbonGroup34_lims.Text = "Limiting Resistance"
        Me.CBX_LimitShaftResistance.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_LimitShaftResistance.Editable = False
        Me.CBX_LimitShaftResistance.FormattingEnabled = False
        Me.CBX_LimitShaftResistance.Id = "2c3150cf-cb48-415a-8353-be90d429d7fe"
        Me.CBX_LimitShaftResistance.Items.AddRange(New Object() {"Default options", "AASHTO LRFD 2010 (O'Neil 4ksf beta method)"})
        Me.CBX_LimitShaftResistance.LabelText = "Shaft"
        Me.CBX_LimitShaftResistance.Location = New System.Drawing.Point(5, 2)
        Me.CBX_LimitShaftResistance.Name = "CBX_LimitShaftResistance"
        Me.CBX_LimitShaftResistance.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_LimitShaftResistance.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_LimitShaftResistance.Size = New System.Drawing.Size(273, 19)
        Me.CBX_LimitShaftResistance.TabIndex = 7
        Me.CBX_LimitShaftResistance.TextEditorWidth = 226
        Me.BTN_ConeUplift.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_ConeUplift.Id = "21a0c619-896d-48ab-b356-2667209783b1"
        Me.BTN_ConeUplift.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.BTN_ConeUplift.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.BTN_ConeUplift.Location = New System.Drawing.Point(5, 21)
        Me.BTN_ConeUplift.Name = "BTN_ConeUplift"
        Me.BTN_ConeUplift.Size = New System.Drawing.Size(156, 0)
        Me.BTN_ConeUplift.TabIndex = 53
        Me.BTN_ConeUplift.Text = "Cone Uplift Resistance Options"
        Me.RibbonGroup_Ddrag.Controls.Add(Me.SPLT_DOWNDRAG)
        Me.RibbonGroup_Ddrag.DialogLauncherButtonVisible = False
        Me.RibbonGroup_Ddrag.Location = New System.Drawing.Point(1439, 1)
        Me.RibbonGroup_Ddrag.Name = "RibbonGroup_Ddrag"
        Me.RibbonGroup_Ddrag.Size = New System.Drawing.Size(80, 94)
        Me.RibbonGroup_Ddrag.TabIndex = 16
        Me.RibbonGroup_Ddrag.Text = "Downdrag"
        Me.SPLT_DOWNDRAG.DescriptionText = Nothing
        Me.SPLT_DOWNDRAG.Id = "735d565a-65e0-4623-90a0-d473821d5771"
        Me.SPLT_DOWNDRAG.Location = New System.Drawing.Point(4, 2)
        Me.SPLT_DOWNDRAG.Name = "SPLT_DOWNDRAG"
        Me.SPLT_DOWNDRAG.Popup = Me.PopupMenu20
        Me.SPLT_DOWNDRAG.Size = New System.Drawing.Size(77, 0)
        Me.SPLT_DOWNDRAG.TabIndex = 0
        Me.SPLT_DOWNDRAG.Text = "SplitButton2"
        Me.PopupMenu20.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_DDRAG_IGNORE, Me.TOG_DDRAG_SPECIFIED, Me.TOG_DDRAG_UNIFIED})
        Me.PopupMenu20.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu20.PlacementMode = Elegant.Ui.PopupPlacementMode.BelowOrRight
        Me.PopupMenu20.Size = New System.Drawing.Size(100, 100)
        Me.TOG_DDRAG_IGNORE.Id = "30185cae-a3d8-4e05-b529-2e2d698c30f0"
        Me.TOG_DDRAG_IGNORE.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DDRAG_IGNORE.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_DDRAG_IGNORE.Location = New System.Drawing.Point(2, 2)
        Me.TOG_DDRAG_IGNORE.Name = "TOG_DDRAG_IGNORE"
        Me.TOG_DDRAG_IGNORE.RadioGroupName = "DDRAG"
        Me.TOG_DDRAG_IGNORE.Size = New System.Drawing.Size(224, 37)
        Me.TOG_DDRAG_IGNORE.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DDRAG_IGNORE.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_DDRAG_IGNORE.TabIndex = 3
        Me.TOG_DDRAG_IGNORE.Tag = "0"
        Me.TOG_DDRAG_IGNORE.Text = "Ignore"
        Me.TOG_DDRAG_SPECIFIED.Id = "55c827dd-5db7-4692-ac56-2223bbbafac6"
        Me.TOG_DDRAG_SPECIFIED.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DDRAG_SPECIFIED.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_DDRAG_SPECIFIED.Location = New System.Drawing.Point(2, 39)
        Me.TOG_DDRAG_SPECIFIED.Name = "TOG_DDRAG_SPECIFIED"
        Me.TOG_DDRAG_SPECIFIED.RadioGroupName = "DDRAG"
        Me.TOG_DDRAG_SPECIFIED.Size = New System.Drawing.Size(224, 37)
        Me.TOG_DDRAG_SPECIFIED.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DDRAG_SPECIFIED.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_DDRAG_SPECIFIED.TabIndex = 4
        Me.TOG_DDRAG_SPECIFIED.Tag = "1"
        Me.TOG_DDRAG_SPECIFIED.Text = "Specified depth or elevation"
        Me.TOG_DDRAG_UNIFIED.Id = "89e24fec-5d92-43f8-9023-005862ec27d2"
        Me.TOG_DDRAG_UNIFIED.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DDRAG_UNIFIED.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_DDRAG_UNIFIED.Location = New System.Drawing.Point(2, 76)
        Me.TOG_DDRAG_UNIFIED.Name = "TOG_DDRAG_UNIFIED"
        Me.TOG_DDRAG_UNIFIED.RadioGroupName = "DDRAG"
        Me.TOG_DDRAG_UNIFIED.Size = New System.Drawing.Size(224, 37)
        Me.TOG_DDRAG_UNIFIED.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DDRAG_UNIFIED.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_DDRAG_UNIFIED.TabIndex = 5
        Me.TOG_DDRAG_UNIFIED.Tag = "2"
        Me.TOG_DDRAG_UNIFIED.Text = "Unified method (Fellenius)"
        Me.RibbonGroup38.Controls.Add(Me.DropDown1)
        Me.RibbonGroup38.Controls.Add(Me.CHK_IgnoreCylinderMode)
        Me.RibbonGroup38.Controls.Add(Me.BTN_PilePlugging)
        Me.RibbonGroup38.DialogLauncherButtonVisible = False
        Me.RibbonGroup38.Location = New System.Drawing.Point(1519, 1)
        Me.RibbonGroup38.Name = "RibbonGroup38"
        Me.RibbonGroup38.Size = New System.Drawing.Size(149, 94)
        Me.RibbonGroup38.TabIndex = 17
        Me.RibbonGroup38.Text = "Other"
        Me.DropDown1.Id = "68065a55-18fb-46a4-89fc-0bd7e63b5748"
        Me.DropDown1.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.DropDown1.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.DropDown1.Location = New System.Drawing.Point(15, 2)
        Me.DropDown1.Name = "DropDown1"
        Me.DropDown1.Popup = Me.PopupMenu23
        Me.DropDown1.Size = New System.Drawing.Size(113, 0)
        Me.DropDown1.TabIndex = 11
        Me.DropDown1.Text = "Texas Cone Method"
        Me.PopupMenu23.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_useTexasConeFriction, Me.Separator31, Me.TOG_TEXAS_CONE_TXDOT, Me.Separator22, Me.TOG_TXDOT_SALMAN, Me.TOG_SalmanForceHardShale, Me.Separator23, Me.TOG_TXDOT_SALMAN_2024, Me.TOG_SalmanUseRockQU, Me.TOG_Salman24_NoTCPlimit})
        Me.PopupMenu23.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu23.PlacementMode = Elegant.Ui.PopupPlacementMode.BelowOrRight
        Me.PopupMenu23.Size = New System.Drawing.Size(100, 100)
        Me.TOG_useTexasConeFriction.Id = "35eec235-d511-4028-bfdb-08233506cea7"
        Me.TOG_useTexasConeFriction.InformativenessMinimumLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_useTexasConeFriction.Location = New System.Drawing.Point(2, 2)
        Me.TOG_useTexasConeFriction.Name = "TOG_useTexasConeFriction"
        Me.TOG_useTexasConeFriction.Size = New System.Drawing.Size(744, 23)
        Me.TOG_useTexasConeFriction.TabIndex = 16
        Me.TOG_useTexasConeFriction.Text = "Use Texas Cone SPT for friction"
        Me.Separator31.Id = "086acfc5-2158-4c04-b83e-f81a915cc4c8"
        Me.Separator31.Location = New System.Drawing.Point(2, 25)
        Me.Separator31.Name = "Separator31"
        Me.Separator31.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator31.Size = New System.Drawing.Size(744, 5)
        Me.Separator31.TabIndex = 17
        Me.Separator31.Text = "Separator31"
        Me.TOG_TEXAS_CONE_TXDOT.DescriptionText = "The standard approach by TXDOT does not distinguish between different rock types" &
        " and might overpredict capacities for shales"
        Me.TOG_TEXAS_CONE_TXDOT.Id = "2eab82b4-791e-43ba-8046-1e0e40f0e869"
        Me.TOG_TEXAS_CONE_TXDOT.InformativenessMinimumLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_TEXAS_CONE_TXDOT.Location = New System.Drawing.Point(2, 30)
        Me.TOG_TEXAS_CONE_TXDOT.Name = "TOG_TEXAS_CONE_TXDOT"
        Me.TOG_TEXAS_CONE_TXDOT.RadioGroupName = "TXDOT1"
        Me.TOG_TEXAS_CONE_TXDOT.Size = New System.Drawing.Size(744, 55)
        Me.TOG_TEXAS_CONE_TXDOT.TabIndex = 3
        Me.TOG_TEXAS_CONE_TXDOT.Tag = "0"
        Me.TOG_TEXAS_CONE_TXDOT.Text = "Texas DOT Standard Method"
        Me.Separator22.Id = "4a831220-6130-4926-8a5c-1b5609b788af"
        Me.Separator22.Location = New System.Drawing.Point(2, 85)
        Me.Separator22.Name = "Separator22"
        Me.Separator22.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator22.Size = New System.Drawing.Size(744, 5)
        Me.Separator22.TabIndex = 7
        Me.Separator22.Text = "Separator22"
        Me.TOG_TXDOT_SALMAN.DescriptionText = "Salman and others proposed modifying the standard TXdot graphs based on a number " &
        "of load tests. The proposal has been submitted to TXDOT for approval."
        Me.TOG_TXDOT_SALMAN.Id = "3f0ec140-5436-4629-87dd-bca36fe6995d"
        Me.TOG_TXDOT_SALMAN.InformativenessMinimumLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_TXDOT_SALMAN.Location = New System.Drawing.Point(2, 90)
        Me.TOG_TXDOT_SALMAN.Name = "TOG_TXDOT_SALMAN"
        Me.TOG_TXDOT_SALMAN.RadioGroupName = "TXDOT1"
        Me.TOG_TXDOT_SALMAN.Size = New System.Drawing.Size(744, 55)
        Me.TOG_TXDOT_SALMAN.TabIndex = 4
        Me.TOG_TXDOT_SALMAN.Tag = "1"
        Me.TOG_TXDOT_SALMAN.Text = "Texas DOT, Modified by Salman et. al. 2021"
        Me.TOG_SalmanForceHardShale.Id = "e3bb39f9-c69a-46b3-9261-4b29b9d55d9e"
        Me.TOG_SalmanForceHardShale.Location = New System.Drawing.Point(2, 145)
        Me.TOG_SalmanForceHardShale.Name = "TOG_SalmanForceHardShale"
        Me.TOG_SalmanForceHardShale.Size = New System.Drawing.Size(744, 23)
        Me.TOG_SalmanForceHardShale.TabIndex = 6
        Me.TOG_SalmanForceHardShale.Text = "Always use hard shale criteria irrespective of RQD"
        Me.Separator23.Id = "d8747058-ce14-4679-9a6f-20658eafed76"
        Me.Separator23.Location = New System.Drawing.Point(2, 168)
        Me.Separator23.Name = "Separator23"
        Me.Separator23.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator23.Size = New System.Drawing.Size(744, 5)
        Me.Separator23.TabIndex = 8
        Me.Separator23.Text = "Separator23"
        Me.TOG_TXDOT_SALMAN_2024.DescriptionText = resources.GetString("TOG_TXDOT_SALMAN_2024.DescriptionText")
        Me.TOG_TXDOT_SALMAN_2024.Id = "2af693cf-b921-4866-9b5b-f5f5ac449a15"
        Me.TOG_TXDOT_SALMAN_2024.InformativenessMinimumLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_TXDOT_SALMAN_2024.Location = New System.Drawing.Point(2, 173)
        Me.TOG_TXDOT_SALMAN_2024.Name = "TOG_TXDOT_SALMAN_2024"
        Me.TOG_TXDOT_SALMAN_2024.RadioGroupName = "TXDOT1"
        Me.TOG_TXDOT_SALMAN_2024.Size = New System.Drawing.Size(744, 55)
        Me.TOG_TXDOT_SALMAN_2024.TabIndex = 10
        Me.TOG_TXDOT_SALMAN_2024.Tag = "2"
        Me.TOG_TXDOT_SALMAN_2024.Text = "Texas Cone - Salman 2024"
        Me.TOG_SalmanUseRockQU.Id = "9e18bffb-5420-4319-abe8-34de45f6449f"
        Me.TOG_SalmanUseRockQU.Location = New System.Drawing.Point(2, 228)
        Me.TOG_SalmanUseRockQU.Name = "TOG_SalmanUseRockQU"
        Me.TOG_SalmanUseRockQU.Size = New System.Drawing.Size(744, 23)
        Me.TOG_SalmanUseRockQU.TabIndex = 12
        Me.TOG_SalmanUseRockQU.Text = "Use rock Qu instead of TCP values"
        Me.TOG_Salman24_NoTCPlimit.Id = "f8d70b7c-b3da-4f79-899a-6f07f15d6614"
        Me.TOG_Salman24_NoTCPlimit.Location = New System.Drawing.Point(2, 251)
        Me.TOG_Salman24_NoTCPlimit.Name = "TOG_Salman24_NoTCPlimit"
        Me.TOG_Salman24_NoTCPlimit.Size = New System.Drawing.Size(744, 23)
        Me.TOG_Salman24_NoTCPlimit.TabIndex = 14
        Me.TOG_Salman24_NoTCPlimit.Text = "Don't limit TCP to 2 inch min"
        Me.CHK_IgnoreCylinderMode.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_IgnoreCylinderMode.Id = "7d98102a-8973-4523-b013-12a8f8258c11"
        Me.CHK_IgnoreCylinderMode.Location = New System.Drawing.Point(15, 2)
        Me.CHK_IgnoreCylinderMode.Name = "CHK_IgnoreCylinderMode"
        Me.CHK_IgnoreCylinderMode.Size = New System.Drawing.Size(118, 0)
        Me.CHK_IgnoreCylinderMode.TabIndex = 12
        Me.CHK_IgnoreCylinderMode.Text = "Ignore cylinder mode"
        Me.BTN_PilePlugging.Id = "f9586d26-cd29-4bd5-99ac-0ec76c5a0458"
        Me.BTN_PilePlugging.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.BTN_PilePlugging.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.BTN_PilePlugging.Location = New System.Drawing.Point(15, 2)
        Me.BTN_PilePlugging.Name = "BTN_PilePlugging"
        Me.BTN_PilePlugging.Size = New System.Drawing.Size(111, 0)
        Me.BTN_PilePlugging.TabIndex = 13
        Me.BTN_PilePlugging.Text = "Pile Plugging Settings"
        Me.BTN_PilePlugging.WordWrap = True
        Me.RibbonGroupDCP.Controls.Add(Me.SPLT_DCP_Methods)
        Me.RibbonGroupDCP.DialogLauncherButtonEnabled = False
        Me.RibbonGroupDCP.DialogLauncherButtonVisible = False
        Me.RibbonGroupDCP.Location = New System.Drawing.Point(1668, 1)
        Me.RibbonGroupDCP.Name = "RibbonGroupDCP"
        Me.RibbonGroupDCP.Size = New System.Drawing.Size(70, 94)
        Me.RibbonGroupDCP.TabIndex = 18
        Me.SPLT_DCP_Methods.DescriptionText = Nothing
        Me.SPLT_DCP_Methods.Id = "ddb3503d-d9d8-4dad-8b55-013e1a87a6db"
        Me.SPLT_DCP_Methods.Location = New System.Drawing.Point(4, 2)
        Me.SPLT_DCP_Methods.Name = "SPLT_DCP_Methods"
        Me.SPLT_DCP_Methods.Popup = Me.PopupMenu27
        Me.SPLT_DCP_Methods.Size = New System.Drawing.Size(86, 0)
        Me.SPLT_DCP_Methods.TabIndex = 0
        Me.SPLT_DCP_Methods.Text = "DCP Methods"
        Me.PopupMenu27.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_DCP_IGNORE, Me.TOG_DCP_TRM})
        Me.PopupMenu27.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu27.PlacementMode = Elegant.Ui.PopupPlacementMode.BelowOrRight
        Me.PopupMenu27.Size = New System.Drawing.Size(100, 100)
        Me.TOG_DCP_IGNORE.Id = "d6435652-6492-4969-8725-16f376ca5052"
        Me.TOG_DCP_IGNORE.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DCP_IGNORE.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_DCP_IGNORE.Location = New System.Drawing.Point(2, 2)
        Me.TOG_DCP_IGNORE.Name = "TOG_DCP_IGNORE"
        Me.TOG_DCP_IGNORE.RadioGroupName = "DCP1"
        Me.TOG_DCP_IGNORE.Size = New System.Drawing.Size(206, 29)
        Me.TOG_DCP_IGNORE.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DCP_IGNORE.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_DCP_IGNORE.TabIndex = 3
        Me.TOG_DCP_IGNORE.Tag = "0"
        Me.TOG_DCP_IGNORE.Text = "Don't use DCP record"
        Me.TOG_DCP_TRM.Id = "60c589b4-07b0-4c11-859c-a71c9f5dac17"
        Me.TOG_DCP_TRM.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DCP_TRM.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_DCP_TRM.Location = New System.Drawing.Point(2, 31)
        Me.TOG_DCP_TRM.Name = "TOG_DCP_TRM"
        Me.TOG_DCP_TRM.RadioGroupName = "DCP1"
        Me.TOG_DCP_TRM.Size = New System.Drawing.Size(206, 29)
        Me.TOG_DCP_TRM.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_DCP_TRM.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_DCP_TRM.TabIndex = 4
        Me.TOG_DCP_TRM.Tag = "1"
        Me.TOG_DCP_TRM.Text = "TRM Ductile Driven (2022)"
        Me.RibbonTab_Settings.Controls.Add(Me.RibbonGroupInstallationTorque)
        Me.RibbonTab_Settings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTab_Settings.KeyTip = Nothing
        Me.RibbonTab_Settings.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTab_Settings.Name = "RibbonTab_Settings"
        Me.RibbonTab_Settings.Size = New System.Drawing.Size(1932, 99)
        Me.RibbonTab_Settings.TabIndex = 0
        Me.RibbonTab_Settings.Text = "Torque"
        Me.RibbonGroupInstallationTorque.Controls.Add(Me.SPLT_TORQUE_METHOD)
        Me.RibbonGroupInstallationTorque.Controls.Add(Me.Button4)
        Me.RibbonGroupInstallationTorque.Controls.Add(Me.CBX_TorqueProfile)
        Me.RibbonGroupInstallationTorque.Controls.Add(Me.CHK_TorqueCalculate)
        Me.RibbonGroupInstallationTorque.Controls.Add(Me.Separator14)
        Me.RibbonGroupInstallationTorque.Controls.Add(Me.SPLT_TorqueProfiles)
        Me.RibbonGroupInstallationTorque.DialogLauncherButtonVisible = False
        Me.RibbonGroupInstallationTorque.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroupInstallationTorque.Name = "RibbonGroupInstallationTorque"
        Me.RibbonGroupInstallationTorque.Size = New System.Drawing.Size(305, 94)
        Me.RibbonGroupInstallationTorque.TabIndex = 11
        Me.RibbonGroupInstallationTorque.Text = "Installation Torque Profiles"
        Me.SPLT_TORQUE_METHOD.DescriptionText = Nothing
        Me.SPLT_TORQUE_METHOD.Id = "20f77562-3342-4798-8377-544ade6c2c2f"
        Me.SPLT_TORQUE_METHOD.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_TORQUE_METHOD.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_TORQUE_METHOD.Location = New System.Drawing.Point(11, 2)
        Me.SPLT_TORQUE_METHOD.Name = "SPLT_TORQUE_METHOD"
        Me.SPLT_TORQUE_METHOD.Popup = Me.PopupMenu19
        Me.SPLT_TORQUE_METHOD.Size = New System.Drawing.Size(93, 0)
        Me.SPLT_TORQUE_METHOD.TabIndex = 9
        Me.SPLT_TORQUE_METHOD.Text = "Torque Method"
        Me.PopupMenu19.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_TORQUE_METHOD_Kt, Me.TOG_TORQUE_KT_USEMAXCAP, Me.Separator27, Me.TOG_TORQUE_METHOD_ADVANCED, Me.TOG_TORQUE_METHOD_Kt_Perko})
        Me.PopupMenu19.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu19.PlacementMode = Elegant.Ui.PopupPlacementMode.BelowOrRight
        Me.PopupMenu19.Size = New System.Drawing.Size(100, 100)
        Me.TOG_TORQUE_METHOD_Kt.DescriptionText = "Installation torque estimated from ultimate resistance (without grout) divided by" &
        " torque correlation factor."
        Me.TOG_TORQUE_METHOD_Kt.Id = "132a5293-91f4-4b3e-b88e-5cba61f95b72"
        Me.TOG_TORQUE_METHOD_Kt.InformativenessMinimumLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_TORQUE_METHOD_Kt.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_TORQUE_METHOD_Kt.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_TORQUE_METHOD_Kt.Location = New System.Drawing.Point(2, 2)
        Me.TOG_TORQUE_METHOD_Kt.Name = "TOG_TORQUE_METHOD_Kt"
        Me.TOG_TORQUE_METHOD_Kt.RadioGroupName = "TORQUE_METHOD"
        Me.TOG_TORQUE_METHOD_Kt.Size = New System.Drawing.Size(440, 55)
        Me.TOG_TORQUE_METHOD_Kt.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_TORQUE_METHOD_Kt.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_TORQUE_METHOD_Kt.TabIndex = 3
        Me.TOG_TORQUE_METHOD_Kt.Tag = "0"
        Me.TOG_TORQUE_METHOD_Kt.Text = "Use torque correlation factors Kt (empirical)"
        Me.TOG_TORQUE_KT_USEMAXCAP.Id = "3458a094-e684-48fd-b630-93d7de1107d1"
        Me.TOG_TORQUE_KT_USEMAXCAP.Location = New System.Drawing.Point(2, 57)
        Me.TOG_TORQUE_KT_USEMAXCAP.Name = "TOG_TORQUE_KT_USEMAXCAP"
        Me.TOG_TORQUE_KT_USEMAXCAP.Size = New System.Drawing.Size(440, 23)
        Me.TOG_TORQUE_KT_USEMAXCAP.TabIndex = 7
        Me.TOG_TORQUE_KT_USEMAXCAP.Text = "Use maximum resistance from plate and cylinder mode"
        Me.Separator27.Id = "924fbe1a-c650-4388-af14-13ea2b6d6f56"
        Me.Separator27.Location = New System.Drawing.Point(2, 80)
        Me.Separator27.Name = "Separator27"
        Me.Separator27.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator27.Size = New System.Drawing.Size(440, 5)
        Me.Separator27.TabIndex = 6
        Me.Separator27.Text = "Separator27"
        Me.TOG_TORQUE_METHOD_ADVANCED.DescriptionText = "Program estimates torque with shaft resistance, plug at tip, and blade resistance" &
        ". Leading plate takes additional resistance as a cutting plate."
        Me.TOG_TORQUE_METHOD_ADVANCED.Id = "dc7c9229-802d-40ae-b18f-09d8aa9a7cff"
        Me.TOG_TORQUE_METHOD_ADVANCED.InformativenessMinimumLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_TORQUE_METHOD_ADVANCED.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_TORQUE_METHOD_ADVANCED.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_TORQUE_METHOD_ADVANCED.Location = New System.Drawing.Point(2, 85)
        Me.TOG_TORQUE_METHOD_ADVANCED.Name = "TOG_TORQUE_METHOD_ADVANCED"
        Me.TOG_TORQUE_METHOD_ADVANCED.RadioGroupName = "TORQUE_METHOD"
        Me.TOG_TORQUE_METHOD_ADVANCED.Size = New System.Drawing.Size(440, 55)
        Me.TOG_TORQUE_METHOD_ADVANCED.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_TORQUE_METHOD_ADVANCED.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_TORQUE_METHOD_ADVANCED.TabIndex = 4
        Me.TOG_TORQUE_METHOD_ADVANCED.Tag = "1"
        Me.TOG_TORQUE_METHOD_ADVANCED.Text = "Advanced Torque Calculation Method"
        Me.TOG_TORQUE_METHOD_Kt_Perko.DescriptionText = "Kt = 0.94 (24 inches/deff) + 0.67 with R^2 =0.6047, equation applies to large diame" &
        "ter piles"
        Me.TOG_TORQUE_METHOD_Kt_Perko.Id = "8473436b-fe06-4eb7-95e1-834f4f4269b5"
        Me.TOG_TORQUE_METHOD_Kt_Perko.InformativenessFixedLevel = Elegant.Ui.PopupMenuButtonInformativenessLevel.LargeWithDescription
        Me.TOG_TORQUE_METHOD_Kt_Perko.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_TORQUE_METHOD_Kt_Perko.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_TORQUE_METHOD_Kt_Perko.Location = New System.Drawing.Point(2, 140)
        Me.TOG_TORQUE_METHOD_Kt_Perko.Name = "TOG_TORQUE_METHOD_Kt_Perko"
        Me.TOG_TORQUE_METHOD_Kt_Perko.RadioGroupName = "TORQUE_METHOD"
        Me.TOG_TORQUE_METHOD_Kt_Perko.Size = New System.Drawing.Size(440, 55)
        Me.TOG_TORQUE_METHOD_Kt_Perko.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_TORQUE_METHOD_Kt_Perko.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_TORQUE_METHOD_Kt_Perko.TabIndex = 9
        Me.TOG_TORQUE_METHOD_Kt_Perko.Tag = "2"
        Me.TOG_TORQUE_METHOD_Kt_Perko.Text = "User torque Kt equation by Perko"
        Me.Button4.Id = "41c3e575-315d-4e8b-a814-2a0808ee92a6"
        Me.Button4.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.Button4.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.Button4.Location = New System.Drawing.Point(11, 2)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(108, 0)
        Me.Button4.TabIndex = 7
        Me.Button4.Text = "Torque Factor Profile"
        Me.Button4.WordWrap = True
        Me.CBX_TorqueProfile.Editable = False
        Me.CBX_TorqueProfile.FormattingEnabled = False
        Me.CBX_TorqueProfile.Id = "866b31a6-a3dc-4a9d-b842-22a6f03f6ee3"
        Me.CBX_TorqueProfile.Location = New System.Drawing.Point(11, 2)
        Me.CBX_TorqueProfile.Name = "CBX_TorqueProfile"
        Me.CBX_TorqueProfile.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_TorqueProfile.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_TorqueProfile.Size = New System.Drawing.Size(136, 19)
        Me.CBX_TorqueProfile.TabIndex = 0
        Me.CBX_TorqueProfile.TextEditorWidth = 117
        Me.RibbonGroupInstallationTorque.SetVerticallyDistributed(Me.CBX_TorqueProfile, True)
        Me.CHK_TorqueCalculate.Id = "e9e24fa6-d792-4bcf-af2c-11740d1860c4"
        Me.CHK_TorqueCalculate.Location = New System.Drawing.Point(11, 21)
        Me.CHK_TorqueCalculate.Name = "CHK_TorqueCalculate"
        Me.CHK_TorqueCalculate.Size = New System.Drawing.Size(93, 0)
        Me.CHK_TorqueCalculate.TabIndex = 8
        Me.CHK_TorqueCalculate.Text = "Estimate torque"
        Me.Separator14.Id = "70479a2f-28f6-4ec6-a429-e40a2d8395fe"
        Me.Separator14.Location = New System.Drawing.Point(150, 6)
        Me.Separator14.Name = "Separator14"
        Me.Separator14.Size = New System.Drawing.Size(3, 61)
        Me.Separator14.TabIndex = 5
        Me.Separator14.Text = "Separator14"
        Me.SPLT_TorqueProfiles.DescriptionText = Nothing
        Me.SPLT_TorqueProfiles.Id = "a9b1a2f6-b050-4dbe-b75e-27c8e85363cd"
        Me.SPLT_TorqueProfiles.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_TorqueProfiles.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_TorqueProfiles.Location = New System.Drawing.Point(149, 74)
        Me.SPLT_TorqueProfiles.Name = "SPLT_TorqueProfiles"
        Me.SPLT_TorqueProfiles.Popup = Me.PopupMenu13
        Me.SPLT_TorqueProfiles.Size = New System.Drawing.Size(144, 0)
        Me.SPLT_TorqueProfiles.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_TorqueProfiles.SmallImages.Images"), System.Drawing.Image))})
        Me.SPLT_TorqueProfiles.TabIndex = 6
        Me.SPLT_TorqueProfiles.Text = "Installation Torque Profiles"
        Me.PopupMenu13.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_TORQUE_SET_TO_ALL})
        Me.PopupMenu13.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu13.PlacementMode = Elegant.Ui.PopupPlacementMode.BelowOrRight
        Me.PopupMenu13.Size = New System.Drawing.Size(100, 100)
        Me.BTN_TORQUE_SET_TO_ALL.Id = "29f7aaaf-5882-455e-937d-893030596948"
        Me.BTN_TORQUE_SET_TO_ALL.Location = New System.Drawing.Point(2, 2)
        Me.BTN_TORQUE_SET_TO_ALL.Name = "BTN_TORQUE_SET_TO_ALL"
        Me.BTN_TORQUE_SET_TO_ALL.Size = New System.Drawing.Size(256, 23)
        Me.BTN_TORQUE_SET_TO_ALL.TabIndex = 7
        Me.BTN_TORQUE_SET_TO_ALL.Text = "Set same profile to all design sections"
        Me.RibbonTabDesign.Controls.Add(Me.RibbonGroup54)
        Me.RibbonTabDesign.Controls.Add(Me.RibbonGroup5)
        Me.RibbonTabDesign.Controls.Add(Me.RibbonGroup55)
        Me.RibbonTabDesign.Controls.Add(Me.RibbonGroup29)
        Me.RibbonTabDesign.Controls.Add(Me.RibbonGroup19)
        Me.RibbonTabDesign.Controls.Add(Me.RibbonGroupRisk)
        Me.RibbonTabDesign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabDesign.KeyTip = Nothing
        Me.RibbonTabDesign.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabDesign.Name = "RibbonTabDesign"
        Me.RibbonTabDesign.Size = New System.Drawing.Size(1932, 99)
        Me.RibbonTabDesign.TabIndex = 0
        Me.RibbonTabDesign.Text = "Design"
        Me.RibbonGroup54.Controls.Add(Me.SPL_CodeOptions)
        Me.RibbonGroup54.Controls.Add(Me.RibbonDrop_SteelCode_Allow)
        Me.RibbonGroup54.Controls.Add(Me.SPLT_TimberOpts)
        Me.RibbonGroup54.Controls.Add(Me.BTN_StartSettings)
        Me.RibbonGroup54.Controls.Add(Me.RDROP_STR_Standard)
        Me.RibbonGroup54.DialogLauncherButtonVisible = False
        Me.RibbonGroup54.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup54.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup54.Name = "RibbonGroup54"
        Me.RibbonGroup54.Size = New System.Drawing.Size(336, 94)
        Me.RibbonGroup54.TabIndex = 6
        Me.RibbonGroup54.Text = "Structural Design Codes"
        Me.SPL_CodeOptions.DescriptionText = Nothing
        Me.SPL_CodeOptions.Id = "f0b6be99-4657-4e39-9b66-2963cebe4a63"
        Me.SPL_CodeOptions.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.LargeImageWithText
        Me.SPL_CodeOptions.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPL_CodeOptions.LargeImages.Images"), System.Drawing.Image))})
        Me.SPL_CodeOptions.Location = New System.Drawing.Point(4, 2)
        Me.SPL_CodeOptions.Name = "SPL_CodeOptions"
        Me.SPL_CodeOptions.Popup = Me.PopupMenu6
        Me.SPL_CodeOptions.Size = New System.Drawing.Size(54, 72)
        Me.SPL_CodeOptions.TabIndex = 8
        Me.SPL_CodeOptions.Text = "Code options"
        Me.PopupMenu6.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_STRC_US_ALLOW, Me.BTN_STRC_US_LRFD, Me.BTN_STRC_US_AASHTO, Me.Separator2, Me.BTN_STRC_EUR, Me.BTN_STRC_EUR_ALLOW, Me.Separator3, Me.BTN_STRC_AS_2159, Me.BTN_STRC_ITA})
        Me.PopupMenu6.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu6.PlacementMode = Elegant.Ui.PopupPlacementMode.BelowOrRight
        Me.PopupMenu6.Size = New System.Drawing.Size(100, 100)
        Me.BTN_STRC_US_ALLOW.Id = "004f877a-88dc-432a-85ed-a5c9679d0d23"
        Me.BTN_STRC_US_ALLOW.Location = New System.Drawing.Point(2, 2)
        Me.BTN_STRC_US_ALLOW.Name = "BTN_STRC_US_ALLOW"
        Me.BTN_STRC_US_ALLOW.Size = New System.Drawing.Size(229, 23)
        Me.BTN_STRC_US_ALLOW.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_STRC_US_ALLOW.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_STRC_US_ALLOW.TabIndex = 5
        Me.BTN_STRC_US_ALLOW.Tag = "10"
        Me.BTN_STRC_US_ALLOW.Text = "USA allowable settings (AISC 10)"
    End Sub

End Class
