Partial Class FRM_Footing
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Footing))
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.CHK_Active = New System.Windows.Forms.CheckBox()
        Me.RB_PrestFromTo = New System.Windows.Forms.RadioButton()
        Me.TXT_Pr2 = New System.Windows.Forms.TextBox()
        Me.RB_PrestThisStage = New System.Windows.Forms.RadioButton()
        Me.TXT_Pr1 = New System.Windows.Forms.TextBox()
        Me.RB_PrestALL = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.TabPageLateral = New System.Windows.Forms.TabPage()
        Me.CVP_LATERAL = New correlationControl.CorrelationValuePicker()
        Me.DGV_LAT = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Tab_slabsprings = New System.Windows.Forms.TabPage()
        Me.DGV_slabsprings = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewButtonColumn2 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.BTN_addspring = New Elegant.Ui.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.DGV_LinearLoads = New System.Windows.Forms.DataGridView()
        Me.COL_LINELOAD_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_EDIT_LINELOAD = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.BTN_AddLinearLoad = New Elegant.Ui.Button()
        Me.TAB_AreaLoads = New System.Windows.Forms.TabPage()
        Me.DGV_AreaLoads = New System.Windows.Forms.DataGridView()
        Me.COL_ALOAD_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_EDIT_ALOAD = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Button1 = New Elegant.Ui.Button()
        Me.TabPage_Loads = New System.Windows.Forms.TabPage()
        Me.DGV_LoadGroups = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewButtonColumn1 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBoxLD = New System.Windows.Forms.GroupBox()
        Me.BTN_importPointLoads = New Elegant.Ui.Button()
        Me.BTN_addLoad = New Elegant.Ui.Button()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.LAB_L8 = New System.Windows.Forms.Label()
        Me.TXT_Dyw = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TXT_DX = New System.Windows.Forms.TextBox()
        Me.TXT_Nmin = New System.Windows.Forms.TextBox()
        Me.TXT_DY = New System.Windows.Forms.TextBox()
        Me.LAB_L7 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.LAB_L6 = New System.Windows.Forms.Label()
        Me.CHK_rigidPerimeter = New System.Windows.Forms.CheckBox()
        Me.LAB_PC1 = New System.Windows.Forms.Label()
        Me.GRB_ElasticityEq = New System.Windows.Forms.GroupBox()
        Me.CBX_ElasticityEQ = New System.Windows.Forms.ComboBox()
        Me.TXT_PercentLatPileCap = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.CHK_Treat_As_PointLoad = New System.Windows.Forms.CheckBox()
        Me.CHK_Average_Load = New System.Windows.Forms.CheckBox()
        Me.TAB_Piles = New System.Windows.Forms.TabPage()
        Me.DGV_PILES = New System.Windows.Forms.DataGridView()
        Me.COL_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_X = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Y = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_L = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_ROT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_EDIT = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.COL_Px = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Py = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Pz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Embed = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CHK_USE_PLATE = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_PLATE_B = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_PLATE_T = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GRB_PILE_OPTS = New System.Windows.Forms.GroupBox()
        Me.BTN_MatchUnbraced = New Elegant.Ui.Button()
        Me.BTN_MATCH_EMBED = New Elegant.Ui.Button()
        Me.BTN_MATCH_PILE_LENGTHS = New Elegant.Ui.Button()
        Me.BTN_importProperties = New Elegant.Ui.Button()
        Me.BTN_importPiles = New Elegant.Ui.Button()
        Me.CHK_PilesAreFixed = New System.Windows.Forms.CheckBox()
        Me.BTN_ADD_PILE = New Elegant.Ui.Button()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GRB_SIDE_WALLS = New System.Windows.Forms.GroupBox()
        Me.TXT_SideWall_T = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.LAB_L22 = New System.Windows.Forms.Label()
        Me.TXT_SideWall_H = New System.Windows.Forms.TextBox()
        Me.Label50ss = New System.Windows.Forms.Label()
        Me.LAB_L21 = New System.Windows.Forms.Label()
        Me.CHK_SideWalls = New System.Windows.Forms.CheckBox()
        Me.PAN_STEEL = New System.Windows.Forms.Panel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.CBX_STEEL_MATERIAL = New System.Windows.Forms.ComboBox()
        Me.PAN_CONC = New System.Windows.Forms.Panel()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.CBX_ConcreteMat = New System.Windows.Forms.ComboBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.CBX_MaterialType = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CBX_lateralResMethod = New System.Windows.Forms.ComboBox()
        Me.CBX_PileRaftSoilSpringMethod = New System.Windows.Forms.ComboBox()
        Me.CBX_PileRaftPileMethods = New System.Windows.Forms.ComboBox()
        Me.CHK_IgnorePileCapWeight = New System.Windows.Forms.CheckBox()
        Me.CHK_TreatAsPileRaft = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.CBX_AxialPfactors = New System.Windows.Forms.ComboBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.CBX_LateralPY = New System.Windows.Forms.ComboBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.CBX_LoadingType = New System.Windows.Forms.ComboBox()
        Me.GRB_Dims = New System.Windows.Forms.GroupBox()
        Me.PAN_DIM_USER = New System.Windows.Forms.Panel()
        Me.BTN_EDIT_USER_PTS = New Elegant.Ui.Button()
        Me.PAN_DIM_CHAMFER = New System.Windows.Forms.Panel()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TXT_Chamfer = New System.Windows.Forms.TextBox()
        Me.LAB_L13 = New System.Windows.Forms.Label()
        Me.PAN_DIM_RAD = New System.Windows.Forms.Panel()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TXT_Radius = New System.Windows.Forms.TextBox()
        Me.LAB_L12 = New System.Windows.Forms.Label()
        Me.PAN_DIM_RECT = New System.Windows.Forms.Panel()
        Me.TXT_Bx = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_By = New System.Windows.Forms.TextBox()
        Me.LAB_L10 = New System.Windows.Forms.Label()
        Me.LAB_L9 = New System.Windows.Forms.Label()
        Me.SPLT_SHAPE = New Elegant.Ui.SplitButton()
        Me.PopupMenu1 = New Elegant.Ui.PopupMenu(Me.components)
        Me.CHK_Surface = New System.Windows.Forms.CheckBox()
        Me.PAN_LAT_FORCE = New System.Windows.Forms.Panel()
        Me.LAB_M4 = New System.Windows.Forms.Label()
        Me.TXT_Torsion = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.LAB_M2 = New System.Windows.Forms.Label()
        Me.TXT_Myy = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LAB_F1 = New System.Windows.Forms.Label()
        Me.LAB_M1 = New System.Windows.Forms.Label()
        Me.TXT_Mxx = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.LAB_F3 = New System.Windows.Forms.Label()
        Me.TXT_P = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TXT_Fy = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LAB_F2 = New System.Windows.Forms.Label()
        Me.TXT_Fx = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LAB_L5 = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.TXT_L = New System.Windows.Forms.TextBox()
        Me.TXT_Theta = New System.Windows.Forms.TextBox()
        Me.TXT_Z = New System.Windows.Forms.TextBox()
        Me.TXT_T = New System.Windows.Forms.TextBox()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LAB_L3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.TOG_SHAPE_USER = New Elegant.Ui.ToggleButton()
        Me.TOG_SHAPE_OCT = New Elegant.Ui.ToggleButton()
        Me.TOG_SHAPE_HEX = New Elegant.Ui.ToggleButton()
        Me.TOG_SHAPE_TRIG = New Elegant.Ui.ToggleButton()
        Me.TOG_SHAPE_CIRC = New Elegant.Ui.ToggleButton()
        Me.TOG_SHAPE_RECT = New Elegant.Ui.ToggleButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TBC_REINF = New System.Windows.Forms.TabControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.CHK_TreatAsSlab = New System.Windows.Forms.CheckBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.CBX_RebarMat = New System.Windows.Forms.ComboBox()
        Me.GRB_BARS = New System.Windows.Forms.GroupBox()
        Me.PAN_UserPileStripSize = New System.Windows.Forms.Panel()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.TXT_PileStripSize = New System.Windows.Forms.TextBox()
        Me.LAB_L19 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.CBX_PileCapStripMode = New System.Windows.Forms.ComboBox()
        Me.CHK_PlaceFullReinforcementAtClose = New System.Windows.Forms.CheckBox()
        Me.BTN_RegenStripReinforcements = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TXT_RBOT_S_yy = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.LAB_DX8 = New System.Windows.Forms.Label()
        Me.TXT_Cbot_YY = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.LAB_DX7 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.CBX_Rbot_yy = New System.Windows.Forms.ComboBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TXT_RTOP_S_yy = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.LAB_DX6 = New System.Windows.Forms.Label()
        Me.TXT_Ctop_yy = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.LAB_DX5 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.CBX_Rtop_yy = New System.Windows.Forms.ComboBox()
        Me.Panel_Rebars_BotXX = New System.Windows.Forms.Panel()
        Me.TXT_RBOT_S_xx = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.LAB_DX4 = New System.Windows.Forms.Label()
        Me.TXT_CBot_XX = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.LAB_DX3 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.CBX_Rbot_xx = New System.Windows.Forms.ComboBox()
        Me.Panel_Rebars_TopXX = New System.Windows.Forms.Panel()
        Me.TXT_RTOP_S_xx = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.LAB_DX2 = New System.Windows.Forms.Label()
        Me.TXT_Ctop_XX = New System.Windows.Forms.TextBox()
        Me.Lbl_C = New System.Windows.Forms.Label()
        Me.LAB_DX1 = New System.Windows.Forms.Label()
        Me.Lbl_top_rebars = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.CBX_Rtop_xx = New System.Windows.Forms.ComboBox()
        Me.CHK_UseSameBars = New System.Windows.Forms.CheckBox()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.DGV_R = New System.Windows.Forms.DataGridView()
        Me.COL_R_x1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_R_y1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_R_x2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_R_y2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_R_Width = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COR_R_PileStrip = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_R_DESCRIBE_PREF = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Rbot = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_RtopPlaced = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_RbotPlaced = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_R_EDIT = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.BTN_REGEN_PLACED_R = New Elegant.Ui.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTN_REGEN_REINF = New Elegant.Ui.Button()
        Me.BTN_RegenDefaultR = New Elegant.Ui.Button()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.BTN_ROUND_COORD = New Elegant.Ui.Button()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPageLateral.SuspendLayout()
        CType(Me.DGV_LAT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_slabsprings.SuspendLayout()
        CType(Me.DGV_slabsprings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.DGV_LinearLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.TAB_AreaLoads.SuspendLayout()
        CType(Me.DGV_AreaLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage_Loads.SuspendLayout()
        CType(Me.DGV_LoadGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxLD.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.GRB_ElasticityEq.SuspendLayout()
        Me.TAB_Piles.SuspendLayout()
        CType(Me.DGV_PILES, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_PILE_OPTS.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GRB_SIDE_WALLS.SuspendLayout()
        Me.PAN_STEEL.SuspendLayout()
        Me.PAN_CONC.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GRB_Dims.SuspendLayout()
        Me.PAN_DIM_USER.SuspendLayout()
        Me.PAN_DIM_CHAMFER.SuspendLayout()
        Me.PAN_DIM_RAD.SuspendLayout()
        Me.PAN_DIM_RECT.SuspendLayout()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_LAT_FORCE.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TBC_REINF.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GRB_BARS.SuspendLayout()
        Me.PAN_UserPileStripSize.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel_Rebars_BotXX.SuspendLayout()
        Me.Panel_Rebars_TopXX.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        CType(Me.DGV_R, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'CHK_Active
        '
        Me.CHK_Active.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHK_Active.Location = New System.Drawing.Point(3, 16)
        Me.CHK_Active.Name = "CHK_Active"
        Me.CHK_Active.Size = New System.Drawing.Size(131, 53)
        Me.CHK_Active.TabIndex = 0
        Me.CHK_Active.Text = "Activate for this Stage (All Design Sections)"
        Me.CHK_Active.UseVisualStyleBackColor = False
        '
        'RB_PrestFromTo
        '
        Me.RB_PrestFromTo.Location = New System.Drawing.Point(5, 42)
        Me.RB_PrestFromTo.Name = "RB_PrestFromTo"
        Me.RB_PrestFromTo.Size = New System.Drawing.Size(168, 22)
        Me.RB_PrestFromTo.TabIndex = 1
        Me.RB_PrestFromTo.Text = "From Stage                      to"
        '
        'TXT_Pr2
        '
        Me.TXT_Pr2.Location = New System.Drawing.Point(158, 43)
        Me.TXT_Pr2.Name = "TXT_Pr2"
        Me.TXT_Pr2.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Pr2.TabIndex = 3
        '
        'RB_PrestThisStage
        '
        Me.RB_PrestThisStage.Location = New System.Drawing.Point(119, 18)
        Me.RB_PrestThisStage.Name = "RB_PrestThisStage"
        Me.RB_PrestThisStage.Size = New System.Drawing.Size(120, 18)
        Me.RB_PrestThisStage.TabIndex = 0
        Me.RB_PrestThisStage.Text = "This Stage Only"
        Me.RB_PrestThisStage.UseVisualStyleBackColor = False
        '
        'TXT_Pr1
        '
        Me.TXT_Pr1.Location = New System.Drawing.Point(87, 43)
        Me.TXT_Pr1.Name = "TXT_Pr1"
        Me.TXT_Pr1.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Pr1.TabIndex = 2
        Me.TXT_Pr1.Text = "0"
        '
        'RB_PrestALL
        '
        Me.RB_PrestALL.Checked = True
        Me.RB_PrestALL.Location = New System.Drawing.Point(6, 19)
        Me.RB_PrestALL.Name = "RB_PrestALL"
        Me.RB_PrestALL.Size = New System.Drawing.Size(107, 17)
        Me.RB_PrestALL.TabIndex = 4
        Me.RB_PrestALL.TabStop = True
        Me.RB_PrestALL.Text = "All DesignSections(nSectionCur).Stages"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CHK_Active)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(137, 72)
        Me.GroupBox1.TabIndex = 29
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Activate/Deactivate"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RB_PrestALL)
        Me.GroupBox2.Controls.Add(Me.TXT_Pr1)
        Me.GroupBox2.Controls.Add(Me.TXT_Pr2)
        Me.GroupBox2.Controls.Add(Me.RB_PrestThisStage)
        Me.GroupBox2.Controls.Add(Me.RB_PrestFromTo)
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(148, 1)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(308, 69)
        Me.GroupBox2.TabIndex = 30
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Apply Changes to Stages"
        '
        'BTNCancel
        '
        CType(Me.BTNCancel, Elegant.Ui.Control).Id = "368a9aa3-d436-4b90-80fb-70e5363337e1"
        Me.BTNCancel.Location = New System.Drawing.Point(607, 30)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 40
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        CType(Me.BTNOk, Elegant.Ui.Control).Id = "685fde45-2fda-48c1-99bd-3b2b394192ee"
        Me.BTNOk.Location = New System.Drawing.Point(514, 30)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 23)
        Me.BTNOk.TabIndex = 39
        Me.BTNOk.Text = "OK"
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'TabPageLateral
        '
        Me.TabPageLateral.Controls.Add(Me.CVP_LATERAL)
        Me.TabPageLateral.Controls.Add(Me.DGV_LAT)
        Me.TabPageLateral.Location = New System.Drawing.Point(4, 22)
        Me.TabPageLateral.Name = "TabPageLateral"
        Me.TabPageLateral.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageLateral.Size = New System.Drawing.Size(683, 523)
        Me.TabPageLateral.TabIndex = 8
        Me.TabPageLateral.Text = "Lateral x-x"
        Me.TabPageLateral.UseVisualStyleBackColor = True
        '
        'CVP_LATERAL
        '
        Me.CVP_LATERAL.CurveSelectorVisible = False
        Me.CVP_LATERAL.Dock = System.Windows.Forms.DockStyle.Left
        Me.CVP_LATERAL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CVP_LATERAL.GraphTitle = "Lateral P-y pile response x-x"
        Me.CVP_LATERAL.Location = New System.Drawing.Point(158, 3)
        Me.CVP_LATERAL.Margin = New System.Windows.Forms.Padding(4)
        Me.CVP_LATERAL.MinimumSize = New System.Drawing.Size(500, 400)
        Me.CVP_LATERAL.Name = "CVP_LATERAL"
        Me.CVP_LATERAL.Size = New System.Drawing.Size(517, 517)
        Me.CVP_LATERAL.SymbolSize = 5
        Me.CVP_LATERAL.TabIndex = 26
        Me.CVP_LATERAL.titleReadOnly = True
        Me.CVP_LATERAL.XAxisTitle = "lateral displacement x-x at top"
        Me.CVP_LATERAL.YAxisTitle = "Lateral pile load Fx"
        '
        'DGV_LAT
        '
        Me.DGV_LAT.AllowUserToAddRows = False
        Me.DGV_LAT.AllowUserToDeleteRows = False
        Me.DGV_LAT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_LAT.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6})
        Me.DGV_LAT.Dock = System.Windows.Forms.DockStyle.Left
        Me.DGV_LAT.Location = New System.Drawing.Point(3, 3)
        Me.DGV_LAT.Name = "DGV_LAT"
        Me.DGV_LAT.Size = New System.Drawing.Size(155, 517)
        Me.DGV_LAT.TabIndex = 25
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "Displacement x"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Width = 60
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "Lateral Load Fx"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.Width = 60
        '
        'Tab_slabsprings
        '
        Me.Tab_slabsprings.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Tab_slabsprings.Controls.Add(Me.DGV_slabsprings)
        Me.Tab_slabsprings.Controls.Add(Me.GroupBox6)
        Me.Tab_slabsprings.Location = New System.Drawing.Point(4, 22)
        Me.Tab_slabsprings.Name = "Tab_slabsprings"
        Me.Tab_slabsprings.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_slabsprings.Size = New System.Drawing.Size(683, 523)
        Me.Tab_slabsprings.TabIndex = 6
        Me.Tab_slabsprings.Text = "Additional Springs"
        '
        'DGV_slabsprings
        '
        Me.DGV_slabsprings.AllowUserToAddRows = False
        Me.DGV_slabsprings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_slabsprings.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn4, Me.DataGridViewButtonColumn2})
        Me.DGV_slabsprings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_slabsprings.Location = New System.Drawing.Point(3, 3)
        Me.DGV_slabsprings.Name = "DGV_slabsprings"
        Me.DGV_slabsprings.Size = New System.Drawing.Size(677, 465)
        Me.DGV_slabsprings.TabIndex = 8
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = " Spring name"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn4.Width = 120
        '
        'DataGridViewButtonColumn2
        '
        Me.DataGridViewButtonColumn2.HeaderText = "Edit Spring"
        Me.DataGridViewButtonColumn2.Name = "DataGridViewButtonColumn2"
        Me.DataGridViewButtonColumn2.Width = 120
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.BTN_addspring)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox6.Location = New System.Drawing.Point(3, 468)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(677, 52)
        Me.GroupBox6.TabIndex = 7
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Add area load"
        '
        'BTN_addspring
        '
        CType(Me.BTN_addspring, Elegant.Ui.Control).Id = "23b69259-2637-4b65-b6d1-af2c79bdec24"
        Me.BTN_addspring.Location = New System.Drawing.Point(3, 16)
        Me.BTN_addspring.Name = "BTN_addspring"
        Me.BTN_addspring.Size = New System.Drawing.Size(89, 23)
        Me.BTN_addspring.TabIndex = 40
        Me.BTN_addspring.Text = "Add spring"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.DGV_LinearLoads)
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(683, 523)
        Me.TabPage3.TabIndex = 5
        Me.TabPage3.Text = "Linear Loads"
        '
        'DGV_LinearLoads
        '
        Me.DGV_LinearLoads.AllowUserToAddRows = False
        Me.DGV_LinearLoads.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_LinearLoads.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_LINELOAD_NAME, Me.COL_EDIT_LINELOAD})
        Me.DGV_LinearLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_LinearLoads.Location = New System.Drawing.Point(3, 3)
        Me.DGV_LinearLoads.Name = "DGV_LinearLoads"
        Me.DGV_LinearLoads.Size = New System.Drawing.Size(677, 465)
        Me.DGV_LinearLoads.TabIndex = 8
        '
        'COL_LINELOAD_NAME
        '
        Me.COL_LINELOAD_NAME.HeaderText = "Linear Load Name"
        Me.COL_LINELOAD_NAME.Name = "COL_LINELOAD_NAME"
        Me.COL_LINELOAD_NAME.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_LINELOAD_NAME.Width = 120
        '
        'COL_EDIT_LINELOAD
        '
        Me.COL_EDIT_LINELOAD.HeaderText = "Edit Load"
        Me.COL_EDIT_LINELOAD.Name = "COL_EDIT_LINELOAD"
        Me.COL_EDIT_LINELOAD.Width = 120
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.BTN_AddLinearLoad)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox5.Location = New System.Drawing.Point(3, 468)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(677, 52)
        Me.GroupBox5.TabIndex = 7
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Add linear load"
        '
        'BTN_AddLinearLoad
        '
        CType(Me.BTN_AddLinearLoad, Elegant.Ui.Control).Id = "ed15b92e-ee0c-4c3e-b29a-fec16a4ec4ca"
        Me.BTN_AddLinearLoad.Location = New System.Drawing.Point(3, 16)
        Me.BTN_AddLinearLoad.Name = "BTN_AddLinearLoad"
        Me.BTN_AddLinearLoad.Size = New System.Drawing.Size(221, 23)
        Me.BTN_AddLinearLoad.TabIndex = 40
        Me.BTN_AddLinearLoad.Text = "Add Linear Load (force, moment)"
        '
        'TAB_AreaLoads
        '
        Me.TAB_AreaLoads.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_AreaLoads.Controls.Add(Me.DGV_AreaLoads)
        Me.TAB_AreaLoads.Controls.Add(Me.GroupBox4)
        Me.TAB_AreaLoads.Location = New System.Drawing.Point(4, 22)
        Me.TAB_AreaLoads.Name = "TAB_AreaLoads"
        Me.TAB_AreaLoads.Size = New System.Drawing.Size(683, 523)
        Me.TAB_AreaLoads.TabIndex = 4
        Me.TAB_AreaLoads.Text = "Area Loads"
        '
        'DGV_AreaLoads
        '
        Me.DGV_AreaLoads.AllowUserToAddRows = False
        Me.DGV_AreaLoads.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_AreaLoads.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_ALOAD_NAME, Me.COL_EDIT_ALOAD})
        Me.DGV_AreaLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_AreaLoads.Location = New System.Drawing.Point(0, 0)
        Me.DGV_AreaLoads.Name = "DGV_AreaLoads"
        Me.DGV_AreaLoads.Size = New System.Drawing.Size(683, 471)
        Me.DGV_AreaLoads.TabIndex = 6
        '
        'COL_ALOAD_NAME
        '
        Me.COL_ALOAD_NAME.HeaderText = "Area load name"
        Me.COL_ALOAD_NAME.Name = "COL_ALOAD_NAME"
        Me.COL_ALOAD_NAME.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_ALOAD_NAME.Width = 120
        '
        'COL_EDIT_ALOAD
        '
        Me.COL_EDIT_ALOAD.HeaderText = "Edit Load"
        Me.COL_EDIT_ALOAD.Name = "COL_EDIT_ALOAD"
        Me.COL_EDIT_ALOAD.Width = 120
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Button1)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox4.Location = New System.Drawing.Point(0, 471)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(683, 52)
        Me.GroupBox4.TabIndex = 5
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Add area load"
        '
        'Button1
        '
        CType(Me.Button1, Elegant.Ui.Control).Id = "b07fc6bc-4415-4bf1-8ad1-d19e941d7124"
        Me.Button1.Location = New System.Drawing.Point(3, 16)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(89, 23)
        Me.Button1.TabIndex = 40
        Me.Button1.Text = "Add area load"
        '
        'TabPage_Loads
        '
        Me.TabPage_Loads.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage_Loads.Controls.Add(Me.DGV_LoadGroups)
        Me.TabPage_Loads.Controls.Add(Me.GroupBoxLD)
        Me.TabPage_Loads.Controls.Add(Me.Label27)
        Me.TabPage_Loads.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Loads.Name = "TabPage_Loads"
        Me.TabPage_Loads.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Loads.Size = New System.Drawing.Size(683, 523)
        Me.TabPage_Loads.TabIndex = 3
        Me.TabPage_Loads.Text = "Point Loads"
        '
        'DGV_LoadGroups
        '
        Me.DGV_LoadGroups.AllowUserToAddRows = False
        Me.DGV_LoadGroups.AllowUserToDeleteRows = False
        Me.DGV_LoadGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_LoadGroups.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewButtonColumn1})
        Me.DGV_LoadGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_LoadGroups.Location = New System.Drawing.Point(3, 20)
        Me.DGV_LoadGroups.Name = "DGV_LoadGroups"
        Me.DGV_LoadGroups.Size = New System.Drawing.Size(677, 448)
        Me.DGV_LoadGroups.TabIndex = 5
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Load Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Width = 60
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "x"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn2.Width = 60
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "y"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Width = 60
        '
        'DataGridViewButtonColumn1
        '
        Me.DataGridViewButtonColumn1.HeaderText = "Edit Loads"
        Me.DataGridViewButtonColumn1.Name = "DataGridViewButtonColumn1"
        Me.DataGridViewButtonColumn1.Width = 60
        '
        'GroupBoxLD
        '
        Me.GroupBoxLD.Controls.Add(Me.BTN_importPointLoads)
        Me.GroupBoxLD.Controls.Add(Me.BTN_addLoad)
        Me.GroupBoxLD.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBoxLD.Location = New System.Drawing.Point(3, 468)
        Me.GroupBoxLD.Name = "GroupBoxLD"
        Me.GroupBoxLD.Size = New System.Drawing.Size(677, 52)
        Me.GroupBoxLD.TabIndex = 4
        Me.GroupBoxLD.TabStop = False
        Me.GroupBoxLD.Text = "Add load group"
        '
        'BTN_importPointLoads
        '
        CType(Me.BTN_importPointLoads, Elegant.Ui.Control).Id = "f514b98f-743a-4af4-b12d-f9372cf8579d"
        Me.BTN_importPointLoads.Location = New System.Drawing.Point(536, 16)
        Me.BTN_importPointLoads.Name = "BTN_importPointLoads"
        Me.BTN_importPointLoads.Size = New System.Drawing.Size(134, 23)
        Me.BTN_importPointLoads.TabIndex = 43
        Me.BTN_importPointLoads.Text = "Import from Tab file"
        '
        'BTN_addLoad
        '
        CType(Me.BTN_addLoad, Elegant.Ui.Control).Id = "a634c679-74a7-489d-a6cd-1546e46f0c5c"
        Me.BTN_addLoad.Location = New System.Drawing.Point(3, 16)
        Me.BTN_addLoad.Name = "BTN_addLoad"
        Me.BTN_addLoad.Size = New System.Drawing.Size(89, 23)
        Me.BTN_addLoad.TabIndex = 40
        Me.BTN_addLoad.Text = "Add load group"
        '
        'Label27
        '
        Me.Label27.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label27.Location = New System.Drawing.Point(3, 3)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(677, 17)
        Me.Label27.TabIndex = 3
        Me.Label27.Text = "All coordinates are local to the pile cap (footing center)"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.Panel6)
        Me.TabPage2.Controls.Add(Me.Panel5)
        Me.TabPage2.Controls.Add(Me.CHK_rigidPerimeter)
        Me.TabPage2.Controls.Add(Me.LAB_PC1)
        Me.TabPage2.Controls.Add(Me.GRB_ElasticityEq)
        Me.TabPage2.Controls.Add(Me.TXT_PercentLatPileCap)
        Me.TabPage2.Controls.Add(Me.Label19)
        Me.TabPage2.Controls.Add(Me.CHK_Treat_As_PointLoad)
        Me.TabPage2.Controls.Add(Me.CHK_Average_Load)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(683, 523)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Advanced"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.LAB_L8)
        Me.Panel6.Controls.Add(Me.TXT_Dyw)
        Me.Panel6.Controls.Add(Me.Label22)
        Me.Panel6.Controls.Add(Me.Label18)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(3, 100)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(677, 83)
        Me.Panel6.TabIndex = 53
        Me.Panel6.Visible = False
        '
        'LAB_L8
        '
        Me.LAB_L8.Location = New System.Drawing.Point(182, 46)
        Me.LAB_L8.Name = "LAB_L8"
        Me.LAB_L8.Size = New System.Drawing.Size(32, 24)
        Me.LAB_L8.TabIndex = 26
        Me.LAB_L8.Text = "ft"
        Me.LAB_L8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Dyw
        '
        Me.TXT_Dyw.Enabled = False
        Me.TXT_Dyw.Location = New System.Drawing.Point(134, 46)
        Me.TXT_Dyw.Name = "TXT_Dyw"
        Me.TXT_Dyw.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Dyw.TabIndex = 14
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(102, 46)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(32, 16)
        Me.Label22.TabIndex = 25
        Me.Label22.Text = "Dyw"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(5, 4)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(592, 49)
        Me.Label18.TabIndex = 23
        Me.Label18.Text = resources.GetString("Label18.Text")
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label13)
        Me.Panel5.Controls.Add(Me.TXT_DX)
        Me.Panel5.Controls.Add(Me.TXT_Nmin)
        Me.Panel5.Controls.Add(Me.TXT_DY)
        Me.Panel5.Controls.Add(Me.LAB_L7)
        Me.Panel5.Controls.Add(Me.Label15)
        Me.Panel5.Controls.Add(Me.Label17)
        Me.Panel5.Controls.Add(Me.Label20)
        Me.Panel5.Controls.Add(Me.LAB_L6)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(3, 20)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(677, 80)
        Me.Panel5.TabIndex = 52
        Me.Panel5.Visible = False
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(6, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(312, 40)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Division intervals for footing where footing pressure is taken as  a point load. " &
    "These parameters are not used when the footing is treated as a point load."
        '
        'TXT_DX
        '
        Me.TXT_DX.Enabled = False
        Me.TXT_DX.Location = New System.Drawing.Point(30, 48)
        Me.TXT_DX.Name = "TXT_DX"
        Me.TXT_DX.Size = New System.Drawing.Size(48, 20)
        Me.TXT_DX.TabIndex = 11
        '
        'TXT_Nmin
        '
        Me.TXT_Nmin.Location = New System.Drawing.Point(246, 48)
        Me.TXT_Nmin.Name = "TXT_Nmin"
        Me.TXT_Nmin.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Nmin.TabIndex = 13
        '
        'TXT_DY
        '
        Me.TXT_DY.Enabled = False
        Me.TXT_DY.Location = New System.Drawing.Point(134, 48)
        Me.TXT_DY.Name = "TXT_DY"
        Me.TXT_DY.Size = New System.Drawing.Size(48, 20)
        Me.TXT_DY.TabIndex = 12
        '
        'LAB_L7
        '
        Me.LAB_L7.Location = New System.Drawing.Point(182, 48)
        Me.LAB_L7.Name = "LAB_L7"
        Me.LAB_L7.Size = New System.Drawing.Size(32, 24)
        Me.LAB_L7.TabIndex = 20
        Me.LAB_L7.Text = "ft"
        Me.LAB_L7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(102, 48)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(32, 16)
        Me.Label15.TabIndex = 19
        Me.Label15.Text = "DY"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(6, 48)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(24, 16)
        Me.Label17.TabIndex = 16
        Me.Label17.Text = "DX"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(214, 48)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(32, 16)
        Me.Label20.TabIndex = 22
        Me.Label20.Text = "nMin"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L6
        '
        Me.LAB_L6.Location = New System.Drawing.Point(78, 48)
        Me.LAB_L6.Name = "LAB_L6"
        Me.LAB_L6.Size = New System.Drawing.Size(32, 24)
        Me.LAB_L6.TabIndex = 17
        Me.LAB_L6.Text = "ft"
        Me.LAB_L6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHK_rigidPerimeter
        '
        Me.CHK_rigidPerimeter.AutoSize = True
        Me.CHK_rigidPerimeter.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_rigidPerimeter.Location = New System.Drawing.Point(3, 3)
        Me.CHK_rigidPerimeter.Name = "CHK_rigidPerimeter"
        Me.CHK_rigidPerimeter.Size = New System.Drawing.Size(677, 17)
        Me.CHK_rigidPerimeter.TabIndex = 51
        Me.CHK_rigidPerimeter.Text = "Impose Rigid behavior within Pile Perimeter"
        Me.CHK_rigidPerimeter.UseVisualStyleBackColor = True
        '
        'LAB_PC1
        '
        Me.LAB_PC1.Location = New System.Drawing.Point(337, 306)
        Me.LAB_PC1.Name = "LAB_PC1"
        Me.LAB_PC1.Size = New System.Drawing.Size(40, 18)
        Me.LAB_PC1.TabIndex = 50
        Me.LAB_PC1.Text = "%"
        Me.LAB_PC1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LAB_PC1.Visible = False
        '
        'GRB_ElasticityEq
        '
        Me.GRB_ElasticityEq.Controls.Add(Me.CBX_ElasticityEQ)
        Me.GRB_ElasticityEq.Location = New System.Drawing.Point(30, 230)
        Me.GRB_ElasticityEq.Name = "GRB_ElasticityEq"
        Me.GRB_ElasticityEq.Size = New System.Drawing.Size(351, 42)
        Me.GRB_ElasticityEq.TabIndex = 41
        Me.GRB_ElasticityEq.TabStop = False
        Me.GRB_ElasticityEq.Text = "Elasticity Equations"
        Me.GRB_ElasticityEq.Visible = False
        '
        'CBX_ElasticityEQ
        '
        Me.CBX_ElasticityEQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CBX_ElasticityEQ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ElasticityEQ.FormattingEnabled = True
        Me.CBX_ElasticityEQ.Items.AddRange(New Object() {"Default program selections", "Boussinesq (flexible walls, x m loads)", "Terzaghi (considers rigid walls and Hwall)", "DB33/T1008-2014 (use m=2 for rigid walls)"})
        Me.CBX_ElasticityEQ.Location = New System.Drawing.Point(3, 16)
        Me.CBX_ElasticityEQ.Name = "CBX_ElasticityEQ"
        Me.CBX_ElasticityEQ.Size = New System.Drawing.Size(345, 21)
        Me.CBX_ElasticityEQ.TabIndex = 39
        '
        'TXT_PercentLatPileCap
        '
        Me.TXT_PercentLatPileCap.Location = New System.Drawing.Point(286, 305)
        Me.TXT_PercentLatPileCap.Name = "TXT_PercentLatPileCap"
        Me.TXT_PercentLatPileCap.Size = New System.Drawing.Size(48, 20)
        Me.TXT_PercentLatPileCap.TabIndex = 48
        Me.TXT_PercentLatPileCap.Visible = False
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(15, 305)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(269, 18)
        Me.Label19.TabIndex = 49
        Me.Label19.Text = "Percent of lateral load resisted by pile cap"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label19.Visible = False
        '
        'CHK_Treat_As_PointLoad
        '
        Me.CHK_Treat_As_PointLoad.Location = New System.Drawing.Point(14, 212)
        Me.CHK_Treat_As_PointLoad.Name = "CHK_Treat_As_PointLoad"
        Me.CHK_Treat_As_PointLoad.Size = New System.Drawing.Size(304, 16)
        Me.CHK_Treat_As_PointLoad.TabIndex = 9
        Me.CHK_Treat_As_PointLoad.Text = "Treat footing load as point load (faster calculation time)"
        Me.CHK_Treat_As_PointLoad.Visible = False
        '
        'CHK_Average_Load
        '
        Me.CHK_Average_Load.Location = New System.Drawing.Point(14, 276)
        Me.CHK_Average_Load.Name = "CHK_Average_Load"
        Me.CHK_Average_Load.Size = New System.Drawing.Size(304, 16)
        Me.CHK_Average_Load.TabIndex = 10
        Me.CHK_Average_Load.Text = "Average load over support spacing S (longer calc. time)"
        Me.CHK_Average_Load.Visible = False
        '
        'TAB_Piles
        '
        Me.TAB_Piles.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_Piles.Controls.Add(Me.DGV_PILES)
        Me.TAB_Piles.Controls.Add(Me.Label9)
        Me.TAB_Piles.Controls.Add(Me.GRB_PILE_OPTS)
        Me.TAB_Piles.Location = New System.Drawing.Point(4, 22)
        Me.TAB_Piles.Name = "TAB_Piles"
        Me.TAB_Piles.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_Piles.Size = New System.Drawing.Size(693, 537)
        Me.TAB_Piles.TabIndex = 2
        Me.TAB_Piles.Text = "Pile Layout"
        '
        'DGV_PILES
        '
        Me.DGV_PILES.AllowUserToAddRows = False
        Me.DGV_PILES.AllowUserToDeleteRows = False
        Me.DGV_PILES.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_PILES.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_NAME, Me.COL_X, Me.COL_Y, Me.COL_L, Me.COL_ROT, Me.COL_EDIT, Me.COL_Px, Me.COL_Py, Me.COL_Pz, Me.COL_Embed, Me.CHK_USE_PLATE, Me.COL_PLATE_B, Me.COL_PLATE_T})
        Me.DGV_PILES.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_PILES.Location = New System.Drawing.Point(3, 20)
        Me.DGV_PILES.Name = "DGV_PILES"
        Me.DGV_PILES.Size = New System.Drawing.Size(687, 433)
        Me.DGV_PILES.TabIndex = 0
        '
        'COL_NAME
        '
        Me.COL_NAME.HeaderText = "Pile Name"
        Me.COL_NAME.Name = "COL_NAME"
        Me.COL_NAME.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_NAME.Width = 60
        '
        'COL_X
        '
        Me.COL_X.HeaderText = "x"
        Me.COL_X.Name = "COL_X"
        Me.COL_X.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_X.Width = 60
        '
        'COL_Y
        '
        Me.COL_Y.HeaderText = "y"
        Me.COL_Y.Name = "COL_Y"
        Me.COL_Y.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Y.Width = 60
        '
        'COL_L
        '
        Me.COL_L.HeaderText = "Length"
        Me.COL_L.Name = "COL_L"
        Me.COL_L.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_L.Width = 60
        '
        'COL_ROT
        '
        Me.COL_ROT.FillWeight = 60.0!
        Me.COL_ROT.HeaderText = "Local Rotation"
        Me.COL_ROT.Name = "COL_ROT"
        Me.COL_ROT.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_ROT.Width = 60
        '
        'COL_EDIT
        '
        Me.COL_EDIT.HeaderText = "Edit Pile"
        Me.COL_EDIT.Name = "COL_EDIT"
        Me.COL_EDIT.Width = 60
        '
        'COL_Px
        '
        Me.COL_Px.HeaderText = "User p.x"
        Me.COL_Px.Name = "COL_Px"
        Me.COL_Px.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Px.Width = 50
        '
        'COL_Py
        '
        Me.COL_Py.HeaderText = "User p.y"
        Me.COL_Py.Name = "COL_Py"
        Me.COL_Py.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Py.Width = 50
        '
        'COL_Pz
        '
        Me.COL_Pz.HeaderText = "User p.z"
        Me.COL_Pz.Name = "COL_Pz"
        Me.COL_Pz.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Pz.Width = 50
        '
        'COL_Embed
        '
        Me.COL_Embed.HeaderText = "Embed into cap"
        Me.COL_Embed.Name = "COL_Embed"
        Me.COL_Embed.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Embed.Width = 70
        '
        'CHK_USE_PLATE
        '
        Me.CHK_USE_PLATE.FalseValue = "False"
        Me.CHK_USE_PLATE.HeaderText = "Use Plate"
        Me.CHK_USE_PLATE.Name = "CHK_USE_PLATE"
        Me.CHK_USE_PLATE.TrueValue = "True"
        Me.CHK_USE_PLATE.Width = 60
        '
        'COL_PLATE_B
        '
        Me.COL_PLATE_B.HeaderText = "Plate width"
        Me.COL_PLATE_B.Name = "COL_PLATE_B"
        Me.COL_PLATE_B.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_PLATE_B.Width = 60
        '
        'COL_PLATE_T
        '
        Me.COL_PLATE_T.HeaderText = "Plate thick"
        Me.COL_PLATE_T.Name = "COL_PLATE_T"
        Me.COL_PLATE_T.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_PLATE_T.Width = 60
        '
        'Label9
        '
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label9.Location = New System.Drawing.Point(3, 3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(687, 17)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "All coordinates are local to the pile cap (footing center)"
        '
        'GRB_PILE_OPTS
        '
        Me.GRB_PILE_OPTS.Controls.Add(Me.BTN_ROUND_COORD)
        Me.GRB_PILE_OPTS.Controls.Add(Me.BTN_MatchUnbraced)
        Me.GRB_PILE_OPTS.Controls.Add(Me.BTN_MATCH_EMBED)
        Me.GRB_PILE_OPTS.Controls.Add(Me.BTN_MATCH_PILE_LENGTHS)
        Me.GRB_PILE_OPTS.Controls.Add(Me.BTN_importProperties)
        Me.GRB_PILE_OPTS.Controls.Add(Me.BTN_importPiles)
        Me.GRB_PILE_OPTS.Controls.Add(Me.CHK_PilesAreFixed)
        Me.GRB_PILE_OPTS.Controls.Add(Me.BTN_ADD_PILE)
        Me.GRB_PILE_OPTS.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GRB_PILE_OPTS.Location = New System.Drawing.Point(3, 453)
        Me.GRB_PILE_OPTS.Name = "GRB_PILE_OPTS"
        Me.GRB_PILE_OPTS.Size = New System.Drawing.Size(687, 81)
        Me.GRB_PILE_OPTS.TabIndex = 1
        Me.GRB_PILE_OPTS.TabStop = False
        Me.GRB_PILE_OPTS.Text = "Add piles and options"
        '
        'BTN_MatchUnbraced
        '
        CType(Me.BTN_MatchUnbraced, Elegant.Ui.Control).Id = "93fdf682-11cc-46d6-abc6-f8f91eaf4351"
        Me.BTN_MatchUnbraced.Location = New System.Drawing.Point(284, 14)
        Me.BTN_MatchUnbraced.Name = "BTN_MatchUnbraced"
        Me.BTN_MatchUnbraced.Size = New System.Drawing.Size(155, 30)
        Me.BTN_MatchUnbraced.TabIndex = 46
        Me.BTN_MatchUnbraced.Text = "Match all unbraced length options to first pile"
        Me.BTN_MatchUnbraced.WordWrap = True
        '
        'BTN_MATCH_EMBED
        '
        CType(Me.BTN_MATCH_EMBED, Elegant.Ui.Control).Id = "b6449284-2b0c-48e8-af9f-dfb1e0a0fa07"
        Me.BTN_MATCH_EMBED.Location = New System.Drawing.Point(101, 47)
        Me.BTN_MATCH_EMBED.Name = "BTN_MATCH_EMBED"
        Me.BTN_MATCH_EMBED.Size = New System.Drawing.Size(175, 30)
        Me.BTN_MATCH_EMBED.TabIndex = 45
        Me.BTN_MATCH_EMBED.Text = "Match pile embedments to 1st pile"
        Me.BTN_MATCH_EMBED.WordWrap = True
        '
        'BTN_MATCH_PILE_LENGTHS
        '
        CType(Me.BTN_MATCH_PILE_LENGTHS, Elegant.Ui.Control).Id = "28261423-ea1c-4519-9ad0-9c43f2bf3ce5"
        Me.BTN_MATCH_PILE_LENGTHS.Location = New System.Drawing.Point(101, 14)
        Me.BTN_MATCH_PILE_LENGTHS.Name = "BTN_MATCH_PILE_LENGTHS"
        Me.BTN_MATCH_PILE_LENGTHS.Size = New System.Drawing.Size(175, 30)
        Me.BTN_MATCH_PILE_LENGTHS.TabIndex = 44
        Me.BTN_MATCH_PILE_LENGTHS.Text = "Match all pile lengths to 1st pile"
        Me.BTN_MATCH_PILE_LENGTHS.WordWrap = True
        '
        'BTN_importProperties
        '
        CType(Me.BTN_importProperties, Elegant.Ui.Control).Id = "9cb97289-665f-4b6e-820c-79c27ffb2aea"
        Me.BTN_importProperties.Location = New System.Drawing.Point(648, 31)
        Me.BTN_importProperties.Name = "BTN_importProperties"
        Me.BTN_importProperties.Size = New System.Drawing.Size(20, 24)
        Me.BTN_importProperties.TabIndex = 43
        Me.BTN_importProperties.Text = ">"
        '
        'BTN_importPiles
        '
        CType(Me.BTN_importPiles, Elegant.Ui.Control).Id = "d86cec76-4693-4475-883c-00abb68e0b45"
        Me.BTN_importPiles.Location = New System.Drawing.Point(507, 31)
        Me.BTN_importPiles.Name = "BTN_importPiles"
        Me.BTN_importPiles.Size = New System.Drawing.Size(134, 23)
        Me.BTN_importPiles.TabIndex = 42
        Me.BTN_importPiles.Text = "Import from Tab file"
        '
        'CHK_PilesAreFixed
        '
        Me.CHK_PilesAreFixed.AutoSize = True
        Me.CHK_PilesAreFixed.Location = New System.Drawing.Point(507, 6)
        Me.CHK_PilesAreFixed.Name = "CHK_PilesAreFixed"
        Me.CHK_PilesAreFixed.Size = New System.Drawing.Size(142, 17)
        Me.CHK_PilesAreFixed.TabIndex = 41
        Me.CHK_PilesAreFixed.Text = "Piles are fixed in pile cap"
        Me.CHK_PilesAreFixed.UseVisualStyleBackColor = True
        Me.CHK_PilesAreFixed.Visible = False
        '
        'BTN_ADD_PILE
        '
        CType(Me.BTN_ADD_PILE, Elegant.Ui.Control).Id = "82d0ff06-e943-4ef1-ba49-b68965fcbf2d"
        Me.BTN_ADD_PILE.Location = New System.Drawing.Point(3, 16)
        Me.BTN_ADD_PILE.Name = "BTN_ADD_PILE"
        Me.BTN_ADD_PILE.Size = New System.Drawing.Size(89, 29)
        Me.BTN_ADD_PILE.TabIndex = 40
        Me.BTN_ADD_PILE.Text = "Add pile"
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.GRB_SIDE_WALLS)
        Me.TabPage1.Controls.Add(Me.CHK_SideWalls)
        Me.TabPage1.Controls.Add(Me.PAN_STEEL)
        Me.TabPage1.Controls.Add(Me.PAN_CONC)
        Me.TabPage1.Controls.Add(Me.Label49)
        Me.TabPage1.Controls.Add(Me.CBX_MaterialType)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.Label26)
        Me.TabPage1.Controls.Add(Me.CBX_LoadingType)
        Me.TabPage1.Controls.Add(Me.GRB_Dims)
        Me.TabPage1.Controls.Add(Me.SPLT_SHAPE)
        Me.TabPage1.Controls.Add(Me.CHK_Surface)
        Me.TabPage1.Controls.Add(Me.PAN_LAT_FORCE)
        Me.TabPage1.Controls.Add(Me.Label21)
        Me.TabPage1.Controls.Add(Me.PictureBox1)
        Me.TabPage1.Controls.Add(Me.LAB_L5)
        Me.TabPage1.Controls.Add(Me.TXT_Name)
        Me.TabPage1.Controls.Add(Me.TXT_X)
        Me.TabPage1.Controls.Add(Me.TXT_L)
        Me.TabPage1.Controls.Add(Me.TXT_Theta)
        Me.TabPage1.Controls.Add(Me.TXT_Z)
        Me.TabPage1.Controls.Add(Me.TXT_T)
        Me.TabPage1.Controls.Add(Me.TXT_Y)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.LAB_L4)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.LAB_L3)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.LAB_L1)
        Me.TabPage1.Controls.Add(Me.LAB_L2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(693, 533)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        '
        'GRB_SIDE_WALLS
        '
        Me.GRB_SIDE_WALLS.Controls.Add(Me.TXT_SideWall_T)
        Me.GRB_SIDE_WALLS.Controls.Add(Me.Label50)
        Me.GRB_SIDE_WALLS.Controls.Add(Me.LAB_L22)
        Me.GRB_SIDE_WALLS.Controls.Add(Me.TXT_SideWall_H)
        Me.GRB_SIDE_WALLS.Controls.Add(Me.Label50ss)
        Me.GRB_SIDE_WALLS.Controls.Add(Me.LAB_L21)
        Me.GRB_SIDE_WALLS.Location = New System.Drawing.Point(153, 245)
        Me.GRB_SIDE_WALLS.Name = "GRB_SIDE_WALLS"
        Me.GRB_SIDE_WALLS.Size = New System.Drawing.Size(275, 38)
        Me.GRB_SIDE_WALLS.TabIndex = 63
        Me.GRB_SIDE_WALLS.TabStop = False
        Me.GRB_SIDE_WALLS.Text = "Sidewall Dimensions"
        Me.GRB_SIDE_WALLS.Visible = False
        '
        'TXT_SideWall_T
        '
        Me.TXT_SideWall_T.Location = New System.Drawing.Point(148, 15)
        Me.TXT_SideWall_T.Name = "TXT_SideWall_T"
        Me.TXT_SideWall_T.Size = New System.Drawing.Size(48, 20)
        Me.TXT_SideWall_T.TabIndex = 14
        '
        'Label50
        '
        Me.Label50.Location = New System.Drawing.Point(113, 15)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(35, 19)
        Me.Label50.TabIndex = 15
        Me.Label50.Text = "thick"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L22
        '
        Me.LAB_L22.Location = New System.Drawing.Point(196, 15)
        Me.LAB_L22.Name = "LAB_L22"
        Me.LAB_L22.Size = New System.Drawing.Size(32, 20)
        Me.LAB_L22.TabIndex = 16
        Me.LAB_L22.Text = "ft"
        Me.LAB_L22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_SideWall_H
        '
        Me.TXT_SideWall_H.Location = New System.Drawing.Point(47, 15)
        Me.TXT_SideWall_H.Name = "TXT_SideWall_H"
        Me.TXT_SideWall_H.Size = New System.Drawing.Size(48, 20)
        Me.TXT_SideWall_H.TabIndex = 11
        '
        'Label50ss
        '
        Me.Label50ss.Location = New System.Drawing.Point(31, 15)
        Me.Label50ss.Name = "Label50ss"
        Me.Label50ss.Size = New System.Drawing.Size(16, 16)
        Me.Label50ss.TabIndex = 12
        Me.Label50ss.Text = "H"
        Me.Label50ss.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L21
        '
        Me.LAB_L21.Location = New System.Drawing.Point(95, 15)
        Me.LAB_L21.Name = "LAB_L21"
        Me.LAB_L21.Size = New System.Drawing.Size(32, 20)
        Me.LAB_L21.TabIndex = 13
        Me.LAB_L21.Text = "ft"
        Me.LAB_L21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHK_SideWalls
        '
        Me.CHK_SideWalls.Location = New System.Drawing.Point(11, 248)
        Me.CHK_SideWalls.Name = "CHK_SideWalls"
        Me.CHK_SideWalls.Size = New System.Drawing.Size(126, 18)
        Me.CHK_SideWalls.TabIndex = 62
        Me.CHK_SideWalls.Text = "Specify side walls"
        '
        'PAN_STEEL
        '
        Me.PAN_STEEL.Controls.Add(Me.Label46)
        Me.PAN_STEEL.Controls.Add(Me.CBX_STEEL_MATERIAL)
        Me.PAN_STEEL.Location = New System.Drawing.Point(-2, 437)
        Me.PAN_STEEL.Name = "PAN_STEEL"
        Me.PAN_STEEL.Size = New System.Drawing.Size(374, 24)
        Me.PAN_STEEL.TabIndex = 61
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(19, 1)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(97, 18)
        Me.Label46.TabIndex = 57
        Me.Label46.Text = "Steel material"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_STEEL_MATERIAL
        '
        Me.CBX_STEEL_MATERIAL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_STEEL_MATERIAL.FormattingEnabled = True
        Me.CBX_STEEL_MATERIAL.Items.AddRange(New Object() {"Single load at centroid", "Multiple loads at user defined locations"})
        Me.CBX_STEEL_MATERIAL.Location = New System.Drawing.Point(118, 1)
        Me.CBX_STEEL_MATERIAL.Name = "CBX_STEEL_MATERIAL"
        Me.CBX_STEEL_MATERIAL.Size = New System.Drawing.Size(239, 21)
        Me.CBX_STEEL_MATERIAL.TabIndex = 56
        '
        'PAN_CONC
        '
        Me.PAN_CONC.Controls.Add(Me.Label30)
        Me.PAN_CONC.Controls.Add(Me.CBX_ConcreteMat)
        Me.PAN_CONC.Location = New System.Drawing.Point(1, 406)
        Me.PAN_CONC.Name = "PAN_CONC"
        Me.PAN_CONC.Size = New System.Drawing.Size(367, 29)
        Me.PAN_CONC.TabIndex = 60
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(17, 5)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(96, 18)
        Me.Label30.TabIndex = 55
        Me.Label30.Text = "Concrete material"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_ConcreteMat
        '
        Me.CBX_ConcreteMat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ConcreteMat.FormattingEnabled = True
        Me.CBX_ConcreteMat.Items.AddRange(New Object() {"Single load at centroid", "Multiple loads at user defined locations"})
        Me.CBX_ConcreteMat.Location = New System.Drawing.Point(115, 5)
        Me.CBX_ConcreteMat.Name = "CBX_ConcreteMat"
        Me.CBX_ConcreteMat.Size = New System.Drawing.Size(239, 21)
        Me.CBX_ConcreteMat.TabIndex = 54
        '
        'Label49
        '
        Me.Label49.Location = New System.Drawing.Point(18, 386)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(96, 18)
        Me.Label49.TabIndex = 59
        Me.Label49.Text = "Material type"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_MaterialType
        '
        Me.CBX_MaterialType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_MaterialType.FormattingEnabled = True
        Me.CBX_MaterialType.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_MaterialType.Location = New System.Drawing.Point(116, 386)
        Me.CBX_MaterialType.Name = "CBX_MaterialType"
        Me.CBX_MaterialType.Size = New System.Drawing.Size(239, 21)
        Me.CBX_MaterialType.TabIndex = 58
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CBX_lateralResMethod)
        Me.GroupBox3.Controls.Add(Me.CBX_PileRaftSoilSpringMethod)
        Me.GroupBox3.Controls.Add(Me.CBX_PileRaftPileMethods)
        Me.GroupBox3.Controls.Add(Me.CHK_IgnorePileCapWeight)
        Me.GroupBox3.Controls.Add(Me.CHK_TreatAsPileRaft)
        Me.GroupBox3.Controls.Add(Me.Label29)
        Me.GroupBox3.Controls.Add(Me.CBX_AxialPfactors)
        Me.GroupBox3.Controls.Add(Me.Label28)
        Me.GroupBox3.Controls.Add(Me.CBX_LateralPY)
        Me.GroupBox3.Location = New System.Drawing.Point(266, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(397, 218)
        Me.GroupBox3.TabIndex = 54
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Analysis options"
        '
        'CBX_lateralResMethod
        '
        Me.CBX_lateralResMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_lateralResMethod.FormattingEnabled = True
        Me.CBX_lateralResMethod.Items.AddRange(New Object() {"Ignore contribution of lateral resistance from pilecap soil interface", "Consider contribution of lateral resistance "})
        Me.CBX_lateralResMethod.Location = New System.Drawing.Point(43, 166)
        Me.CBX_lateralResMethod.Name = "CBX_lateralResMethod"
        Me.CBX_lateralResMethod.Size = New System.Drawing.Size(348, 21)
        Me.CBX_lateralResMethod.TabIndex = 62
        Me.CBX_lateralResMethod.Visible = False
        '
        'CBX_PileRaftSoilSpringMethod
        '
        Me.CBX_PileRaftSoilSpringMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PileRaftSoilSpringMethod.FormattingEnabled = True
        Me.CBX_PileRaftSoilSpringMethod.Items.AddRange(New Object() {"Use soil spring stiffness at pile cap center (faster)", "Calculate soil spring stiffness at each cap node (much longer calculation)"})
        Me.CBX_PileRaftSoilSpringMethod.Location = New System.Drawing.Point(43, 138)
        Me.CBX_PileRaftSoilSpringMethod.Name = "CBX_PileRaftSoilSpringMethod"
        Me.CBX_PileRaftSoilSpringMethod.Size = New System.Drawing.Size(348, 21)
        Me.CBX_PileRaftSoilSpringMethod.TabIndex = 61
        Me.CBX_PileRaftSoilSpringMethod.Visible = False
        '
        'CBX_PileRaftPileMethods
        '
        Me.CBX_PileRaftPileMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PileRaftPileMethods.FormattingEnabled = True
        Me.CBX_PileRaftPileMethods.Items.AddRange(New Object() {"Default (adjust free length of interior piles to capture strain compatibility with raft)", "Pile group factors: Use pile group reduction factors with user free length"})
        Me.CBX_PileRaftPileMethods.Location = New System.Drawing.Point(43, 111)
        Me.CBX_PileRaftPileMethods.Name = "CBX_PileRaftPileMethods"
        Me.CBX_PileRaftPileMethods.Size = New System.Drawing.Size(348, 21)
        Me.CBX_PileRaftPileMethods.TabIndex = 60
        Me.CBX_PileRaftPileMethods.Visible = False
        '
        'CHK_IgnorePileCapWeight
        '
        Me.CHK_IgnorePileCapWeight.Location = New System.Drawing.Point(22, 192)
        Me.CHK_IgnorePileCapWeight.Name = "CHK_IgnorePileCapWeight"
        Me.CHK_IgnorePileCapWeight.Size = New System.Drawing.Size(207, 18)
        Me.CHK_IgnorePileCapWeight.TabIndex = 59
        Me.CHK_IgnorePileCapWeight.Text = "Ignore pile cap weight"
        '
        'CHK_TreatAsPileRaft
        '
        Me.CHK_TreatAsPileRaft.Location = New System.Drawing.Point(22, 84)
        Me.CHK_TreatAsPileRaft.Name = "CHK_TreatAsPileRaft"
        Me.CHK_TreatAsPileRaft.Size = New System.Drawing.Size(369, 23)
        Me.CHK_TreatAsPileRaft.TabIndex = 58
        Me.CHK_TreatAsPileRaft.Text = "Treat as pile raft (includes base resistance and soil springs)"
        Me.CHK_TreatAsPileRaft.UseVisualStyleBackColor = True
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(6, 55)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(128, 30)
        Me.Label29.TabIndex = 57
        Me.Label29.Text = "Axial interaction factors (p.z)"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_AxialPfactors
        '
        Me.CBX_AxialPfactors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_AxialPfactors.FormattingEnabled = True
        Me.CBX_AxialPfactors.Items.AddRange(New Object() {"Ignore (use p.z=1)", "Automatic approach (J. Rivera)", "User defined factors", "Poulos & Davis floating piles (y adjustments)"})
        Me.CBX_AxialPfactors.Location = New System.Drawing.Point(140, 60)
        Me.CBX_AxialPfactors.Name = "CBX_AxialPfactors"
        Me.CBX_AxialPfactors.Size = New System.Drawing.Size(251, 21)
        Me.CBX_AxialPfactors.TabIndex = 56
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(6, 19)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(128, 30)
        Me.Label28.TabIndex = 55
        Me.Label28.Text = "Lateral interaction factors (p.x, p.y)"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_LateralPY
        '
        Me.CBX_LateralPY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_LateralPY.FormattingEnabled = True
        Me.CBX_LateralPY.Items.AddRange(New Object() {"Ignore interaction effects (not recommended)", "Automatic selection based on load direction", "User defined", "Calculated at each axis independent of load direction"})
        Me.CBX_LateralPY.Location = New System.Drawing.Point(140, 24)
        Me.CBX_LateralPY.Name = "CBX_LateralPY"
        Me.CBX_LateralPY.Size = New System.Drawing.Size(251, 21)
        Me.CBX_LateralPY.TabIndex = 54
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(14, 286)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(94, 18)
        Me.Label26.TabIndex = 53
        Me.Label26.Text = "Loading mode"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_LoadingType
        '
        Me.CBX_LoadingType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_LoadingType.FormattingEnabled = True
        Me.CBX_LoadingType.Items.AddRange(New Object() {"Single load at centroid", "Multiple loads at user defined locations"})
        Me.CBX_LoadingType.Location = New System.Drawing.Point(110, 286)
        Me.CBX_LoadingType.Name = "CBX_LoadingType"
        Me.CBX_LoadingType.Size = New System.Drawing.Size(239, 21)
        Me.CBX_LoadingType.TabIndex = 52
        '
        'GRB_Dims
        '
        Me.GRB_Dims.Controls.Add(Me.PAN_DIM_USER)
        Me.GRB_Dims.Controls.Add(Me.PAN_DIM_CHAMFER)
        Me.GRB_Dims.Controls.Add(Me.PAN_DIM_RAD)
        Me.GRB_Dims.Controls.Add(Me.PAN_DIM_RECT)
        Me.GRB_Dims.Location = New System.Drawing.Point(6, 147)
        Me.GRB_Dims.Name = "GRB_Dims"
        Me.GRB_Dims.Size = New System.Drawing.Size(242, 85)
        Me.GRB_Dims.TabIndex = 51
        Me.GRB_Dims.TabStop = False
        Me.GRB_Dims.Text = "Plan dimensions"
        '
        'PAN_DIM_USER
        '
        Me.PAN_DIM_USER.Controls.Add(Me.BTN_EDIT_USER_PTS)
        Me.PAN_DIM_USER.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DIM_USER.Location = New System.Drawing.Point(3, 106)
        Me.PAN_DIM_USER.Name = "PAN_DIM_USER"
        Me.PAN_DIM_USER.Size = New System.Drawing.Size(236, 30)
        Me.PAN_DIM_USER.TabIndex = 53
        '
        'BTN_EDIT_USER_PTS
        '
        CType(Me.BTN_EDIT_USER_PTS, Elegant.Ui.Control).Id = "d154d41b-ada8-4835-ba70-be945247a885"
        Me.BTN_EDIT_USER_PTS.Location = New System.Drawing.Point(14, 3)
        Me.BTN_EDIT_USER_PTS.Name = "BTN_EDIT_USER_PTS"
        Me.BTN_EDIT_USER_PTS.Size = New System.Drawing.Size(208, 23)
        Me.BTN_EDIT_USER_PTS.TabIndex = 40
        Me.BTN_EDIT_USER_PTS.Text = "Edit perimeter points"
        '
        'PAN_DIM_CHAMFER
        '
        Me.PAN_DIM_CHAMFER.Controls.Add(Me.Label25)
        Me.PAN_DIM_CHAMFER.Controls.Add(Me.TXT_Chamfer)
        Me.PAN_DIM_CHAMFER.Controls.Add(Me.LAB_L13)
        Me.PAN_DIM_CHAMFER.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DIM_CHAMFER.Location = New System.Drawing.Point(3, 76)
        Me.PAN_DIM_CHAMFER.Name = "PAN_DIM_CHAMFER"
        Me.PAN_DIM_CHAMFER.Size = New System.Drawing.Size(236, 30)
        Me.PAN_DIM_CHAMFER.TabIndex = 52
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(73, 6)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(65, 16)
        Me.Label25.TabIndex = 31
        Me.Label25.Text = "Chamfer"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Chamfer
        '
        Me.TXT_Chamfer.Location = New System.Drawing.Point(138, 4)
        Me.TXT_Chamfer.Name = "TXT_Chamfer"
        Me.TXT_Chamfer.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Chamfer.TabIndex = 30
        '
        'LAB_L13
        '
        Me.LAB_L13.Location = New System.Drawing.Point(185, 6)
        Me.LAB_L13.Name = "LAB_L13"
        Me.LAB_L13.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L13.TabIndex = 32
        Me.LAB_L13.Text = "ft"
        Me.LAB_L13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_DIM_RAD
        '
        Me.PAN_DIM_RAD.Controls.Add(Me.Label23)
        Me.PAN_DIM_RAD.Controls.Add(Me.TXT_Radius)
        Me.PAN_DIM_RAD.Controls.Add(Me.LAB_L12)
        Me.PAN_DIM_RAD.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DIM_RAD.Location = New System.Drawing.Point(3, 46)
        Me.PAN_DIM_RAD.Name = "PAN_DIM_RAD"
        Me.PAN_DIM_RAD.Size = New System.Drawing.Size(236, 30)
        Me.PAN_DIM_RAD.TabIndex = 51
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(73, 6)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(65, 16)
        Me.Label23.TabIndex = 31
        Me.Label23.Text = "Radius"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Radius
        '
        Me.TXT_Radius.Location = New System.Drawing.Point(138, 4)
        Me.TXT_Radius.Name = "TXT_Radius"
        Me.TXT_Radius.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Radius.TabIndex = 30
        '
        'LAB_L12
        '
        Me.LAB_L12.Location = New System.Drawing.Point(185, 6)
        Me.LAB_L12.Name = "LAB_L12"
        Me.LAB_L12.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L12.TabIndex = 32
        Me.LAB_L12.Text = "ft"
        Me.LAB_L12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_DIM_RECT
        '
        Me.PAN_DIM_RECT.Controls.Add(Me.TXT_Bx)
        Me.PAN_DIM_RECT.Controls.Add(Me.Label7)
        Me.PAN_DIM_RECT.Controls.Add(Me.Label4)
        Me.PAN_DIM_RECT.Controls.Add(Me.TXT_By)
        Me.PAN_DIM_RECT.Controls.Add(Me.LAB_L10)
        Me.PAN_DIM_RECT.Controls.Add(Me.LAB_L9)
        Me.PAN_DIM_RECT.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DIM_RECT.Location = New System.Drawing.Point(3, 16)
        Me.PAN_DIM_RECT.Name = "PAN_DIM_RECT"
        Me.PAN_DIM_RECT.Size = New System.Drawing.Size(236, 30)
        Me.PAN_DIM_RECT.TabIndex = 50
        '
        'TXT_Bx
        '
        Me.TXT_Bx.Location = New System.Drawing.Point(35, 4)
        Me.TXT_Bx.Name = "TXT_Bx"
        Me.TXT_Bx.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Bx.TabIndex = 27
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(114, 6)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(24, 16)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "By"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(11, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 16)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Bx"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_By
        '
        Me.TXT_By.Location = New System.Drawing.Point(138, 4)
        Me.TXT_By.Name = "TXT_By"
        Me.TXT_By.Size = New System.Drawing.Size(48, 20)
        Me.TXT_By.TabIndex = 30
        '
        'LAB_L10
        '
        Me.LAB_L10.Location = New System.Drawing.Point(83, 4)
        Me.LAB_L10.Name = "LAB_L10"
        Me.LAB_L10.Size = New System.Drawing.Size(24, 20)
        Me.LAB_L10.TabIndex = 29
        Me.LAB_L10.Text = "ft"
        Me.LAB_L10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_L9
        '
        Me.LAB_L9.Location = New System.Drawing.Point(185, 6)
        Me.LAB_L9.Name = "LAB_L9"
        Me.LAB_L9.Size = New System.Drawing.Size(24, 18)
        Me.LAB_L9.TabIndex = 32
        Me.LAB_L9.Text = "ft"
        Me.LAB_L9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SPLT_SHAPE
        '
        Me.SPLT_SHAPE.DescriptionText = CType(Nothing, String)
        CType(Me.SPLT_SHAPE, Elegant.Ui.Control).Id = "c954825f-d835-463c-8ab1-92c01b85d8d9"
        Me.SPLT_SHAPE.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SPLT_SHAPE.Location = New System.Drawing.Point(22, 99)
        Me.SPLT_SHAPE.Name = "SPLT_SHAPE"
        Me.SPLT_SHAPE.Popup = Me.PopupMenu1
        Me.SPLT_SHAPE.Size = New System.Drawing.Size(226, 45)
        Me.SPLT_SHAPE.TabIndex = 49
        Me.SPLT_SHAPE.Text = "Shape"
        Me.SPLT_SHAPE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SPLT_SHAPE.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'PopupMenu1
        '
        Me.PopupMenu1.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu1.PlacementMode = CType(3, Elegant.Ui.PopupPlacementMode)
        Me.PopupMenu1.Size = New System.Drawing.Size(100, 100)
        '
        'CHK_Surface
        '
        Me.CHK_Surface.Location = New System.Drawing.Point(145, 77)
        Me.CHK_Surface.Name = "CHK_Surface"
        Me.CHK_Surface.Size = New System.Drawing.Size(115, 18)
        Me.CHK_Surface.TabIndex = 7
        Me.CHK_Surface.Text = "Place At Surface"
        '
        'PAN_LAT_FORCE
        '
        Me.PAN_LAT_FORCE.Controls.Add(Me.LAB_M4)
        Me.PAN_LAT_FORCE.Controls.Add(Me.TXT_Torsion)
        Me.PAN_LAT_FORCE.Controls.Add(Me.Label32)
        Me.PAN_LAT_FORCE.Controls.Add(Me.LAB_M2)
        Me.PAN_LAT_FORCE.Controls.Add(Me.TXT_Myy)
        Me.PAN_LAT_FORCE.Controls.Add(Me.Label11)
        Me.PAN_LAT_FORCE.Controls.Add(Me.LAB_F1)
        Me.PAN_LAT_FORCE.Controls.Add(Me.LAB_M1)
        Me.PAN_LAT_FORCE.Controls.Add(Me.TXT_Mxx)
        Me.PAN_LAT_FORCE.Controls.Add(Me.Label24)
        Me.PAN_LAT_FORCE.Controls.Add(Me.LAB_F3)
        Me.PAN_LAT_FORCE.Controls.Add(Me.TXT_P)
        Me.PAN_LAT_FORCE.Controls.Add(Me.Label12)
        Me.PAN_LAT_FORCE.Controls.Add(Me.TXT_Fy)
        Me.PAN_LAT_FORCE.Controls.Add(Me.Label16)
        Me.PAN_LAT_FORCE.Controls.Add(Me.LAB_F2)
        Me.PAN_LAT_FORCE.Controls.Add(Me.TXT_Fx)
        Me.PAN_LAT_FORCE.Controls.Add(Me.Label14)
        Me.PAN_LAT_FORCE.Location = New System.Drawing.Point(7, 309)
        Me.PAN_LAT_FORCE.Name = "PAN_LAT_FORCE"
        Me.PAN_LAT_FORCE.Size = New System.Drawing.Size(421, 77)
        Me.PAN_LAT_FORCE.TabIndex = 48
        Me.PAN_LAT_FORCE.Visible = False
        '
        'LAB_M4
        '
        Me.LAB_M4.Location = New System.Drawing.Point(351, 4)
        Me.LAB_M4.Name = "LAB_M4"
        Me.LAB_M4.Size = New System.Drawing.Size(40, 16)
        Me.LAB_M4.TabIndex = 56
        Me.LAB_M4.Text = "kips"
        Me.LAB_M4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Torsion
        '
        Me.TXT_Torsion.Location = New System.Drawing.Point(300, 2)
        Me.TXT_Torsion.Name = "TXT_Torsion"
        Me.TXT_Torsion.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Torsion.TabIndex = 54
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(243, 4)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(56, 16)
        Me.Label32.TabIndex = 55
        Me.Label32.Text = "Torsion"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_M2
        '
        Me.LAB_M2.Location = New System.Drawing.Point(350, 52)
        Me.LAB_M2.Name = "LAB_M2"
        Me.LAB_M2.Size = New System.Drawing.Size(40, 18)
        Me.LAB_M2.TabIndex = 53
        Me.LAB_M2.Text = "kips"
        Me.LAB_M2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Myy
        '
        Me.TXT_Myy.Location = New System.Drawing.Point(300, 51)
        Me.TXT_Myy.Name = "TXT_Myy"
        Me.TXT_Myy.Size = New System.Drawing.Size(47, 20)
        Me.TXT_Myy.TabIndex = 51
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(203, 51)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(94, 18)
        Me.Label11.TabIndex = 52
        Me.Label11.Text = "Moment Myy"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_F1
        '
        Me.LAB_F1.Location = New System.Drawing.Point(157, 3)
        Me.LAB_F1.Name = "LAB_F1"
        Me.LAB_F1.Size = New System.Drawing.Size(40, 16)
        Me.LAB_F1.TabIndex = 24
        Me.LAB_F1.Text = "kips"
        Me.LAB_F1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_M1
        '
        Me.LAB_M1.Location = New System.Drawing.Point(156, 52)
        Me.LAB_M1.Name = "LAB_M1"
        Me.LAB_M1.Size = New System.Drawing.Size(40, 15)
        Me.LAB_M1.TabIndex = 50
        Me.LAB_M1.Text = "kips"
        Me.LAB_M1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Mxx
        '
        Me.TXT_Mxx.Location = New System.Drawing.Point(106, 50)
        Me.TXT_Mxx.Name = "TXT_Mxx"
        Me.TXT_Mxx.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Mxx.TabIndex = 48
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(9, 52)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(94, 17)
        Me.Label24.TabIndex = 49
        Me.Label24.Text = "Moment Mxx"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_F3
        '
        Me.LAB_F3.Location = New System.Drawing.Point(351, 26)
        Me.LAB_F3.Name = "LAB_F3"
        Me.LAB_F3.Size = New System.Drawing.Size(40, 18)
        Me.LAB_F3.TabIndex = 47
        Me.LAB_F3.Text = "kips"
        Me.LAB_F3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_P
        '
        Me.TXT_P.Location = New System.Drawing.Point(106, 1)
        Me.TXT_P.Name = "TXT_P"
        Me.TXT_P.Size = New System.Drawing.Size(48, 20)
        Me.TXT_P.TabIndex = 8
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(89, 3)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(16, 16)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "P"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Fy
        '
        Me.TXT_Fy.Location = New System.Drawing.Point(300, 25)
        Me.TXT_Fy.Name = "TXT_Fy"
        Me.TXT_Fy.Size = New System.Drawing.Size(47, 20)
        Me.TXT_Fy.TabIndex = 45
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(204, 25)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(94, 18)
        Me.Label16.TabIndex = 46
        Me.Label16.Text = "Lateral Fy"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_F2
        '
        Me.LAB_F2.Location = New System.Drawing.Point(157, 23)
        Me.LAB_F2.Name = "LAB_F2"
        Me.LAB_F2.Size = New System.Drawing.Size(40, 18)
        Me.LAB_F2.TabIndex = 44
        Me.LAB_F2.Text = "kips"
        Me.LAB_F2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Fx
        '
        Me.TXT_Fx.Location = New System.Drawing.Point(106, 24)
        Me.TXT_Fx.Name = "TXT_Fx"
        Me.TXT_Fx.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Fx.TabIndex = 42
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(10, 24)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(94, 18)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "Lateral Fx"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(6, 4)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(80, 16)
        Me.Label21.TabIndex = 26
        Me.Label21.Text = "Name"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(486, 239)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(176, 170)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'LAB_L5
        '
        Me.LAB_L5.Location = New System.Drawing.Point(193, 56)
        Me.LAB_L5.Name = "LAB_L5"
        Me.LAB_L5.Size = New System.Drawing.Size(32, 24)
        Me.LAB_L5.TabIndex = 20
        Me.LAB_L5.Text = "ft"
        Me.LAB_L5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(92, 2)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(156, 20)
        Me.TXT_Name.TabIndex = 1
        '
        'TXT_X
        '
        Me.TXT_X.Location = New System.Drawing.Point(41, 28)
        Me.TXT_X.Name = "TXT_X"
        Me.TXT_X.Size = New System.Drawing.Size(48, 20)
        Me.TXT_X.TabIndex = 2
        '
        'TXT_L
        '
        Me.TXT_L.Location = New System.Drawing.Point(145, 56)
        Me.TXT_L.Name = "TXT_L"
        Me.TXT_L.Size = New System.Drawing.Size(48, 20)
        Me.TXT_L.TabIndex = 6
        '
        'TXT_Theta
        '
        Me.TXT_Theta.Location = New System.Drawing.Point(275, 222)
        Me.TXT_Theta.Name = "TXT_Theta"
        Me.TXT_Theta.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Theta.TabIndex = 33
        '
        'TXT_Z
        '
        Me.TXT_Z.Location = New System.Drawing.Point(41, 52)
        Me.TXT_Z.Name = "TXT_Z"
        Me.TXT_Z.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Z.TabIndex = 3
        '
        'TXT_T
        '
        Me.TXT_T.Location = New System.Drawing.Point(145, 28)
        Me.TXT_T.Name = "TXT_T"
        Me.TXT_T.Size = New System.Drawing.Size(48, 20)
        Me.TXT_T.TabIndex = 5
        '
        'TXT_Y
        '
        Me.TXT_Y.Location = New System.Drawing.Point(41, 76)
        Me.TXT_Y.Name = "TXT_Y"
        Me.TXT_Y.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Y.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(325, 221)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(114, 24)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "deg counterclockwise"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(129, 56)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(16, 16)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "L"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label5.Location = New System.Drawing.Point(258, 223)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(16, 16)
        Me.Label5.TabIndex = 34
        Me.Label5.Text = "Q"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(25, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "X"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L4
        '
        Me.LAB_L4.Location = New System.Drawing.Point(193, 28)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(24, 24)
        Me.LAB_L4.TabIndex = 17
        Me.LAB_L4.Text = "ft"
        Me.LAB_L4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(129, 28)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(16, 16)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "T"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(25, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(16, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Z"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L3
        '
        Me.LAB_L3.Location = New System.Drawing.Point(89, 76)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(18, 20)
        Me.LAB_L3.TabIndex = 14
        Me.LAB_L3.Text = "ft"
        Me.LAB_L3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(25, 76)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 16)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Y"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(89, 28)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(32, 20)
        Me.LAB_L1.TabIndex = 10
        Me.LAB_L1.Text = "ft"
        Me.LAB_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(89, 52)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(32, 20)
        Me.LAB_L2.TabIndex = 11
        Me.LAB_L2.Text = "ft"
        Me.LAB_L2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TOG_SHAPE_USER
        '
        Me.TOG_SHAPE_USER.Id = "4771c1ea-8b69-40cd-ae15-360c72421e8b"
        Me.TOG_SHAPE_USER.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_USER.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_USER.Location = New System.Drawing.Point(2, 187)
        Me.TOG_SHAPE_USER.Name = "TOG_SHAPE_USER"
        Me.TOG_SHAPE_USER.RadioGroupName = "SHAPE"
        Me.TOG_SHAPE_USER.Size = New System.Drawing.Size(197, 37)
        Me.TOG_SHAPE_USER.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_USER.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_USER.TabIndex = 8
        Me.TOG_SHAPE_USER.Tag = "5"
        Me.TOG_SHAPE_USER.Text = "User defined perimeter"
        '
        'TOG_SHAPE_OCT
        '
        Me.TOG_SHAPE_OCT.Id = "46a72dcc-121c-47ae-87f7-023f8fa2c05e"
        Me.TOG_SHAPE_OCT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_OCT.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_OCT.Location = New System.Drawing.Point(2, 150)
        Me.TOG_SHAPE_OCT.Name = "TOG_SHAPE_OCT"
        Me.TOG_SHAPE_OCT.RadioGroupName = "SHAPE"
        Me.TOG_SHAPE_OCT.Size = New System.Drawing.Size(197, 37)
        Me.TOG_SHAPE_OCT.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_OCT.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_OCT.TabIndex = 7
        Me.TOG_SHAPE_OCT.Tag = "4"
        Me.TOG_SHAPE_OCT.Text = "Octagonal pile cap"
        '
        'TOG_SHAPE_HEX
        '
        Me.TOG_SHAPE_HEX.Id = "8968e36a-c952-467d-a17a-a0d374d787d8"
        Me.TOG_SHAPE_HEX.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_HEX.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_HEX.Location = New System.Drawing.Point(2, 113)
        Me.TOG_SHAPE_HEX.Name = "TOG_SHAPE_HEX"
        Me.TOG_SHAPE_HEX.RadioGroupName = "SHAPE"
        Me.TOG_SHAPE_HEX.Size = New System.Drawing.Size(197, 37)
        Me.TOG_SHAPE_HEX.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_HEX.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_HEX.TabIndex = 6
        Me.TOG_SHAPE_HEX.Tag = "3"
        Me.TOG_SHAPE_HEX.Text = "Hexagonal pile cap"
        '
        'TOG_SHAPE_TRIG
        '
        Me.TOG_SHAPE_TRIG.Id = "bd1aebaf-f204-4912-823d-5e8b60eee9c7"
        Me.TOG_SHAPE_TRIG.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_TRIG.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_TRIG.Location = New System.Drawing.Point(2, 76)
        Me.TOG_SHAPE_TRIG.Name = "TOG_SHAPE_TRIG"
        Me.TOG_SHAPE_TRIG.RadioGroupName = "SHAPE"
        Me.TOG_SHAPE_TRIG.Size = New System.Drawing.Size(197, 37)
        Me.TOG_SHAPE_TRIG.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_TRIG.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_TRIG.TabIndex = 5
        Me.TOG_SHAPE_TRIG.Tag = "2"
        Me.TOG_SHAPE_TRIG.Text = "Triangular pile cap"
        '
        'TOG_SHAPE_CIRC
        '
        Me.TOG_SHAPE_CIRC.Id = "71e834fe-9c68-465e-9a30-93596f192185"
        Me.TOG_SHAPE_CIRC.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_CIRC.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_CIRC.Location = New System.Drawing.Point(2, 39)
        Me.TOG_SHAPE_CIRC.Name = "TOG_SHAPE_CIRC"
        Me.TOG_SHAPE_CIRC.RadioGroupName = "SHAPE"
        Me.TOG_SHAPE_CIRC.Size = New System.Drawing.Size(197, 37)
        Me.TOG_SHAPE_CIRC.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_CIRC.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_CIRC.TabIndex = 4
        Me.TOG_SHAPE_CIRC.Tag = "1"
        Me.TOG_SHAPE_CIRC.Text = "Circular pile cap"
        '
        'TOG_SHAPE_RECT
        '
        Me.TOG_SHAPE_RECT.Id = "9e4f021d-4a35-499a-8712-74f0e084e509"
        Me.TOG_SHAPE_RECT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_RECT.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_RECT.Location = New System.Drawing.Point(2, 2)
        Me.TOG_SHAPE_RECT.Name = "TOG_SHAPE_RECT"
        Me.TOG_SHAPE_RECT.Pressed = True
        Me.TOG_SHAPE_RECT.RadioGroupName = "SHAPE"
        Me.TOG_SHAPE_RECT.Size = New System.Drawing.Size(197, 37)
        Me.TOG_SHAPE_RECT.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SHAPE_RECT.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_SHAPE_RECT.TabIndex = 3
        Me.TOG_SHAPE_RECT.Tag = "0"
        Me.TOG_SHAPE_RECT.Text = "Rectangular pile cap"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TAB_Piles)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage_Loads)
        Me.TabControl1.Controls.Add(Me.TAB_AreaLoads)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.Tab_slabsprings)
        Me.TabControl1.Controls.Add(Me.TabPageLateral)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(701, 563)
        Me.TabControl1.TabIndex = 28
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.TabPage4.Controls.Add(Me.TBC_REINF)
        Me.TabPage4.Controls.Add(Me.Panel3)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(683, 523)
        Me.TabPage4.TabIndex = 9
        Me.TabPage4.Text = "Reinforcement"
        '
        'TBC_REINF
        '
        Me.TBC_REINF.Controls.Add(Me.TabPage5)
        Me.TBC_REINF.Controls.Add(Me.TabPage6)
        Me.TBC_REINF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBC_REINF.Location = New System.Drawing.Point(3, 42)
        Me.TBC_REINF.Name = "TBC_REINF"
        Me.TBC_REINF.SelectedIndex = 0
        Me.TBC_REINF.Size = New System.Drawing.Size(677, 478)
        Me.TBC_REINF.TabIndex = 43
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.TabPage5.Controls.Add(Me.CHK_TreatAsSlab)
        Me.TabPage5.Controls.Add(Me.Label36)
        Me.TabPage5.Controls.Add(Me.CBX_RebarMat)
        Me.TabPage5.Controls.Add(Me.GRB_BARS)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(669, 452)
        Me.TabPage5.TabIndex = 0
        Me.TabPage5.Text = "Step 3. Preferred Reinforcement"
        '
        'CHK_TreatAsSlab
        '
        Me.CHK_TreatAsSlab.AutoSize = True
        Me.CHK_TreatAsSlab.Location = New System.Drawing.Point(205, 308)
        Me.CHK_TreatAsSlab.Name = "CHK_TreatAsSlab"
        Me.CHK_TreatAsSlab.Size = New System.Drawing.Size(266, 17)
        Me.CHK_TreatAsSlab.TabIndex = 179
        Me.CHK_TreatAsSlab.Text = "Treat as slab (min. reinforcement requirements etc.)"
        Me.CHK_TreatAsSlab.UseVisualStyleBackColor = True
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(94, 281)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(109, 18)
        Me.Label36.TabIndex = 57
        Me.Label36.Text = "Rebar material"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_RebarMat
        '
        Me.CBX_RebarMat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RebarMat.FormattingEnabled = True
        Me.CBX_RebarMat.Items.AddRange(New Object() {"Single load at centroid", "Multiple loads at user defined locations"})
        Me.CBX_RebarMat.Location = New System.Drawing.Point(205, 281)
        Me.CBX_RebarMat.Name = "CBX_RebarMat"
        Me.CBX_RebarMat.Size = New System.Drawing.Size(239, 21)
        Me.CBX_RebarMat.TabIndex = 56
        '
        'GRB_BARS
        '
        Me.GRB_BARS.Controls.Add(Me.PAN_UserPileStripSize)
        Me.GRB_BARS.Controls.Add(Me.Label40)
        Me.GRB_BARS.Controls.Add(Me.CBX_PileCapStripMode)
        Me.GRB_BARS.Controls.Add(Me.CHK_PlaceFullReinforcementAtClose)
        Me.GRB_BARS.Controls.Add(Me.BTN_RegenStripReinforcements)
        Me.GRB_BARS.Controls.Add(Me.Panel1)
        Me.GRB_BARS.Controls.Add(Me.Panel2)
        Me.GRB_BARS.Controls.Add(Me.Panel_Rebars_BotXX)
        Me.GRB_BARS.Controls.Add(Me.Panel_Rebars_TopXX)
        Me.GRB_BARS.Controls.Add(Me.CHK_UseSameBars)
        Me.GRB_BARS.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_BARS.Location = New System.Drawing.Point(3, 3)
        Me.GRB_BARS.Name = "GRB_BARS"
        Me.GRB_BARS.Size = New System.Drawing.Size(663, 233)
        Me.GRB_BARS.TabIndex = 41
        Me.GRB_BARS.TabStop = False
        Me.GRB_BARS.Text = "Preferred Bar Options"
        '
        'PAN_UserPileStripSize
        '
        Me.PAN_UserPileStripSize.Controls.Add(Me.Label44)
        Me.PAN_UserPileStripSize.Controls.Add(Me.TXT_PileStripSize)
        Me.PAN_UserPileStripSize.Controls.Add(Me.LAB_L19)
        Me.PAN_UserPileStripSize.Location = New System.Drawing.Point(308, 195)
        Me.PAN_UserPileStripSize.Name = "PAN_UserPileStripSize"
        Me.PAN_UserPileStripSize.Size = New System.Drawing.Size(265, 28)
        Me.PAN_UserPileStripSize.TabIndex = 184
        Me.PAN_UserPileStripSize.Visible = False
        '
        'Label44
        '
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(3, 5)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(113, 16)
        Me.Label44.TabIndex = 181
        Me.Label44.Text = "User strip size"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_PileStripSize
        '
        Me.TXT_PileStripSize.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_PileStripSize.Location = New System.Drawing.Point(121, 5)
        Me.TXT_PileStripSize.Name = "TXT_PileStripSize"
        Me.TXT_PileStripSize.Size = New System.Drawing.Size(48, 20)
        Me.TXT_PileStripSize.TabIndex = 182
        Me.TXT_PileStripSize.Text = "0"
        '
        'LAB_L19
        '
        Me.LAB_L19.Location = New System.Drawing.Point(172, 8)
        Me.LAB_L19.Name = "LAB_L19"
        Me.LAB_L19.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L19.TabIndex = 183
        Me.LAB_L19.Text = "in"
        '
        'Label40
        '
        Me.Label40.Location = New System.Drawing.Point(211, 175)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(95, 16)
        Me.Label40.TabIndex = 180
        Me.Label40.Text = "Strip size at piles"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_PileCapStripMode
        '
        Me.CBX_PileCapStripMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PileCapStripMode.FormattingEnabled = True
        Me.CBX_PileCapStripMode.Items.AddRange(New Object() {"Pile diameter + Slab thickness", "Pile diameter", "Slab thickness", "User defined"})
        Me.CBX_PileCapStripMode.Location = New System.Drawing.Point(308, 172)
        Me.CBX_PileCapStripMode.Name = "CBX_PileCapStripMode"
        Me.CBX_PileCapStripMode.Size = New System.Drawing.Size(332, 21)
        Me.CBX_PileCapStripMode.TabIndex = 179
        '
        'CHK_PlaceFullReinforcementAtClose
        '
        Me.CHK_PlaceFullReinforcementAtClose.AutoSize = True
        Me.CHK_PlaceFullReinforcementAtClose.Location = New System.Drawing.Point(219, 157)
        Me.CHK_PlaceFullReinforcementAtClose.Name = "CHK_PlaceFullReinforcementAtClose"
        Me.CHK_PlaceFullReinforcementAtClose.Size = New System.Drawing.Size(176, 17)
        Me.CHK_PlaceFullReinforcementAtClose.TabIndex = 178
        Me.CHK_PlaceFullReinforcementAtClose.Text = "Place full reinforcement at close"
        Me.CHK_PlaceFullReinforcementAtClose.UseVisualStyleBackColor = True
        '
        'BTN_RegenStripReinforcements
        '
        Me.BTN_RegenStripReinforcements.Dock = System.Windows.Forms.DockStyle.Left
        CType(Me.BTN_RegenStripReinforcements, Elegant.Ui.Control).Id = "b7706384-e3b6-4b6d-9a38-a03e8fea2dec"
        Me.BTN_RegenStripReinforcements.Location = New System.Drawing.Point(3, 153)
        Me.BTN_RegenStripReinforcements.Name = "BTN_RegenStripReinforcements"
        Me.BTN_RegenStripReinforcements.Size = New System.Drawing.Size(147, 77)
        Me.BTN_RegenStripReinforcements.TabIndex = 177
        Me.BTN_RegenStripReinforcements.Text = "Step 4. Regenerate initial strip reinforcements"
        Me.BTN_RegenStripReinforcements.WordWrap = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TXT_RBOT_S_yy)
        Me.Panel1.Controls.Add(Me.Label34)
        Me.Panel1.Controls.Add(Me.LAB_DX8)
        Me.Panel1.Controls.Add(Me.TXT_Cbot_YY)
        Me.Panel1.Controls.Add(Me.Label39)
        Me.Panel1.Controls.Add(Me.LAB_DX7)
        Me.Panel1.Controls.Add(Me.Label41)
        Me.Panel1.Controls.Add(Me.Label42)
        Me.Panel1.Controls.Add(Me.CBX_Rbot_yy)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(3, 123)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(657, 30)
        Me.Panel1.TabIndex = 176
        '
        'TXT_RBOT_S_yy
        '
        Me.TXT_RBOT_S_yy.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_RBOT_S_yy.Location = New System.Drawing.Point(451, 7)
        Me.TXT_RBOT_S_yy.Name = "TXT_RBOT_S_yy"
        Me.TXT_RBOT_S_yy.Size = New System.Drawing.Size(48, 20)
        Me.TXT_RBOT_S_yy.TabIndex = 135
        Me.TXT_RBOT_S_yy.Text = "0"
        '
        'Label34
        '
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(386, 8)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(61, 16)
        Me.Label34.TabIndex = 134
        Me.Label34.Text = "Spacing"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX8
        '
        Me.LAB_DX8.Location = New System.Drawing.Point(501, 9)
        Me.LAB_DX8.Name = "LAB_DX8"
        Me.LAB_DX8.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX8.TabIndex = 136
        Me.LAB_DX8.Text = "in"
        '
        'TXT_Cbot_YY
        '
        Me.TXT_Cbot_YY.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Cbot_YY.Location = New System.Drawing.Point(305, 6)
        Me.TXT_Cbot_YY.Name = "TXT_Cbot_YY"
        Me.TXT_Cbot_YY.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Cbot_YY.TabIndex = 132
        Me.TXT_Cbot_YY.Text = "0"
        '
        'Label39
        '
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(277, 7)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(24, 16)
        Me.Label39.TabIndex = 131
        Me.Label39.Text = "C"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX7
        '
        Me.LAB_DX7.Location = New System.Drawing.Point(355, 8)
        Me.LAB_DX7.Name = "LAB_DX7"
        Me.LAB_DX7.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX7.TabIndex = 133
        Me.LAB_DX7.Text = "in"
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(8, 5)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(95, 16)
        Me.Label41.TabIndex = 128
        Me.Label41.Text = "Bot Rebars y-y"
        '
        'Label42
        '
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(154, 6)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(57, 17)
        Me.Label42.TabIndex = 130
        Me.Label42.Text = "Bars #"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Rbot_yy
        '
        Me.CBX_Rbot_yy.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Rbot_yy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Rbot_yy.Location = New System.Drawing.Point(211, 5)
        Me.CBX_Rbot_yy.Name = "CBX_Rbot_yy"
        Me.CBX_Rbot_yy.Size = New System.Drawing.Size(56, 21)
        Me.CBX_Rbot_yy.TabIndex = 127
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TXT_RTOP_S_yy)
        Me.Panel2.Controls.Add(Me.Label43)
        Me.Panel2.Controls.Add(Me.LAB_DX6)
        Me.Panel2.Controls.Add(Me.TXT_Ctop_yy)
        Me.Panel2.Controls.Add(Me.Label45)
        Me.Panel2.Controls.Add(Me.LAB_DX5)
        Me.Panel2.Controls.Add(Me.Label47)
        Me.Panel2.Controls.Add(Me.Label48)
        Me.Panel2.Controls.Add(Me.CBX_Rtop_yy)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(3, 93)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(657, 30)
        Me.Panel2.TabIndex = 175
        '
        'TXT_RTOP_S_yy
        '
        Me.TXT_RTOP_S_yy.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_RTOP_S_yy.Location = New System.Drawing.Point(451, 7)
        Me.TXT_RTOP_S_yy.Name = "TXT_RTOP_S_yy"
        Me.TXT_RTOP_S_yy.Size = New System.Drawing.Size(48, 20)
        Me.TXT_RTOP_S_yy.TabIndex = 135
        Me.TXT_RTOP_S_yy.Text = "0"
        '
        'Label43
        '
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(386, 8)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(61, 16)
        Me.Label43.TabIndex = 134
        Me.Label43.Text = "Spacing"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX6
        '
        Me.LAB_DX6.Location = New System.Drawing.Point(501, 9)
        Me.LAB_DX6.Name = "LAB_DX6"
        Me.LAB_DX6.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX6.TabIndex = 136
        Me.LAB_DX6.Text = "in"
        '
        'TXT_Ctop_yy
        '
        Me.TXT_Ctop_yy.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Ctop_yy.Location = New System.Drawing.Point(305, 6)
        Me.TXT_Ctop_yy.Name = "TXT_Ctop_yy"
        Me.TXT_Ctop_yy.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Ctop_yy.TabIndex = 132
        Me.TXT_Ctop_yy.Text = "0"
        '
        'Label45
        '
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(277, 7)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(24, 16)
        Me.Label45.TabIndex = 131
        Me.Label45.Text = "C"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX5
        '
        Me.LAB_DX5.Location = New System.Drawing.Point(355, 8)
        Me.LAB_DX5.Name = "LAB_DX5"
        Me.LAB_DX5.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX5.TabIndex = 133
        Me.LAB_DX5.Text = "in"
        '
        'Label47
        '
        Me.Label47.Location = New System.Drawing.Point(8, 5)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(95, 16)
        Me.Label47.TabIndex = 128
        Me.Label47.Text = "Top Rebars y-y"
        '
        'Label48
        '
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(154, 6)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(57, 17)
        Me.Label48.TabIndex = 130
        Me.Label48.Text = "Bars #"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Rtop_yy
        '
        Me.CBX_Rtop_yy.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Rtop_yy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Rtop_yy.Location = New System.Drawing.Point(211, 5)
        Me.CBX_Rtop_yy.Name = "CBX_Rtop_yy"
        Me.CBX_Rtop_yy.Size = New System.Drawing.Size(56, 21)
        Me.CBX_Rtop_yy.TabIndex = 127
        '
        'Panel_Rebars_BotXX
        '
        Me.Panel_Rebars_BotXX.Controls.Add(Me.TXT_RBOT_S_xx)
        Me.Panel_Rebars_BotXX.Controls.Add(Me.Label33)
        Me.Panel_Rebars_BotXX.Controls.Add(Me.LAB_DX4)
        Me.Panel_Rebars_BotXX.Controls.Add(Me.TXT_CBot_XX)
        Me.Panel_Rebars_BotXX.Controls.Add(Me.Label35)
        Me.Panel_Rebars_BotXX.Controls.Add(Me.LAB_DX3)
        Me.Panel_Rebars_BotXX.Controls.Add(Me.Label37)
        Me.Panel_Rebars_BotXX.Controls.Add(Me.Label38)
        Me.Panel_Rebars_BotXX.Controls.Add(Me.CBX_Rbot_xx)
        Me.Panel_Rebars_BotXX.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_Rebars_BotXX.Location = New System.Drawing.Point(3, 63)
        Me.Panel_Rebars_BotXX.Name = "Panel_Rebars_BotXX"
        Me.Panel_Rebars_BotXX.Size = New System.Drawing.Size(657, 30)
        Me.Panel_Rebars_BotXX.TabIndex = 173
        '
        'TXT_RBOT_S_xx
        '
        Me.TXT_RBOT_S_xx.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_RBOT_S_xx.Location = New System.Drawing.Point(451, 7)
        Me.TXT_RBOT_S_xx.Name = "TXT_RBOT_S_xx"
        Me.TXT_RBOT_S_xx.Size = New System.Drawing.Size(48, 20)
        Me.TXT_RBOT_S_xx.TabIndex = 135
        Me.TXT_RBOT_S_xx.Text = "0"
        '
        'Label33
        '
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(386, 8)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(61, 16)
        Me.Label33.TabIndex = 134
        Me.Label33.Text = "Spacing"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX4
        '
        Me.LAB_DX4.Location = New System.Drawing.Point(501, 9)
        Me.LAB_DX4.Name = "LAB_DX4"
        Me.LAB_DX4.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX4.TabIndex = 136
        Me.LAB_DX4.Text = "in"
        '
        'TXT_CBot_XX
        '
        Me.TXT_CBot_XX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_CBot_XX.Location = New System.Drawing.Point(305, 6)
        Me.TXT_CBot_XX.Name = "TXT_CBot_XX"
        Me.TXT_CBot_XX.Size = New System.Drawing.Size(48, 20)
        Me.TXT_CBot_XX.TabIndex = 132
        Me.TXT_CBot_XX.Text = "0"
        '
        'Label35
        '
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(277, 7)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(24, 16)
        Me.Label35.TabIndex = 131
        Me.Label35.Text = "C"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX3
        '
        Me.LAB_DX3.Location = New System.Drawing.Point(355, 8)
        Me.LAB_DX3.Name = "LAB_DX3"
        Me.LAB_DX3.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX3.TabIndex = 133
        Me.LAB_DX3.Text = "in"
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(8, 5)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(95, 16)
        Me.Label37.TabIndex = 128
        Me.Label37.Text = "Bot Rebars x-x"
        '
        'Label38
        '
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(154, 6)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(57, 17)
        Me.Label38.TabIndex = 130
        Me.Label38.Text = "Bars #"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Rbot_xx
        '
        Me.CBX_Rbot_xx.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Rbot_xx.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Rbot_xx.Location = New System.Drawing.Point(211, 5)
        Me.CBX_Rbot_xx.Name = "CBX_Rbot_xx"
        Me.CBX_Rbot_xx.Size = New System.Drawing.Size(56, 21)
        Me.CBX_Rbot_xx.TabIndex = 127
        '
        'Panel_Rebars_TopXX
        '
        Me.Panel_Rebars_TopXX.Controls.Add(Me.TXT_RTOP_S_xx)
        Me.Panel_Rebars_TopXX.Controls.Add(Me.Label31)
        Me.Panel_Rebars_TopXX.Controls.Add(Me.LAB_DX2)
        Me.Panel_Rebars_TopXX.Controls.Add(Me.TXT_Ctop_XX)
        Me.Panel_Rebars_TopXX.Controls.Add(Me.Lbl_C)
        Me.Panel_Rebars_TopXX.Controls.Add(Me.LAB_DX1)
        Me.Panel_Rebars_TopXX.Controls.Add(Me.Lbl_top_rebars)
        Me.Panel_Rebars_TopXX.Controls.Add(Me.Label63)
        Me.Panel_Rebars_TopXX.Controls.Add(Me.CBX_Rtop_xx)
        Me.Panel_Rebars_TopXX.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_Rebars_TopXX.Location = New System.Drawing.Point(3, 33)
        Me.Panel_Rebars_TopXX.Name = "Panel_Rebars_TopXX"
        Me.Panel_Rebars_TopXX.Size = New System.Drawing.Size(657, 30)
        Me.Panel_Rebars_TopXX.TabIndex = 172
        '
        'TXT_RTOP_S_xx
        '
        Me.TXT_RTOP_S_xx.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_RTOP_S_xx.Location = New System.Drawing.Point(451, 7)
        Me.TXT_RTOP_S_xx.Name = "TXT_RTOP_S_xx"
        Me.TXT_RTOP_S_xx.Size = New System.Drawing.Size(48, 20)
        Me.TXT_RTOP_S_xx.TabIndex = 135
        Me.TXT_RTOP_S_xx.Text = "0"
        '
        'Label31
        '
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(386, 8)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(61, 16)
        Me.Label31.TabIndex = 134
        Me.Label31.Text = "Spacing"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX2
        '
        Me.LAB_DX2.Location = New System.Drawing.Point(501, 9)
        Me.LAB_DX2.Name = "LAB_DX2"
        Me.LAB_DX2.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX2.TabIndex = 136
        Me.LAB_DX2.Text = "in"
        '
        'TXT_Ctop_XX
        '
        Me.TXT_Ctop_XX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Ctop_XX.Location = New System.Drawing.Point(305, 6)
        Me.TXT_Ctop_XX.Name = "TXT_Ctop_XX"
        Me.TXT_Ctop_XX.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Ctop_XX.TabIndex = 132
        Me.TXT_Ctop_XX.Text = "0"
        '
        'Lbl_C
        '
        Me.Lbl_C.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_C.Location = New System.Drawing.Point(277, 7)
        Me.Lbl_C.Name = "Lbl_C"
        Me.Lbl_C.Size = New System.Drawing.Size(24, 16)
        Me.Lbl_C.TabIndex = 131
        Me.Lbl_C.Text = "C"
        Me.Lbl_C.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX1
        '
        Me.LAB_DX1.Location = New System.Drawing.Point(355, 8)
        Me.LAB_DX1.Name = "LAB_DX1"
        Me.LAB_DX1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX1.TabIndex = 133
        Me.LAB_DX1.Text = "in"
        '
        'Lbl_top_rebars
        '
        Me.Lbl_top_rebars.Location = New System.Drawing.Point(8, 5)
        Me.Lbl_top_rebars.Name = "Lbl_top_rebars"
        Me.Lbl_top_rebars.Size = New System.Drawing.Size(95, 16)
        Me.Lbl_top_rebars.TabIndex = 128
        Me.Lbl_top_rebars.Text = "Top Rebars x-x"
        '
        'Label63
        '
        Me.Label63.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label63.Location = New System.Drawing.Point(154, 6)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(57, 17)
        Me.Label63.TabIndex = 130
        Me.Label63.Text = "Bars #"
        Me.Label63.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Rtop_xx
        '
        Me.CBX_Rtop_xx.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Rtop_xx.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Rtop_xx.Location = New System.Drawing.Point(211, 5)
        Me.CBX_Rtop_xx.Name = "CBX_Rtop_xx"
        Me.CBX_Rtop_xx.Size = New System.Drawing.Size(56, 21)
        Me.CBX_Rtop_xx.TabIndex = 127
        '
        'CHK_UseSameBars
        '
        Me.CHK_UseSameBars.AutoSize = True
        Me.CHK_UseSameBars.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_UseSameBars.Location = New System.Drawing.Point(3, 16)
        Me.CHK_UseSameBars.Name = "CHK_UseSameBars"
        Me.CHK_UseSameBars.Size = New System.Drawing.Size(657, 17)
        Me.CHK_UseSameBars.TabIndex = 174
        Me.CHK_UseSameBars.Text = "Use same bars in all directions"
        Me.CHK_UseSameBars.UseVisualStyleBackColor = True
        Me.CHK_UseSameBars.Visible = False
        '
        'TabPage6
        '
        Me.TabPage6.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.TabPage6.Controls.Add(Me.DGV_R)
        Me.TabPage6.Controls.Add(Me.Panel4)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(688, 442)
        Me.TabPage6.TabIndex = 1
        Me.TabPage6.Text = "Step 5: Slab Strips (review)"
        '
        'DGV_R
        '
        Me.DGV_R.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_R.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_R_x1, Me.COL_R_y1, Me.COL_R_x2, Me.COL_R_y2, Me.COL_R_Width, Me.COR_R_PileStrip, Me.COL_R_DESCRIBE_PREF, Me.COL_Rbot, Me.COL_RtopPlaced, Me.COL_RbotPlaced, Me.COL_R_EDIT})
        Me.DGV_R.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_R.Location = New System.Drawing.Point(3, 3)
        Me.DGV_R.Name = "DGV_R"
        Me.DGV_R.Size = New System.Drawing.Size(682, 404)
        Me.DGV_R.TabIndex = 1
        '
        'COL_R_x1
        '
        Me.COL_R_x1.HeaderText = "x1"
        Me.COL_R_x1.Name = "COL_R_x1"
        Me.COL_R_x1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_R_x1.Width = 50
        '
        'COL_R_y1
        '
        Me.COL_R_y1.HeaderText = "y1"
        Me.COL_R_y1.Name = "COL_R_y1"
        Me.COL_R_y1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_R_y1.Width = 50
        '
        'COL_R_x2
        '
        Me.COL_R_x2.HeaderText = "x2"
        Me.COL_R_x2.Name = "COL_R_x2"
        Me.COL_R_x2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_R_x2.Width = 50
        '
        'COL_R_y2
        '
        Me.COL_R_y2.HeaderText = "y2"
        Me.COL_R_y2.Name = "COL_R_y2"
        Me.COL_R_y2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_R_y2.Width = 50
        '
        'COL_R_Width
        '
        Me.COL_R_Width.HeaderText = "Width"
        Me.COL_R_Width.Name = "COL_R_Width"
        Me.COL_R_Width.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_R_Width.Width = 50
        '
        'COR_R_PileStrip
        '
        Me.COR_R_PileStrip.FalseValue = "0"
        Me.COR_R_PileStrip.HeaderText = "Pile strip"
        Me.COR_R_PileStrip.IndeterminateValue = "-1"
        Me.COR_R_PileStrip.Name = "COR_R_PileStrip"
        Me.COR_R_PileStrip.TrueValue = "1"
        Me.COR_R_PileStrip.Width = 50
        '
        'COL_R_DESCRIBE_PREF
        '
        Me.COL_R_DESCRIBE_PREF.HeaderText = "Rtop.i"
        Me.COL_R_DESCRIBE_PREF.Name = "COL_R_DESCRIBE_PREF"
        Me.COL_R_DESCRIBE_PREF.ReadOnly = True
        Me.COL_R_DESCRIBE_PREF.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_R_DESCRIBE_PREF.Width = 70
        '
        'COL_Rbot
        '
        Me.COL_Rbot.HeaderText = "Rbot.i"
        Me.COL_Rbot.Name = "COL_Rbot"
        Me.COL_Rbot.ReadOnly = True
        Me.COL_Rbot.Width = 70
        '
        'COL_RtopPlaced
        '
        Me.COL_RtopPlaced.HeaderText = "R.top placed"
        Me.COL_RtopPlaced.Name = "COL_RtopPlaced"
        Me.COL_RtopPlaced.ReadOnly = True
        Me.COL_RtopPlaced.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_RtopPlaced.Width = 60
        '
        'COL_RbotPlaced
        '
        Me.COL_RbotPlaced.HeaderText = "Rbot placed"
        Me.COL_RbotPlaced.Name = "COL_RbotPlaced"
        Me.COL_RbotPlaced.ReadOnly = True
        Me.COL_RbotPlaced.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_RbotPlaced.Width = 60
        '
        'COL_R_EDIT
        '
        Me.COL_R_EDIT.HeaderText = "Edit"
        Me.COL_R_EDIT.Name = "COL_R_EDIT"
        Me.COL_R_EDIT.Width = 40
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.BTN_REGEN_PLACED_R)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(3, 407)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(682, 32)
        Me.Panel4.TabIndex = 0
        '
        'BTN_REGEN_PLACED_R
        '
        Me.BTN_REGEN_PLACED_R.Dock = System.Windows.Forms.DockStyle.Left
        CType(Me.BTN_REGEN_PLACED_R, Elegant.Ui.Control).Id = "b8e8498f-6d07-4cb2-85f0-edd72a9eebe0"
        Me.BTN_REGEN_PLACED_R.Location = New System.Drawing.Point(0, 0)
        Me.BTN_REGEN_PLACED_R.Name = "BTN_REGEN_PLACED_R"
        Me.BTN_REGEN_PLACED_R.Size = New System.Drawing.Size(209, 32)
        Me.BTN_REGEN_PLACED_R.TabIndex = 41
        Me.BTN_REGEN_PLACED_R.Text = "Step 6: Regenerate placed reinforcements"
        Me.BTN_REGEN_PLACED_R.WordWrap = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTN_REGEN_REINF)
        Me.Panel3.Controls.Add(Me.BTN_RegenDefaultR)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(3, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(677, 39)
        Me.Panel3.TabIndex = 42
        '
        'BTN_REGEN_REINF
        '
        Me.BTN_REGEN_REINF.Dock = System.Windows.Forms.DockStyle.Left
        CType(Me.BTN_REGEN_REINF, Elegant.Ui.Control).Id = "8ad07f7b-df0c-4512-883e-a833d9d76217"
        Me.BTN_REGEN_REINF.Location = New System.Drawing.Point(108, 0)
        Me.BTN_REGEN_REINF.Name = "BTN_REGEN_REINF"
        Me.BTN_REGEN_REINF.Size = New System.Drawing.Size(108, 39)
        Me.BTN_REGEN_REINF.TabIndex = 40
        Me.BTN_REGEN_REINF.Text = "Step 2: Regenerate reinforcement strips"
        Me.BTN_REGEN_REINF.WordWrap = True
        '
        'BTN_RegenDefaultR
        '
        Me.BTN_RegenDefaultR.Dock = System.Windows.Forms.DockStyle.Left
        CType(Me.BTN_RegenDefaultR, Elegant.Ui.Control).Id = "b60f8546-02d3-45f8-9645-9f7cf9082363"
        Me.BTN_RegenDefaultR.Location = New System.Drawing.Point(0, 0)
        Me.BTN_RegenDefaultR.Name = "BTN_RegenDefaultR"
        Me.BTN_RegenDefaultR.Size = New System.Drawing.Size(108, 39)
        Me.BTN_RegenDefaultR.TabIndex = 41
        Me.BTN_RegenDefaultR.Text = "Step 1: Regenerate default reinforcement"
        Me.BTN_RegenDefaultR.WordWrap = True
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.BTNCancel)
        Me.Panel7.Controls.Add(Me.BTNOk)
        Me.Panel7.Controls.Add(Me.GroupBox2)
        Me.Panel7.Controls.Add(Me.GroupBox1)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(0, 563)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(701, 72)
        Me.Panel7.TabIndex = 41
        '
        'BTN_ROUND_COORD
        '
        CType(Me.BTN_ROUND_COORD, Elegant.Ui.Control).Id = "45f57d4b-3bb3-434e-aa8b-879f1791d57a"
        Me.BTN_ROUND_COORD.Location = New System.Drawing.Point(284, 48)
        Me.BTN_ROUND_COORD.Name = "BTN_ROUND_COORD"
        Me.BTN_ROUND_COORD.Size = New System.Drawing.Size(155, 30)
        Me.BTN_ROUND_COORD.TabIndex = 47
        Me.BTN_ROUND_COORD.Text = "Round all coordinates"
        Me.BTN_ROUND_COORD.WordWrap = True
        '
        'FRM_Footing
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(701, 635)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel7)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Footing"
        Me.ShowInTaskbar = False
        Me.Text = "Pile Cap-Pile Raft Options "
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPageLateral.ResumeLayout(False)
        CType(Me.DGV_LAT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_slabsprings.ResumeLayout(False)
        CType(Me.DGV_slabsprings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        CType(Me.DGV_LinearLoads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.TAB_AreaLoads.ResumeLayout(False)
        CType(Me.DGV_AreaLoads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.TabPage_Loads.ResumeLayout(False)
        CType(Me.DGV_LoadGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxLD.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.GRB_ElasticityEq.ResumeLayout(False)
        Me.TAB_Piles.ResumeLayout(False)
        CType(Me.DGV_PILES, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_PILE_OPTS.ResumeLayout(False)
        Me.GRB_PILE_OPTS.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GRB_SIDE_WALLS.ResumeLayout(False)
        Me.GRB_SIDE_WALLS.PerformLayout()
        Me.PAN_STEEL.ResumeLayout(False)
        Me.PAN_CONC.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GRB_Dims.ResumeLayout(False)
        Me.PAN_DIM_USER.ResumeLayout(False)
        Me.PAN_DIM_CHAMFER.ResumeLayout(False)
        Me.PAN_DIM_CHAMFER.PerformLayout()
        Me.PAN_DIM_RAD.ResumeLayout(False)
        Me.PAN_DIM_RAD.PerformLayout()
        Me.PAN_DIM_RECT.ResumeLayout(False)
        Me.PAN_DIM_RECT.PerformLayout()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_LAT_FORCE.ResumeLayout(False)
        Me.PAN_LAT_FORCE.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TBC_REINF.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.GRB_BARS.ResumeLayout(False)
        Me.GRB_BARS.PerformLayout()
        Me.PAN_UserPileStripSize.ResumeLayout(False)
        Me.PAN_UserPileStripSize.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel_Rebars_BotXX.ResumeLayout(False)
        Me.Panel_Rebars_BotXX.PerformLayout()
        Me.Panel_Rebars_TopXX.ResumeLayout(False)
        Me.Panel_Rebars_TopXX.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        CType(Me.DGV_R, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
