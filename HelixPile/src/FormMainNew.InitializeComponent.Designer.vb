Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMainNew))
        Me.STB = New System.Windows.Forms.StatusBar()
        Me.Stage = New System.Windows.Forms.StatusBarPanel()
        Me.X = New System.Windows.Forms.StatusBarPanel()
        Me.Y = New System.Windows.Forms.StatusBarPanel()
        Me.Command = New System.Windows.Forms.StatusBarPanel()
        Me.MouseIsOver = New System.Windows.Forms.StatusBarPanel()
        Me.UNITS = New System.Windows.Forms.StatusBarPanel()
        Me.Scale = New System.Windows.Forms.StatusBarPanel()
        Me.ExcavationMenu = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.SupportMenu = New System.Windows.Forms.ContextMenu()
        Me.ActivateSupport = New System.Windows.Forms.MenuItem()
        Me.DeactivateSupport = New System.Windows.Forms.MenuItem()
        Me.EditSupport = New System.Windows.Forms.MenuItem()
        Me.PrestressSupport = New System.Windows.Forms.MenuItem()
        Me.Menu6 = New System.Windows.Forms.MenuItem()
        Me.ActivateFromStage = New System.Windows.Forms.MenuItem()
        Me.DeactivateFromStage = New System.Windows.Forms.MenuItem()
        Me.Menu7 = New System.Windows.Forms.MenuItem()
        Me.ActivateBeforeStage = New System.Windows.Forms.MenuItem()
        Me.DeactivateBeforeStage = New System.Windows.Forms.MenuItem()
        Me.Menu8 = New System.Windows.Forms.MenuItem()
        Me.ActivateAllStages = New System.Windows.Forms.MenuItem()
        Me.DeactivateAllStages = New System.Windows.Forms.MenuItem()
        Me.MNU_Rstat = New System.Windows.Forms.MenuItem()
        Me.MNU_Rstat_ALL = New System.Windows.Forms.MenuItem()
        Me.MNU_Rstat_This = New System.Windows.Forms.MenuItem()
        Me.WallMenu = New System.Windows.Forms.ContextMenu()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.BoringsMenu = New System.Windows.Forms.ContextMenu()
        Me.EditBoring = New System.Windows.Forms.MenuItem()
        Me.MNU_AddSoilChanges = New System.Windows.Forms.MenuItem()
        Me.MNU_Change_Any = New System.Windows.Forms.MenuItem()
        Me.MNU_Change_FR = New System.Windows.Forms.MenuItem()
        Me.MNU_Change_c = New System.Windows.Forms.MenuItem()
        Me.MNU_Change_Su = New System.Windows.Forms.MenuItem()
        Me.MNU_Change_Eu = New System.Windows.Forms.MenuItem()
        Me.MNU_Change_Kwu = New System.Windows.Forms.MenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TXT_FSpas = New System.Windows.Forms.Label()
        Me.TXT_FSrot = New System.Windows.Forms.Label()
        Me.TXT_FSembed = New System.Windows.Forms.Label()
        Me.TXT_FSpasMob = New System.Windows.Forms.Label()
        Me.MTXT_Command = New System.Windows.Forms.MaskedTextBox()
        Me.TBC_Stages = New System.Windows.Forms.TabControl()
        Me.CNTM_Stages = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddStageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteStageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertStageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.SurchargeMenu = New System.Windows.Forms.ContextMenu()
        Me.SUR_Activate = New System.Windows.Forms.MenuItem()
        Me.SUR_Deactivate = New System.Windows.Forms.MenuItem()
        Me.SUR_Edit = New System.Windows.Forms.MenuItem()
        Me.SUR_Fr = New System.Windows.Forms.MenuItem()
        Me.SUR_FromActivate = New System.Windows.Forms.MenuItem()
        Me.SUR_FromDeactivate = New System.Windows.Forms.MenuItem()
        Me.SUR_Before = New System.Windows.Forms.MenuItem()
        Me.SUR_BeforeActivate = New System.Windows.Forms.MenuItem()
        Me.SUR_BeforeDeactivate = New System.Windows.Forms.MenuItem()
        Me.MenuItem16 = New System.Windows.Forms.MenuItem()
        Me.SUR_AllActivate = New System.Windows.Forms.MenuItem()
        Me.SUR_AllDeactivate = New System.Windows.Forms.MenuItem()
        Me.LineLoadMenu = New System.Windows.Forms.ContextMenu()
        Me.LineL_Act = New System.Windows.Forms.MenuItem()
        Me.LineL_Deact = New System.Windows.Forms.MenuItem()
        Me.LineL_Edit = New System.Windows.Forms.MenuItem()
        Me.LineL_from = New System.Windows.Forms.MenuItem()
        Me.LineL_fromAct = New System.Windows.Forms.MenuItem()
        Me.LineL_fromDeact = New System.Windows.Forms.MenuItem()
        Me.MenuItem12 = New System.Windows.Forms.MenuItem()
        Me.LineL_beforeAct = New System.Windows.Forms.MenuItem()
        Me.LineL_beforeDeact = New System.Windows.Forms.MenuItem()
        Me.LineL_All = New System.Windows.Forms.MenuItem()
        Me.LineL_AllAct = New System.Windows.Forms.MenuItem()
        Me.LineL_AllDeact = New System.Windows.Forms.MenuItem()
        Me.TLB_Snap = New System.Windows.Forms.ToolBar()
        Me.TBN_Snap = New System.Windows.Forms.ToolBarButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TXT_TEST3 = New System.Windows.Forms.TextBox()
        Me.VAL_3 = New System.Windows.Forms.TextBox()
        Me.TEST2 = New System.Windows.Forms.Label()
        Me.BTN_TEST = New System.Windows.Forms.Button()
        Me.VAL_2 = New System.Windows.Forms.TextBox()
        Me.TEST1 = New System.Windows.Forms.Label()
        Me.VAL_1 = New System.Windows.Forms.TextBox()
        Me.GRB_Toe = New System.Windows.Forms.GroupBox()
        Me.LAB_FSmob = New System.Windows.Forms.Label()
        Me.LAB_FSembed = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_HasFailed = New System.Windows.Forms.Label()
        Me.TXT_FS1_EL = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_FS1_D = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TXT_FStoe = New System.Windows.Forms.Label()
        Me.IMGLIST_DrawResults = New System.Windows.Forms.ImageList(Me.components)
        Me.IMGL_MouseIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.TXT_EXECUTE = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TXT_RR = New System.Windows.Forms.TextBox()
        Me.CNTM_Right = New System.Windows.Forms.ContextMenu()
        Me.MNU_ResetGlb_Level = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MNU_SetLeftEL = New System.Windows.Forms.MenuItem()
        Me.MNU_SetRightEL = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.MNU_LeftSlope = New System.Windows.Forms.MenuItem()
        Me.MNU_RightSlope = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.MNU_LeftBench = New System.Windows.Forms.MenuItem()
        Me.MNU_RightBench = New System.Windows.Forms.MenuItem()
        Me.MenuItem17 = New System.Windows.Forms.MenuItem()
        Me.MNU_CopyScreen = New System.Windows.Forms.MenuItem()
        Me.FootingMenu = New System.Windows.Forms.ContextMenu()
        Me.Foot_Activate = New System.Windows.Forms.MenuItem()
        Me.Foot_Deactivate = New System.Windows.Forms.MenuItem()
        Me.Foot_Edit = New System.Windows.Forms.MenuItem()
        Me.Foot_Fr = New System.Windows.Forms.MenuItem()
        Me.Foot_FromActivate = New System.Windows.Forms.MenuItem()
        Me.Foot_FromDeactivate = New System.Windows.Forms.MenuItem()
        Me.MenuItem14 = New System.Windows.Forms.MenuItem()
        Me.Foot_BeforeActivate = New System.Windows.Forms.MenuItem()
        Me.Foot_BeforeDeactivate = New System.Windows.Forms.MenuItem()
        Me.MenuItem18 = New System.Windows.Forms.MenuItem()
        Me.Foot_AllActivate = New System.Windows.Forms.MenuItem()
        Me.Foot_AllDeactivate = New System.Windows.Forms.MenuItem()
        Me.BuildingMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.BLDG_ACT = New System.Windows.Forms.ToolStripMenuItem()
        Me.BLDG_DEACT = New System.Windows.Forms.ToolStripMenuItem()
        Me.BLDG_EDIT = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MTXT_VAL = New System.Windows.Forms.MaskedTextBox()
        Me.GeneralActMenu = New System.Windows.Forms.ContextMenu()
        Me.Gen_Act = New System.Windows.Forms.MenuItem()
        Me.Gen_Deact = New System.Windows.Forms.MenuItem()
        Me.Gen_Edit1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.Gen_FromAct = New System.Windows.Forms.MenuItem()
        Me.Gen_FromDeact = New System.Windows.Forms.MenuItem()
        Me.MenuItem15 = New System.Windows.Forms.MenuItem()
        Me.Gen_BeforeAct = New System.Windows.Forms.MenuItem()
        Me.Gen_BeforeDeact = New System.Windows.Forms.MenuItem()
        Me.MenuItem20 = New System.Windows.Forms.MenuItem()
        Me.Gen_AllAct = New System.Windows.Forms.MenuItem()
        Me.Gen_AllDeact = New System.Windows.Forms.MenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CNTM_LayerLines = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Layer_SendBack = New System.Windows.Forms.ToolStripMenuItem()
        Me.Layer_BringFront = New System.Windows.Forms.ToolStripMenuItem()
        Me.Layer_Delete = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.Stage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.X, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Y, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Command, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MouseIsOver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UNITS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Scale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TBC_Stages.SuspendLayout()
        Me.CNTM_Stages.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GRB_Toe.SuspendLayout()
        Me.BuildingMenu.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.CNTM_LayerLines.SuspendLayout()
        Me.SuspendLayout()
        '
        'STB
        '
        Me.STB.Location = New System.Drawing.Point(0, 345)
        Me.STB.Name = "STB"
        Me.STB.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.Stage, Me.X, Me.Y, Me.Command, Me.MouseIsOver, Me.UNITS, Me.Scale})
        Me.STB.ShowPanels = True
        Me.STB.Size = New System.Drawing.Size(884, 20)
        Me.STB.SizingGrip = False
        Me.STB.TabIndex = 3
        '
        'Stage
        '
        Me.Stage.Name = "Stage"
        Me.Stage.Width = 70
        '
        'X
        '
        Me.X.Name = "X"
        Me.X.Text = "X"
        Me.X.Width = 60
        '
        'Y
        '
        Me.Y.Name = "Y"
        Me.Y.Text = "Y"
        Me.Y.Width = 60
        '
        'Command
        '
        Me.Command.Name = "Command"
        Me.Command.Width = 220
        '
        'MouseIsOver
        '
        Me.MouseIsOver.Name = "MouseIsOver"
        Me.MouseIsOver.Width = 220
        '
        'UNITS
        '
        Me.UNITS.MinWidth = 30
        Me.UNITS.Name = "UNITS"
        Me.UNITS.Width = 80
        '
        'Scale
        '
        Me.Scale.MinWidth = 20
        Me.Scale.Name = "Scale"
        Me.Scale.Text = "SCL: "
        Me.Scale.Width = 60
        '
        'ExcavationMenu
        '
        Me.ExcavationMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem3, Me.MenuItem4})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Level Excavation"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "Berm Excavation"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.Text = "Level BackFill"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.Text = "Reset Excavation"
        '
        'SupportMenu
        '
        Me.SupportMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateSupport, Me.DeactivateSupport, Me.EditSupport, Me.PrestressSupport, Me.Menu6, Me.Menu7, Me.Menu8, Me.MNU_Rstat})
        '
        'ActivateSupport
        '
        Me.ActivateSupport.Index = 0
        Me.ActivateSupport.Text = "Activate"
        '
        'DeactivateSupport
        '
        Me.DeactivateSupport.Index = 1
        Me.DeactivateSupport.Text = "Deactivate"
        '
        'EditSupport
        '
        Me.EditSupport.Index = 2
        Me.EditSupport.Text = "Edit Options"
        '
        'PrestressSupport
        '
        Me.PrestressSupport.Index = 3
        Me.PrestressSupport.Text = "Prestress"
        '
        'Menu6
        '
        Me.Menu6.Index = 4
        Me.Menu6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateFromStage, Me.DeactivateFromStage})
        Me.Menu6.Text = "from this Stage"
        '
        'ActivateFromStage
        '
        Me.ActivateFromStage.Index = 0
        Me.ActivateFromStage.Text = "Activate "
        '
        'DeactivateFromStage
        '
        Me.DeactivateFromStage.Index = 1
        Me.DeactivateFromStage.Text = "Deactivate"
        '
        'Menu7
        '
        Me.Menu7.Index = 5
        Me.Menu7.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateBeforeStage, Me.DeactivateBeforeStage})
        Me.Menu7.Text = "this Stage and Before"
        '
        'ActivateBeforeStage
        '
        Me.ActivateBeforeStage.Index = 0
        Me.ActivateBeforeStage.Text = "Activate"
        '
        'DeactivateBeforeStage
        '
        Me.DeactivateBeforeStage.Index = 1
        Me.DeactivateBeforeStage.Text = "Deactivate"
        '
        'Menu8
        '
        Me.Menu8.Index = 6
        Me.Menu8.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateAllStages, Me.DeactivateAllStages})
        Me.Menu8.Text = "All Stages"
        '
        'ActivateAllStages
        '
        Me.ActivateAllStages.Index = 0
        Me.ActivateAllStages.Text = "Activate"
        '
        'DeactivateAllStages
        '
        Me.DeactivateAllStages.Index = 1
        Me.DeactivateAllStages.Text = "Deactivate"
        '
        'MNU_Rstat
        '
        Me.MNU_Rstat.Index = 7
        Me.MNU_Rstat.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MNU_Rstat_ALL, Me.MNU_Rstat_This})
        Me.MNU_Rstat.Text = "Statistical Results"
        '
        'MNU_Rstat_ALL
        '
        Me.MNU_Rstat_ALL.Index = 0
        Me.MNU_Rstat_ALL.Text = "All Stages"
        '
        'MNU_Rstat_This
        '
        Me.MNU_Rstat_This.Index = 1
        Me.MNU_Rstat_This.Text = "This Stage"
        '
        'WallMenu
        '
        Me.WallMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem9})
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 0
        Me.MenuItem9.Text = "Edit Wall"
        '
        'BoringsMenu
        '
        Me.BoringsMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.EditBoring, Me.MNU_AddSoilChanges})
        '
        'EditBoring
        '
        Me.EditBoring.Index = 0
        Me.EditBoring.Text = "Edit Boring"
        '
        'MNU_AddSoilChanges
        '
        Me.MNU_AddSoilChanges.Index = 1
        Me.MNU_AddSoilChanges.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MNU_Change_Any, Me.MNU_Change_FR, Me.MNU_Change_c, Me.MNU_Change_Su, Me.MNU_Change_Eu, Me.MNU_Change_Kwu})
        Me.MNU_AddSoilChanges.Text = "Add Changes "
        Me.MNU_AddSoilChanges.Visible = False
        '
        'MNU_Change_Any
        '
        Me.MNU_Change_Any.Index = 0
        Me.MNU_Change_Any.Text = "General change"
        '
        'MNU_Change_FR
        '
        Me.MNU_Change_FR.Index = 1
        Me.MNU_Change_FR.Text = "Friction Angle"
        '
        'MNU_Change_c
        '
        Me.MNU_Change_c.Index = 2
        Me.MNU_Change_c.Text = "Cohesion"
        '
        'MNU_Change_Su
        '
        Me.MNU_Change_Su.Index = 3
        Me.MNU_Change_Su.Text = "Su (undrained strength)"
        '
        'MNU_Change_Eu
        '
        Me.MNU_Change_Eu.Index = 4
        Me.MNU_Change_Eu.Text = "Eu (springs)"
        '
        'MNU_Change_Kwu
        '
        Me.MNU_Change_Kwu.Index = 5
        Me.MNU_Change_Kwu.Text = "Kwu (springs)"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 1500
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'TXT_FSpas
        '
        Me.TXT_FSpas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FSpas.Location = New System.Drawing.Point(72, 86)
        Me.TXT_FSpas.Name = "TXT_FSpas"
        Me.TXT_FSpas.Size = New System.Drawing.Size(88, 24)
        Me.TXT_FSpas.TabIndex = 18
        Me.TXT_FSpas.Text = "N/A"
        Me.TXT_FSpas.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.TXT_FSpas, "This safety factor is based on driving over resisting horizontal forces.")
        '
        'TXT_FSrot
        '
        Me.TXT_FSrot.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FSrot.Location = New System.Drawing.Point(72, 62)
        Me.TXT_FSrot.Name = "TXT_FSrot"
        Me.TXT_FSrot.Size = New System.Drawing.Size(88, 24)
        Me.TXT_FSrot.TabIndex = 16
        Me.TXT_FSrot.Text = "N/A"
        Me.TXT_FSrot.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.TXT_FSrot, "This safety factor is based on resisting over driving moments below the lowest su" & _
        "pport.")
        '
        'TXT_FSembed
        '
        Me.TXT_FSembed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FSembed.Location = New System.Drawing.Point(72, 40)
        Me.TXT_FSembed.Name = "TXT_FSembed"
        Me.TXT_FSembed.Size = New System.Drawing.Size(88, 24)
        Me.TXT_FSembed.TabIndex = 20
        Me.TXT_FSembed.Text = "N/A"
        Me.TXT_FSembed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.TXT_FSembed, "This safety factor is based on the depth to the wall bottom from FS. 1.0")
        '
        'TXT_FSpasMob
        '
        Me.TXT_FSpasMob.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FSpasMob.Location = New System.Drawing.Point(72, 181)
        Me.TXT_FSpasMob.Name = "TXT_FSpasMob"
        Me.TXT_FSpasMob.Size = New System.Drawing.Size(88, 24)
        Me.TXT_FSpasMob.TabIndex = 22
        Me.TXT_FSpasMob.Text = "N/A"
        Me.TXT_FSpasMob.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.TXT_FSpasMob, "This safety factor is based on driving over resisting horizontal forces.")
        Me.TXT_FSpasMob.Visible = False
        '
        'MTXT_Command
        '
        Me.MTXT_Command.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MTXT_Command.BackColor = System.Drawing.Color.White
        Me.MTXT_Command.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MTXT_Command.Location = New System.Drawing.Point(24, 368)
        Me.MTXT_Command.Margin = New System.Windows.Forms.Padding(0)
        Me.MTXT_Command.Name = "MTXT_Command"
        Me.MTXT_Command.Size = New System.Drawing.Size(800, 13)
        Me.MTXT_Command.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.MTXT_Command, "You may enter coordinates when adding items here by X space Z")
        '
        'TBC_Stages
        '
        Me.TBC_Stages.ContextMenuStrip = Me.CNTM_Stages
        Me.TBC_Stages.Controls.Add(Me.TabPage1)
        Me.TBC_Stages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBC_Stages.HotTrack = True
        Me.TBC_Stages.Location = New System.Drawing.Point(0, 0)
        Me.TBC_Stages.Name = "TBC_Stages"
        Me.TBC_Stages.SelectedIndex = 0
        Me.TBC_Stages.Size = New System.Drawing.Size(884, 20)
        Me.TBC_Stages.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.TBC_Stages, "Right click to add or delete a stage")
        '
        'CNTM_Stages
        '
        Me.CNTM_Stages.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddStageToolStripMenuItem, Me.DeleteStageToolStripMenuItem, Me.InsertStageToolStripMenuItem, Me.EditNameToolStripMenuItem})
        Me.CNTM_Stages.Name = "CNTM_Stages"
        Me.CNTM_Stages.Size = New System.Drawing.Size(140, 92)
        '
        'AddStageToolStripMenuItem
        '
        Me.AddStageToolStripMenuItem.Name = "AddStageToolStripMenuItem"
        Me.AddStageToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.AddStageToolStripMenuItem.Text = "Add Stage"
        '
        'DeleteStageToolStripMenuItem
        '
        Me.DeleteStageToolStripMenuItem.Name = "DeleteStageToolStripMenuItem"
        Me.DeleteStageToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.DeleteStageToolStripMenuItem.Text = "Delete Stage"
        '
        'InsertStageToolStripMenuItem
        '
        Me.InsertStageToolStripMenuItem.Name = "InsertStageToolStripMenuItem"
        Me.InsertStageToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.InsertStageToolStripMenuItem.Text = "Insert Stage"
        '
        'EditNameToolStripMenuItem
        '
        Me.EditNameToolStripMenuItem.Name = "EditNameToolStripMenuItem"
        Me.EditNameToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.EditNameToolStripMenuItem.Text = "Edit Name"
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(876, 0)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Stage 0"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'SurchargeMenu
        '
        Me.SurchargeMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SUR_Activate, Me.SUR_Deactivate, Me.SUR_Edit, Me.SUR_Fr, Me.SUR_Before, Me.MenuItem16})
        '
        'SUR_Activate
        '
        Me.SUR_Activate.Index = 0
        Me.SUR_Activate.Text = "Activate"
        '
        'SUR_Deactivate
        '
        Me.SUR_Deactivate.Index = 1
        Me.SUR_Deactivate.Text = "Deactivate"
        '
        'SUR_Edit
        '
        Me.SUR_Edit.Index = 2
        Me.SUR_Edit.Text = "Edit Options"
        '
        'SUR_Fr
        '
        Me.SUR_Fr.Index = 3
        Me.SUR_Fr.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SUR_FromActivate, Me.SUR_FromDeactivate})
        Me.SUR_Fr.Text = "from this Stage"
        '
        'SUR_FromActivate
        '
        Me.SUR_FromActivate.Index = 0
        Me.SUR_FromActivate.Text = "Activate "
        '
        'SUR_FromDeactivate
        '
        Me.SUR_FromDeactivate.Index = 1
        Me.SUR_FromDeactivate.Text = "Deactivate"
        '
        'SUR_Before
        '
        Me.SUR_Before.Index = 4
        Me.SUR_Before.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SUR_BeforeActivate, Me.SUR_BeforeDeactivate})
        Me.SUR_Before.Text = "this Stage and Before"
        '
        'SUR_BeforeActivate
        '
        Me.SUR_BeforeActivate.Index = 0
        Me.SUR_BeforeActivate.Text = "Activate"
        '
        'SUR_BeforeDeactivate
        '
        Me.SUR_BeforeDeactivate.Index = 1
        Me.SUR_BeforeDeactivate.Text = "Deactivate"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 5
        Me.MenuItem16.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SUR_AllActivate, Me.SUR_AllDeactivate})
        Me.MenuItem16.Text = "All Stages"
        '
        'SUR_AllActivate
        '
        Me.SUR_AllActivate.Index = 0
        Me.SUR_AllActivate.Text = "Activate"
        '
        'SUR_AllDeactivate
        '
        Me.SUR_AllDeactivate.Index = 1
        Me.SUR_AllDeactivate.Text = "Deactivate"
        '
        'LineLoadMenu
        '
        Me.LineLoadMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.LineL_Act, Me.LineL_Deact, Me.LineL_Edit, Me.LineL_from, Me.MenuItem12, Me.LineL_All})
        '
        'LineL_Act
        '
        Me.LineL_Act.Index = 0
        Me.LineL_Act.Text = "Activate"
        '
        'LineL_Deact
        '
        Me.LineL_Deact.Index = 1
        Me.LineL_Deact.Text = "Deactivate"
        '
        'LineL_Edit
        '
        Me.LineL_Edit.Index = 2
        Me.LineL_Edit.Text = "Edit Options"
        '
        'LineL_from
        '
        Me.LineL_from.Index = 3
        Me.LineL_from.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.LineL_fromAct, Me.LineL_fromDeact})
        Me.LineL_from.Text = "from this Stage"
        '
        'LineL_fromAct
        '
        Me.LineL_fromAct.Index = 0
        Me.LineL_fromAct.Text = "Activate "
        '
        'LineL_fromDeact
        '
        Me.LineL_fromDeact.Index = 1
        Me.LineL_fromDeact.Text = "Deactivate"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 4
        Me.MenuItem12.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.LineL_beforeAct, Me.LineL_beforeDeact})
        Me.MenuItem12.Text = "this Stage and Before"
        '
        'LineL_beforeAct
        '
        Me.LineL_beforeAct.Index = 0
        Me.LineL_beforeAct.Text = "Activate"
        '
        'LineL_beforeDeact
        '
        Me.LineL_beforeDeact.Index = 1
        Me.LineL_beforeDeact.Text = "Deactivate"
        '
        'LineL_All
        '
        Me.LineL_All.Index = 5
        Me.LineL_All.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.LineL_AllAct, Me.LineL_AllDeact})
        Me.LineL_All.Text = "All Stages"
        '
        'LineL_AllAct
        '
        Me.LineL_AllAct.Index = 0
        Me.LineL_AllAct.Text = "Activate"
        '
        'LineL_AllDeact
        '
        Me.LineL_AllDeact.Index = 1
        Me.LineL_AllDeact.Text = "Deactivate"
        '
        'TLB_Snap
        '
        Me.TLB_Snap.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TLB_Snap.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.TBN_Snap})
        Me.TLB_Snap.ButtonSize = New System.Drawing.Size(60, 26)
        Me.TLB_Snap.Dock = System.Windows.Forms.DockStyle.None
        Me.TLB_Snap.DropDownArrows = True
        Me.TLB_Snap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TLB_Snap.Location = New System.Drawing.Point(813, 365)
        Me.TLB_Snap.Name = "TLB_Snap"
        Me.TLB_Snap.ShowToolTips = True
        Me.TLB_Snap.Size = New System.Drawing.Size(72, 28)
        Me.TLB_Snap.TabIndex = 4
        Me.TLB_Snap.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'TBN_Snap
        '
        Me.TBN_Snap.Name = "TBN_Snap"
        Me.TBN_Snap.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.TBN_Snap.Text = "Snap"
        Me.TBN_Snap.ToolTipText = "Turn Snap On/Off"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TXT_TEST3)
        Me.GroupBox1.Controls.Add(Me.VAL_3)
        Me.GroupBox1.Controls.Add(Me.TEST2)
        Me.GroupBox1.Controls.Add(Me.BTN_TEST)
        Me.GroupBox1.Controls.Add(Me.VAL_2)
        Me.GroupBox1.Controls.Add(Me.TEST1)
        Me.GroupBox1.Controls.Add(Me.VAL_1)
        Me.GroupBox1.Controls.Add(Me.GRB_Toe)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(198, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(686, 273)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        Me.GroupBox1.Visible = False
        '
        'TXT_TEST3
        '
        Me.TXT_TEST3.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_TEST3.Location = New System.Drawing.Point(228, 43)
        Me.TXT_TEST3.Multiline = True
        Me.TXT_TEST3.Name = "TXT_TEST3"
        Me.TXT_TEST3.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TXT_TEST3.Size = New System.Drawing.Size(430, 207)
        Me.TXT_TEST3.TabIndex = 14
        '
        'VAL_3
        '
        Me.VAL_3.Location = New System.Drawing.Point(8, 40)
        Me.VAL_3.Name = "VAL_3"
        Me.VAL_3.Size = New System.Drawing.Size(48, 20)
        Me.VAL_3.TabIndex = 13
        Me.VAL_3.Text = "100"
        '
        'TEST2
        '
        Me.TEST2.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TEST2.Location = New System.Drawing.Point(190, 16)
        Me.TEST2.Name = "TEST2"
        Me.TEST2.Size = New System.Drawing.Size(444, 59)
        Me.TEST2.TabIndex = 12
        Me.TEST2.Text = "TEST2"
        '
        'BTN_TEST
        '
        Me.BTN_TEST.Location = New System.Drawing.Point(128, 16)
        Me.BTN_TEST.Name = "BTN_TEST"
        Me.BTN_TEST.Size = New System.Drawing.Size(56, 24)
        Me.BTN_TEST.TabIndex = 11
        Me.BTN_TEST.Text = "TEST"
        '
        'VAL_2
        '
        Me.VAL_2.Location = New System.Drawing.Point(64, 16)
        Me.VAL_2.Name = "VAL_2"
        Me.VAL_2.Size = New System.Drawing.Size(48, 20)
        Me.VAL_2.TabIndex = 10
        Me.VAL_2.Text = "2.5"
        '
        'TEST1
        '
        Me.TEST1.Location = New System.Drawing.Point(62, 40)
        Me.TEST1.Name = "TEST1"
        Me.TEST1.Size = New System.Drawing.Size(160, 24)
        Me.TEST1.TabIndex = 9
        Me.TEST1.Text = "Label1"
        '
        'VAL_1
        '
        Me.VAL_1.Location = New System.Drawing.Point(8, 16)
        Me.VAL_1.Name = "VAL_1"
        Me.VAL_1.Size = New System.Drawing.Size(48, 20)
        Me.VAL_1.TabIndex = 8
        Me.VAL_1.Text = "10"
        '
        'GRB_Toe
        '
        Me.GRB_Toe.Controls.Add(Me.LAB_FSmob)
        Me.GRB_Toe.Controls.Add(Me.TXT_FSpasMob)
        Me.GRB_Toe.Controls.Add(Me.LAB_FSembed)
        Me.GRB_Toe.Controls.Add(Me.TXT_FSembed)
        Me.GRB_Toe.Controls.Add(Me.Label4)
        Me.GRB_Toe.Controls.Add(Me.TXT_FSpas)
        Me.GRB_Toe.Controls.Add(Me.Label1)
        Me.GRB_Toe.Controls.Add(Me.TXT_FSrot)
        Me.GRB_Toe.Controls.Add(Me.TXT_HasFailed)
        Me.GRB_Toe.Controls.Add(Me.TXT_FS1_EL)
        Me.GRB_Toe.Controls.Add(Me.Label11)
        Me.GRB_Toe.Controls.Add(Me.Label7)
        Me.GRB_Toe.Controls.Add(Me.TXT_FS1_D)
        Me.GRB_Toe.Controls.Add(Me.Label6)
        Me.GRB_Toe.Controls.Add(Me.TXT_FStoe)
        Me.GRB_Toe.Location = New System.Drawing.Point(8, 62)
        Me.GRB_Toe.Name = "GRB_Toe"
        Me.GRB_Toe.Size = New System.Drawing.Size(168, 211)
        Me.GRB_Toe.TabIndex = 17
        Me.GRB_Toe.TabStop = False
        Me.GRB_Toe.Text = "Toe Embedment Results"
        Me.GRB_Toe.Visible = False
        '
        'LAB_FSmob
        '
        Me.LAB_FSmob.Location = New System.Drawing.Point(9, 181)
        Me.LAB_FSmob.Name = "LAB_FSmob"
        Me.LAB_FSmob.Size = New System.Drawing.Size(63, 24)
        Me.LAB_FSmob.TabIndex = 23
        Me.LAB_FSmob.Text = "FSpasMob"
        Me.LAB_FSmob.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LAB_FSmob.Visible = False
        '
        'LAB_FSembed
        '
        Me.LAB_FSembed.Location = New System.Drawing.Point(6, 40)
        Me.LAB_FSembed.Name = "LAB_FSembed"
        Me.LAB_FSembed.Size = New System.Drawing.Size(66, 24)
        Me.LAB_FSembed.TabIndex = 21
        Me.LAB_FSembed.Text = "FS Embed"
        Me.LAB_FSembed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 86)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 24)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "FSpas"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 62)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 24)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "FSrot"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_HasFailed
        '
        Me.TXT_HasFailed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_HasFailed.Location = New System.Drawing.Point(72, 158)
        Me.TXT_HasFailed.Name = "TXT_HasFailed"
        Me.TXT_HasFailed.Size = New System.Drawing.Size(88, 24)
        Me.TXT_HasFailed.TabIndex = 15
        Me.TXT_HasFailed.Text = "N/A"
        Me.TXT_HasFailed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TXT_FS1_EL
        '
        Me.TXT_FS1_EL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FS1_EL.Location = New System.Drawing.Point(72, 134)
        Me.TXT_FS1_EL.Name = "TXT_FS1_EL"
        Me.TXT_FS1_EL.Size = New System.Drawing.Size(88, 24)
        Me.TXT_FS1_EL.TabIndex = 14
        Me.TXT_FS1_EL.Text = "N/A"
        Me.TXT_FS1_EL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(4, 134)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(68, 24)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "F.S. 1.0 Toe El"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 110)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 24)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "F.S. 1.0 Embement"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FS1_D
        '
        Me.TXT_FS1_D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FS1_D.Location = New System.Drawing.Point(72, 110)
        Me.TXT_FS1_D.Name = "TXT_FS1_D"
        Me.TXT_FS1_D.Size = New System.Drawing.Size(88, 24)
        Me.TXT_FS1_D.TabIndex = 11
        Me.TXT_FS1_D.Text = "N/A"
        Me.TXT_FS1_D.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 24)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "FSmin"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FStoe
        '
        Me.TXT_FStoe.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FStoe.Location = New System.Drawing.Point(72, 16)
        Me.TXT_FStoe.Name = "TXT_FStoe"
        Me.TXT_FStoe.Size = New System.Drawing.Size(88, 24)
        Me.TXT_FStoe.TabIndex = 9
        Me.TXT_FStoe.Text = "N/A"
        Me.TXT_FStoe.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'IMGLIST_DrawResults
        '
        Me.IMGLIST_DrawResults.ImageStream = CType(resources.GetObject("IMGLIST_DrawResults.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGLIST_DrawResults.TransparentColor = System.Drawing.Color.Transparent
        Me.IMGLIST_DrawResults.Images.SetKeyName(0, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(1, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(2, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(3, "DRAW_SHT1.gif")
        Me.IMGLIST_DrawResults.Images.SetKeyName(4, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(5, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(6, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(7, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(8, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(9, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(10, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(11, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(12, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(13, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(14, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(15, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(16, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(17, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(18, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(19, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(20, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(21, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(22, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(23, "")
        Me.IMGLIST_DrawResults.Images.SetKeyName(24, "DrawENV.ico")
        Me.IMGLIST_DrawResults.Images.SetKeyName(25, "Dimensions_H.ico")
        Me.IMGLIST_DrawResults.Images.SetKeyName(26, "ZoomIn.bmp")
        Me.IMGLIST_DrawResults.Images.SetKeyName(27, "ZoomOut.bmp")
        Me.IMGLIST_DrawResults.Images.SetKeyName(28, "ZoomMove.bmp")
        Me.IMGLIST_DrawResults.Images.SetKeyName(29, "ZoomAll.bmp")
        '
        'IMGL_MouseIcons
        '
        Me.IMGL_MouseIcons.ImageStream = CType(resources.GetObject("IMGL_MouseIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGL_MouseIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.IMGL_MouseIcons.Images.SetKeyName(0, "")
        '
        'TXT_EXECUTE
        '
        Me.TXT_EXECUTE.BackColor = System.Drawing.SystemColors.Control
        Me.TXT_EXECUTE.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_EXECUTE.ForeColor = System.Drawing.SystemColors.Control
        Me.TXT_EXECUTE.Location = New System.Drawing.Point(80, 46)
        Me.TXT_EXECUTE.Name = "TXT_EXECUTE"
        Me.TXT_EXECUTE.Size = New System.Drawing.Size(80, 13)
        Me.TXT_EXECUTE.TabIndex = 8
        Me.TXT_EXECUTE.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Enabled = False
        Me.TextBox1.ForeColor = System.Drawing.SystemColors.Control
        Me.TextBox1.Location = New System.Drawing.Point(80, 23)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(112, 13)
        Me.TextBox1.TabIndex = 10
        Me.TextBox1.Visible = False
        '
        'TXT_RR
        '
        Me.TXT_RR.Location = New System.Drawing.Point(-6, 100)
        Me.TXT_RR.Multiline = True
        Me.TXT_RR.Name = "TXT_RR"
        Me.TXT_RR.Size = New System.Drawing.Size(152, 72)
        Me.TXT_RR.TabIndex = 15
        Me.TXT_RR.Visible = False
        '
        'CNTM_Right
        '
        Me.CNTM_Right.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MNU_ResetGlb_Level, Me.MenuItem6, Me.MNU_SetLeftEL, Me.MNU_SetRightEL, Me.MenuItem7, Me.MenuItem5, Me.MenuItem8, Me.MNU_LeftSlope, Me.MNU_RightSlope, Me.MenuItem11, Me.MNU_LeftBench, Me.MNU_RightBench, Me.MenuItem17, Me.MNU_CopyScreen})
        '
        'MNU_ResetGlb_Level
        '
        Me.MNU_ResetGlb_Level.Index = 0
        Me.MNU_ResetGlb_Level.Text = "Reset Global Level"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        Me.MenuItem6.Text = "-"
        '
        'MNU_SetLeftEL
        '
        Me.MNU_SetLeftEL.Index = 2
        Me.MNU_SetLeftEL.Text = "Set surface level"
        '
        'MNU_SetRightEL
        '
        Me.MNU_SetRightEL.Index = 3
        Me.MNU_SetRightEL.Text = "Set right surface level"
        Me.MNU_SetRightEL.Visible = False
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 4
        Me.MenuItem7.Text = "-"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 5
        Me.MenuItem5.Text = "Set general surface level"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 6
        Me.MenuItem8.Text = "-"
        '
        'MNU_LeftSlope
        '
        Me.MNU_LeftSlope.Index = 7
        Me.MNU_LeftSlope.Text = "Set slope surface"
        '
        'MNU_RightSlope
        '
        Me.MNU_RightSlope.Index = 8
        Me.MNU_RightSlope.Text = "Set right slope surface"
        Me.MNU_RightSlope.Visible = False
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 9
        Me.MenuItem11.Text = "-"
        '
        'MNU_LeftBench
        '
        Me.MNU_LeftBench.Index = 10
        Me.MNU_LeftBench.Text = "Set bench surface"
        '
        'MNU_RightBench
        '
        Me.MNU_RightBench.Index = 11
        Me.MNU_RightBench.Text = "Set right bench surface"
        Me.MNU_RightBench.Visible = False
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 12
        Me.MenuItem17.Text = "-"
        '
        'MNU_CopyScreen
        '
        Me.MNU_CopyScreen.Index = 13
        Me.MNU_CopyScreen.Text = "Copy screen"
        '
        'FootingMenu
        '
        Me.FootingMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Foot_Activate, Me.Foot_Deactivate, Me.Foot_Edit, Me.Foot_Fr, Me.MenuItem14, Me.MenuItem18})
        '
        'Foot_Activate
        '
        Me.Foot_Activate.Index = 0
        Me.Foot_Activate.Text = "Activate"
        '
        'Foot_Deactivate
        '
        Me.Foot_Deactivate.Index = 1
        Me.Foot_Deactivate.Text = "Deactivate"
        '
        'Foot_Edit
        '
        Me.Foot_Edit.Index = 2
        Me.Foot_Edit.Text = "Edit Options"
        '
        'Foot_Fr
        '
        Me.Foot_Fr.Index = 3
        Me.Foot_Fr.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Foot_FromActivate, Me.Foot_FromDeactivate})
        Me.Foot_Fr.Text = "from this Stage"
        '
        'Foot_FromActivate
        '
        Me.Foot_FromActivate.Index = 0
        Me.Foot_FromActivate.Text = "Activate "
        '
        'Foot_FromDeactivate
        '
        Me.Foot_FromDeactivate.Index = 1
        Me.Foot_FromDeactivate.Text = "Deactivate"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 4
        Me.MenuItem14.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Foot_BeforeActivate, Me.Foot_BeforeDeactivate})
        Me.MenuItem14.Text = "this Stage and Before"
        '
        'Foot_BeforeActivate
        '
        Me.Foot_BeforeActivate.Index = 0
        Me.Foot_BeforeActivate.Text = "Activate"
        '
        'Foot_BeforeDeactivate
        '
        Me.Foot_BeforeDeactivate.Index = 1
        Me.Foot_BeforeDeactivate.Text = "Deactivate"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 5
        Me.MenuItem18.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Foot_AllActivate, Me.Foot_AllDeactivate})
        Me.MenuItem18.Text = "All Stages"
        '
        'Foot_AllActivate
        '
        Me.Foot_AllActivate.Index = 0
        Me.Foot_AllActivate.Text = "Activate"
        '
        'Foot_AllDeactivate
        '
        Me.Foot_AllDeactivate.Index = 1
        Me.Foot_AllDeactivate.Text = "Deactivate"
        '
        'BuildingMenu
        '
        Me.BuildingMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BLDG_ACT, Me.BLDG_DEACT, Me.BLDG_EDIT})
        Me.BuildingMenu.Name = "BuildingMenu"
        Me.BuildingMenu.Size = New System.Drawing.Size(130, 70)
        '
        'BLDG_ACT
        '
        Me.BLDG_ACT.Name = "BLDG_ACT"
        Me.BLDG_ACT.Size = New System.Drawing.Size(129, 22)
        Me.BLDG_ACT.Text = "Activate"
        '
        'BLDG_DEACT
        '
        Me.BLDG_DEACT.Name = "BLDG_DEACT"
        Me.BLDG_DEACT.Size = New System.Drawing.Size(129, 22)
        Me.BLDG_DEACT.Text = "Deactivate"
        '
        'BLDG_EDIT
        '
        Me.BLDG_EDIT.Name = "BLDG_EDIT"
        Me.BLDG_EDIT.Size = New System.Drawing.Size(129, 22)
        Me.BLDG_EDIT.Text = "Edit"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 365)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(884, 18)
        Me.StatusStrip1.TabIndex = 19
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(23, 13)
        Me.ToolStripStatusLabel1.Text = ">>"
        '
        'MTXT_VAL
        '
        Me.MTXT_VAL.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.MTXT_VAL.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MTXT_VAL.Location = New System.Drawing.Point(233, 292)
        Me.MTXT_VAL.Name = "MTXT_VAL"
        Me.MTXT_VAL.Size = New System.Drawing.Size(77, 13)
        Me.MTXT_VAL.TabIndex = 21
        Me.MTXT_VAL.Visible = False
        '
        'GeneralActMenu
        '
        Me.GeneralActMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Gen_Act, Me.Gen_Deact, Me.Gen_Edit1, Me.MenuItem10, Me.MenuItem15, Me.MenuItem20})
        '
        'Gen_Act
        '
        Me.Gen_Act.Index = 0
        Me.Gen_Act.Tag = "1"
        Me.Gen_Act.Text = "Activate"
        '
        'Gen_Deact
        '
        Me.Gen_Deact.Index = 1
        Me.Gen_Deact.Tag = "2"
        Me.Gen_Deact.Text = "Deactivate"
        '
        'Gen_Edit1
        '
        Me.Gen_Edit1.Index = 2
        Me.Gen_Edit1.Tag = "3"
        Me.Gen_Edit1.Text = "Edit Options"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 3
        Me.MenuItem10.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Gen_FromAct, Me.Gen_FromDeact})
        Me.MenuItem10.Text = "from this Stage"
        '
        'Gen_FromAct
        '
        Me.Gen_FromAct.Index = 0
        Me.Gen_FromAct.Tag = "4"
        Me.Gen_FromAct.Text = "Activate "
        '
        'Gen_FromDeact
        '
        Me.Gen_FromDeact.Index = 1
        Me.Gen_FromDeact.Tag = "5"
        Me.Gen_FromDeact.Text = "Deactivate"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 4
        Me.MenuItem15.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Gen_BeforeAct, Me.Gen_BeforeDeact})
        Me.MenuItem15.Text = "this Stage and Before"
        '
        'Gen_BeforeAct
        '
        Me.Gen_BeforeAct.Index = 0
        Me.Gen_BeforeAct.Tag = "6"
        Me.Gen_BeforeAct.Text = "Activate"
        '
        'Gen_BeforeDeact
        '
        Me.Gen_BeforeDeact.Index = 1
        Me.Gen_BeforeDeact.Tag = "7"
        Me.Gen_BeforeDeact.Text = "Deactivate"
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 5
        Me.MenuItem20.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.Gen_AllAct, Me.Gen_AllDeact})
        Me.MenuItem20.Text = "All Stages"
        '
        'Gen_AllAct
        '
        Me.Gen_AllAct.Index = 0
        Me.Gen_AllAct.Tag = "8"
        Me.Gen_AllAct.Text = "Activate"
        '
        'Gen_AllDeact
        '
        Me.Gen_AllDeact.Index = 1
        Me.Gen_AllDeact.Tag = "9"
        Me.Gen_AllDeact.Text = "Deactivate"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TBC_Stages)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 325)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(884, 20)
        Me.Panel1.TabIndex = 22
        '
        'CNTM_LayerLines
        '
        Me.CNTM_LayerLines.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Layer_SendBack, Me.Layer_BringFront, Me.Layer_Delete})
        Me.CNTM_LayerLines.Name = "CNTM_LayerLines"
        Me.CNTM_LayerLines.Size = New System.Drawing.Size(132, 70)
        '
        'Layer_SendBack
        '
        Me.Layer_SendBack.Name = "Layer_SendBack"
        Me.Layer_SendBack.Size = New System.Drawing.Size(131, 22)
        Me.Layer_SendBack.Tag = "1"
        Me.Layer_SendBack.Text = "Send back"
        '
        'Layer_BringFront
        '
        Me.Layer_BringFront.Name = "Layer_BringFront"
        Me.Layer_BringFront.Size = New System.Drawing.Size(131, 22)
        Me.Layer_BringFront.Tag = "2"
        Me.Layer_BringFront.Text = "Bring front"
        '
        'Layer_Delete
        '
        Me.Layer_Delete.Name = "Layer_Delete"
        Me.Layer_Delete.Size = New System.Drawing.Size(131, 22)
        Me.Layer_Delete.Tag = "3"
        Me.Layer_Delete.Text = "Delete"
        '
        'FormMainNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MTXT_Command)
        Me.Controls.Add(Me.STB)
        Me.Controls.Add(Me.MTXT_VAL)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TLB_Snap)
        Me.Controls.Add(Me.TXT_EXECUTE)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.TXT_RR)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "FormMainNew"
        Me.Size = New System.Drawing.Size(884, 383)
        CType(Me.Stage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.X, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Y, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Command, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MouseIsOver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UNITS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Scale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TBC_Stages.ResumeLayout(False)
        Me.CNTM_Stages.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GRB_Toe.ResumeLayout(False)
        Me.BuildingMenu.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.CNTM_LayerLines.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
