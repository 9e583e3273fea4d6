Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart9()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.GRB_REINF.Location = New System.Drawing.Point(906, 1)
        Me.GRB_REINF.Name = "GRB_REINF"
        Me.GRB_REINF.Size = New System.Drawing.Size(223, 94)
        Me.GRB_REINF.TabIndex = 13
        Me.GRB_REINF.Text = "Reinforcement"
        '
        'SPLT_FOOT_R
        '
        Me.SPLT_FOOT_R.DescriptionText = Nothing
        Me.SPLT_FOOT_R.Id = "5ee5970d-75b1-4391-a7c6-e6f328506929"
        Me.SPLT_FOOT_R.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_FOOT_R.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_FOOT_R.Location = New System.Drawing.Point(47, 2)
        Me.SPLT_FOOT_R.Name = "SPLT_FOOT_R"
        Me.SPLT_FOOT_R.Popup = Me.PopupMenu22
        Me.SPLT_FOOT_R.Size = New System.Drawing.Size(128, 0)
        Me.SPLT_FOOT_R.TabIndex = 5
        Me.SPLT_FOOT_R.Text = "Reinforcement Options"
        '
        'PopupMenu22
        '
        Me.PopupMenu22.Items.AddRange(New System.Windows.Forms.Control() {Me.Separator20ss, Me.TOG_FOOT_VIEW_TOP_REBARS, Me.TOG_FOOT_VIEW_BOT_REBARS, Me.TOG_ShowReinforcementNames, Me.Separator20, Me.BTN_CAP_OptimizeReinforcement, Me.Separator21, Me.TOG_SHOW_PUNCHING_SURFACES, Me.TOG_PunchingShowTensionOnly})
        Me.PopupMenu22.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu22.PlacementMode = Elegant.Ui.PopupPlacementMode.AnchorBottomLeft
        Me.PopupMenu22.Size = New System.Drawing.Size(100, 100)
        '
        'Separator20ss
        '
        Me.Separator20ss.Id = "8a76e55d-449e-4849-bb52-7d29169b083b"
        Me.Separator20ss.InformativenessFixedLevel = "Elegant.Ui.PopupMenuSeparatorInformativenessLevel:SeparatorWithText"
        Me.Separator20ss.Location = New System.Drawing.Point(2, 2)
        Me.Separator20ss.Name = "Separator20ss"
        Me.Separator20ss.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator20ss.Size = New System.Drawing.Size(207, 20)
        Me.Separator20ss.TabIndex = 3
        Me.Separator20ss.Text = "View rebars"
        '
        'TOG_FOOT_VIEW_TOP_REBARS
        '
        Me.TOG_FOOT_VIEW_TOP_REBARS.Id = "be225091-5922-477e-8282-9c6b941a70e0"
        Me.TOG_FOOT_VIEW_TOP_REBARS.Location = New System.Drawing.Point(2, 22)
        Me.TOG_FOOT_VIEW_TOP_REBARS.Name = "TOG_FOOT_VIEW_TOP_REBARS"
        Me.TOG_FOOT_VIEW_TOP_REBARS.Size = New System.Drawing.Size(207, 23)
        Me.TOG_FOOT_VIEW_TOP_REBARS.TabIndex = 4
        Me.TOG_FOOT_VIEW_TOP_REBARS.Text = "Show top rebars"
        '
        'TOG_FOOT_VIEW_BOT_REBARS
        '
        Me.TOG_FOOT_VIEW_BOT_REBARS.Id = "17b880e8-1497-47c7-aa79-65a5edea4e38"
        Me.TOG_FOOT_VIEW_BOT_REBARS.Location = New System.Drawing.Point(2, 45)
        Me.TOG_FOOT_VIEW_BOT_REBARS.Name = "TOG_FOOT_VIEW_BOT_REBARS"
        Me.TOG_FOOT_VIEW_BOT_REBARS.Size = New System.Drawing.Size(207, 23)
        Me.TOG_FOOT_VIEW_BOT_REBARS.TabIndex = 5
        Me.TOG_FOOT_VIEW_BOT_REBARS.Text = "Show bottom rebars"
        '
        'TOG_ShowReinforcementNames
        '
        Me.TOG_ShowReinforcementNames.Id = "41a1a215-00a6-42d9-b241-bdf18aeb6dbd"
        Me.TOG_ShowReinforcementNames.Location = New System.Drawing.Point(2, 68)
        Me.TOG_ShowReinforcementNames.Name = "TOG_ShowReinforcementNames"
        Me.TOG_ShowReinforcementNames.Pressed = True
        Me.TOG_ShowReinforcementNames.Size = New System.Drawing.Size(207, 23)
        Me.TOG_ShowReinforcementNames.TabIndex = 7
        Me.TOG_ShowReinforcementNames.Text = "Show reinforcement names"
        '
        'Separator20
        '
        Me.Separator20.Id = "298d4401-817a-4f50-be81-106d9bc541c0"
        Me.Separator20.InformativenessFixedLevel = "Elegant.Ui.PopupMenuSeparatorInformativenessLevel:SeparatorWithText"
        Me.Separator20.Location = New System.Drawing.Point(2, 91)
        Me.Separator20.Name = "Separator20"
        Me.Separator20.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator20.Size = New System.Drawing.Size(207, 20)
        Me.Separator20.TabIndex = 9
        Me.Separator20.Text = "Rebar Optimization"
        '
        'BTN_CAP_OptimizeReinforcement
        '
        Me.BTN_CAP_OptimizeReinforcement.Id = "08ff9982-3aad-4f6a-b216-1126877023df"
        Me.BTN_CAP_OptimizeReinforcement.Location = New System.Drawing.Point(2, 111)
        Me.BTN_CAP_OptimizeReinforcement.Name = "BTN_CAP_OptimizeReinforcement"
        Me.BTN_CAP_OptimizeReinforcement.Size = New System.Drawing.Size(207, 23)
        Me.BTN_CAP_OptimizeReinforcement.TabIndex = 10
        Me.BTN_CAP_OptimizeReinforcement.Text = "Optimize cap reinforcement"
        '
        'Separator21
        '
        Me.Separator21.Id = "125dd8c7-c260-4d77-a980-bb4f5ab4c942"
        Me.Separator21.InformativenessFixedLevel = "Elegant.Ui.PopupMenuSeparatorInformativenessLevel:SeparatorWithText"
        Me.Separator21.Location = New System.Drawing.Point(2, 134)
        Me.Separator21.Name = "Separator21"
        Me.Separator21.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator21.Size = New System.Drawing.Size(207, 20)
        Me.Separator21.TabIndex = 12
        Me.Separator21.Text = "Punching Capacity"
        '
        'TOG_SHOW_PUNCHING_SURFACES
        '
        Me.TOG_SHOW_PUNCHING_SURFACES.Id = "7b21129a-7d40-47d1-9d0f-d25675fdbaa8"
        Me.TOG_SHOW_PUNCHING_SURFACES.Location = New System.Drawing.Point(2, 154)
        Me.TOG_SHOW_PUNCHING_SURFACES.Name = "TOG_SHOW_PUNCHING_SURFACES"
        Me.TOG_SHOW_PUNCHING_SURFACES.Size = New System.Drawing.Size(207, 23)
        Me.TOG_SHOW_PUNCHING_SURFACES.TabIndex = 13
        Me.TOG_SHOW_PUNCHING_SURFACES.Text = "Show punching surfaces"
        '
        'TOG_PunchingShowTensionOnly
        '
        Me.TOG_PunchingShowTensionOnly.Id = "c09e8768-be7d-4ea0-8e1f-d6d7978278d7"
        Me.TOG_PunchingShowTensionOnly.Location = New System.Drawing.Point(2, 177)
        Me.TOG_PunchingShowTensionOnly.Name = "TOG_PunchingShowTensionOnly"
        Me.TOG_PunchingShowTensionOnly.Size = New System.Drawing.Size(207, 23)
        Me.TOG_PunchingShowTensionOnly.TabIndex = 15
        Me.TOG_PunchingShowTensionOnly.Text = "Show only tension surfaces"
        '
        'TOG_ShowSlabStrips
        '
        Me.TOG_ShowSlabStrips.Id = "d868efe8-8dd2-4480-8044-ed9276e0b3b6"
        Me.TOG_ShowSlabStrips.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowSlabStrips.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_ShowSlabStrips.Location = New System.Drawing.Point(47, 2)
        Me.TOG_ShowSlabStrips.Name = "TOG_ShowSlabStrips"
        Me.TOG_ShowSlabStrips.Size = New System.Drawing.Size(85, 0)
        Me.TOG_ShowSlabStrips.TabIndex = 3
        Me.TOG_ShowSlabStrips.Text = "Show slab strips"
        '
        'TOG_STRIPS_Mxx
        '
        Me.TOG_STRIPS_Mxx.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_STRIPS_Mxx.Id = "34e8c4f4-fcaf-46e7-9755-3393ca6b25dc"
        Me.TOG_STRIPS_Mxx.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_STRIPS_Mxx.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_STRIPS_Mxx.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_STRIPS_Mxx.Location = New System.Drawing.Point(47, 2)
        Me.TOG_STRIPS_Mxx.Name = "TOG_STRIPS_Mxx"
        Me.TOG_STRIPS_Mxx.RadioGroupName = "CAP_STRIP_RES"
        Me.TOG_STRIPS_Mxx.ScreenTip.Caption = "Pile Cap Moment x-x"
        Me.TOG_STRIPS_Mxx.ScreenTip.Text = "Shows the calculated cap shear forces in x-x"
        Me.TOG_STRIPS_Mxx.Size = New System.Drawing.Size(54, 0)
        Me.TOG_STRIPS_Mxx.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_STRIPS_Mxx.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_STRIPS_Mxx.TabIndex = 1
        Me.TOG_STRIPS_Mxx.Tag = "1"
        Me.TOG_STRIPS_Mxx.Text = "Moment"
        '
        'TOG_STRIP_RES_Vxx
        '
        Me.TOG_STRIP_RES_Vxx.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_STRIP_RES_Vxx.Id = "55d2f124-88f2-4fac-99fc-f28c7099eecf"
        Me.TOG_STRIP_RES_Vxx.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_STRIP_RES_Vxx.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_STRIP_RES_Vxx.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_STRIP_RES_Vxx.Location = New System.Drawing.Point(47, 2)
        Me.TOG_STRIP_RES_Vxx.Name = "TOG_STRIP_RES_Vxx"
        Me.TOG_STRIP_RES_Vxx.RadioGroupName = "CAP_STRIP_RES"
        Me.TOG_STRIP_RES_Vxx.ScreenTip.Caption = "Pile Cap Shear x-x"
        Me.TOG_STRIP_RES_Vxx.ScreenTip.Text = "Shows the calculated cap shear forces in x-x"
        Me.TOG_STRIP_RES_Vxx.Size = New System.Drawing.Size(38, 0)
        Me.TOG_STRIP_RES_Vxx.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_STRIP_RES_Vxx.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_STRIP_RES_Vxx.TabIndex = 2
        Me.TOG_STRIP_RES_Vxx.Tag = "2"
        Me.TOG_STRIP_RES_Vxx.Text = "Shear"
        '
        'TOG_STRIP_RES_NONE
        '
        Me.TOG_STRIP_RES_NONE.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TOG_STRIP_RES_NONE.Id = "13a38969-218b-4ede-85ba-a58f6cccb1b3"
        Me.TOG_STRIP_RES_NONE.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_STRIP_RES_NONE.Location = New System.Drawing.Point(47, 2)
        Me.TOG_STRIP_RES_NONE.Name = "TOG_STRIP_RES_NONE"
        Me.TOG_STRIP_RES_NONE.Size = New System.Drawing.Size(39, 0)
        Me.TOG_STRIP_RES_NONE.TabIndex = 4
        Me.TOG_STRIP_RES_NONE.Tag = "-1"
        Me.TOG_STRIP_RES_NONE.Text = "None"
        '
        'RibbonGroup31_ViewY
        '
        Me.RibbonGroup31_ViewY.Controls.Add(Me.NUM_ViewY)
        Me.RibbonGroup31_ViewY.Controls.Add(Me.NUM_ViewWidth)
        Me.RibbonGroup31_ViewY.Controls.Add(Me.BTN_PileCap3D)
        Me.RibbonGroup31_ViewY.DialogLauncherButtonEnabled = False
        Me.RibbonGroup31_ViewY.DialogLauncherButtonVisible = False
        Me.RibbonGroup31_ViewY.Location = New System.Drawing.Point(1129, 1)
        Me.RibbonGroup31_ViewY.Name = "RibbonGroup31_ViewY"
        Me.RibbonGroup31_ViewY.Size = New System.Drawing.Size(113, 94)
        Me.RibbonGroup31_ViewY.TabIndex = 12
        Me.RibbonGroup31_ViewY.Text = "Out of plane view"
        '
        'NUM_ViewY
        '
        Me.NUM_ViewY.BackColor = System.Drawing.SystemColors.Window
        Me.NUM_ViewY.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.NUM_ViewY.DecimalPlaces = 2
        Me.NUM_ViewY.Id = "67e162bb-272f-454f-ba4e-3d785f16c92c"
        Me.NUM_ViewY.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.NUM_ViewY.LabelText = "y.axis"
        Me.NUM_ViewY.Location = New System.Drawing.Point(14, 2)
        Me.NUM_ViewY.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.NUM_ViewY.Minimum = New Decimal(New Integer() {1215752192, 23, 0, -2147483648})
        Me.NUM_ViewY.Name = "NUM_ViewY"
        Me.NUM_ViewY.ScreenTip.Caption = "Result axes custom elevation"
        Me.NUM_ViewY.ScreenTip.Text = "Change axis relative elevation"
        Me.NUM_ViewY.Size = New System.Drawing.Size(83, 19)
        Me.NUM_ViewY.TabIndex = 7
        Me.NUM_ViewY.TextEditorWidth = 31
        '
        'NUM_ViewWidth
        '
        Me.NUM_ViewWidth.BackColor = System.Drawing.SystemColors.Window
        Me.NUM_ViewWidth.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.NUM_ViewWidth.DecimalPlaces = 2
        Me.NUM_ViewWidth.Id = "0364c2c0-2abf-4286-8b5b-b18233f8c2e6"
        Me.NUM_ViewWidth.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.NUM_ViewWidth.LabelText = "width"
        Me.NUM_ViewWidth.Location = New System.Drawing.Point(14, 21)
        Me.NUM_ViewWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NUM_ViewWidth.Name = "NUM_ViewWidth"
        Me.NUM_ViewWidth.ScreenTip.Caption = "Result axes custom elevation"
        Me.NUM_ViewWidth.ScreenTip.Text = "Change axis relative elevation"
        Me.NUM_ViewWidth.Size = New System.Drawing.Size(82, 19)
        Me.NUM_ViewWidth.TabIndex = 8
        Me.NUM_ViewWidth.TextEditorWidth = 31
        Me.NUM_ViewWidth.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'BTN_PileCap3D
        '
        Me.BTN_PileCap3D.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BTN_PileCap3D.Id = "1eae0f06-5b4e-4dbb-8abd-5a9625ce84e7"
        Me.BTN_PileCap3D.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_PileCap3D.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_PileCap3D.Location = New System.Drawing.Point(14, 40)
        Me.BTN_PileCap3D.Name = "BTN_PileCap3D"
        Me.BTN_PileCap3D.ScreenTip.Caption = "3D view"
        Me.BTN_PileCap3D.ScreenTip.Text = "3D view of a pile cap models"
        Me.BTN_PileCap3D.Size = New System.Drawing.Size(56, 0)
        Me.BTN_PileCap3D.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_PileCap3D.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_PileCap3D.TabIndex = 1
        Me.BTN_PileCap3D.Text = "3D View"
        '
        'RibbonTab_SuperStructure
        '
        Me.RibbonTab_SuperStructure.Controls.Add(Me.RibbonGroup31)
        Me.RibbonTab_SuperStructure.Controls.Add(Me.RibbonGroup33)
        Me.RibbonTab_SuperStructure.Controls.Add(Me.RibbonGroup32)
        Me.RibbonTab_SuperStructure.Controls.Add(Me.RibbonGroup35)
        Me.RibbonTab_SuperStructure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTab_SuperStructure.KeyTip = Nothing
        Me.RibbonTab_SuperStructure.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTab_SuperStructure.Name = "RibbonTab_SuperStructure"
        Me.RibbonTab_SuperStructure.Size = New System.Drawing.Size(1758, 99)
        Me.RibbonTab_SuperStructure.TabIndex = 0
        Me.RibbonTab_SuperStructure.Text = "Bridge Model"
        Me.RibbonTab_SuperStructure.Visible = False
        '
        'RibbonGroup31
        '
        Me.RibbonGroup31.Controls.Add(Me.Button7)
        Me.RibbonGroup31.DialogLauncherButtonVisible = False
        Me.RibbonGroup31.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup31.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup31.Name = "RibbonGroup31"
        Me.RibbonGroup31.Size = New System.Drawing.Size(91, 0)
        Me.RibbonGroup31.TabIndex = 10
        Me.RibbonGroup31.Text = "Bridge Model"
        '
        'Button7
        '
        Me.Button7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Button7.Id = "7c3726dd-ad0c-43d1-b7b8-b16534b567a0"
        Me.Button7.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.deplacment_under_load24)})
        Me.Button7.Location = New System.Drawing.Point(4, 2)
        Me.Button7.Name = "Button7"
        Me.Button7.ScreenTip.Caption = "Edit pile cap"
        Me.Button7.ScreenTip.Text = "Edit pile cap"
        Me.Button7.Size = New System.Drawing.Size(135, 0)
        Me.Button7.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Nothing)})
        Me.Button7.TabIndex = 1
        Me.Button7.Text = "Edit/Add Bridge Model"
        '
        'RibbonGroup33
        '
        Me.RibbonGroup33.Controls.Add(Me.Bridge_EditDeckSections)
        Me.RibbonGroup33.Controls.Add(Me.Bridge_EditDiaSections)
        Me.RibbonGroup33.DialogLauncherButtonVisible = False
        Me.RibbonGroup33.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup33.Location = New System.Drawing.Point(92, 1)
        Me.RibbonGroup33.Name = "RibbonGroup33"
        Me.RibbonGroup33.Size = New System.Drawing.Size(157, 0)
        Me.RibbonGroup33.TabIndex = 12
        Me.RibbonGroup33.Text = "Deck Components"
        '
        'Bridge_EditDeckSections
        '
        Me.Bridge_EditDeckSections.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Bridge_EditDeckSections.Id = "e8411210-94b2-426c-8807-ea7d2dc94067"
        Me.Bridge_EditDeckSections.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.tomh21)})
        Me.Bridge_EditDeckSections.Location = New System.Drawing.Point(6, 2)
        Me.Bridge_EditDeckSections.Name = "Bridge_EditDeckSections"
        Me.Bridge_EditDeckSections.ScreenTip.Caption = "Edit pile cap"
        Me.Bridge_EditDeckSections.ScreenTip.Text = "Edit pile cap"
        Me.Bridge_EditDeckSections.Size = New System.Drawing.Size(112, 0)
        Me.Bridge_EditDeckSections.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("Bridge_EditDeckSections.SmallImages.Images"), System.Drawing.Image))})
        Me.Bridge_EditDeckSections.TabIndex = 4
        Me.Bridge_EditDeckSections.Text = "Edit Deck Sections"
        '
        'Bridge_EditDiaSections
        '
        Me.Bridge_EditDiaSections.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Bridge_EditDiaSections.Id = "6c56b0f1-8361-49b5-a4f3-5d745de234e9"
        Me.Bridge_EditDiaSections.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("Bridge_EditDiaSections.LargeImages.Images"), System.Drawing.Image))})
        Me.Bridge_EditDiaSections.Location = New System.Drawing.Point(6, 2)
        Me.Bridge_EditDiaSections.Name = "Bridge_EditDiaSections"
        Me.Bridge_EditDiaSections.ScreenTip.Caption = "Edit pile cap"
        Me.Bridge_EditDiaSections.ScreenTip.Text = "Edit pile cap"
        Me.Bridge_EditDiaSections.Size = New System.Drawing.Size(144, 0)
        Me.Bridge_EditDiaSections.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("Bridge_EditDiaSections.SmallImages.Images"), System.Drawing.Image))})
        Me.Bridge_EditDiaSections.TabIndex = 6
        Me.Bridge_EditDiaSections.Text = "Edit Diaphragm Sections"
        '
        'RibbonGroup32
        '
        Me.RibbonGroup32.Controls.Add(Me.Bridge_EditPiers)
        Me.RibbonGroup32.Controls.Add(Me.Bridge_EditAbutments)
        Me.RibbonGroup32.Controls.Add(Me.Bridge_EditFoundations)
        Me.RibbonGroup32.Controls.Add(Me.Bridge_EditElements)
        Me.RibbonGroup32.Controls.Add(Me.Bridge_Bearings)
        Me.RibbonGroup32.DialogLauncherButtonVisible = False
        Me.RibbonGroup32.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup32.Location = New System.Drawing.Point(249, 1)
        Me.RibbonGroup32.Name = "RibbonGroup32"
        Me.RibbonGroup32.Size = New System.Drawing.Size(342, 0)
        Me.RibbonGroup32.TabIndex = 11
        Me.RibbonGroup32.Text = "Support Components"
        '
        'Bridge_EditPiers
        '
        Me.Bridge_EditPiers.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Bridge_EditPiers.Id = "1e3d5c64-70ea-48b1-bb80-249175b31c1f"
        Me.Bridge_EditPiers.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.deplacment_under_load2)})
        Me.Bridge_EditPiers.Location = New System.Drawing.Point(96, 2)
        Me.Bridge_EditPiers.Name = "Bridge_EditPiers"
        Me.Bridge_EditPiers.ScreenTip.Caption = "Edit pile cap"
        Me.Bridge_EditPiers.ScreenTip.Text = "Edit pile cap"
        Me.Bridge_EditPiers.Size = New System.Drawing.Size(60, 0)
        Me.Bridge_EditPiers.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("Bridge_EditPiers.SmallImages.Images"), System.Drawing.Image))})
        Me.Bridge_EditPiers.TabIndex = 5
        Me.Bridge_EditPiers.Text = "Edit Piers"
        '
        'Bridge_EditAbutments
        '
        Me.Bridge_EditAbutments.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Bridge_EditAbutments.Id = "87aea813-7776-4833-a622-0546cfa4fe96"
        Me.Bridge_EditAbutments.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.ftero2)})
        Me.Bridge_EditAbutments.Location = New System.Drawing.Point(96, 2)
        Me.Bridge_EditAbutments.Name = "Bridge_EditAbutments"
        Me.Bridge_EditAbutments.ScreenTip.Caption = "Edit pile cap"
        Me.Bridge_EditAbutments.ScreenTip.Text = "Edit pile cap"
        Me.Bridge_EditAbutments.Size = New System.Drawing.Size(95, 0)
        Me.Bridge_EditAbutments.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.ftero2)})
        Me.Bridge_EditAbutments.TabIndex = 6
        Me.Bridge_EditAbutments.Text = "Edit Abutments"
        '
        'Bridge_EditFoundations
        '
        Me.Bridge_EditFoundations.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Bridge_EditFoundations.Id = "179d5a19-e93f-4f3e-a02c-60be51e31457"
        Me.Bridge_EditFoundations.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.pilegroupmode1)})
        Me.Bridge_EditFoundations.Location = New System.Drawing.Point(96, 2)
        Me.Bridge_EditFoundations.Name = "Bridge_EditFoundations"
        Me.Bridge_EditFoundations.ScreenTip.Caption = "Edit pile cap"
        Me.Bridge_EditFoundations.ScreenTip.Text = "Edit pile cap"
        Me.Bridge_EditFoundations.Size = New System.Drawing.Size(100, 0)
        Me.Bridge_EditFoundations.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.pilegroupmode1)})
        Me.Bridge_EditFoundations.TabIndex = 9
        Me.Bridge_EditFoundations.Text = "Edit Foundations"
        '
        'Bridge_EditElements
        '
        Me.Bridge_EditElements.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Bridge_EditElements.Id = "2d754746-bb5a-440b-b71e-a5c7abb0cc80"
        Me.Bridge_EditElements.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.ciclre)})
        Me.Bridge_EditElements.Location = New System.Drawing.Point(96, 2)
        Me.Bridge_EditElements.Name = "Bridge_EditElements"
        Me.Bridge_EditElements.ScreenTip.Caption = "Edit pile cap"
        Me.Bridge_EditElements.ScreenTip.Text = "Edit pile cap"
        Me.Bridge_EditElements.Size = New System.Drawing.Size(148, 0)
        Me.Bridge_EditElements.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("Bridge_EditElements.SmallImages.Images"), System.Drawing.Image))})
        Me.Bridge_EditElements.TabIndex = 8
        Me.Bridge_EditElements.Text = "Edit Column/Pile sections"
        '
        'Bridge_Bearings
        '
        Me.Bridge_Bearings.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Bridge_Bearings.Id = "a77a0547-b9c4-4c32-a1ac-4dced0af0973"
        Me.Bridge_Bearings.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.deplacment_under_load1)})
        Me.Bridge_Bearings.Location = New System.Drawing.Point(96, 2)
        Me.Bridge_Bearings.Name = "Bridge_Bearings"
        Me.Bridge_Bearings.ScreenTip.Caption = "Edit pile cap"
        Me.Bridge_Bearings.ScreenTip.Text = "Edit pile cap"
        Me.Bridge_Bearings.Size = New System.Drawing.Size(80, 0)
        Me.Bridge_Bearings.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("Bridge_Bearings.SmallImages.Images"), System.Drawing.Image))})
        Me.Bridge_Bearings.TabIndex = 7
        Me.Bridge_Bearings.Text = "Edit bearings"
        '
        'RibbonGroup35
        '
        Me.RibbonGroup35.Controls.Add(Me.SplitButton1)
        Me.RibbonGroup35.DialogLauncherButtonVisible = False
        Me.RibbonGroup35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup35.Location = New System.Drawing.Point(591, 1)
        Me.RibbonGroup35.Name = "RibbonGroup35"
        Me.RibbonGroup35.Size = New System.Drawing.Size(122, 0)
        Me.RibbonGroup35.TabIndex = 14
        Me.RibbonGroup35.Text = "Structural Materials"
        '
        'SplitButton1
        '
        Me.SplitButton1.DescriptionText = Nothing
        Me.SplitButton1.Id = "429c3d6c-fbad-4dd3-b384-02a703b09881"
        Me.SplitButton1.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SplitButton1.LargeImages.Images"), System.Drawing.Image))})
        Me.SplitButton1.Location = New System.Drawing.Point(5, 2)
        Me.SplitButton1.Name = "SplitButton1"
        Me.SplitButton1.Popup = Me.PopupMenu1
        Me.SplitButton1.Size = New System.Drawing.Size(110, 0)
        Me.SplitButton1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SplitButton1.SmallImages.Images"), System.Drawing.Image))})
        Me.SplitButton1.TabIndex = 3
        Me.SplitButton1.Text = "Structural Materials"
        '
        'RibbonTab_Results
        '
        Me.RibbonTab_Results.Controls.Add(Me.RGB_3D_FEM_RESULTS)
        Me.RibbonTab_Results.Controls.Add(Me.RGB_HelicalResults)
        Me.RibbonTab_Results.Controls.Add(Me.RibbonGroup3)
        Me.RibbonTab_Results.Controls.Add(Me.RBTN_Results_Lateral)
        Me.RibbonTab_Results.Controls.Add(Me.RibbonGroup36)
        Me.RibbonTab_Results.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTab_Results.KeyTip = Nothing
        Me.RibbonTab_Results.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTab_Results.Name = "RibbonTab_Results"
        Me.RibbonTab_Results.Size = New System.Drawing.Size(1932, 99)
        Me.RibbonTab_Results.TabIndex = 0
        Me.RibbonTab_Results.Text = "Results"
        '
        'RGB_3D_FEM_RESULTS
        '
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TOG_FEM_SHOW_SOIL)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_dx)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_dy)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_dz)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_sxx)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_syy)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_szz)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_txy)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_Txz)
        Me.RGB_3D_FEM_RESULTS.Controls.Add(Me.TGL_FEM_Tyz)
        Me.RGB_3D_FEM_RESULTS.DialogLauncherButtonVisible = False
        Me.RGB_3D_FEM_RESULTS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RGB_3D_FEM_RESULTS.Location = New System.Drawing.Point(1, 1)
        Me.RGB_3D_FEM_RESULTS.Name = "RGB_3D_FEM_RESULTS"
        Me.RGB_3D_FEM_RESULTS.Size = New System.Drawing.Size(219, 94)
        Me.RGB_3D_FEM_RESULTS.TabIndex = 14
        Me.RGB_3D_FEM_RESULTS.Text = "3D FEM Results"
        '
        'TOG_FEM_SHOW_SOIL
        '
        Me.TOG_FEM_SHOW_SOIL.Id = "4a4fa45c-01d0-4a1d-b5bb-44f7d592a7f7"
        Me.TOG_FEM_SHOW_SOIL.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_FEM_SHOW_SOIL.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_FEM_SHOW_SOIL.Location = New System.Drawing.Point(4, 2)
        Me.TOG_FEM_SHOW_SOIL.Name = "TOG_FEM_SHOW_SOIL"
        Me.TOG_FEM_SHOW_SOIL.Pressed = True
        Me.TOG_FEM_SHOW_SOIL.Size = New System.Drawing.Size(80, 72)
        Me.TOG_FEM_SHOW_SOIL.TabIndex = 12
        Me.TOG_FEM_SHOW_SOIL.Text = "Show/Hide 3D soil elements"
        '
        'TGL_FEM_dx
        '
        Me.TGL_FEM_dx.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_dx.Id = "0ba93a89-f26c-484e-b778-c8b945091c39"
        Me.TGL_FEM_dx.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_dx.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_dx.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_dx.Location = New System.Drawing.Point(86, 2)
        Me.TGL_FEM_dx.Name = "TGL_FEM_dx"
        Me.TGL_FEM_dx.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_dx.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_dx.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_dx.Size = New System.Drawing.Size(39, 24)
        Me.TGL_FEM_dx.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_dx.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_dx.TabIndex = 3
        Me.TGL_FEM_dx.Tag = "6"
        Me.TGL_FEM_dx.Text = "Dx"
        '
        'TGL_FEM_dy
        '
        Me.TGL_FEM_dy.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_dy.Id = "18ebe3ba-5e16-43b1-b31f-30a384d6448f"
        Me.TGL_FEM_dy.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_dy.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_dy.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_dy.Location = New System.Drawing.Point(86, 26)
        Me.TGL_FEM_dy.Name = "TGL_FEM_dy"
        Me.TGL_FEM_dy.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_dy.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_dy.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_dy.Size = New System.Drawing.Size(39, 24)
        Me.TGL_FEM_dy.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_dy.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_dy.TabIndex = 4
        Me.TGL_FEM_dy.Tag = "7"
        Me.TGL_FEM_dy.Text = "Dy"
        '
        'TGL_FEM_dz
        '
        Me.TGL_FEM_dz.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_dz.Id = "a58dc605-05d2-4985-835c-dd74b3b9b71d"
        Me.TGL_FEM_dz.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_dz.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_dz.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_dz.Location = New System.Drawing.Point(86, 50)
        Me.TGL_FEM_dz.Name = "TGL_FEM_dz"
        Me.TGL_FEM_dz.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_dz.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_dz.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_dz.Size = New System.Drawing.Size(38, 24)
        Me.TGL_FEM_dz.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_dz.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_dz.TabIndex = 5
        Me.TGL_FEM_dz.Tag = "8"
        Me.TGL_FEM_dz.Text = "Dz"
        '
        'TGL_FEM_sxx
        '
        Me.TGL_FEM_sxx.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_sxx.Id = "5f027437-5ec3-415a-a844-65ceb84bf30b"
        Me.TGL_FEM_sxx.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_sxx.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_sxx.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_sxx.Location = New System.Drawing.Point(127, 2)
        Me.TGL_FEM_sxx.Name = "TGL_FEM_sxx"
        Me.TGL_FEM_sxx.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_sxx.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_sxx.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_sxx.Size = New System.Drawing.Size(43, 24)
        Me.TGL_FEM_sxx.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_sxx.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_sxx.TabIndex = 6
        Me.TGL_FEM_sxx.Tag = "0"
        Me.TGL_FEM_sxx.Text = "Sxx"
        '
        'TGL_FEM_syy
        '
        Me.TGL_FEM_syy.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_syy.Id = "82604a07-f1a3-4f87-81e1-bd52516827e0"
        Me.TGL_FEM_syy.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_syy.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_syy.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_syy.Location = New System.Drawing.Point(127, 26)
        Me.TGL_FEM_syy.Name = "TGL_FEM_syy"
        Me.TGL_FEM_syy.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_syy.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_syy.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_syy.Size = New System.Drawing.Size(43, 24)
        Me.TGL_FEM_syy.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_syy.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_syy.TabIndex = 7
        Me.TGL_FEM_syy.Tag = "1"
        Me.TGL_FEM_syy.Text = "Syy"
        '
        'TGL_FEM_szz
        '
        Me.TGL_FEM_szz.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_szz.Id = "55e56cba-4738-4e22-941c-6ed8f94925d3"
        Me.TGL_FEM_szz.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_szz.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_szz.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_szz.Location = New System.Drawing.Point(127, 50)
        Me.TGL_FEM_szz.Name = "TGL_FEM_szz"
        Me.TGL_FEM_szz.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_szz.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_szz.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_szz.Size = New System.Drawing.Size(41, 24)
        Me.TGL_FEM_szz.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_szz.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_szz.TabIndex = 8
        Me.TGL_FEM_szz.Tag = "2"
        Me.TGL_FEM_szz.Text = "Szz"
        '
        'TGL_FEM_txy
        '
        Me.TGL_FEM_txy.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_txy.Id = "906664fe-e5ec-4949-9bf9-0d9b916b7a8d"
        Me.TGL_FEM_txy.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_txy.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_txy.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_txy.Location = New System.Drawing.Point(172, 2)
        Me.TGL_FEM_txy.Name = "TGL_FEM_txy"
        Me.TGL_FEM_txy.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_txy.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_txy.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_txy.Size = New System.Drawing.Size(42, 24)
        Me.TGL_FEM_txy.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_txy.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_txy.TabIndex = 9
        Me.TGL_FEM_txy.Tag = "3"
        Me.TGL_FEM_txy.Text = "Txy"
        '
        'TGL_FEM_Txz
        '
        Me.TGL_FEM_Txz.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_Txz.Id = "d6f2a6c4-7982-44ae-a3e7-874f4061053d"
        Me.TGL_FEM_Txz.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_Txz.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_Txz.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_Txz.Location = New System.Drawing.Point(172, 26)
        Me.TGL_FEM_Txz.Name = "TGL_FEM_Txz"
        Me.TGL_FEM_Txz.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_Txz.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_Txz.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_Txz.Size = New System.Drawing.Size(41, 24)
        Me.TGL_FEM_Txz.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_Txz.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_Txz.TabIndex = 10
        Me.TGL_FEM_Txz.Tag = "4"
        Me.TGL_FEM_Txz.Text = "Txz"
        '
        'TGL_FEM_Tyz
        '
        Me.TGL_FEM_Tyz.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TGL_FEM_Tyz.Id = "54010322-b9ad-48e1-8df6-e52c77773401"
        Me.TGL_FEM_Tyz.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TGL_FEM_Tyz.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_Tyz.LargeImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_Tyz.Location = New System.Drawing.Point(172, 50)
        Me.TGL_FEM_Tyz.Name = "TGL_FEM_Tyz"
        Me.TGL_FEM_Tyz.RadioGroupName = "RES_FEM_3D"
        Me.TGL_FEM_Tyz.ScreenTip.Caption = "x-x displacements"
        Me.TGL_FEM_Tyz.ScreenTip.Text = "Displays the horizontal pile cap displacement contours on the x direction"
        Me.TGL_FEM_Tyz.Size = New System.Drawing.Size(42, 24)
        Me.TGL_FEM_Tyz.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TGL_FEM_Tyz.SmallImages.Images"), System.Drawing.Image))})
        Me.TGL_FEM_Tyz.TabIndex = 11
        Me.TGL_FEM_Tyz.Tag = "5"
        Me.TGL_FEM_Tyz.Text = "Tyz"
        '
        'RGB_HelicalResults
        '
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_ShowCritical)
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_ShowCylinder)
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_ShowPlateMethod)
        Me.RGB_HelicalResults.Controls.Add(Me.Separator8)
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_ShowTension)
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_ShowAllGEOcaps)
        Me.RGB_HelicalResults.Controls.Add(Me.BTN_StressPoints)
        Me.RGB_HelicalResults.Controls.Add(Me.RBTN_Results_Axial_Ult)
        Me.RGB_HelicalResults.Controls.Add(Me.RBTN_Results_Axial)
        Me.RGB_HelicalResults.Controls.Add(Me.RBTN_LoadTestData)
        Me.RGB_HelicalResults.Controls.Add(Me.Separator12)
        Me.RGB_HelicalResults.Controls.Add(Me.BTN_PY_SoilSprings)
        Me.RGB_HelicalResults.Controls.Add(Me.RBTN_Results_Settlement2)
        Me.RGB_HelicalResults.Controls.Add(Me.BTN_PY_Table)
        Me.RGB_HelicalResults.Controls.Add(Me.Separator13)
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_ShearStrength)
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_SuOrC)
        Me.RGB_HelicalResults.Controls.Add(Me.Separator17)
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_RES_Torque)
        Me.RGB_HelicalResults.Controls.Add(Me.TOG_RES_TorqueCAP)
        Me.RGB_HelicalResults.Controls.Add(Me.BTN_TorqueTables)
        Me.RGB_HelicalResults.DialogLauncherButtonEnabled = False
        Me.RGB_HelicalResults.DialogLauncherButtonVisible = False
        Me.RGB_HelicalResults.Location = New System.Drawing.Point(220, 1)
        Me.RGB_HelicalResults.Name = "RGB_HelicalResults"
        Me.RGB_HelicalResults.Size = New System.Drawing.Size(691, 94)
        Me.RGB_HelicalResults.TabIndex = 11
    End Sub

End Class
