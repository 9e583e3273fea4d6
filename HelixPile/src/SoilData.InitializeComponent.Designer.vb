Partial Class SoilData
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.TXT_nOCR = New System.Windows.Forms.TextBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.TXT_KoNC = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.CHK_UseParatieResistance = New System.Windows.Forms.CheckBox()
        Me.CHK_Caquot_KeriselKP = New System.Windows.Forms.CheckBox()
        Me.CHK_Auto_KaKP = New System.Windows.Forms.CheckBox()
        Me.TXT_KpP = New System.Windows.Forms.TextBox()
        Me.LAB_KpP = New System.Windows.Forms.Label()
        Me.TXT_KaP = New System.Windows.Forms.TextBox()
        Me.LAB_KaP = New System.Windows.Forms.Label()
        Me.TXT_KpCV = New System.Windows.Forms.TextBox()
        Me.LAB_KpCV = New System.Windows.Forms.Label()
        Me.TXT_KaCV = New System.Windows.Forms.TextBox()
        Me.LAB_KaCV = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TXT_e50 = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.LAB_f1 = New System.Windows.Forms.Label()
        Me.TXT_Kreese = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.LAB_kc3 = New System.Windows.Forms.Label()
        Me.TXT_Kur = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.LAB_Kc2 = New System.Windows.Forms.Label()
        Me.TXT_f = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.TXT_vur = New System.Windows.Forms.TextBox()
        Me.TXT_rEur = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TXT_Eu = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.TXT_AlphaH = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.TXT_AlphaV = New System.Windows.Forms.TextBox()
        Me.LAB_KC1 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.TXT_Kwu = New System.Windows.Forms.TextBox()
        Me.LAB_S3 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TXT_Pref = New System.Windows.Forms.TextBox()
        Me.LAB_S1 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TXT_m = New System.Windows.Forms.TextBox()
        Me.TXT_Eload = New System.Windows.Forms.TextBox()
        Me.LAB_ELoad = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.LST_Model = New System.Windows.Forms.ListBox()
        Me.BTNColor = New System.Windows.Forms.Button()
        Me.BTN_DataBase = New System.Windows.Forms.Button()
        Me.TXTname = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_minKa = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_MinSh = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.LAB_S5 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.LAB_K2 = New System.Windows.Forms.Label()
        Me.TXT_Ky = New System.Windows.Forms.TextBox()
        Me.TXT_kx = New System.Windows.Forms.TextBox()
        Me.LAB_K1 = New System.Windows.Forms.Label()
        Me.LAB_c2 = New System.Windows.Forms.Label()
        Me.TXT_Su = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TXT_v = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TXT_FRcv = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LAB_C = New System.Windows.Forms.Label()
        Me.TXTfr = New System.Windows.Forms.TextBox()
        Me.TXTc = New System.Windows.Forms.TextBox()
        Me.LAB_SU1 = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.TXTgt = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXTgd = New System.Windows.Forms.TextBox()
        Me.LAB_g1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LAB_g2 = New System.Windows.Forms.Label()
        Me.CHKvary = New System.Windows.Forms.CheckBox()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.LAB_Bond = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.TXT_Bond = New System.Windows.Forms.TextBox()
        Me.SoilsList = New System.Windows.Forms.ListBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TXT_Cr = New System.Windows.Forms.TextBox()
        Me.TXT_Cc = New System.Windows.Forms.TextBox()
        Me.TXT_Ch = New System.Windows.Forms.TextBox()
        Me.TXT_Cv = New System.Windows.Forms.TextBox()
        Me.TXT_Eoed = New System.Windows.Forms.TextBox()
        Me.BTN_EST_EsandNSPT = New System.Windows.Forms.Button()
        Me.BTN_EST_Eqc = New System.Windows.Forms.Button()
        Me.TXT_FRpeak = New System.Windows.Forms.TextBox()
        Me.TXT_SVeff = New System.Windows.Forms.TextBox()
        Me.TXT_SVtot = New System.Windows.Forms.TextBox()
        Me.TXT_N60 = New System.Windows.Forms.TextBox()
        Me.TXT_PIindex = New System.Windows.Forms.TextBox()
        Me.TXT_D50 = New System.Windows.Forms.TextBox()
        Me.TXT_DR = New System.Windows.Forms.TextBox()
        Me.TXT_OCR = New System.Windows.Forms.TextBox()
        Me.TXT_nHammer = New System.Windows.Forms.TextBox()
        Me.TXT_PL = New System.Windows.Forms.TextBox()
        Me.TXT_ConeN = New System.Windows.Forms.TextBox()
        Me.TXT_ConeQtip = New System.Windows.Forms.TextBox()
        Me.TXT_ConeQshaft = New System.Windows.Forms.TextBox()
        Me.TXT_SPTave = New System.Windows.Forms.TextBox()
        Me.TXT_Describe = New System.Windows.Forms.TextBox()
        Me.TXT_BondNails = New System.Windows.Forms.TextBox()
        Me.TXT_D60 = New System.Windows.Forms.TextBox()
        Me.TXT_D30 = New System.Windows.Forms.TextBox()
        Me.TXT_D10 = New System.Windows.Forms.TextBox()
        Me.TXT_Cu = New System.Windows.Forms.TextBox()
        Me.TXT_Ccc = New System.Windows.Forms.TextBox()
        Me.TXT_eVoid = New System.Windows.Forms.TextBox()
        Me.TXT_gSolids = New System.Windows.Forms.TextBox()
        Me.TXT_PLlimit = New System.Windows.Forms.TextBox()
        Me.TXT_LLimit = New System.Windows.Forms.TextBox()
        Me.TXT_rF = New System.Windows.Forms.TextBox()
        Me.TXT_erF = New System.Windows.Forms.TextBox()
        Me.TXT_fClaysSuSVE = New System.Windows.Forms.TextBox()
        Me.TXT_SuStart = New System.Windows.Forms.TextBox()
        Me.TXT_PercentFines = New System.Windows.Forms.TextBox()
        Me.TXT_WellGradedPercent = New System.Windows.Forms.TextBox()
        Me.TXT_RatioErock_Side = New System.Windows.Forms.TextBox()
        Me.TXT_ePeak = New System.Windows.Forms.TextBox()
        Me.TXT_Eresidual = New System.Windows.Forms.TextBox()
        Me.TXT_ResidualStrengthReduce = New System.Windows.Forms.TextBox()
        Me.TXT_Joint_Sv = New System.Windows.Forms.TextBox()
        Me.TXT_Joint_Tv = New System.Windows.Forms.TextBox()
        Me.TXT_PercentGravel = New System.Windows.Forms.TextBox()
        Me.TXT_Nmin = New System.Windows.Forms.TextBox()
        Me.TXT_Nmax = New System.Windows.Forms.TextBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.CNTM_EST_EXP = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LooseSand05ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MediumSand045ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DenseSand040ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LooseSandAndGravel045ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MediumDenseSandAndGravel040ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DenseSandAndGravel035ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NCClay10ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OCClayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EST_AlphaV = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SandAndGravel0ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Clays1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EST_AlphaH = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.GRB_Classification = New System.Windows.Forms.GroupBox()
        Me.TBC_Classification = New System.Windows.Forms.TabControl()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.CBX_USCS = New System.Windows.Forms.ComboBox()
        Me.CBX_ASTM = New System.Windows.Forms.ComboBox()
        Me.Label165UU = New System.Windows.Forms.Label()
        Me.Label165B = New System.Windows.Forms.Label()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.Label166C = New System.Windows.Forms.Label()
        Me.CBX_SecondaryDes = New System.Windows.Forms.ComboBox()
        Me.Label166F = New System.Windows.Forms.Label()
        Me.CBX_FHWA2_Code = New System.Windows.Forms.ComboBox()
        Me.Label165 = New System.Windows.Forms.Label()
        Me.CBX_PlasticityDescribe = New System.Windows.Forms.ComboBox()
        Me.Label165CD = New System.Windows.Forms.Label()
        Me.CBX_FHWADLF2_Describe = New System.Windows.Forms.ComboBox()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.Label160 = New System.Windows.Forms.Label()
        Me.Label162 = New System.Windows.Forms.Label()
        Me.Label146 = New System.Windows.Forms.Label()
        Me.Label147 = New System.Windows.Forms.Label()
        Me.Label144 = New System.Windows.Forms.Label()
        Me.Label145 = New System.Windows.Forms.Label()
        Me.EfgGroupBox5 = New System.Windows.Forms.GroupBox()
        Me.BTN_EstPlFromSPT = New Elegant.Ui.Button()
        Me.LAB_FC1 = New System.Windows.Forms.Label()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.EfgGroupBox4 = New System.Windows.Forms.GroupBox()
        Me.LAB_S11 = New System.Windows.Forms.Label()
        Me.LAB_S10 = New System.Windows.Forms.Label()
        Me.EfgGroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.LAB_S6 = New System.Windows.Forms.Label()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.LAB_S7 = New System.Windows.Forms.Label()
        Me.EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label150 = New System.Windows.Forms.Label()
        Me.Label149 = New System.Windows.Forms.Label()
        Me.BTN_DR_Estimate = New Elegant.Ui.Button()
        Me.BTN_n60Calculate = New Elegant.Ui.Button()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.TRC_Nspt = New System.Windows.Forms.TrackBar()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.CHK_TRE = New System.Windows.Forms.CheckBox()
        Me.TRC_Fr = New System.Windows.Forms.TrackBar()
        Me.CHK_TRSU = New System.Windows.Forms.CheckBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.CHK_TRC = New System.Windows.Forms.CheckBox()
        Me.TRC_Su = New System.Windows.Forms.TrackBar()
        Me.CHK_TRFR = New System.Windows.Forms.CheckBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.CHK_TRG = New System.Windows.Forms.CheckBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.LAB_GG6 = New System.Windows.Forms.Label()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.LAB_GG5 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.LAB_GG4 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.LAB_GG3 = New System.Windows.Forms.Label()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.LAB_GG2 = New System.Windows.Forms.Label()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.LAB_GG7 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.LAB_GG1 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.LAB_SS3 = New System.Windows.Forms.Label()
        Me.TRC_Gt = New System.Windows.Forms.TrackBar()
        Me.LAB_SS4 = New System.Windows.Forms.Label()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.LAB_SS1 = New System.Windows.Forms.Label()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.LAB_SS2 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.LAB_CC4 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.LAB_CC3 = New System.Windows.Forms.Label()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.LAB_CC2 = New System.Windows.Forms.Label()
        Me.TRC_C = New System.Windows.Forms.TrackBar()
        Me.LAB_CC1 = New System.Windows.Forms.Label()
        Me.LAB_CC5 = New System.Windows.Forms.Label()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Label130 = New System.Windows.Forms.Label()
        Me.Label131 = New System.Windows.Forms.Label()
        Me.Label129 = New System.Windows.Forms.Label()
        Me.Label138 = New System.Windows.Forms.Label()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Label128 = New System.Windows.Forms.Label()
        Me.Label127 = New System.Windows.Forms.Label()
        Me.Button2 = New Elegant.Ui.Button()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.Label113 = New System.Windows.Forms.Label()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.Label124 = New System.Windows.Forms.Label()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.Label118 = New System.Windows.Forms.Label()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.Label116 = New System.Windows.Forms.Label()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.Button1 = New Elegant.Ui.Button()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.Label119 = New System.Windows.Forms.Label()
        Me.BTN_New = New Elegant.Ui.Button()
        Me.BTN_Copy = New Elegant.Ui.Button()
        Me.BTN_Paste = New Elegant.Ui.Button()
        Me.BTN_Delete = New Elegant.Ui.Button()
        Me.Button2N = New Elegant.Ui.Button()
        Me.Button1N = New Elegant.Ui.Button()
        Me.BTN_FRpeak_EstimateN = New Elegant.Ui.Button()
        Me.BTN_FRcv_EstimateN = New Elegant.Ui.Button()
        Me.BTN_FRestimaten = New Elegant.Ui.Button()
        Me.Button8 = New Elegant.Ui.Button()
        Me.BTN_Su_Estimate = New Elegant.Ui.Button()
        Me.BTN_EST_C = New Elegant.Ui.Button()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button3 = New Elegant.Ui.Button()
        Me.LAB_GammaB = New System.Windows.Forms.Label()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.BTN_Est_KoNC = New Elegant.Ui.Button()
        Me.BTN_Est_KpP = New Elegant.Ui.Button()
        Me.BTTN_Est_KpCV = New Elegant.Ui.Button()
        Me.BTN_KaP_Est = New Elegant.Ui.Button()
        Me.BTN_KaCV_Est = New Elegant.Ui.Button()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.BTN_KUR = New Elegant.Ui.Button()
        Me.BTN_EUR = New Elegant.Ui.Button()
        Me.BTN_ATM = New Elegant.Ui.Button()
        Me.BTN_EST_AlphaHN = New Elegant.Ui.Button()
        Me.BTN_EST_EU = New Elegant.Ui.Button()
        Me.BTN_EST_AlphaV = New Elegant.Ui.Button()
        Me.BTN_EST_exp = New Elegant.Ui.Button()
        Me.BTN_EST_EloadMenu = New Elegant.Ui.Button()
        Me.CNTM_FRcv_Estimate = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MN_FRcv1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_FRcv2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_FRcv3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_FRcv4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_FRpeak_Estimate = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MN_FRpeak_Bolton = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_FRpeak_Schmertmann = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_Su_Est = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MN_Su_Est_Cone15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_Su_Est_ConeVar = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_Su_Est_OCR_PI = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_FrCV_Clay = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CNTM_FrCV_Clay1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_FRpeak_EstClay = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MN_FRpeak_EstClay = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_DR_Estimate = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MN_DR_EstN60 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_DR_EstOCQc = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_DR_EstNCqc = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_Est_Ko = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EST_KoJacky = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EstKp = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MN_Kp_Est_Graph = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_Kp_Est_Rankine = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_Kp_Est_Caquot = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EstKa = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MN_EstKa_Rankine = New System.Windows.Forms.ToolStripMenuItem()
        Me.MN_EstKa_Graph = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_n60 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Tool_n60Calc = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_Bond = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FromBustamante = New System.Windows.Forms.ToolStripMenuItem()
        Me.XP94240FrancesoilNailsgravityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FHWA2003PressuremeterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FromGraphsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Q1FASCICULE62FrancePressuremeterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Q2FASCICULE62FrancePressuremeterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Q3FASCICULE62FrancePressuremeterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Q4FASCICULE62FrancePressuremeterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EST_Evc = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EFromNsptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EFromQcToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E25NsptMPaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EFromDRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EST_EUR = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NCEurSandsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OCR_EurSQRT = New System.Windows.Forms.ToolStripMenuItem()
        Me.Eur3XEloadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_ATM = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AtmToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_Eu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EuSuWithPIOCRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_FR_Calc = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FRFRcvToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FRFRcvFRpeakFRcv15ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FRFRcvFRpeakFRcv13ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FR2528NsptlamdaXSigmav05ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_Poisson = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SandLooseV04ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandMEDV035ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandDenseV030ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiltV0325ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_PoissonClay = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ClaySoftV04ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClayMediumV035ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClayMediumV030ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClayHardV025ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClaystiffToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClaySaturatedV05ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EST_Kz = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Gravel001CmsecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SanToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FineSand0001CmsecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiltKz105CmsecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiltyClayKz107CmsecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClayKz108CmsecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EST_Kx = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.KxKzToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Kx3KzToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_Gsat = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SandStandardOttawaX20GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandCleanUniformX20GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiltUniformIX20GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiltySandWellGradedX21GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandCleanFineToCoarseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandMicaceousX20GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiltySandAndGravelX22GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiltySandyClayX22GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClayX205GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OrganicSiltX20GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OrganicClay19GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PeatX15GwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_Cohesion = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MNU_SetC_0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.Button9N = New Elegant.Ui.Button()
        Me.TXT_REC = New System.Windows.Forms.TextBox()
        Me.Label16411 = New System.Windows.Forms.Label()
        Me.PAN_ROCK2 = New System.Windows.Forms.Panel()
        Me.Label154S = New System.Windows.Forms.Label()
        Me.TXT_RockQt = New System.Windows.Forms.TextBox()
        Me.Label153S = New System.Windows.Forms.Label()
        Me.LAB_S62 = New System.Windows.Forms.Label()
        Me.Label1652e = New System.Windows.Forms.Label()
        Me.TXT_MC = New System.Windows.Forms.TextBox()
        Me.CBX_ExactRockType = New System.Windows.Forms.ComboBox()
        Me.Label163 = New System.Windows.Forms.Label()
        Me.LAB_DX11 = New System.Windows.Forms.Label()
        Me.Label161 = New System.Windows.Forms.Label()
        Me.LAB_DX10 = New System.Windows.Forms.Label()
        Me.Label159 = New System.Windows.Forms.Label()
        Me.Label158 = New System.Windows.Forms.Label()
        Me.CBX_RockQuality = New System.Windows.Forms.ComboBox()
        Me.Label157 = New System.Windows.Forms.Label()
        Me.CBX_RockType = New System.Windows.Forms.ComboBox()
        Me.CHK_JointsOpen = New System.Windows.Forms.CheckBox()
        Me.TXT_RockQu = New System.Windows.Forms.TextBox()
        Me.Label135 = New System.Windows.Forms.Label()
        Me.Label136 = New System.Windows.Forms.Label()
        Me.TXT_RQD = New System.Windows.Forms.TextBox()
        Me.LAB_S61 = New System.Windows.Forms.Label()
        Me.Label134 = New System.Windows.Forms.Label()
        Me.Label164 = New System.Windows.Forms.Label()
        Me.Label16412 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BTN_EST_nOCR = New Elegant.Ui.Button()
        Me.GRBSoilData = New System.Windows.Forms.GroupBox()
        Me.PAN_CLAY = New System.Windows.Forms.GroupBox()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.GRB_advancedKp = New System.Windows.Forms.GroupBox()
        Me.GRB_Springs = New System.Windows.Forms.GroupBox()
        Me.BTN_ResetToRankine = New Elegant.Ui.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GRB_SubgradeModulus = New System.Windows.Forms.GroupBox()
        Me.GRB_Softening = New System.Windows.Forms.GroupBox()
        Me.Label156 = New System.Windows.Forms.Label()
        Me.Label155 = New System.Windows.Forms.Label()
        Me.Label152 = New System.Windows.Forms.Label()
        Me.Label153rr = New System.Windows.Forms.Label()
        Me.Label154rr = New System.Windows.Forms.Label()
        Me.Label151 = New System.Windows.Forms.Label()
        Me.Label150dd = New System.Windows.Forms.Label()
        Me.Label149rr = New System.Windows.Forms.Label()
        Me.GRB_Ereload = New System.Windows.Forms.GroupBox()
        Me.GRB_Eload = New System.Windows.Forms.GroupBox()
        Me.PAN_Pref = New System.Windows.Forms.Panel()
        Me.PAN_RatioErock_Side = New System.Windows.Forms.Panel()
        Me.Label148 = New System.Windows.Forms.Label()
        Me.GRB_CREEP = New System.Windows.Forms.GroupBox()
        Me.Label133 = New System.Windows.Forms.Label()
        Me.Label132 = New System.Windows.Forms.Label()
        Me.GRB_SimpleClay = New System.Windows.Forms.GroupBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.RB_Clay_Kwu = New System.Windows.Forms.RadioButton()
        Me.RB_Clay_EU = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CHK_UseStrainSoftening = New System.Windows.Forms.CheckBox()
        Me.TAB_Lateral = New System.Windows.Forms.TabPage()
        Me.GRB_PyModel = New System.Windows.Forms.GroupBox()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.PAN_LAT_RockQu = New System.Windows.Forms.Panel()
        Me.PAN_qu_ROCK = New System.Windows.Forms.Panel()
        Me.TXT_Krm = New System.Windows.Forms.TextBox()
        Me.Label137 = New System.Windows.Forms.Label()
        Me.CHK_RockUse_c_Friction = New System.Windows.Forms.CheckBox()
        Me.PAN_LAT_e50 = New System.Windows.Forms.Panel()
        Me.BTN_EST_e50 = New Elegant.Ui.Button()
        Me.PAN_LAT_Subgrade = New System.Windows.Forms.Panel()
        Me.BTN_EST_Kreese = New Elegant.Ui.Button()
        Me.GRB_PY_RockOptions = New System.Windows.Forms.GroupBox()
        Me.RB_PYpile_Model_RockWeak = New Elegant.Ui.RadioButton()
        Me.GRB_PY_ClayOptions = New System.Windows.Forms.GroupBox()
        Me.RB_PYpile_Model_ClaySoft = New Elegant.Ui.RadioButton()
        Me.RB_PYpile_Model_ClayW = New Elegant.Ui.RadioButton()
        Me.RB_PYpile_Model_ClayNW = New Elegant.Ui.RadioButton()
        Me.GRB_PY_SiltOptions = New System.Windows.Forms.GroupBox()
        Me.RB_PYpile_Model_SILT = New Elegant.Ui.RadioButton()
        Me.GRB_PY_SandOptions = New System.Windows.Forms.GroupBox()
        Me.RB_PYpile_Model_Sand_Reese = New Elegant.Ui.RadioButton()
        Me.RB_PYpile_Model_Sand_API = New Elegant.Ui.RadioButton()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GRB_SoilNails2 = New System.Windows.Forms.GroupBox()
        Me.Button9N2 = New Elegant.Ui.Button()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.LAB_BOND2 = New System.Windows.Forms.Label()
        Me.GRB_SoilNails = New System.Windows.Forms.GroupBox()
        Me.LAB_Kc4 = New System.Windows.Forms.Label()
        Me.TXT_KsNails = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.GRB_ClayAdvanced = New System.Windows.Forms.GroupBox()
        Me.PAN_SuSVE = New System.Windows.Forms.Panel()
        Me.Label142 = New System.Windows.Forms.Label()
        Me.Label141 = New System.Windows.Forms.Label()
        Me.Label_32B = New System.Windows.Forms.Label()
        Me.Label143 = New System.Windows.Forms.Label()
        Me.Label_SuStart = New System.Windows.Forms.Label()
        Me.LAB_C4 = New System.Windows.Forms.Label()
        Me.CHK_UseSuSVE = New System.Windows.Forms.CheckBox()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.TXT_qBearingULT = New System.Windows.Forms.TextBox()
        Me.Label139 = New System.Windows.Forms.Label()
        Me.Label140 = New System.Windows.Forms.Label()
        Me.LAB_S12 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.EfgGroupBox8 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.EfgGroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BTN_CLONE = New Elegant.Ui.Button()
        Me.BTN_DeleteALl = New Elegant.Ui.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CBX_KnownSoil = New System.Windows.Forms.ComboBox()
        Me.BTN_PASS = New Elegant.Ui.Button()
        Me.TOG_ShowTestData = New Elegant.Ui.ToggleButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.CHK_Undrained = New Elegant.Ui.RadioButton()
        Me.CHK_IsDrained = New Elegant.Ui.RadioButton()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.CBX_CHARACTER = New System.Windows.Forms.ComboBox()
        Me.CBX_SoilType = New System.Windows.Forms.ComboBox()
        Me.CNTM_PlFromSPT = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PL_NSPT1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PL_NSPT2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PL_NSPT3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelOk = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.CNTM_Kreese = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SubmergedSandloose20PciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SubmergedSandmedium60PciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SubmergedSanddense125PciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandAboveWaterloose25PciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandAboveWatermedium90PciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandAboveWaterdense225PciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_e50_Clays = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SoftClays002ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MediumClaysToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StiffClays50100KPa1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StiffClays100200KPa21To42Ksf0005ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StiffClays300400KPa63To84Ksf0004ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_EST_nOCR = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SinfrForUncementedSandsSiltsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PANEL_MAIN = New System.Windows.Forms.Panel()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.CNTM_EST_EXP.SuspendLayout()
        Me.CNTM_EST_AlphaV.SuspendLayout()
        Me.CNTM_EST_AlphaH.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.GRB_Classification.SuspendLayout()
        Me.TBC_Classification.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.EfgGroupBox5.SuspendLayout()
        Me.EfgGroupBox4.SuspendLayout()
        Me.EfgGroupBox3.SuspendLayout()
        Me.EfgGroupBox2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        CType(Me.TRC_Nspt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TRC_Fr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TRC_Su, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TRC_Gt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TRC_C, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.CNTM_FRcv_Estimate.SuspendLayout()
        Me.CNTM_FRpeak_Estimate.SuspendLayout()
        Me.CNTM_Su_Est.SuspendLayout()
        Me.CNTM_FrCV_Clay.SuspendLayout()
        Me.CNTM_FRpeak_EstClay.SuspendLayout()
        Me.CNTM_DR_Estimate.SuspendLayout()
        Me.CNTM_Est_Ko.SuspendLayout()
        Me.CNTM_EstKp.SuspendLayout()
        Me.CNTM_EstKa.SuspendLayout()
        Me.CNTM_n60.SuspendLayout()
        Me.CNTM_Bond.SuspendLayout()
        Me.CNTM_EST_Evc.SuspendLayout()
        Me.CNTM_EST_EUR.SuspendLayout()
        Me.CNTM_ATM.SuspendLayout()
        Me.CNTM_Eu.SuspendLayout()
        Me.CNTM_FR_Calc.SuspendLayout()
        Me.CNTM_Poisson.SuspendLayout()
        Me.CNTM_PoissonClay.SuspendLayout()
        Me.CNTM_EST_Kz.SuspendLayout()
        Me.CNTM_EST_Kx.SuspendLayout()
        Me.CNTM_Gsat.SuspendLayout()
        Me.CNTM_Cohesion.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.PAN_ROCK2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GRBSoilData.SuspendLayout()
        Me.PAN_CLAY.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GRB_advancedKp.SuspendLayout()
        Me.GRB_Springs.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GRB_SubgradeModulus.SuspendLayout()
        Me.GRB_Softening.SuspendLayout()
        Me.GRB_Ereload.SuspendLayout()
        Me.GRB_Eload.SuspendLayout()
        Me.PAN_Pref.SuspendLayout()
        Me.PAN_RatioErock_Side.SuspendLayout()
        Me.GRB_CREEP.SuspendLayout()
        Me.GRB_SimpleClay.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TAB_Lateral.SuspendLayout()
        Me.GRB_PyModel.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.PAN_LAT_RockQu.SuspendLayout()
        Me.PAN_qu_ROCK.SuspendLayout()
        Me.PAN_LAT_e50.SuspendLayout()
        Me.PAN_LAT_Subgrade.SuspendLayout()
        Me.GRB_PY_RockOptions.SuspendLayout()
        Me.GRB_PY_ClayOptions.SuspendLayout()
        Me.GRB_PY_SiltOptions.SuspendLayout()
        Me.GRB_PY_SandOptions.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GRB_SoilNails2.SuspendLayout()
        Me.GRB_SoilNails.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.GRB_ClayAdvanced.SuspendLayout()
        Me.PAN_SuSVE.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.EfgGroupBox8.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.EfgGroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.CNTM_PlFromSPT.SuspendLayout()
        Me.PanelOk.SuspendLayout()
        Me.CNTM_Kreese.SuspendLayout()
        Me.CNTM_e50_Clays.SuspendLayout()
        Me.CNTM_EST_nOCR.SuspendLayout()
        Me.PANEL_MAIN.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(19, 42)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(134, 13)
        Me.Label52.TabIndex = 8
        Me.Label52.Text = "Ko = KoNC * (OCR)^nOCR"
        '
        'TXT_nOCR
        '
        Me.TXT_nOCR.Location = New System.Drawing.Point(195, 20)
        Me.TXT_nOCR.Name = "TXT_nOCR"
        Me.TXT_nOCR.Size = New System.Drawing.Size(43, 20)
        Me.TXT_nOCR.TabIndex = 7
        Me.TXT_nOCR.Text = "0.5"
        '
        'Label53
        '
        Me.Label53.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label53.Location = New System.Drawing.Point(150, 19)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(42, 20)
        Me.Label53.TabIndex = 6
        Me.Label53.Text = "nOCR"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_KoNC
        '
        Me.TXT_KoNC.Location = New System.Drawing.Point(56, 20)
        Me.TXT_KoNC.Name = "TXT_KoNC"
        Me.TXT_KoNC.Size = New System.Drawing.Size(53, 20)
        Me.TXT_KoNC.TabIndex = 4
        Me.TXT_KoNC.Text = "1"
        Me.ToolTip1.SetToolTip(Me.TXT_KoNC, "Coefficient of at-rest earth pressure for OCR=1.0")
        '
        'Label55
        '
        Me.Label55.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label55.Location = New System.Drawing.Point(15, 19)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(40, 20)
        Me.Label55.TabIndex = 3
        Me.Label55.Text = "KoNC"
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_UseParatieResistance
        '
        Me.CHK_UseParatieResistance.Location = New System.Drawing.Point(9, 66)
        Me.CHK_UseParatieResistance.Name = "CHK_UseParatieResistance"
        Me.CHK_UseParatieResistance.Size = New System.Drawing.Size(331, 19)
        Me.CHK_UseParatieResistance.TabIndex = 10
        Me.CHK_UseParatieResistance.Text = "Use default engine Ka and Kp (soil friction only)"
        Me.CHK_UseParatieResistance.UseVisualStyleBackColor = True
        Me.CHK_UseParatieResistance.Visible = False
        '
        'CHK_Caquot_KeriselKP
        '
        Me.CHK_Caquot_KeriselKP.AutoSize = True
        Me.CHK_Caquot_KeriselKP.Location = New System.Drawing.Point(9, 106)
        Me.CHK_Caquot_KeriselKP.Name = "CHK_Caquot_KeriselKP"
        Me.CHK_Caquot_KeriselKP.Size = New System.Drawing.Size(291, 17)
        Me.CHK_Caquot_KeriselKP.TabIndex = 9
        Me.CHK_Caquot_KeriselKP.Text = "Use Caquot-Kerisel values for Kpassive (soil friction only)"
        Me.CHK_Caquot_KeriselKP.UseVisualStyleBackColor = True
        Me.CHK_Caquot_KeriselKP.Visible = False
        '
        'CHK_Auto_KaKP
        '
        Me.CHK_Auto_KaKP.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_Auto_KaKP.Location = New System.Drawing.Point(3, 410)
        Me.CHK_Auto_KaKP.Name = "CHK_Auto_KaKP"
        Me.CHK_Auto_KaKP.Size = New System.Drawing.Size(111, 31)
        Me.CHK_Auto_KaKP.TabIndex = 8
        Me.CHK_Auto_KaKP.Text = "Autoestimate Ka-Kp when Soil friction values are changed"
        Me.CHK_Auto_KaKP.UseVisualStyleBackColor = True
        Me.CHK_Auto_KaKP.Visible = False
        '
        'TXT_KpP
        '
        Me.TXT_KpP.Location = New System.Drawing.Point(207, 40)
        Me.TXT_KpP.Name = "TXT_KpP"
        Me.TXT_KpP.Size = New System.Drawing.Size(51, 20)
        Me.TXT_KpP.TabIndex = 7
        Me.TXT_KpP.Text = "3"
        Me.ToolTip1.SetToolTip(Me.TXT_KpP, "Peak value Kp")
        '
        'LAB_KpP
        '
        Me.LAB_KpP.Location = New System.Drawing.Point(163, 42)
        Me.LAB_KpP.Name = "LAB_KpP"
        Me.LAB_KpP.Size = New System.Drawing.Size(41, 18)
        Me.LAB_KpP.TabIndex = 6
        Me.LAB_KpP.Text = "KpP"
        Me.LAB_KpP.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_KaP
        '
        Me.TXT_KaP.Location = New System.Drawing.Point(207, 14)
        Me.TXT_KaP.Name = "TXT_KaP"
        Me.TXT_KaP.Size = New System.Drawing.Size(51, 20)
        Me.TXT_KaP.TabIndex = 5
        Me.TXT_KaP.Text = "0.3"
        Me.ToolTip1.SetToolTip(Me.TXT_KaP, "Peak value Ka")
        '
        'LAB_KaP
        '
        Me.LAB_KaP.Location = New System.Drawing.Point(163, 16)
        Me.LAB_KaP.Name = "LAB_KaP"
        Me.LAB_KaP.Size = New System.Drawing.Size(41, 18)
        Me.LAB_KaP.TabIndex = 4
        Me.LAB_KaP.Text = "KaP"
        Me.LAB_KaP.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_KpCV
        '
        Me.TXT_KpCV.Location = New System.Drawing.Point(58, 40)
        Me.TXT_KpCV.Name = "TXT_KpCV"
        Me.TXT_KpCV.Size = New System.Drawing.Size(51, 20)
        Me.TXT_KpCV.TabIndex = 3
        Me.TXT_KpCV.Text = "3"
        Me.ToolTip1.SetToolTip(Me.TXT_KpCV, "Kp at constant volume shearing")
        '
        'LAB_KpCV
        '
        Me.LAB_KpCV.Location = New System.Drawing.Point(16, 42)
        Me.LAB_KpCV.Name = "LAB_KpCV"
        Me.LAB_KpCV.Size = New System.Drawing.Size(41, 18)
        Me.LAB_KpCV.TabIndex = 2
        Me.LAB_KpCV.Text = "KpCV"
        Me.LAB_KpCV.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_KaCV
        '
        Me.TXT_KaCV.Location = New System.Drawing.Point(58, 14)
        Me.TXT_KaCV.Name = "TXT_KaCV"
        Me.TXT_KaCV.Size = New System.Drawing.Size(51, 20)
        Me.TXT_KaCV.TabIndex = 1
        Me.TXT_KaCV.Text = "0.3"
        Me.ToolTip1.SetToolTip(Me.TXT_KaCV, "Ka at constant volume shearing")
        '
        'LAB_KaCV
        '
        Me.LAB_KaCV.Location = New System.Drawing.Point(15, 16)
        Me.LAB_KaCV.Name = "LAB_KaCV"
        Me.LAB_KaCV.Size = New System.Drawing.Size(41, 18)
        Me.LAB_KaCV.TabIndex = 0
        Me.LAB_KaCV.Text = "KaCV"
        Me.LAB_KaCV.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox5
        '
        Me.GroupBox5.Enabled = False
        Me.GroupBox5.Location = New System.Drawing.Point(211, 0)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(316, 47)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Parameters for Reese et al Methods"
        Me.GroupBox5.Visible = False
        '
        'TXT_e50
        '
        Me.TXT_e50.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_e50.Location = New System.Drawing.Point(220, 1)
        Me.TXT_e50.Name = "TXT_e50"
        Me.TXT_e50.Size = New System.Drawing.Size(64, 20)
        Me.TXT_e50.TabIndex = 5
        Me.TXT_e50.Text = ".01"
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(198, 9)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(24, 16)
        Me.Label42.TabIndex = 4
        Me.Label42.Text = "50"
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(185, 3)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(24, 18)
        Me.Label41.TabIndex = 3
        Me.Label41.Text = "e"
        '
        'LAB_f1
        '
        Me.LAB_f1.Location = New System.Drawing.Point(287, 4)
        Me.LAB_f1.Name = "LAB_f1"
        Me.LAB_f1.Size = New System.Drawing.Size(40, 16)
        Me.LAB_f1.TabIndex = 2
        Me.LAB_f1.Text = "pci"
        '
        'TXT_Kreese
        '
        Me.TXT_Kreese.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Kreese.Location = New System.Drawing.Point(220, 1)
        Me.TXT_Kreese.Name = "TXT_Kreese"
        Me.TXT_Kreese.Size = New System.Drawing.Size(64, 20)
        Me.TXT_Kreese.TabIndex = 1
        Me.TXT_Kreese.Text = "30"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(12, 3)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(206, 16)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "subgrade reaction modulus k"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_kc3
        '
        Me.LAB_kc3.Location = New System.Drawing.Point(257, 20)
        Me.LAB_kc3.Name = "LAB_kc3"
        Me.LAB_kc3.Size = New System.Drawing.Size(40, 16)
        Me.LAB_kc3.TabIndex = 8
        Me.LAB_kc3.Text = "kcf"
        '
        'TXT_Kur
        '
        Me.TXT_Kur.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Kur.Location = New System.Drawing.Point(214, 17)
        Me.TXT_Kur.Name = "TXT_Kur"
        Me.TXT_Kur.Size = New System.Drawing.Size(43, 20)
        Me.TXT_Kur.TabIndex = 7
        Me.TXT_Kur.Text = "10"
        Me.ToolTip1.SetToolTip(Me.TXT_Kur, "Reloading subgrade modulus")
        '
        'Label32
        '
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label32.Location = New System.Drawing.Point(184, 17)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(28, 20)
        Me.Label32.TabIndex = 6
        Me.Label32.Text = "kur"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Kc2
        '
        Me.LAB_Kc2.Location = New System.Drawing.Point(117, 20)
        Me.LAB_Kc2.Name = "LAB_Kc2"
        Me.LAB_Kc2.Size = New System.Drawing.Size(40, 16)
        Me.LAB_Kc2.TabIndex = 5
        Me.LAB_Kc2.Text = "kcf"
        '
        'TXT_f
        '
        Me.TXT_f.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_f.Location = New System.Drawing.Point(63, 17)
        Me.TXT_f.Name = "TXT_f"
        Me.TXT_f.Size = New System.Drawing.Size(53, 20)
        Me.TXT_f.TabIndex = 4
        Me.TXT_f.Text = "10"
        Me.ToolTip1.SetToolTip(Me.TXT_f, "Virgin compression subgrade modulus")
        '
        'Label45
        '
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label45.Location = New System.Drawing.Point(35, 16)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(28, 20)
        Me.Label45.TabIndex = 3
        Me.Label45.Text = "kvc"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label40
        '
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(189, 15)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(28, 16)
        Me.Label40.TabIndex = 19
        Me.Label40.Text = "vur"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label40.Visible = False
        '
        'TXT_vur
        '
        Me.TXT_vur.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_vur.Location = New System.Drawing.Point(217, 15)
        Me.TXT_vur.Name = "TXT_vur"
        Me.TXT_vur.Size = New System.Drawing.Size(40, 20)
        Me.TXT_vur.TabIndex = 18
        Me.TXT_vur.Text = ".25"
        Me.ToolTip1.SetToolTip(Me.TXT_vur, "Reloading poisson ratio")
        Me.TXT_vur.Visible = False
        '
        'TXT_rEur
        '
        Me.TXT_rEur.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_rEur.Location = New System.Drawing.Point(65, 15)
        Me.TXT_rEur.Name = "TXT_rEur"
        Me.TXT_rEur.Size = New System.Drawing.Size(51, 20)
        Me.TXT_rEur.TabIndex = 12
        Me.TXT_rEur.Text = "600"
        Me.ToolTip1.SetToolTip(Me.TXT_rEur, "Reloading modulus")
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(6, 15)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(59, 16)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "rEur"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Eu
        '
        Me.TXT_Eu.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Eu.Location = New System.Drawing.Point(60, 17)
        Me.TXT_Eu.Name = "TXT_Eu"
        Me.TXT_Eu.Size = New System.Drawing.Size(53, 20)
        Me.TXT_Eu.TabIndex = 34
        Me.TXT_Eu.Text = "200"
        Me.ToolTip1.SetToolTip(Me.TXT_Eu, "Undrained Modulus for simplied clay modelling")
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(19, 17)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(40, 16)
        Me.Label17.TabIndex = 33
        Me.Label17.Text = "Eu"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label49
        '
        Me.Label49.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label49.Location = New System.Drawing.Point(180, 68)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(24, 20)
        Me.Label49.TabIndex = 28
        Me.Label49.Text = "a"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label49.Visible = False
        '
        'TXT_AlphaH
        '
        Me.TXT_AlphaH.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_AlphaH.Location = New System.Drawing.Point(217, 68)
        Me.TXT_AlphaH.Name = "TXT_AlphaH"
        Me.TXT_AlphaH.Size = New System.Drawing.Size(40, 20)
        Me.TXT_AlphaH.TabIndex = 27
        Me.TXT_AlphaH.Text = "0.5"
        Me.ToolTip1.SetToolTip(Me.TXT_AlphaH, "Horizontal stress coefficient")
        Me.TXT_AlphaH.Visible = False
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(205, 80)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(13, 13)
        Me.Label50.TabIndex = 29
        Me.Label50.Text = "h"
        Me.Label50.Visible = False
        '
        'Label48
        '
        Me.Label48.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label48.Location = New System.Drawing.Point(23, 68)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(31, 20)
        Me.Label48.TabIndex = 25
        Me.Label48.Text = "a"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label48.Visible = False
        '
        'TXT_AlphaV
        '
        Me.TXT_AlphaV.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_AlphaV.Location = New System.Drawing.Point(63, 68)
        Me.TXT_AlphaV.Name = "TXT_AlphaV"
        Me.TXT_AlphaV.Size = New System.Drawing.Size(52, 20)
        Me.TXT_AlphaV.TabIndex = 24
        Me.TXT_AlphaV.Text = "0.5"
        Me.ToolTip1.SetToolTip(Me.TXT_AlphaV, "Vertical stress coefficient")
        Me.TXT_AlphaV.Visible = False
        '
        'LAB_KC1
        '
        Me.LAB_KC1.Location = New System.Drawing.Point(254, 20)
        Me.LAB_KC1.Name = "LAB_KC1"
        Me.LAB_KC1.Size = New System.Drawing.Size(37, 16)
        Me.LAB_KC1.TabIndex = 23
        Me.LAB_KC1.Text = "kcf"
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
        InitializeComponentPart6()
    End Sub

End Class
