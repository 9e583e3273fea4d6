Partial Class FRM_HelicalWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_HelicalWizard))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.TAB_WIZ = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.PAN_AUTO_DEPTH = New System.Windows.Forms.Panel()
        Me.LAB_L2 = New Elegant.Ui.Label()
        Me.Label4 = New Elegant.Ui.Label()
        Me.LAB_L3 = New Elegant.Ui.Label()
        Me.TXT_MaxDepth = New Elegant.Ui.NumericUpDown()
        Me.Label3 = New Elegant.Ui.Label()
        Me.TXT_DepthStep = New Elegant.Ui.NumericUpDown()
        Me.PAN_LFIX = New System.Windows.Forms.Panel()
        Me.TXT_Lfix = New System.Windows.Forms.TextBox()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.RB_ANALYSIS_DEPTH_USER = New System.Windows.Forms.RadioButton()
        Me.RB_ANALYSIS_DEPTH_AUTO = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelHelixLogo = New System.Windows.Forms.Panel()
        Me.Panel_DaldaDexlogo = New System.Windows.Forms.Panel()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.grpProjectInfo = New System.Windows.Forms.GroupBox()
        Me.TXT_ProjectDescription = New System.Windows.Forms.TextBox()
        Me.lblAdditionalDescription = New Elegant.Ui.Label()
        Me.TXT_Engineer = New Elegant.Ui.TextBox()
        Me.TXT_FileNumber = New Elegant.Ui.TextBox()
        Me.TXT_ProjectName = New Elegant.Ui.TextBox()
        Me.lblPreparedBy = New Elegant.Ui.Label()
        Me.lblFileNumber = New Elegant.Ui.Label()
        Me.lblName = New Elegant.Ui.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TBC_PileTypes = New System.Windows.Forms.TabControl()
        Me.TAB_PT_HELICAL = New System.Windows.Forms.TabPage()
        Me.PAN_GROUT = New System.Windows.Forms.Panel()
        Me.TXT_Dgrout = New System.Windows.Forms.TextBox()
        Me.LAB_D1 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.RB_TYPE_SQUARE_SHAFT = New System.Windows.Forms.RadioButton()
        Me.PAN_EXT2 = New System.Windows.Forms.Panel()
        Me.TXT_PIPE_Lext = New System.Windows.Forms.TextBox()
        Me.LAB_L8 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PAN_EXT1 = New System.Windows.Forms.Panel()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.TXT_EXT_Tp = New System.Windows.Forms.TextBox()
        Me.LAB_D3 = New System.Windows.Forms.Label()
        Me.TXT_EXT_Dp = New System.Windows.Forms.TextBox()
        Me.LAB_D2 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.RB_PIPE_GROUTED = New System.Windows.Forms.RadioButton()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PAN_LBOT = New System.Windows.Forms.Panel()
        Me.TXT_Lbot = New System.Windows.Forms.TextBox()
        Me.LAB_L5 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.RB_TYPE_PIPE = New System.Windows.Forms.RadioButton()
        Me.RB_SQUARE_GROUTED = New System.Windows.Forms.RadioButton()
        Me.RB_PIPE_SQUARE_GROUTED = New System.Windows.Forms.RadioButton()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.TAB_PT_NONHELICAL = New System.Windows.Forms.TabPage()
        Me.CHK_FILL_PIPE = New System.Windows.Forms.CheckBox()
        Me.CHK_IsDrilledInDisp = New System.Windows.Forms.CheckBox()
        Me.RB_PT_DRIVEN_TIMBER = New System.Windows.Forms.RadioButton()
        Me.PictureBox16 = New System.Windows.Forms.PictureBox()
        Me.RB_PT_DRIVEN_RC = New System.Windows.Forms.RadioButton()
        Me.RB_PT_DRIVEN_TAPERED = New System.Windows.Forms.RadioButton()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.CHK_TipIsPlugged = New System.Windows.Forms.CheckBox()
        Me.CHK_IsCFA = New System.Windows.Forms.CheckBox()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.PAN_BELLED = New System.Windows.Forms.Panel()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.TXT_H = New System.Windows.Forms.TextBox()
        Me.LAB_L13 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.TXT_Db = New System.Windows.Forms.TextBox()
        Me.LAB_L14 = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.TXT_Ho = New System.Windows.Forms.TextBox()
        Me.LAB_L12 = New System.Windows.Forms.Label()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.PAN_TAPERED = New System.Windows.Forms.Panel()
        Me.PAN_CONC_TAP = New System.Windows.Forms.Panel()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.LAB_Fy5 = New System.Windows.Forms.Label()
        Me.CBX_Fc2 = New System.Windows.Forms.ComboBox()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.TXT_Dtap = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.LAB_L11 = New System.Windows.Forms.Label()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Dtip = New System.Windows.Forms.TextBox()
        Me.LAB_DX25 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.PAN_TIMBER_PILE = New System.Windows.Forms.Panel()
        Me.CBX_TimberMat = New System.Windows.Forms.ComboBox()
        Me.TXT_TimberD = New System.Windows.Forms.TextBox()
        Me.LAB_DX26 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Panel_Rebars_Top = New System.Windows.Forms.Panel()
        Me.Panel_Clearance = New System.Windows.Forms.Panel()
        Me.TXT_C = New System.Windows.Forms.TextBox()
        Me.Lbl_C = New System.Windows.Forms.Label()
        Me.LAB_DX4 = New System.Windows.Forms.Label()
        Me.CBX_FyREB = New System.Windows.Forms.ComboBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.LAB_Fy4 = New System.Windows.Forms.Label()
        Me.Lbl_top_rebars = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Panel_Long_Reinf_Properties = New System.Windows.Forms.Panel()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.TXT_NRtop = New System.Windows.Forms.TextBox()
        Me.CBX_Rtop = New System.Windows.Forms.ComboBox()
        Me.PAN_STEEL_BM = New System.Windows.Forms.Panel()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.CBX_STEEL_H_SEC = New System.Windows.Forms.ComboBox()
        Me.CBX_STEEL_H_Fy = New System.Windows.Forms.ComboBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.LAB_Fy3 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.PAN_Casing = New System.Windows.Forms.Panel()
        Me.LAB_DIP_PILE = New System.Windows.Forms.Label()
        Me.BTN_ImportDuctilePipe1 = New Elegant.Ui.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.CBX_PipeSections = New System.Windows.Forms.ComboBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.CBX_FyCasing = New System.Windows.Forms.ComboBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.LAB_Fy1 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.TXT_Tcasing = New System.Windows.Forms.TextBox()
        Me.LAB_DX6 = New System.Windows.Forms.Label()
        Me.TXT_Dcasing = New System.Windows.Forms.TextBox()
        Me.LAB_DX5 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.PAN_Lcasing = New System.Windows.Forms.Panel()
        Me.TXT_Lcasing = New System.Windows.Forms.TextBox()
        Me.LAB_L21 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.PAN_Conc = New System.Windows.Forms.Panel()
        Me.PAN_Lbond = New System.Windows.Forms.Panel()
        Me.TXT_Lfix2 = New System.Windows.Forms.TextBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.LAB_L9 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.CBX_Fc = New System.Windows.Forms.ComboBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.LAB_Fy2 = New System.Windows.Forms.Label()
        Me.TXT_D = New System.Windows.Forms.TextBox()
        Me.LAB_DX10 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.RB_PT_CAISSON_RC = New System.Windows.Forms.RadioButton()
        Me.RB_PT_CAISSON_H = New System.Windows.Forms.RadioButton()
        Me.RB_PT_MICROPILE = New System.Windows.Forms.RadioButton()
        Me.RB_PT_DRILL_BELLED = New System.Windows.Forms.RadioButton()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.RB_PT_DRILL_RC = New System.Windows.Forms.RadioButton()
        Me.RB_PT_DRILL_PIPE = New System.Windows.Forms.RadioButton()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.RB_PT_DRIVEN_PIPE = New System.Windows.Forms.RadioButton()
        Me.RB_PT_DRIVEN_H = New System.Windows.Forms.RadioButton()
        Me.PictureBox14 = New System.Windows.Forms.PictureBox()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.PictureBox11 = New System.Windows.Forms.PictureBox()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.RB_TYPE_COMMON = New System.Windows.Forms.RadioButton()
        Me.RB_Type_HelicalPile = New System.Windows.Forms.RadioButton()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.PBX = New System.Windows.Forms.PictureBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.PAN_MAX_SHAFT_R = New System.Windows.Forms.Panel()
        Me.LAB_F3 = New System.Windows.Forms.Label()
        Me.TXT_Fcap = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.BTN_SEC_Edit = New Elegant.Ui.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.CHK_LAT_PY = New System.Windows.Forms.CheckBox()
        Me.CHK_FixedHead = New System.Windows.Forms.CheckBox()
        Me.TXT_Flateral = New System.Windows.Forms.TextBox()
        Me.LAB_F5 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.TXT_Ftension = New System.Windows.Forms.TextBox()
        Me.LAB_F2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_Fcompression = New System.Windows.Forms.TextBox()
        Me.LAB_F1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CBX_PILE_SECTION = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BTN_Ideal = New Elegant.Ui.Button()
        Me.BTN_CHANCE = New Elegant.Ui.Button()
        Me.BTN_RamJack = New Elegant.Ui.Button()
        Me.BTN_Magnum = New Elegant.Ui.Button()
        Me.BTN_DataBase = New Elegant.Ui.Button()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.CBX_DCP = New Elegant.Ui.ComboBox()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.BTN_EDIT_DCP = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label75 = New Elegant.Ui.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.CBX_CPT_TipMethod = New Elegant.Ui.ComboBox()
        Me.Panel18 = New Elegant.Ui.Panel()
        Me.TXT_CPT_fs_PercentToUpper = New Elegant.Ui.TextBox()
        Me.CBX_CPT_SideMethod = New Elegant.Ui.ComboBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.CBX_CPTs = New Elegant.Ui.ComboBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.BTN_CPT = New Elegant.Ui.Button()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.TXT_WATER_DEPTH = New System.Windows.Forms.TextBox()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.CBX_Borings = New Elegant.Ui.ComboBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.CBX_SPTS = New Elegant.Ui.ComboBox()
        Me.PAN_TXcone = New System.Windows.Forms.Panel()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.CBX_TXCONE = New Elegant.Ui.ComboBox()
        Me.CHK_SPT_ESTIMATES = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.BTN_SPT = New Elegant.Ui.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.BTN_BORINGS = New Elegant.Ui.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BTN_EDIT_SOIL_TYPES = New Elegant.Ui.Button()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.CHK_ExamineCorrosion = New System.Windows.Forms.CheckBox()
        Me.GRB_DESIGN_LIFE = New System.Windows.Forms.GroupBox()
        Me.PAN_COR = New System.Windows.Forms.Panel()
        Me.GRB_Galvanize = New System.Windows.Forms.GroupBox()
        Me.LAB_PROT1 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TXT_Tprotect = New System.Windows.Forms.TextBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.CBX_ProtectType = New System.Windows.Forms.ComboBox()
        Me.CHK_IncludeCorrosion = New Elegant.Ui.CheckBox()
        Me.GRB_DesignTime = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.CBX_CORMETHOD = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TXT_TimeDes = New System.Windows.Forms.TextBox()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.GRB_Unbraced = New System.Windows.Forms.GroupBox()
        Me.PAN_Unbraced = New System.Windows.Forms.Panel()
        Me.BTN_ToolLuV = New Elegant.Ui.Button()
        Me.LAB_L7 = New System.Windows.Forms.Label()
        Me.TXT_LuV = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.LAB_L6 = New System.Windows.Forms.Label()
        Me.CHK_UserUnbraced = New System.Windows.Forms.CheckBox()
        Me.TXT_LFREE = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.CBX_PileSTRmethod = New Elegant.Ui.ComboBox()
        Me.PanelSTR_FS = New System.Windows.Forms.Panel()
        Me.TXT_FS_STR = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.CBX_CODE = New System.Windows.Forms.ComboBox()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.PAN_GEO_FS = New System.Windows.Forms.Panel()
        Me.TXT_FS_SHAFT = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TXT_FS_BEARING = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.CBX_RiskBased = New System.Windows.Forms.ComboBox()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.CBX_Creductions = New System.Windows.Forms.ComboBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.CHK_IncludeShaftResistance = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.CBX_CylinderMethod = New System.Windows.Forms.ComboBox()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Panel_LimQtensSVE = New System.Windows.Forms.Panel()
        Me.Label62T = New System.Windows.Forms.Label()
        Me.TXT_MaxPercentQultT = New System.Windows.Forms.TextBox()
        Me.CHK_LimitTensionSVE = New System.Windows.Forms.CheckBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.BTN_DistrurbFactors = New Elegant.Ui.Button()
        Me.CHK_ConsiderDisturbanceEffects = New System.Windows.Forms.CheckBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.CBX_BearingCapEquation = New System.Windows.Forms.ComboBox()
        Me.CBX_Formulation = New System.Windows.Forms.ComboBox()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.GRB_Criteria = New System.Windows.Forms.GroupBox()
        Me.CBX_AcceptanceCriteria = New System.Windows.Forms.ComboBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.CHK_ESTIMATE_PY = New System.Windows.Forms.CheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.PAN_Torque = New System.Windows.Forms.Panel()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Button4 = New Elegant.Ui.Button()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.CBX_TorqueProfile = New Elegant.Ui.ComboBox()
        Me.CHK_Torque = New System.Windows.Forms.CheckBox()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btnCalcSelected = New Elegant.Ui.Button()
        Me.btnCalcAll = New Elegant.Ui.Button()
        Me.CHK_Calculate = New System.Windows.Forms.CheckBox()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.CNTM_LuV = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.VerySoftSoilLu20FtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SoftSoilLu15FtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MediumSoilLuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VeryStiffSoilLu5FtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NYCUtiltiesLu10FtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GRB_PileAI = New System.Windows.Forms.GroupBox()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.BTN_MAP = New Elegant.Ui.Button()
        Me.TXT_City = New Elegant.Ui.TextBox()
        Me.Label2CT = New Elegant.Ui.Label()
        Me.TXT_State = New Elegant.Ui.TextBox()
        Me.Label2ss = New Elegant.Ui.Label()
        Me.TXT_Address = New Elegant.Ui.TextBox()
        Me.Label81 = New Elegant.Ui.Label()
        Me.TXT_Country = New Elegant.Ui.TextBox()
        Me.Label1C = New Elegant.Ui.Label()
        Me.Panel1.SuspendLayout()
        Me.TAB_WIZ.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PAN_AUTO_DEPTH.SuspendLayout()
        CType(Me.TXT_MaxDepth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TXT_DepthStep, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_LFIX.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.grpProjectInfo.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TBC_PileTypes.SuspendLayout()
        Me.TAB_PT_HELICAL.SuspendLayout()
        Me.PAN_GROUT.SuspendLayout()
        Me.PAN_EXT2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_EXT1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_LBOT.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TAB_PT_NONHELICAL.SuspendLayout()
        CType(Me.PictureBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox17.SuspendLayout()
        Me.PAN_BELLED.SuspendLayout()
        Me.PAN_TAPERED.SuspendLayout()
        Me.PAN_CONC_TAP.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.PAN_TIMBER_PILE.SuspendLayout()
        Me.Panel_Rebars_Top.SuspendLayout()
        Me.Panel_Clearance.SuspendLayout()
        Me.Panel_Long_Reinf_Properties.SuspendLayout()
        Me.PAN_STEEL_BM.SuspendLayout()
        Me.PAN_Casing.SuspendLayout()
        Me.PAN_Lcasing.SuspendLayout()
        Me.PAN_Conc.SuspendLayout()
        Me.PAN_Lbond.SuspendLayout()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox16.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.PBX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.PAN_MAX_SHAFT_R.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PAN_TXcone.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GRB_DESIGN_LIFE.SuspendLayout()
        Me.PAN_COR.SuspendLayout()
        Me.GRB_Galvanize.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GRB_DesignTime.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GRB_Unbraced.SuspendLayout()
        Me.PAN_Unbraced.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.PanelSTR_FS.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.PAN_GEO_FS.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.Panel_LimQtensSVE.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.GRB_Criteria.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.PAN_Torque.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.CNTM_LuV.SuspendLayout()
        Me.GRB_PileAI.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 542)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(871, 29)
        Me.Panel1.TabIndex = 56
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "c4b6475b-14b8-432b-8091-9bdd3b5fb2d2"
        Me.BTNCancel.Location = New System.Drawing.Point(692, 3)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 23)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Previous"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "9e414ba4-3cef-409f-bede-5ed93feef568"
        Me.BTNOk.Location = New System.Drawing.Point(776, 3)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 23)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "Next"
        '
        'TAB_WIZ
        '
        Me.TAB_WIZ.Controls.Add(Me.TabPage1)
        Me.TAB_WIZ.Controls.Add(Me.TabPage11)
        Me.TAB_WIZ.Controls.Add(Me.TabPage2)
        Me.TAB_WIZ.Controls.Add(Me.TabPage3)
        Me.TAB_WIZ.Controls.Add(Me.TabPage4)
        Me.TAB_WIZ.Controls.Add(Me.TabPage5)
        Me.TAB_WIZ.Controls.Add(Me.TabPage6)
        Me.TAB_WIZ.Controls.Add(Me.TabPage9)
        Me.TAB_WIZ.Controls.Add(Me.TabPage7)
        Me.TAB_WIZ.Controls.Add(Me.TabPage8)
        Me.TAB_WIZ.Controls.Add(Me.TabPage10)
        Me.TAB_WIZ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TAB_WIZ.Location = New System.Drawing.Point(0, 0)
        Me.TAB_WIZ.Name = "TAB_WIZ"
        Me.TAB_WIZ.SelectedIndex = 0
        Me.TAB_WIZ.Size = New System.Drawing.Size(871, 542)
        Me.TAB_WIZ.TabIndex = 57
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.PanelHelixLogo)
        Me.TabPage1.Controls.Add(Me.Panel_DaldaDexlogo)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(863, 516)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "A. Pile Length"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label35)
        Me.GroupBox1.Controls.Add(Me.PAN_AUTO_DEPTH)
        Me.GroupBox1.Controls.Add(Me.PAN_LFIX)
        Me.GroupBox1.Controls.Add(Me.RB_ANALYSIS_DEPTH_USER)
        Me.GroupBox1.Controls.Add(Me.RB_ANALYSIS_DEPTH_AUTO)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(3, 316)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(857, 197)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "How would you like to run the analysis?"
        '
        'Label35
        '
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(99, 53)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(446, 35)
        Me.Label35.TabIndex = 31
        Me.Label35.Text = "The software will determine the required pile length based on the design compressi" &
    "on and tension loads."
        '
        'PAN_AUTO_DEPTH
        '
        Me.PAN_AUTO_DEPTH.Controls.Add(Me.LAB_L2)
        Me.PAN_AUTO_DEPTH.Controls.Add(Me.Label4)
        Me.PAN_AUTO_DEPTH.Controls.Add(Me.LAB_L3)
        Me.PAN_AUTO_DEPTH.Controls.Add(Me.TXT_MaxDepth)
        Me.PAN_AUTO_DEPTH.Controls.Add(Me.Label3)
        Me.PAN_AUTO_DEPTH.Controls.Add(Me.TXT_DepthStep)
        Me.PAN_AUTO_DEPTH.Location = New System.Drawing.Point(94, 91)
        Me.PAN_AUTO_DEPTH.Name = "PAN_AUTO_DEPTH"
        Me.PAN_AUTO_DEPTH.Size = New System.Drawing.Size(452, 77)
        Me.PAN_AUTO_DEPTH.TabIndex = 30
        '
        'LAB_L2
        '
        Me.LAB_L2.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LAB_L2.Location = New System.Drawing.Point(256, 38)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(22, 23)
        Me.LAB_L2.TabIndex = 9
        Me.LAB_L2.Text = "ft"
        Me.LAB_L2.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(107, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(61, 23)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Max. Depth"
        Me.Label4.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L3
        '
        Me.LAB_L3.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.LAB_L3.Location = New System.Drawing.Point(256, 8)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(21, 23)
        Me.LAB_L3.TabIndex = 8
        Me.LAB_L3.Text = "ft"
        Me.LAB_L3.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_MaxDepth
        '
        Me.TXT_MaxDepth.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_MaxDepth.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.TXT_MaxDepth.DecimalPlaces = 2
        Me.TXT_MaxDepth.Id = "bd2eaca8-325f-481b-8ba3-448600ebeeba"
        Me.TXT_MaxDepth.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.TXT_MaxDepth.Location = New System.Drawing.Point(171, 9)
        Me.TXT_MaxDepth.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.TXT_MaxDepth.Minimum = New Decimal(New Integer() {3, 0, 0, 65536})
        Me.TXT_MaxDepth.Name = "TXT_MaxDepth"
        Me.TXT_MaxDepth.ScreenTip.Caption = "Left Surface Elevation"
        Me.TXT_MaxDepth.ScreenTip.Text = "Change the elevation for the left surface."
        Me.TXT_MaxDepth.Size = New System.Drawing.Size(84, 24)
        Me.TXT_MaxDepth.TabIndex = 0
        Me.TXT_MaxDepth.TextEditorWidth = 61
        Me.TXT_MaxDepth.Value = New Decimal(New Integer() {3, 0, 0, 65536})
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(107, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 23)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Step"
        Me.Label3.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DepthStep
        '
        Me.TXT_DepthStep.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_DepthStep.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.TXT_DepthStep.DecimalPlaces = 2
        Me.TXT_DepthStep.Id = "1cacd0b9-2b56-4c24-82b4-312ff23e0aa8"
        Me.TXT_DepthStep.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.TXT_DepthStep.Location = New System.Drawing.Point(171, 39)
        Me.TXT_DepthStep.Maximum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.TXT_DepthStep.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.TXT_DepthStep.Name = "TXT_DepthStep"
        Me.TXT_DepthStep.ScreenTip.Caption = "Left Side Water Elevation"
        Me.TXT_DepthStep.ScreenTip.Text = "Change water elevation at the left side. "
        Me.TXT_DepthStep.Size = New System.Drawing.Size(84, 24)
        Me.TXT_DepthStep.TabIndex = 0
        Me.TXT_DepthStep.TextEditorWidth = 61
        Me.TXT_DepthStep.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'PAN_LFIX
        '
        Me.PAN_LFIX.Controls.Add(Me.TXT_Lfix)
        Me.PAN_LFIX.Controls.Add(Me.LAB_L1)
        Me.PAN_LFIX.Controls.Add(Me.Label5)
        Me.PAN_LFIX.Location = New System.Drawing.Point(139, 211)
        Me.PAN_LFIX.Name = "PAN_LFIX"
        Me.PAN_LFIX.Size = New System.Drawing.Size(269, 48)
        Me.PAN_LFIX.TabIndex = 28
        Me.PAN_LFIX.Visible = False
        '
        'TXT_Lfix
        '
        Me.TXT_Lfix.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Lfix.Location = New System.Drawing.Point(126, 14)
        Me.TXT_Lfix.Name = "TXT_Lfix"
        Me.TXT_Lfix.Size = New System.Drawing.Size(69, 22)
        Me.TXT_Lfix.TabIndex = 25
        Me.TXT_Lfix.Text = "20"
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(196, 16)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(47, 15)
        Me.LAB_L1.TabIndex = 27
        Me.LAB_L1.Text = "% Lfix"
        Me.LAB_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 12)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(123, 25)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Pile length"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RB_ANALYSIS_DEPTH_USER
        '
        Me.RB_ANALYSIS_DEPTH_USER.AutoSize = True
        Me.RB_ANALYSIS_DEPTH_USER.Location = New System.Drawing.Point(94, 185)
        Me.RB_ANALYSIS_DEPTH_USER.Name = "RB_ANALYSIS_DEPTH_USER"
        Me.RB_ANALYSIS_DEPTH_USER.Size = New System.Drawing.Size(301, 20)
        Me.RB_ANALYSIS_DEPTH_USER.TabIndex = 1
        Me.RB_ANALYSIS_DEPTH_USER.Text = "ANALYSIS: I know what the pile length is"
        Me.RB_ANALYSIS_DEPTH_USER.UseVisualStyleBackColor = True
        '
        'RB_ANALYSIS_DEPTH_AUTO
        '
        Me.RB_ANALYSIS_DEPTH_AUTO.AutoSize = True
        Me.RB_ANALYSIS_DEPTH_AUTO.Checked = True
        Me.RB_ANALYSIS_DEPTH_AUTO.Location = New System.Drawing.Point(94, 31)
        Me.RB_ANALYSIS_DEPTH_AUTO.Name = "RB_ANALYSIS_DEPTH_AUTO"
        Me.RB_ANALYSIS_DEPTH_AUTO.Size = New System.Drawing.Size(472, 20)
        Me.RB_ANALYSIS_DEPTH_AUTO.TabIndex = 0
        Me.RB_ANALYSIS_DEPTH_AUTO.TabStop = True
        Me.RB_ANALYSIS_DEPTH_AUTO.Text = "DESIGN: I would like to have the software optimize the pile length"
        Me.RB_ANALYSIS_DEPTH_AUTO.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 268)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(857, 48)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Welcome to the Wizard. The Wizard will guide you towards creating a basic analysis" &
    " model for a pile. Please keep in mind that all previous settings will be changed" &
    "." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'PanelHelixLogo
        '
        Me.PanelHelixLogo.BackgroundImage = CType(resources.GetObject("PanelHelixLogo.BackgroundImage"), System.Drawing.Image)
        Me.PanelHelixLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PanelHelixLogo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelHelixLogo.Location = New System.Drawing.Point(3, 199)
        Me.PanelHelixLogo.Name = "PanelHelixLogo"
        Me.PanelHelixLogo.Size = New System.Drawing.Size(857, 69)
        Me.PanelHelixLogo.TabIndex = 0
        '
        'Panel_DaldaDexlogo
        '
        Me.Panel_DaldaDexlogo.BackgroundImage = CType(resources.GetObject("Panel_DaldaDexlogo.BackgroundImage"), System.Drawing.Image)
        Me.Panel_DaldaDexlogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel_DaldaDexlogo.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_DaldaDexlogo.Location = New System.Drawing.Point(3, 3)
        Me.Panel_DaldaDexlogo.Name = "Panel_DaldaDexlogo"
        Me.Panel_DaldaDexlogo.Size = New System.Drawing.Size(857, 196)
        Me.Panel_DaldaDexlogo.TabIndex = 3
        Me.Panel_DaldaDexlogo.Visible = False
        '
        'TabPage11
        '
        Me.TabPage11.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage11.Controls.Add(Me.GRB_PileAI)
        Me.TabPage11.Controls.Add(Me.grpProjectInfo)
        Me.TabPage11.Location = New System.Drawing.Point(4, 22)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Size = New System.Drawing.Size(863, 516)
        Me.TabPage11.TabIndex = 10
        Me.TabPage11.Text = "B. Project"
        '
        'grpProjectInfo
        '
        Me.grpProjectInfo.Controls.Add(Me.TXT_ProjectDescription)
        Me.grpProjectInfo.Controls.Add(Me.lblAdditionalDescription)
        Me.grpProjectInfo.Controls.Add(Me.TXT_Engineer)
        Me.grpProjectInfo.Controls.Add(Me.TXT_FileNumber)
        Me.grpProjectInfo.Controls.Add(Me.TXT_ProjectName)
        Me.grpProjectInfo.Controls.Add(Me.lblPreparedBy)
        Me.grpProjectInfo.Controls.Add(Me.lblFileNumber)
        Me.grpProjectInfo.Controls.Add(Me.lblName)
        Me.grpProjectInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpProjectInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpProjectInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.grpProjectInfo.Location = New System.Drawing.Point(0, 0)
        Me.grpProjectInfo.Name = "grpProjectInfo"
        Me.grpProjectInfo.Size = New System.Drawing.Size(863, 213)
        Me.grpProjectInfo.TabIndex = 23
        Me.grpProjectInfo.TabStop = False
        Me.grpProjectInfo.Text = "ProjectInformation"
        '
        'TXT_ProjectDescription
        '
        Me.TXT_ProjectDescription.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.TXT_ProjectDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_ProjectDescription.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.TXT_ProjectDescription.Location = New System.Drawing.Point(145, 122)
        Me.TXT_ProjectDescription.Multiline = True
        Me.TXT_ProjectDescription.Name = "TXT_ProjectDescription"
        Me.TXT_ProjectDescription.Size = New System.Drawing.Size(554, 80)
        Me.TXT_ProjectDescription.TabIndex = 8
        '
        'lblAdditionalDescription
        '
        Me.lblAdditionalDescription.Location = New System.Drawing.Point(145, 106)
        Me.lblAdditionalDescription.Name = "lblAdditionalDescription"
        Me.lblAdditionalDescription.Size = New System.Drawing.Size(131, 16)
        Me.lblAdditionalDescription.TabIndex = 6
        Me.lblAdditionalDescription.Text = "Additional Description"
        '
        'TXT_Engineer
        '
        Me.TXT_Engineer.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Engineer.Id = "7f221f11-e616-43c3-93e6-a0fdac08f887"
        Me.TXT_Engineer.Location = New System.Drawing.Point(145, 73)
        Me.TXT_Engineer.Name = "TXT_Engineer"
        Me.TXT_Engineer.Size = New System.Drawing.Size(298, 24)
        Me.TXT_Engineer.TabIndex = 5
        Me.TXT_Engineer.Text = "Engineer"
        Me.TXT_Engineer.TextEditorWidth = 292
        '
        'TXT_FileNumber
        '
        Me.TXT_FileNumber.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_FileNumber.Id = "be029aca-d415-48c1-b8e2-21684946da7c"
        Me.TXT_FileNumber.Location = New System.Drawing.Point(145, 37)
        Me.TXT_FileNumber.Name = "TXT_FileNumber"
        Me.TXT_FileNumber.Size = New System.Drawing.Size(298, 24)
        Me.TXT_FileNumber.TabIndex = 4
        Me.TXT_FileNumber.Text = "10000"
        Me.TXT_FileNumber.TextEditorWidth = 292
        '
        'TXT_ProjectName
        '
        Me.TXT_ProjectName.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_ProjectName.Id = "3896f6a2-a0a7-431b-8e59-608ffad4083b"
        Me.TXT_ProjectName.Location = New System.Drawing.Point(145, 15)
        Me.TXT_ProjectName.Name = "TXT_ProjectName"
        Me.TXT_ProjectName.Size = New System.Drawing.Size(298, 24)
        Me.TXT_ProjectName.TabIndex = 3
        Me.TXT_ProjectName.Text = "My Project"
        Me.TXT_ProjectName.TextEditorWidth = 292
        '
        'lblPreparedBy
        '
        Me.lblPreparedBy.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreparedBy.Location = New System.Drawing.Point(6, 76)
        Me.lblPreparedBy.Name = "lblPreparedBy"
        Me.lblPreparedBy.Size = New System.Drawing.Size(137, 16)
        Me.lblPreparedBy.TabIndex = 2
        Me.lblPreparedBy.Text = "Prepared By"
        Me.lblPreparedBy.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFileNumber
        '
        Me.lblFileNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFileNumber.Location = New System.Drawing.Point(7, 42)
        Me.lblFileNumber.Name = "lblFileNumber"
        Me.lblFileNumber.Size = New System.Drawing.Size(137, 16)
        Me.lblFileNumber.TabIndex = 1
        Me.lblFileNumber.Text = "File Number"
        Me.lblFileNumber.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(7, 20)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(137, 16)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Project Name"
        Me.lblName.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.TBC_PileTypes)
        Me.TabPage2.Controls.Add(Me.GroupBox16)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(863, 516)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "C. Pile type"
        '
        'TBC_PileTypes
        '
        Me.TBC_PileTypes.Controls.Add(Me.TAB_PT_HELICAL)
        Me.TBC_PileTypes.Controls.Add(Me.TAB_PT_NONHELICAL)
        Me.TBC_PileTypes.Dock = System.Windows.Forms.DockStyle.Top
        Me.TBC_PileTypes.Location = New System.Drawing.Point(3, 48)
        Me.TBC_PileTypes.Name = "TBC_PileTypes"
        Me.TBC_PileTypes.SelectedIndex = 0
        Me.TBC_PileTypes.Size = New System.Drawing.Size(857, 462)
        Me.TBC_PileTypes.TabIndex = 41
        '
        'TAB_PT_HELICAL
        '
        Me.TAB_PT_HELICAL.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_PT_HELICAL.Controls.Add(Me.PAN_GROUT)
        Me.TAB_PT_HELICAL.Controls.Add(Me.RB_TYPE_SQUARE_SHAFT)
        Me.TAB_PT_HELICAL.Controls.Add(Me.PAN_EXT2)
        Me.TAB_PT_HELICAL.Controls.Add(Me.PictureBox1)
        Me.TAB_PT_HELICAL.Controls.Add(Me.PAN_EXT1)
        Me.TAB_PT_HELICAL.Controls.Add(Me.PictureBox2)
        Me.TAB_PT_HELICAL.Controls.Add(Me.PictureBox5)
        Me.TAB_PT_HELICAL.Controls.Add(Me.RB_PIPE_GROUTED)
        Me.TAB_PT_HELICAL.Controls.Add(Me.PictureBox4)
        Me.TAB_PT_HELICAL.Controls.Add(Me.PAN_LBOT)
        Me.TAB_PT_HELICAL.Controls.Add(Me.RB_TYPE_PIPE)
        Me.TAB_PT_HELICAL.Controls.Add(Me.RB_SQUARE_GROUTED)
        Me.TAB_PT_HELICAL.Controls.Add(Me.RB_PIPE_SQUARE_GROUTED)
        Me.TAB_PT_HELICAL.Controls.Add(Me.PictureBox3)
        Me.TAB_PT_HELICAL.Location = New System.Drawing.Point(4, 22)
        Me.TAB_PT_HELICAL.Name = "TAB_PT_HELICAL"
        Me.TAB_PT_HELICAL.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_PT_HELICAL.Size = New System.Drawing.Size(849, 436)
        Me.TAB_PT_HELICAL.TabIndex = 0
        Me.TAB_PT_HELICAL.Text = "Helical pile types"
        '
        'PAN_GROUT
        '
        Me.PAN_GROUT.Controls.Add(Me.TXT_Dgrout)
        Me.PAN_GROUT.Controls.Add(Me.LAB_D1)
        Me.PAN_GROUT.Controls.Add(Me.Label24)
        Me.PAN_GROUT.Location = New System.Drawing.Point(252, 139)
        Me.PAN_GROUT.Name = "PAN_GROUT"
        Me.PAN_GROUT.Size = New System.Drawing.Size(130, 75)
        Me.PAN_GROUT.TabIndex = 8
        Me.PAN_GROUT.Visible = False
        '
        'TXT_Dgrout
        '
        Me.TXT_Dgrout.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Dgrout.Location = New System.Drawing.Point(6, 42)
        Me.TXT_Dgrout.Name = "TXT_Dgrout"
        Me.TXT_Dgrout.Size = New System.Drawing.Size(69, 20)
        Me.TXT_Dgrout.TabIndex = 34
        Me.TXT_Dgrout.Text = "0"
        '
        'LAB_D1
        '
        Me.LAB_D1.Location = New System.Drawing.Point(79, 46)
        Me.LAB_D1.Name = "LAB_D1"
        Me.LAB_D1.Size = New System.Drawing.Size(47, 15)
        Me.LAB_D1.TabIndex = 36
        Me.LAB_D1.Text = "% Lfix"
        Me.LAB_D1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(3, 15)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(114, 25)
        Me.Label24.TabIndex = 35
        Me.Label24.Text = "Grout diameter"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RB_TYPE_SQUARE_SHAFT
        '
        Me.RB_TYPE_SQUARE_SHAFT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_TYPE_SQUARE_SHAFT.Location = New System.Drawing.Point(6, 3)
        Me.RB_TYPE_SQUARE_SHAFT.Name = "RB_TYPE_SQUARE_SHAFT"
        Me.RB_TYPE_SQUARE_SHAFT.Size = New System.Drawing.Size(94, 42)
        Me.RB_TYPE_SQUARE_SHAFT.TabIndex = 4
        Me.RB_TYPE_SQUARE_SHAFT.Text = "Square shaft"
        Me.RB_TYPE_SQUARE_SHAFT.UseVisualStyleBackColor = True
        '
        'PAN_EXT2
        '
        Me.PAN_EXT2.Controls.Add(Me.TXT_PIPE_Lext)
        Me.PAN_EXT2.Controls.Add(Me.LAB_L8)
        Me.PAN_EXT2.Controls.Add(Me.Label40)
        Me.PAN_EXT2.Location = New System.Drawing.Point(550, 292)
        Me.PAN_EXT2.Name = "PAN_EXT2"
        Me.PAN_EXT2.Size = New System.Drawing.Size(124, 75)
        Me.PAN_EXT2.TabIndex = 40
        Me.PAN_EXT2.Visible = False
        '
        'TXT_PIPE_Lext
        '
        Me.TXT_PIPE_Lext.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_PIPE_Lext.Location = New System.Drawing.Point(6, 42)
        Me.TXT_PIPE_Lext.Name = "TXT_PIPE_Lext"
        Me.TXT_PIPE_Lext.Size = New System.Drawing.Size(69, 20)
        Me.TXT_PIPE_Lext.TabIndex = 34
        Me.TXT_PIPE_Lext.Text = "0"
        '
        'LAB_L8
        '
        Me.LAB_L8.Location = New System.Drawing.Point(78, 46)
        Me.LAB_L8.Name = "LAB_L8"
        Me.LAB_L8.Size = New System.Drawing.Size(47, 15)
        Me.LAB_L8.TabIndex = 36
        Me.LAB_L8.Text = "% Lfix"
        Me.LAB_L8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label40
        '
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(3, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(109, 40)
        Me.Label40.TabIndex = 35
        Me.Label40.Text = "External casing length Lext"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(6, 51)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(57, 356)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'PAN_EXT1
        '
        Me.PAN_EXT1.Controls.Add(Me.Label42)
        Me.PAN_EXT1.Controls.Add(Me.TXT_EXT_Tp)
        Me.PAN_EXT1.Controls.Add(Me.LAB_D3)
        Me.PAN_EXT1.Controls.Add(Me.TXT_EXT_Dp)
        Me.PAN_EXT1.Controls.Add(Me.LAB_D2)
        Me.PAN_EXT1.Controls.Add(Me.Label39)
        Me.PAN_EXT1.Location = New System.Drawing.Point(548, 139)
        Me.PAN_EXT1.Name = "PAN_EXT1"
        Me.PAN_EXT1.Size = New System.Drawing.Size(132, 107)
        Me.PAN_EXT1.TabIndex = 39
        Me.PAN_EXT1.Visible = False
        '
        'Label42
        '
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(5, 65)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(72, 16)
        Me.Label42.TabIndex = 39
        Me.Label42.Text = "Thickness"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'TXT_EXT_Tp
        '
        Me.TXT_EXT_Tp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_EXT_Tp.Location = New System.Drawing.Point(6, 84)
        Me.TXT_EXT_Tp.Name = "TXT_EXT_Tp"
        Me.TXT_EXT_Tp.Size = New System.Drawing.Size(69, 20)
        Me.TXT_EXT_Tp.TabIndex = 37
        Me.TXT_EXT_Tp.Text = "0"
        '
        'LAB_D3
        '
        Me.LAB_D3.Location = New System.Drawing.Point(79, 88)
        Me.LAB_D3.Name = "LAB_D3"
        Me.LAB_D3.Size = New System.Drawing.Size(47, 15)
        Me.LAB_D3.TabIndex = 38
        Me.LAB_D3.Text = "% Lfix"
        Me.LAB_D3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_EXT_Dp
        '
        Me.TXT_EXT_Dp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_EXT_Dp.Location = New System.Drawing.Point(6, 42)
        Me.TXT_EXT_Dp.Name = "TXT_EXT_Dp"
        Me.TXT_EXT_Dp.Size = New System.Drawing.Size(69, 20)
        Me.TXT_EXT_Dp.TabIndex = 34
        Me.TXT_EXT_Dp.Text = "0"
        '
        'LAB_D2
        '
        Me.LAB_D2.Location = New System.Drawing.Point(79, 46)
        Me.LAB_D2.Name = "LAB_D2"
        Me.LAB_D2.Size = New System.Drawing.Size(47, 15)
        Me.LAB_D2.TabIndex = 36
        Me.LAB_D2.Text = "% Lfix"
        Me.LAB_D2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label39
        '
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(3, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(72, 40)
        Me.Label39.TabIndex = 35
        Me.Label39.Text = "External casing O.D." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(111, 51)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(57, 356)
        Me.PictureBox2.TabIndex = 1
        Me.PictureBox2.TabStop = False
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(378, 51)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(57, 356)
        Me.PictureBox5.TabIndex = 38
        Me.PictureBox5.TabStop = False
        '
        'RB_PIPE_GROUTED
        '
        Me.RB_PIPE_GROUTED.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PIPE_GROUTED.Location = New System.Drawing.Point(341, 3)
        Me.RB_PIPE_GROUTED.Name = "RB_PIPE_GROUTED"
        Me.RB_PIPE_GROUTED.Size = New System.Drawing.Size(120, 42)
        Me.RB_PIPE_GROUTED.TabIndex = 37
        Me.RB_PIPE_GROUTED.Text = "Round shaft micropile"
        Me.RB_PIPE_GROUTED.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
        Me.InitializeComponentPart4()
    End Sub

End Class
