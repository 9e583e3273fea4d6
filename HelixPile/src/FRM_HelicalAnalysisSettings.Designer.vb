Partial Class FRM_HelicalAnalysisSettings
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_HelicalAnalysisSettings))
        Me.EfgGroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.RB_Method_Torque = New System.Windows.Forms.RadioButton()
        Me.RB_Method_Resistance = New System.Windows.Forms.RadioButton()
        Me.TXT_FSgeotech = New System.Windows.Forms.TextBox()
        Me.GRB_Shaft = New System.Windows.Forms.GroupBox()
        Me.GRP_DrilledPiles = New System.Windows.Forms.GroupBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.CBX_Drilled_Bearing = New System.Windows.Forms.ComboBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.TXT_Drilled_Nc = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.TXT_Drilled_Cfactor = New System.Windows.Forms.TextBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.TXT_Drilled_ADH_Steel = New System.Windows.Forms.TextBox()
        Me.EfgGroupBox10 = New System.Windows.Forms.GroupBox()
        Me.CBX_Adhesion_Mode = New System.Windows.Forms.ComboBox()
        Me.PAN_ADH_SINGLE = New System.Windows.Forms.Panel()
        Me.TXT_Cdens = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_ShaftDisturbC = New System.Windows.Forms.TextBox()
        Me.CHK_UseShaftDisturb = New System.Windows.Forms.CheckBox()
        Me.PAN_ADH = New System.Windows.Forms.Panel()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.LAB_S3 = New System.Windows.Forms.Label()
        Me.TXT_Ca1 = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.LAB_COH = New System.Windows.Forms.Label()
        Me.TXT_Clim1 = New System.Windows.Forms.TextBox()
        Me.TXT_Clim2 = New System.Windows.Forms.TextBox()
        Me.TXT_Ca2 = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.EfgGroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.TXT_DFRC = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_DFRP = New System.Windows.Forms.TextBox()
        Me.EfgGroupBox7 = New System.Windows.Forms.GroupBox()
        Me.PAN_BOND = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_Pressure = New System.Windows.Forms.TextBox()
        Me.LAB_Bond = New System.Windows.Forms.Label()
        Me.CHK_UseSoilBonds = New System.Windows.Forms.CheckBox()
        Me.CHK_Pressure = New System.Windows.Forms.CheckBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.BTN_DistrurbFactors = New Elegant.Ui.Button()
        Me.CHK_Distrubance = New System.Windows.Forms.CheckBox()
        Me.PAN_LimitFgamma = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_LimitBearingFactor = New System.Windows.Forms.TextBox()
        Me.CHK_OptionUseBearingLimit = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CBX_CylinderMethod = New System.Windows.Forms.ComboBox()
        Me.CHK_IncludeTip = New System.Windows.Forms.CheckBox()
        Me.PAN_SVE = New System.Windows.Forms.Panel()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.TXT_SVElimit = New System.Windows.Forms.TextBox()
        Me.LAB_S2 = New System.Windows.Forms.Label()
        Me.CHK_IncludeShaftFriction = New System.Windows.Forms.CheckBox()
        Me.CHK_UseLimitSVE = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel_LimQtensSVE = New System.Windows.Forms.Panel()
        Me.Label62T = New System.Windows.Forms.Label()
        Me.TXT_MaxPercentQultT = New System.Windows.Forms.TextBox()
        Me.CHK_LimitTensionSVE = New System.Windows.Forms.CheckBox()
        Me.PAN_BEARING_FORM = New System.Windows.Forms.Panel()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.CBX_Formulation = New System.Windows.Forms.ComboBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.CBX_BearingCapEquation = New System.Windows.Forms.ComboBox()
        Me.CBX_SoilPropertiesFromSPT = New System.Windows.Forms.ComboBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.formFrameSkinner = New Elegant.Ui.FormFrameSkinner()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TabControl1 = New Elegant.Ui.TabControl()
        Me.TabPage1 = New Elegant.Ui.TabPage()
        Me.TabPage2 = New Elegant.Ui.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CHK_Est_OCR_Ko_SPT = New System.Windows.Forms.CheckBox()
        Me.CHK_EST_SU_From_SPT = New System.Windows.Forms.CheckBox()
        Me.CHK_EST_Esoil_From_SPT = New System.Windows.Forms.CheckBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TXT_Emod = New System.Windows.Forms.TextBox()
        Me.EfgGroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.CHK_UserGeoCap = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.LAB_F2 = New System.Windows.Forms.Label()
        Me.LAB_F1 = New System.Windows.Forms.Label()
        Me.TXT_FallGeo = New System.Windows.Forms.TextBox()
        Me.TXT_FmaxGeo = New System.Windows.Forms.TextBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.BTN_FreeColor = New System.Windows.Forms.Button()
        Me.BTN_FixColor = New System.Windows.Forms.Button()
        Me.EfgGroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TXT_Allfactor = New System.Windows.Forms.TextBox()
        Me.TabPage3 = New Elegant.Ui.TabPage()
        Me.GRB_CorMethod = New System.Windows.Forms.GroupBox()
        Me.CBX_CORMETHOD = New System.Windows.Forms.ComboBox()
        Me.GRB_DesignTime = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TXT_TimeDes = New System.Windows.Forms.TextBox()
        Me.CHK_ExamineCorrosion = New System.Windows.Forms.CheckBox()
        Me.TabPage4 = New Elegant.Ui.TabPage()
        Me.GRB_DepthOptions = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TXT_DepthSTep = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_MaxDepth = New System.Windows.Forms.TextBox()
        Me.CHK_DepthAnalysis = New System.Windows.Forms.CheckBox()
        Me.TabPage5 = New Elegant.Ui.TabPage()
        Me.GRB_Criteria = New System.Windows.Forms.GroupBox()
        Me.LST_Sections = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TXT_mEL = New System.Windows.Forms.TextBox()
        Me.TXT_A = New System.Windows.Forms.TextBox()
        Me.BTN_PY_Criteria = New Elegant.Ui.Button()
        Me.TXT_Bpl = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TXT_Bs = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.TXT_EXP_Rf = New System.Windows.Forms.TextBox()
        Me.CHK_Settlement_IncludeCorrosion = New System.Windows.Forms.CheckBox()
        Me.CHK_DefineCapfromPY = New System.Windows.Forms.CheckBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.TXT_Settlement_Aeff = New System.Windows.Forms.TextBox()
        Me.LAB_DX2 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.TXT_Ymax = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.TXT_Shaft_EXP = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.TXT_Rm = New System.Windows.Forms.TextBox()
        Me.CHK_PerformSettlement = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CHK_ALLSTAGES = New System.Windows.Forms.CheckBox()
        Me.CHK_ApplyToAll = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.CBX_Norlund = New System.Windows.Forms.ComboBox()
        Me.PAN_Norlund = New System.Windows.Forms.Panel()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.EfgGroupBox5.SuspendLayout()
        Me.GRB_Shaft.SuspendLayout()
        Me.GRP_DrilledPiles.SuspendLayout()
        Me.EfgGroupBox10.SuspendLayout()
        Me.PAN_ADH_SINGLE.SuspendLayout()
        Me.PAN_ADH.SuspendLayout()
        Me.EfgGroupBox9.SuspendLayout()
        Me.EfgGroupBox7.SuspendLayout()
        Me.PAN_BOND.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.PAN_LimitFgamma.SuspendLayout()
        Me.PAN_SVE.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel_LimQtensSVE.SuspendLayout()
        Me.PAN_BEARING_FORM.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.EfgGroupBox13.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.EfgGroupBox11.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GRB_CorMethod.SuspendLayout()
        Me.GRB_DesignTime.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GRB_DepthOptions.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GRB_Criteria.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PAN_Norlund.SuspendLayout()
        Me.SuspendLayout()
        '
        'EfgGroupBox5
        '
        Me.EfgGroupBox5.BackColor = System.Drawing.Color.Transparent
        Me.EfgGroupBox5.Controls.Add(Me.Label6)
        Me.EfgGroupBox5.Controls.Add(Me.RB_Method_Torque)
        Me.EfgGroupBox5.Controls.Add(Me.RB_Method_Resistance)
        Me.EfgGroupBox5.Controls.Add(Me.TXT_FSgeotech)
        Me.EfgGroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox5.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox5.Name = "EfgGroupBox5"
        Me.EfgGroupBox5.Size = New System.Drawing.Size(552, 40)
        Me.EfgGroupBox5.TabIndex = 45
        Me.EfgGroupBox5.TabStop = False
        Me.EfgGroupBox5.Text = "1. Pullout capacity method and geotechnical safety factor"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(309, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(26, 22)
        Me.Label6.TabIndex = 46
        Me.Label6.Text = "FS"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label6.Visible = False
        '
        'RB_Method_Torque
        '
        Me.RB_Method_Torque.AutoSize = True
        Me.RB_Method_Torque.Location = New System.Drawing.Point(410, 18)
        Me.RB_Method_Torque.Name = "RB_Method_Torque"
        Me.RB_Method_Torque.Size = New System.Drawing.Size(144, 17)
        Me.RB_Method_Torque.TabIndex = 2
        Me.RB_Method_Torque.TabStop = True
        Me.RB_Method_Torque.Text = "Use torque rating method"
        Me.RB_Method_Torque.UseVisualStyleBackColor = True
        Me.RB_Method_Torque.Visible = False
        '
        'RB_Method_Resistance
        '
        Me.RB_Method_Resistance.AutoSize = True
        Me.RB_Method_Resistance.Location = New System.Drawing.Point(12, 19)
        Me.RB_Method_Resistance.Name = "RB_Method_Resistance"
        Me.RB_Method_Resistance.Size = New System.Drawing.Size(197, 17)
        Me.RB_Method_Resistance.TabIndex = 1
        Me.RB_Method_Resistance.TabStop = True
        Me.RB_Method_Resistance.Text = "Individual bearing resistance method"
        Me.RB_Method_Resistance.UseVisualStyleBackColor = True
        '
        'TXT_FSgeotech
        '
        Me.TXT_FSgeotech.Location = New System.Drawing.Point(339, 15)
        Me.TXT_FSgeotech.Name = "TXT_FSgeotech"
        Me.TXT_FSgeotech.Size = New System.Drawing.Size(48, 20)
        Me.TXT_FSgeotech.TabIndex = 0
        Me.TXT_FSgeotech.Text = "1.5"
        Me.TXT_FSgeotech.Visible = False
        '
        'GRB_Shaft
        '
        Me.GRB_Shaft.BackColor = System.Drawing.Color.Transparent
        Me.GRB_Shaft.Controls.Add(Me.GRP_DrilledPiles)
        Me.GRB_Shaft.Controls.Add(Me.EfgGroupBox10)
        Me.GRB_Shaft.Controls.Add(Me.EfgGroupBox9)
        Me.GRB_Shaft.Controls.Add(Me.EfgGroupBox7)
        Me.GRB_Shaft.Controls.Add(Me.GroupBox8)
        Me.GRB_Shaft.Controls.Add(Me.GroupBox1)
        Me.GRB_Shaft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_Shaft.Location = New System.Drawing.Point(0, 40)
        Me.GRB_Shaft.Name = "GRB_Shaft"
        Me.GRB_Shaft.Size = New System.Drawing.Size(552, 589)
        Me.GRB_Shaft.TabIndex = 51
        Me.GRB_Shaft.TabStop = False
        Me.GRB_Shaft.Text = "B. Bearing resistance method (individual plate and cylinder)"
        Me.GRB_Shaft.Visible = False
        '
        'GRP_DrilledPiles
        '
        Me.GRP_DrilledPiles.Controls.Add(Me.Label61)
        Me.GRP_DrilledPiles.Controls.Add(Me.CBX_Drilled_Bearing)
        Me.GRP_DrilledPiles.Controls.Add(Me.Label59)
        Me.GRP_DrilledPiles.Controls.Add(Me.Label60)
        Me.GRP_DrilledPiles.Controls.Add(Me.TXT_Drilled_Nc)
        Me.GRP_DrilledPiles.Controls.Add(Me.Label58)
        Me.GRP_DrilledPiles.Controls.Add(Me.Label57)
        Me.GRP_DrilledPiles.Controls.Add(Me.TXT_Drilled_Cfactor)
        Me.GRP_DrilledPiles.Controls.Add(Me.Label56)
        Me.GRP_DrilledPiles.Controls.Add(Me.Label55)
        Me.GRP_DrilledPiles.Controls.Add(Me.TXT_Drilled_ADH_Steel)
        Me.GRP_DrilledPiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRP_DrilledPiles.Location = New System.Drawing.Point(3, 473)
        Me.GRP_DrilledPiles.Name = "GRP_DrilledPiles"
        Me.GRP_DrilledPiles.Size = New System.Drawing.Size(546, 107)
        Me.GRP_DrilledPiles.TabIndex = 51
        Me.GRP_DrilledPiles.TabStop = False
        Me.GRP_DrilledPiles.Text = "3.c: Options for Drilled piles and caissons for FHWA GEC10 method"
        '
        'Label61
        '
        Me.Label61.Location = New System.Drawing.Point(16, 63)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(142, 20)
        Me.Label61.TabIndex = 56
        Me.Label61.Text = "Bearing capacity in Rock"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Drilled_Bearing
        '
        Me.CBX_Drilled_Bearing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Drilled_Bearing.FormattingEnabled = True
        Me.CBX_Drilled_Bearing.Items.AddRange(New Object() {"Standard equations", "FHWA GEC10 using Nc*"})
        Me.CBX_Drilled_Bearing.Location = New System.Drawing.Point(168, 62)
        Me.CBX_Drilled_Bearing.Name = "CBX_Drilled_Bearing"
        Me.CBX_Drilled_Bearing.Size = New System.Drawing.Size(199, 21)
        Me.CBX_Drilled_Bearing.TabIndex = 55
        '
        'Label59
        '
        Me.Label59.Location = New System.Drawing.Point(219, 87)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(229, 16)
        Me.Label59.TabIndex = 18
        Me.Label59.Text = "2.5 AASHTO (to 3.6) from q= Nc* x Qu"
        '
        'Label60
        '
        Me.Label60.Location = New System.Drawing.Point(18, 83)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(142, 20)
        Me.Label60.TabIndex = 17
        Me.Label60.Text = "Bearing cap. factor Nc*"
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Drilled_Nc
        '
        Me.TXT_Drilled_Nc.Location = New System.Drawing.Point(168, 84)
        Me.TXT_Drilled_Nc.Name = "TXT_Drilled_Nc"
        Me.TXT_Drilled_Nc.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Drilled_Nc.TabIndex = 16
        Me.TXT_Drilled_Nc.Text = "1"
        '
        'Label58
        '
        Me.Label58.Location = New System.Drawing.Point(219, 45)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(229, 16)
        Me.Label58.TabIndex = 15
        Me.Label58.Text = "0.65 to 1.0 for bond into rock, from Qu"
        '
        'Label57
        '
        Me.Label57.Location = New System.Drawing.Point(18, 41)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(142, 20)
        Me.Label57.TabIndex = 14
        Me.Label57.Text = "Skin factor C.rock"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Drilled_Cfactor
        '
        Me.TXT_Drilled_Cfactor.Location = New System.Drawing.Point(168, 41)
        Me.TXT_Drilled_Cfactor.Name = "TXT_Drilled_Cfactor"
        Me.TXT_Drilled_Cfactor.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Drilled_Cfactor.TabIndex = 13
        Me.TXT_Drilled_Cfactor.Text = "1"
        '
        'Label56
        '
        Me.Label56.Location = New System.Drawing.Point(220, 22)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(219, 17)
        Me.Label56.TabIndex = 12
        Me.Label56.Text = "vs. adhesion for concrete (0.25 to 0.50)"
        '
        'Label55
        '
        Me.Label55.Location = New System.Drawing.Point(18, 19)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(142, 20)
        Me.Label55.TabIndex = 11
        Me.Label55.Text = "Adhesion adjust. steel"
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Drilled_ADH_Steel
        '
        Me.TXT_Drilled_ADH_Steel.Location = New System.Drawing.Point(168, 19)
        Me.TXT_Drilled_ADH_Steel.Name = "TXT_Drilled_ADH_Steel"
        Me.TXT_Drilled_ADH_Steel.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Drilled_ADH_Steel.TabIndex = 10
        Me.TXT_Drilled_ADH_Steel.Text = "1"
        '
        'EfgGroupBox10
        '
        Me.EfgGroupBox10.BackColor = System.Drawing.Color.Transparent
        Me.EfgGroupBox10.Controls.Add(Me.CBX_Adhesion_Mode)
        Me.EfgGroupBox10.Controls.Add(Me.PAN_ADH_SINGLE)
        Me.EfgGroupBox10.Controls.Add(Me.TXT_ShaftDisturbC)
        Me.EfgGroupBox10.Controls.Add(Me.CHK_UseShaftDisturb)
        Me.EfgGroupBox10.Controls.Add(Me.PAN_ADH)
        Me.EfgGroupBox10.Controls.Add(Me.Label40)
        Me.EfgGroupBox10.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox10.Location = New System.Drawing.Point(3, 377)
        Me.EfgGroupBox10.Name = "EfgGroupBox10"
        Me.EfgGroupBox10.Size = New System.Drawing.Size(546, 96)
        Me.EfgGroupBox10.TabIndex = 48
        Me.EfgGroupBox10.TabStop = False
        Me.EfgGroupBox10.Text = "3.B. Cohesional Shear Resistance (Cylinder and shaft)"
        '
        'CBX_Adhesion_Mode
        '
        Me.CBX_Adhesion_Mode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Adhesion_Mode.FormattingEnabled = True
        Me.CBX_Adhesion_Mode.Items.AddRange(New Object() {"Trilinear c' or Su", "Single Factor", "Hyperbolic", "FHWA GEC8-CFA piles", "FHWA GEC10-Drilled piles, caissons", "FHWA-AASHTO: Driven Piles", "Randolph-Murphy 1985: Driven piles", "Semple 1984: Driven offshore", "Bowles 1997", "Sladen 1992: 0.4 (Su/Sv)^-0.45 drill, 0.5 driven", "Oneil-Reise 1987: Drilled", "USACE 1991", "IS 2911 (2010)"})
        Me.CBX_Adhesion_Mode.Location = New System.Drawing.Point(3, 21)
        Me.CBX_Adhesion_Mode.Name = "CBX_Adhesion_Mode"
        Me.CBX_Adhesion_Mode.Size = New System.Drawing.Size(159, 21)
        Me.CBX_Adhesion_Mode.TabIndex = 54
        '
        'PAN_ADH_SINGLE
        '
        Me.PAN_ADH_SINGLE.Controls.Add(Me.TXT_Cdens)
        Me.PAN_ADH_SINGLE.Controls.Add(Me.Label3)
        Me.PAN_ADH_SINGLE.Location = New System.Drawing.Point(134, 24)
        Me.PAN_ADH_SINGLE.Name = "PAN_ADH_SINGLE"
        Me.PAN_ADH_SINGLE.Size = New System.Drawing.Size(87, 43)
        Me.PAN_ADH_SINGLE.TabIndex = 55
        Me.PAN_ADH_SINGLE.Visible = False
        '
        'TXT_Cdens
        '
        Me.TXT_Cdens.Location = New System.Drawing.Point(33, 19)
        Me.TXT_Cdens.Name = "TXT_Cdens"
        Me.TXT_Cdens.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Cdens.TabIndex = 12
        Me.TXT_Cdens.Text = "1"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(18, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 18)
        Me.Label3.TabIndex = 46
        Me.Label3.Text = "(0 to 1)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_ShaftDisturbC
        '
        Me.TXT_ShaftDisturbC.Location = New System.Drawing.Point(167, 70)
        Me.TXT_ShaftDisturbC.Name = "TXT_ShaftDisturbC"
        Me.TXT_ShaftDisturbC.Size = New System.Drawing.Size(48, 20)
        Me.TXT_ShaftDisturbC.TabIndex = 53
        Me.TXT_ShaftDisturbC.Text = "1"
        Me.TXT_ShaftDisturbC.Visible = False
        '
        'CHK_UseShaftDisturb
        '
        Me.CHK_UseShaftDisturb.Location = New System.Drawing.Point(5, 70)
        Me.CHK_UseShaftDisturb.Name = "CHK_UseShaftDisturb"
        Me.CHK_UseShaftDisturb.Size = New System.Drawing.Size(160, 20)
        Me.CHK_UseShaftDisturb.TabIndex = 51
        Me.CHK_UseShaftDisturb.Text = "Add. disturbance on shaft"
        '
        'PAN_ADH
        '
        Me.PAN_ADH.Controls.Add(Me.Label32)
        Me.PAN_ADH.Controls.Add(Me.LAB_S3)
        Me.PAN_ADH.Controls.Add(Me.TXT_Ca1)
        Me.PAN_ADH.Controls.Add(Me.Label33)
        Me.PAN_ADH.Controls.Add(Me.Label30)
        Me.PAN_ADH.Controls.Add(Me.LAB_COH)
        Me.PAN_ADH.Controls.Add(Me.TXT_Clim1)
        Me.PAN_ADH.Controls.Add(Me.TXT_Clim2)
        Me.PAN_ADH.Controls.Add(Me.TXT_Ca2)
        Me.PAN_ADH.Location = New System.Drawing.Point(223, 15)
        Me.PAN_ADH.Name = "PAN_ADH"
        Me.PAN_ADH.Size = New System.Drawing.Size(200, 82)
        Me.PAN_ADH.TabIndex = 45
        Me.PAN_ADH.Visible = False
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(3, 34)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(48, 16)
        Me.Label32.TabIndex = 9
        Me.Label32.Text = "c=0 to"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_S3
        '
        Me.LAB_S3.Location = New System.Drawing.Point(65, 17)
        Me.LAB_S3.Name = "LAB_S3"
        Me.LAB_S3.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S3.TabIndex = 44
        Me.LAB_S3.Text = "psi"
        '
        'TXT_Ca1
        '
        Me.TXT_Ca1.Location = New System.Drawing.Point(121, 34)
        Me.TXT_Ca1.Name = "TXT_Ca1"
        Me.TXT_Ca1.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Ca1.TabIndex = 6
        Me.TXT_Ca1.Text = ".8"
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(11, 55)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(48, 16)
        Me.Label33.TabIndex = 10
        Me.Label33.Text = "for c>="
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(113, 2)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(56, 32)
        Me.Label30.TabIndex = 2
        Me.Label30.Text = "Adhesion Factor"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LAB_COH
        '
        Me.LAB_COH.Location = New System.Drawing.Point(48, -1)
        Me.LAB_COH.Name = "LAB_COH"
        Me.LAB_COH.Size = New System.Drawing.Size(62, 21)
        Me.LAB_COH.TabIndex = 4
        Me.LAB_COH.Tag = "Cohesion"
        Me.LAB_COH.Text = "Cohesion "
        Me.LAB_COH.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TXT_Clim1
        '
        Me.TXT_Clim1.Location = New System.Drawing.Point(59, 34)
        Me.TXT_Clim1.Name = "TXT_Clim1"
        Me.TXT_Clim1.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Clim1.TabIndex = 5
        Me.TXT_Clim1.Text = "1"
        '
        'TXT_Clim2
        '
        Me.TXT_Clim2.Location = New System.Drawing.Point(59, 55)
        Me.TXT_Clim2.Name = "TXT_Clim2"
        Me.TXT_Clim2.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Clim2.TabIndex = 7
        Me.TXT_Clim2.Text = "2"
        '
        'TXT_Ca2
        '
        Me.TXT_Ca2.Location = New System.Drawing.Point(121, 55)
        Me.TXT_Ca2.Name = "TXT_Ca2"
        Me.TXT_Ca2.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Ca2.TabIndex = 8
        Me.TXT_Ca2.Text = ".5"
        '
        'Label40
        '
        Me.Label40.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label40.Location = New System.Drawing.Point(116, 42)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(46, 19)
        Me.Label40.TabIndex = 11
        Me.Label40.Text = "a"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label40.Visible = False
        '
        'EfgGroupBox9
        '
        Me.EfgGroupBox9.BackColor = System.Drawing.Color.Transparent
        Me.EfgGroupBox9.Controls.Add(Me.Label49)
        Me.EfgGroupBox9.Controls.Add(Me.Label50)
        Me.EfgGroupBox9.Controls.Add(Me.Label51)
        Me.EfgGroupBox9.Controls.Add(Me.Label47)
        Me.EfgGroupBox9.Controls.Add(Me.Label48)
        Me.EfgGroupBox9.Controls.Add(Me.TXT_DFRC)
        Me.EfgGroupBox9.Controls.Add(Me.Label4)
        Me.EfgGroupBox9.Controls.Add(Me.TXT_DFRP)
        Me.EfgGroupBox9.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox9.Location = New System.Drawing.Point(3, 338)
        Me.EfgGroupBox9.Name = "EfgGroupBox9"
        Me.EfgGroupBox9.Size = New System.Drawing.Size(546, 39)
        Me.EfgGroupBox9.TabIndex = 47
        Me.EfgGroupBox9.TabStop = False
        Me.EfgGroupBox9.Text = "3.A. Frictional Shear Resistance"
        Me.EfgGroupBox9.Visible = False
        '
        'Label49
        '
        Me.Label49.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label49.Location = New System.Drawing.Point(247, 12)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(20, 16)
        Me.Label49.TabIndex = 47
        Me.Label49.Text = "d"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label50
        '
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(249, 15)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(85, 16)
        Me.Label50.TabIndex = 48
        Me.Label50.Text = "on concrete"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label51
        '
        Me.Label51.Location = New System.Drawing.Point(392, 15)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(24, 16)
        Me.Label51.TabIndex = 46
        Me.Label51.Text = "%"
        '
        'Label47
        '
        Me.Label47.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label47.Location = New System.Drawing.Point(28, 11)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(18, 16)
        Me.Label47.TabIndex = 44
        Me.Label47.Text = "d"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label48
        '
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(25, 16)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(63, 18)
        Me.Label48.TabIndex = 45
        Me.Label48.Text = "on steel"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DFRC
        '
        Me.TXT_DFRC.Location = New System.Drawing.Point(341, 11)
        Me.TXT_DFRC.Name = "TXT_DFRC"
        Me.TXT_DFRC.Size = New System.Drawing.Size(48, 20)
        Me.TXT_DFRC.TabIndex = 1
        Me.TXT_DFRC.Text = "1"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(146, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "%"
        '
        'TXT_DFRP
        '
        Me.TXT_DFRP.Location = New System.Drawing.Point(94, 15)
        Me.TXT_DFRP.Name = "TXT_DFRP"
        Me.TXT_DFRP.Size = New System.Drawing.Size(48, 20)
        Me.TXT_DFRP.TabIndex = 1
        Me.TXT_DFRP.Text = "1"
        '
        'EfgGroupBox7
        '
        Me.EfgGroupBox7.BackColor = System.Drawing.Color.Transparent
        Me.EfgGroupBox7.Controls.Add(Me.PAN_BOND)
        Me.EfgGroupBox7.Controls.Add(Me.CHK_UseSoilBonds)
        Me.EfgGroupBox7.Controls.Add(Me.CHK_Pressure)
        Me.EfgGroupBox7.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox7.Location = New System.Drawing.Point(3, 282)
        Me.EfgGroupBox7.Name = "EfgGroupBox7"
        Me.EfgGroupBox7.Size = New System.Drawing.Size(546, 56)
        Me.EfgGroupBox7.TabIndex = 45
        Me.EfgGroupBox7.TabStop = False
        Me.EfgGroupBox7.Text = "2. Use soil-concrete bond strength"
        '
        'PAN_BOND
        '
        Me.PAN_BOND.Controls.Add(Me.Label1)
        Me.PAN_BOND.Controls.Add(Me.TXT_Pressure)
        Me.PAN_BOND.Controls.Add(Me.LAB_Bond)
        Me.PAN_BOND.Location = New System.Drawing.Point(273, 24)
        Me.PAN_BOND.Name = "PAN_BOND"
        Me.PAN_BOND.Size = New System.Drawing.Size(143, 27)
        Me.PAN_BOND.TabIndex = 10
        Me.PAN_BOND.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 21)
        Me.Label1.TabIndex = 9
        Me.Label1.Tag = "Cohesion"
        Me.Label1.Text = "qUlt.Bond"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TXT_Pressure
        '
        Me.TXT_Pressure.Enabled = False
        Me.TXT_Pressure.Location = New System.Drawing.Point(68, 4)
        Me.TXT_Pressure.Name = "TXT_Pressure"
        Me.TXT_Pressure.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Pressure.TabIndex = 3
        Me.TXT_Pressure.Text = "10"
        '
        'LAB_Bond
        '
        Me.LAB_Bond.Location = New System.Drawing.Point(118, 7)
        Me.LAB_Bond.Name = "LAB_Bond"
        Me.LAB_Bond.Size = New System.Drawing.Size(24, 16)
        Me.LAB_Bond.TabIndex = 8
        Me.LAB_Bond.Text = "psi"
        '
        'CHK_UseSoilBonds
        '
        Me.CHK_UseSoilBonds.Location = New System.Drawing.Point(9, 15)
        Me.CHK_UseSoilBonds.Name = "CHK_UseSoilBonds"
        Me.CHK_UseSoilBonds.Size = New System.Drawing.Size(238, 16)
        Me.CHK_UseSoilBonds.TabIndex = 9
        Me.CHK_UseSoilBonds.Text = "Use general soil bond values"
        '
        'CHK_Pressure
        '
        Me.CHK_Pressure.Location = New System.Drawing.Point(9, 33)
        Me.CHK_Pressure.Name = "CHK_Pressure"
        Me.CHK_Pressure.Size = New System.Drawing.Size(165, 18)
        Me.CHK_Pressure.TabIndex = 0
        Me.CHK_Pressure.Text = "Use user ultimate bond"
        '
        'GroupBox8
        '
        Me.GroupBox8.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox8.Controls.Add(Me.PAN_Norlund)
        Me.GroupBox8.Controls.Add(Me.BTN_DistrurbFactors)
        Me.GroupBox8.Controls.Add(Me.CHK_Distrubance)
        Me.GroupBox8.Controls.Add(Me.PAN_LimitFgamma)
        Me.GroupBox8.Controls.Add(Me.CHK_OptionUseBearingLimit)
        Me.GroupBox8.Controls.Add(Me.Label5)
        Me.GroupBox8.Controls.Add(Me.CBX_CylinderMethod)
        Me.GroupBox8.Controls.Add(Me.CHK_IncludeTip)
        Me.GroupBox8.Controls.Add(Me.PAN_SVE)
        Me.GroupBox8.Controls.Add(Me.CHK_IncludeShaftFriction)
        Me.GroupBox8.Controls.Add(Me.CHK_UseLimitSVE)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox8.Location = New System.Drawing.Point(3, 109)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(546, 173)
        Me.GroupBox8.TabIndex = 49
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "1. Include shaft resistance (on fixed length)"
        '
        'BTN_DistrurbFactors
        '
        Me.BTN_DistrurbFactors.Id = "9e0e8ace-8f08-4760-849e-c59ed8af9fc5"
        Me.BTN_DistrurbFactors.Location = New System.Drawing.Point(260, 145)
        Me.BTN_DistrurbFactors.Name = "BTN_DistrurbFactors"
        Me.BTN_DistrurbFactors.Size = New System.Drawing.Size(127, 18)
        Me.BTN_DistrurbFactors.TabIndex = 51
        Me.BTN_DistrurbFactors.Text = "Distrurbance factors"
        Me.BTN_DistrurbFactors.Visible = False
        '
        'CHK_Distrubance
        '
        Me.CHK_Distrubance.Location = New System.Drawing.Point(9, 145)
        Me.CHK_Distrubance.Name = "CHK_Distrubance"
        Me.CHK_Distrubance.Size = New System.Drawing.Size(279, 20)
        Me.CHK_Distrubance.TabIndex = 50
        Me.CHK_Distrubance.Text = "Include disturbance effects for trailing plates"
        '
        'PAN_LimitFgamma
        '
        Me.PAN_LimitFgamma.Controls.Add(Me.Label7)
        Me.PAN_LimitFgamma.Controls.Add(Me.Label8)
        Me.PAN_LimitFgamma.Controls.Add(Me.TXT_LimitBearingFactor)
        Me.PAN_LimitFgamma.Location = New System.Drawing.Point(219, 117)
        Me.PAN_LimitFgamma.Name = "PAN_LimitFgamma"
        Me.PAN_LimitFgamma.Size = New System.Drawing.Size(206, 25)
        Me.PAN_LimitFgamma.TabIndex = 49
        Me.PAN_LimitFgamma.Visible = False
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label7.Location = New System.Drawing.Point(39, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(14, 16)
        Me.Label7.TabIndex = 41
        Me.Label7.Text = "g"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(4, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(115, 19)
        Me.Label8.TabIndex = 42
        Me.Label8.Text = "q= f *       (Nq -1)     f= "
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_LimitBearingFactor
        '
        Me.TXT_LimitBearingFactor.Enabled = False
        Me.TXT_LimitBearingFactor.Location = New System.Drawing.Point(120, 4)
        Me.TXT_LimitBearingFactor.Name = "TXT_LimitBearingFactor"
        Me.TXT_LimitBearingFactor.Size = New System.Drawing.Size(48, 20)
        Me.TXT_LimitBearingFactor.TabIndex = 3
        Me.TXT_LimitBearingFactor.Text = "1"
        '
        'CHK_OptionUseBearingLimit
        '
        Me.CHK_OptionUseBearingLimit.Location = New System.Drawing.Point(9, 120)
        Me.CHK_OptionUseBearingLimit.Name = "CHK_OptionUseBearingLimit"
        Me.CHK_OptionUseBearingLimit.Size = New System.Drawing.Size(165, 22)
        Me.CHK_OptionUseBearingLimit.TabIndex = 48
        Me.CHK_OptionUseBearingLimit.Text = "Use bearing limit"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 57)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(111, 18)
        Me.Label5.TabIndex = 47
        Me.Label5.Text = "Cylinder method"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_CylinderMethod
        '
        Me.CBX_CylinderMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_CylinderMethod.FormattingEnabled = True
        Me.CBX_CylinderMethod.Items.AddRange(New Object() {"Ko: At-rest earth pressures", "Mitsch-Clemence 0.09 e^(0.08 fr)", "FHWA-GEC8 - CFA piles (N60)", "FHWA-GEC10 - Drilled piles, caissons", "AASHTO-Norlund, Driven Piles", "FHWA-GEC8 - CFA (Alt. USA, Mississippi, Lousiana)", "FHWA-GEC8 - Drilled-In-Displacement piles", "FHWA-1999-O'Neil-Reese Drilled Piles", "CALTRANS LRFD 8th (2019) drilled piles", "RIL 230/070 254/2016 (Finland)"})
        Me.CBX_CylinderMethod.Location = New System.Drawing.Point(125, 55)
        Me.CBX_CylinderMethod.Name = "CBX_CylinderMethod"
        Me.CBX_CylinderMethod.Size = New System.Drawing.Size(301, 21)
        Me.CBX_CylinderMethod.TabIndex = 46
        '
        'CHK_IncludeTip
        '
        Me.CHK_IncludeTip.AutoSize = True
        Me.CHK_IncludeTip.Location = New System.Drawing.Point(9, 101)
        Me.CHK_IncludeTip.Name = "CHK_IncludeTip"
        Me.CHK_IncludeTip.Size = New System.Drawing.Size(273, 17)
        Me.CHK_IncludeTip.TabIndex = 45
        Me.CHK_IncludeTip.Text = "Include tip resistance for compression (plugged pipe)"
        Me.CHK_IncludeTip.UseVisualStyleBackColor = True
        '
        'PAN_SVE
        '
        Me.PAN_SVE.Controls.Add(Me.Label43)
        Me.PAN_SVE.Controls.Add(Me.Label45)
        Me.PAN_SVE.Controls.Add(Me.TXT_SVElimit)
        Me.PAN_SVE.Controls.Add(Me.LAB_S2)
        Me.PAN_SVE.Location = New System.Drawing.Point(273, 22)
        Me.PAN_SVE.Name = "PAN_SVE"
        Me.PAN_SVE.Size = New System.Drawing.Size(150, 30)
        Me.PAN_SVE.TabIndex = 44
        Me.PAN_SVE.Visible = False
        '
        'Label43
        '
        Me.Label43.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label43.Location = New System.Drawing.Point(2, 6)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(20, 16)
        Me.Label43.TabIndex = 41
        Me.Label43.Text = "s"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label45
        '
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(12, 10)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(45, 16)
        Me.Label45.TabIndex = 42
        Me.Label45.Text = "v'max"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_SVElimit
        '
        Me.TXT_SVElimit.Enabled = False
        Me.TXT_SVElimit.Location = New System.Drawing.Point(63, 6)
        Me.TXT_SVElimit.Name = "TXT_SVElimit"
        Me.TXT_SVElimit.Size = New System.Drawing.Size(48, 20)
        Me.TXT_SVElimit.TabIndex = 3
        Me.TXT_SVElimit.Text = "1"
        '
        'LAB_S2
        '
        Me.LAB_S2.Location = New System.Drawing.Point(115, 8)
        Me.LAB_S2.Name = "LAB_S2"
        Me.LAB_S2.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S2.TabIndex = 43
        Me.LAB_S2.Text = "psi"
        '
        'CHK_IncludeShaftFriction
        '
        Me.CHK_IncludeShaftFriction.AutoSize = True
        Me.CHK_IncludeShaftFriction.Location = New System.Drawing.Point(9, 13)
        Me.CHK_IncludeShaftFriction.Name = "CHK_IncludeShaftFriction"
        Me.CHK_IncludeShaftFriction.Size = New System.Drawing.Size(138, 17)
        Me.CHK_IncludeShaftFriction.TabIndex = 0
        Me.CHK_IncludeShaftFriction.Text = "Include shaft resistance"
        Me.CHK_IncludeShaftFriction.UseVisualStyleBackColor = True
        '
        'CHK_UseLimitSVE
        '
        Me.CHK_UseLimitSVE.Location = New System.Drawing.Point(28, 30)
        Me.CHK_UseLimitSVE.Name = "CHK_UseLimitSVE"
        Me.CHK_UseLimitSVE.Size = New System.Drawing.Size(239, 22)
        Me.CHK_UseLimitSVE.TabIndex = 2
        Me.CHK_UseLimitSVE.Text = "Use a limiting vertical stress"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel_LimQtensSVE)
        Me.GroupBox1.Controls.Add(Me.CHK_LimitTensionSVE)
        Me.GroupBox1.Controls.Add(Me.PAN_BEARING_FORM)
        Me.GroupBox1.Controls.Add(Me.Label52)
        Me.GroupBox1.Controls.Add(Me.CBX_BearingCapEquation)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(546, 93)
        Me.GroupBox1.TabIndex = 50
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "A. Bearing Capacity Equation"
        '
        'Panel_LimQtensSVE
        '
        Me.Panel_LimQtensSVE.Controls.Add(Me.Label62T)
        Me.Panel_LimQtensSVE.Controls.Add(Me.TXT_MaxPercentQultT)
        Me.Panel_LimQtensSVE.Location = New System.Drawing.Point(330, 37)
        Me.Panel_LimQtensSVE.Name = "Panel_LimQtensSVE"
        Me.Panel_LimQtensSVE.Size = New System.Drawing.Size(108, 27)
        Me.Panel_LimQtensSVE.TabIndex = 57
        Me.Panel_LimQtensSVE.Visible = False
        '
        'Label62T
        '
        Me.Label62T.Location = New System.Drawing.Point(58, 7)
        Me.Label62T.Name = "Label62T"
        Me.Label62T.Size = New System.Drawing.Size(24, 16)
        Me.Label62T.TabIndex = 56
        Me.Label62T.Text = "%"
        '
        'TXT_MaxPercentQultT
        '
        Me.TXT_MaxPercentQultT.Location = New System.Drawing.Point(6, 4)
        Me.TXT_MaxPercentQultT.Name = "TXT_MaxPercentQultT"
        Me.TXT_MaxPercentQultT.Size = New System.Drawing.Size(48, 20)
        Me.TXT_MaxPercentQultT.TabIndex = 55
        Me.TXT_MaxPercentQultT.Text = "1"
        '
        'CHK_LimitTensionSVE
        '
        Me.CHK_LimitTensionSVE.Location = New System.Drawing.Point(8, 36)
        Me.CHK_LimitTensionSVE.Name = "CHK_LimitTensionSVE"
        Me.CHK_LimitTensionSVE.Size = New System.Drawing.Size(320, 31)
        Me.CHK_LimitTensionSVE.TabIndex = 54
        Me.CHK_LimitTensionSVE.Text = "Set ultimate tension stress as percentage of vertical effective stress"
        '
        'PAN_BEARING_FORM
        '
        Me.PAN_BEARING_FORM.Controls.Add(Me.Label53)
        Me.PAN_BEARING_FORM.Controls.Add(Me.CBX_Formulation)
        Me.PAN_BEARING_FORM.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_BEARING_FORM.Location = New System.Drawing.Point(3, 65)
        Me.PAN_BEARING_FORM.Name = "PAN_BEARING_FORM"
        Me.PAN_BEARING_FORM.Size = New System.Drawing.Size(540, 25)
        Me.PAN_BEARING_FORM.TabIndex = 51
        '
        'Label53
        '
        Me.Label53.Location = New System.Drawing.Point(7, 3)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(107, 16)
        Me.Label53.TabIndex = 50
        Me.Label53.Text = "Capacity equation"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Formulation
        '
        Me.CBX_Formulation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Formulation.FormattingEnabled = True
        Me.CBX_Formulation.Items.AddRange(New Object() {"General: Nc c' + (Nq-1) sv + Ng g D", "HeliCap: Nc c' + Nq sv", "HeliCap Custom:  Nc c' + Nq sv (when FR>0)", "FHWA GEC8- CFA Piles: Nc* c' + Nq sv", "FHWA GEC10- Drilled piles: Nc* c' + Nq sv", "AASHTO Driven Piles: Norlund aT sands", "User defined values from Adv. soil tab", "FHWA 1999: Drilled piles O'Neil-Reese", "General with shape and depth factors", "CALTRANS LRFD 8th (2019) drilled piles", "IS 2911 (2010 Indian Code)", "RIL 230/070 254/2016 (Finland)", "Helical Manual (Perko depth-shape factors)"})
        Me.CBX_Formulation.Location = New System.Drawing.Point(119, 2)
        Me.CBX_Formulation.Name = "CBX_Formulation"
        Me.CBX_Formulation.Size = New System.Drawing.Size(304, 21)
        Me.CBX_Formulation.TabIndex = 48
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(15, 16)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(107, 16)
        Me.Label52.TabIndex = 49
        Me.Label52.Text = "Bearing factors"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_BearingCapEquation
        '
        Me.CBX_BearingCapEquation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_BearingCapEquation.FormattingEnabled = True
        Me.CBX_BearingCapEquation.Items.AddRange(New Object() {"Vesic 1974", "Meyerhof/Hansen", "SPT values (must assign SPT record)", "CPT log (must assign CPT log and method)", "Eurocode 7", "Spangler-Handy", "Brinch-Hansen", "Texas Cone SPT (SPT must be Texas cone)", "Salman 2024 rock from Qu (Vesic otherwise)", "TRM-DCP method for Ductile Driven Piles", "Indian code IS 2911 (2010)", "RIL 230/070 254/2016 (Finland)"})
        Me.CBX_BearingCapEquation.Location = New System.Drawing.Point(122, 14)
        Me.CBX_BearingCapEquation.Name = "CBX_BearingCapEquation"
        Me.CBX_BearingCapEquation.Size = New System.Drawing.Size(304, 21)
        Me.CBX_BearingCapEquation.TabIndex = 47
        '
        'CBX_SoilPropertiesFromSPT
        '
        Me.CBX_SoilPropertiesFromSPT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SoilPropertiesFromSPT.FormattingEnabled = True
        Me.CBX_SoilPropertiesFromSPT.Items.AddRange(New Object() {"Strength: From soil type defined properties", "Strength: SPT record  (Perko)", "Strength: SPT record (triaxial compression friction)", "Strength: SPT record Kullhawy-Chen 2007 (GEC10)", "Strength: SPT record Peck", "Strength: SPT  record PILOT database benchmark"})
        Me.CBX_SoilPropertiesFromSPT.Location = New System.Drawing.Point(7, 32)
        Me.CBX_SoilPropertiesFromSPT.Name = "CBX_SoilPropertiesFromSPT"
        Me.CBX_SoilPropertiesFromSPT.Size = New System.Drawing.Size(376, 21)
        Me.CBX_SoilPropertiesFromSPT.TabIndex = 52
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "90726e25-1b61-4495-9be6-256929f41033"
        Me.BTNCancel.Location = New System.Drawing.Point(373, 3)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 23)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "a01296bb-6f86-4c4c-a604-d736219d9fda"
        Me.BTNOk.Location = New System.Drawing.Point(289, 3)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 23)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "OK"
        '
        'formFrameSkinner
        '
        Me.formFrameSkinner.Form = Me
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'TabControl1
        '
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedTabPage = Me.TabPage1
        Me.TabControl1.Size = New System.Drawing.Size(554, 650)
        Me.TabControl1.TabIndex = 54
        Me.TabControl1.TabPages.AddRange(New Elegant.Ui.TabPage() {Me.TabPage1, Me.TabPage2, Me.TabPage3, Me.TabPage4, Me.TabPage5})
        Me.TabControl1.Text = "TabControl1"
        '
        'TabPage1
        '
        Me.TabPage1.ActiveControl = Nothing
        Me.TabPage1.Controls.Add(Me.GRB_Shaft)
        Me.TabPage1.Controls.Add(Me.EfgGroupBox5)
        Me.TabPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPage1.KeyTip = Nothing
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(552, 629)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "1. General"
        '
        'TabPage2
        '
        Me.TabPage2.ActiveControl = Nothing
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.GroupBox5)
        Me.TabPage2.Controls.Add(Me.EfgGroupBox13)
        Me.TabPage2.Controls.Add(Me.GroupBox6)
        Me.TabPage2.Controls.Add(Me.EfgGroupBox11)
        Me.TabPage2.KeyTip = Nothing
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(462, 582)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "2. SPT + Advanced"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.CHK_Est_OCR_Ko_SPT)
        Me.GroupBox3.Controls.Add(Me.CBX_SoilPropertiesFromSPT)
        Me.GroupBox3.Controls.Add(Me.CHK_EST_SU_From_SPT)
        Me.GroupBox3.Controls.Add(Me.CHK_EST_Esoil_From_SPT)
        Me.GroupBox3.Controls.Add(Me.Label46)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(0, 289)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(462, 151)
        Me.GroupBox3.TabIndex = 53
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Estimation of soil parameters from SPT"
        '
        'CHK_Est_OCR_Ko_SPT
        '
        Me.CHK_Est_OCR_Ko_SPT.Location = New System.Drawing.Point(6, 105)
        Me.CHK_Est_OCR_Ko_SPT.Name = "CHK_Est_OCR_Ko_SPT"
        Me.CHK_Est_OCR_Ko_SPT.Size = New System.Drawing.Size(449, 21)
        Me.CHK_Est_OCR_Ko_SPT.TabIndex = 53
        Me.CHK_Est_OCR_Ko_SPT.Text = "Estimate OCR and Ko according to Kullhawy and Chen 2007 (sands, silts, gravels)"
        '
        'CHK_EST_SU_From_SPT
        '
        Me.CHK_EST_SU_From_SPT.Location = New System.Drawing.Point(6, 83)
        Me.CHK_EST_SU_From_SPT.Name = "CHK_EST_SU_From_SPT"
        Me.CHK_EST_SU_From_SPT.Size = New System.Drawing.Size(388, 21)
        Me.CHK_EST_SU_From_SPT.TabIndex = 9
        Me.CHK_EST_SU_From_SPT.Text = "Estimate undrained shear strength for clays (Su) from SPT"
        '
        'CHK_EST_Esoil_From_SPT
        '
        Me.CHK_EST_Esoil_From_SPT.Location = New System.Drawing.Point(7, 59)
        Me.CHK_EST_Esoil_From_SPT.Name = "CHK_EST_Esoil_From_SPT"
        Me.CHK_EST_Esoil_From_SPT.Size = New System.Drawing.Size(388, 21)
        Me.CHK_EST_Esoil_From_SPT.TabIndex = 8
        Me.CHK_EST_Esoil_From_SPT.Text = "Estimate modulus of Elasticity for Soil from SPT"
        '
        'Label46
        '
        Me.Label46.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label46.Location = New System.Drawing.Point(3, 16)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(456, 35)
        Me.Label46.TabIndex = 7
        Me.Label46.Text = "When SPT is used you can estimate other soil properties from the selected SPT rec" &
    "ord"
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox5.Controls.Add(Me.Label29)
        Me.GroupBox5.Controls.Add(Me.Label28)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.TXT_Emod)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox5.Location = New System.Drawing.Point(0, 146)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(462, 143)
        Me.GroupBox5.TabIndex = 52
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "4. Elastic behavior"
        Me.GroupBox5.Visible = False
        '
        'Label29
        '
        Me.Label29.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label29.Location = New System.Drawing.Point(3, 54)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(456, 86)
        Me.Label29.TabIndex = 7
        Me.Label29.Text = resources.GetString("Label29.Text")
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(220, 19)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(132, 17)
        Me.Label28.TabIndex = 6
        Me.Label28.Text = "% Dhelix"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(164, 20)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Elastic modification"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Emod
        '
        Me.TXT_Emod.Location = New System.Drawing.Point(172, 16)
        Me.TXT_Emod.Name = "TXT_Emod"
        Me.TXT_Emod.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Emod.TabIndex = 0
        Me.TXT_Emod.Text = "0.6"
        '
        'EfgGroupBox13
        '
        Me.EfgGroupBox13.BackColor = System.Drawing.Color.Transparent
        Me.EfgGroupBox13.Controls.Add(Me.Label22)
        Me.EfgGroupBox13.Controls.Add(Me.CHK_UserGeoCap)
        Me.EfgGroupBox13.Controls.Add(Me.Label21)
        Me.EfgGroupBox13.Controls.Add(Me.LAB_F2)
        Me.EfgGroupBox13.Controls.Add(Me.LAB_F1)
        Me.EfgGroupBox13.Controls.Add(Me.TXT_FallGeo)
        Me.EfgGroupBox13.Controls.Add(Me.TXT_FmaxGeo)
        Me.EfgGroupBox13.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox13.Location = New System.Drawing.Point(0, 88)
        Me.EfgGroupBox13.Name = "EfgGroupBox13"
        Me.EfgGroupBox13.Size = New System.Drawing.Size(462, 58)
        Me.EfgGroupBox13.TabIndex = 51
        Me.EfgGroupBox13.TabStop = False
        Me.EfgGroupBox13.Text = "3. Custom Geotechnical Capacities"
        Me.EfgGroupBox13.Visible = False
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(6, 34)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(46, 15)
        Me.Label22.TabIndex = 1
        Me.Label22.Text = "Fall"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_UserGeoCap
        '
        Me.CHK_UserGeoCap.Location = New System.Drawing.Point(18, 16)
        Me.CHK_UserGeoCap.Name = "CHK_UserGeoCap"
        Me.CHK_UserGeoCap.Size = New System.Drawing.Size(168, 16)
        Me.CHK_UserGeoCap.TabIndex = 6
        Me.CHK_UserGeoCap.Text = "Use user-defined capacity"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(125, 33)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(47, 19)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Fmax"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_F2
        '
        Me.LAB_F2.Location = New System.Drawing.Point(220, 33)
        Me.LAB_F2.Name = "LAB_F2"
        Me.LAB_F2.Size = New System.Drawing.Size(24, 16)
        Me.LAB_F2.TabIndex = 5
        Me.LAB_F2.Text = "k"
        '
        'LAB_F1
        '
        Me.LAB_F1.Location = New System.Drawing.Point(101, 33)
        Me.LAB_F1.Name = "LAB_F1"
        Me.LAB_F1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_F1.TabIndex = 4
        Me.LAB_F1.Text = "k"
        '
        'TXT_FallGeo
        '
        Me.TXT_FallGeo.Location = New System.Drawing.Point(53, 33)
        Me.TXT_FallGeo.Name = "TXT_FallGeo"
        Me.TXT_FallGeo.Size = New System.Drawing.Size(48, 20)
        Me.TXT_FallGeo.TabIndex = 3
        '
        'TXT_FmaxGeo
        '
        Me.TXT_FmaxGeo.Location = New System.Drawing.Point(172, 33)
        Me.TXT_FmaxGeo.Name = "TXT_FmaxGeo"
        Me.TXT_FmaxGeo.Size = New System.Drawing.Size(48, 20)
        Me.TXT_FmaxGeo.TabIndex = 2
        '
        'GroupBox6
        '
        Me.GroupBox6.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox6.Controls.Add(Me.BTN_FreeColor)
        Me.GroupBox6.Controls.Add(Me.BTN_FixColor)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox6.Location = New System.Drawing.Point(0, 38)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(462, 50)
        Me.GroupBox6.TabIndex = 50
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "2. Color Options"
        '
        'BTN_FreeColor
        '
        Me.BTN_FreeColor.ForeColor = System.Drawing.Color.Red
        Me.BTN_FreeColor.Location = New System.Drawing.Point(125, 14)
        Me.BTN_FreeColor.Name = "BTN_FreeColor"
        Me.BTN_FreeColor.Size = New System.Drawing.Size(119, 24)
        Me.BTN_FreeColor.TabIndex = 1
        Me.BTN_FreeColor.Text = "Free Length"
        '
        'BTN_FixColor
        '
        Me.BTN_FixColor.Location = New System.Drawing.Point(6, 14)
        Me.BTN_FixColor.Name = "BTN_FixColor"
        Me.BTN_FixColor.Size = New System.Drawing.Size(111, 24)
        Me.BTN_FixColor.TabIndex = 0
        Me.BTN_FixColor.Text = "Fixed Body"
        '
        'EfgGroupBox11
        '
        Me.EfgGroupBox11.BackColor = System.Drawing.Color.Transparent
        Me.EfgGroupBox11.Controls.Add(Me.Label25)
        Me.EfgGroupBox11.Controls.Add(Me.TXT_Allfactor)
        Me.EfgGroupBox11.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox11.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox11.Name = "EfgGroupBox11"
        Me.EfgGroupBox11.Size = New System.Drawing.Size(462, 38)
        Me.EfgGroupBox11.TabIndex = 49
        Me.EfgGroupBox11.TabStop = False
        Me.EfgGroupBox11.Text = "1. Structural Allowable Stress Factor"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(8, 16)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(164, 20)
        Me.Label25.TabIndex = 1
        Me.Label25.Text = "Allowable Stress Factor"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Allfactor
        '
        Me.TXT_Allfactor.Location = New System.Drawing.Point(172, 16)
        Me.TXT_Allfactor.Name = "TXT_Allfactor"
        Me.TXT_Allfactor.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Allfactor.TabIndex = 0
        Me.TXT_Allfactor.Text = "0.6"
        '
        'TabPage3
        '
        Me.TabPage3.ActiveControl = Nothing
        Me.TabPage3.Controls.Add(Me.GRB_CorMethod)
        Me.TabPage3.Controls.Add(Me.GRB_DesignTime)
        Me.TabPage3.Controls.Add(Me.CHK_ExamineCorrosion)
        Me.TabPage3.KeyTip = Nothing
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(552, 680)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "3. Corrosion"
        '
        'GRB_CorMethod
        '
        Me.GRB_CorMethod.BackColor = System.Drawing.Color.Transparent
        Me.GRB_CorMethod.Controls.Add(Me.CBX_CORMETHOD)
        Me.GRB_CorMethod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_CorMethod.Location = New System.Drawing.Point(0, 65)
        Me.GRB_CorMethod.Name = "GRB_CorMethod"
        Me.GRB_CorMethod.Size = New System.Drawing.Size(552, 615)
        Me.GRB_CorMethod.TabIndex = 56
        Me.GRB_CorMethod.TabStop = False
        Me.GRB_CorMethod.Text = "Analysis method"
        Me.GRB_CorMethod.Visible = False
        '
        'CBX_CORMETHOD
        '
        Me.CBX_CORMETHOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_CORMETHOD.FormattingEnabled = True
        Me.CBX_CORMETHOD.Items.AddRange(New Object() {"ICC Method AC355", "AASHTO 2004", "AS 2159-2009 (Australia)"})
        Me.CBX_CORMETHOD.Location = New System.Drawing.Point(28, 19)
        Me.CBX_CORMETHOD.Name = "CBX_CORMETHOD"
        Me.CBX_CORMETHOD.Size = New System.Drawing.Size(230, 21)
        Me.CBX_CORMETHOD.TabIndex = 0
        '
        'GRB_DesignTime
        '
        Me.GRB_DesignTime.BackColor = System.Drawing.Color.Transparent
        Me.GRB_DesignTime.Controls.Add(Me.Label2)
        Me.GRB_DesignTime.Controls.Add(Me.Label10)
        Me.GRB_DesignTime.Controls.Add(Me.TXT_TimeDes)
        Me.GRB_DesignTime.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_DesignTime.Location = New System.Drawing.Point(0, 17)
        Me.GRB_DesignTime.Name = "GRB_DesignTime"
        Me.GRB_DesignTime.Size = New System.Drawing.Size(552, 48)
        Me.GRB_DesignTime.TabIndex = 3
        Me.GRB_DesignTime.TabStop = False
        Me.GRB_DesignTime.Text = "A. Design time (this stage)"
        Me.GRB_DesignTime.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(261, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 17)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "years"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(18, 19)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(168, 20)
        Me.Label10.TabIndex = 24
        Me.Label10.Text = "Design time"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_TimeDes
        '
        Me.TXT_TimeDes.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_TimeDes.Location = New System.Drawing.Point(186, 18)
        Me.TXT_TimeDes.Name = "TXT_TimeDes"
        Me.TXT_TimeDes.Size = New System.Drawing.Size(72, 20)
        Me.TXT_TimeDes.TabIndex = 23
        '
        'CHK_ExamineCorrosion
        '
        Me.CHK_ExamineCorrosion.AutoSize = True
        Me.CHK_ExamineCorrosion.BackColor = System.Drawing.Color.Transparent
        Me.CHK_ExamineCorrosion.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_ExamineCorrosion.Location = New System.Drawing.Point(0, 0)
        Me.CHK_ExamineCorrosion.Name = "CHK_ExamineCorrosion"
        Me.CHK_ExamineCorrosion.Size = New System.Drawing.Size(552, 17)
        Me.CHK_ExamineCorrosion.TabIndex = 57
        Me.CHK_ExamineCorrosion.Text = "Examine corrosion effects"
        Me.CHK_ExamineCorrosion.UseVisualStyleBackColor = False
        '
        'TabPage4
        '
        Me.TabPage4.ActiveControl = Nothing
        Me.TabPage4.Controls.Add(Me.GRB_DepthOptions)
        Me.TabPage4.Controls.Add(Me.CHK_DepthAnalysis)
        Me.TabPage4.KeyTip = Nothing
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(552, 680)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "4. Depth analysis"
        '
        'GRB_DepthOptions
        '
        Me.GRB_DepthOptions.BackColor = System.Drawing.Color.Transparent
        Me.GRB_DepthOptions.Controls.Add(Me.Label13)
        Me.GRB_DepthOptions.Controls.Add(Me.LAB_L2)
        Me.GRB_DepthOptions.Controls.Add(Me.LAB_L1)
        Me.GRB_DepthOptions.Controls.Add(Me.Label12)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_DepthSTep)
        Me.GRB_DepthOptions.Controls.Add(Me.Label11)
        Me.GRB_DepthOptions.Controls.Add(Me.TXT_MaxDepth)
        Me.GRB_DepthOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_DepthOptions.Enabled = False
        Me.GRB_DepthOptions.Location = New System.Drawing.Point(0, 17)
        Me.GRB_DepthOptions.Name = "GRB_DepthOptions"
        Me.GRB_DepthOptions.Size = New System.Drawing.Size(552, 120)
        Me.GRB_DepthOptions.TabIndex = 57
        Me.GRB_DepthOptions.TabStop = False
        Me.GRB_DepthOptions.Text = "Depth analysis options"
        '
        'Label13
        '
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label13.Location = New System.Drawing.Point(3, 83)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(546, 34)
        Me.Label13.TabIndex = 53
        Me.Label13.Text = "In this mode, the program calculates the pile capacities for a range of depths"
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(252, 45)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(40, 18)
        Me.LAB_L2.TabIndex = 52
        Me.LAB_L2.Text = "psi"
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(252, 19)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(40, 18)
        Me.LAB_L1.TabIndex = 51
        Me.LAB_L1.Text = "psi"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(69, 44)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(123, 22)
        Me.Label12.TabIndex = 50
        Me.Label12.Text = "Depth step"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DepthSTep
        '
        Me.TXT_DepthSTep.Location = New System.Drawing.Point(196, 45)
        Me.TXT_DepthSTep.Name = "TXT_DepthSTep"
        Me.TXT_DepthSTep.Size = New System.Drawing.Size(54, 20)
        Me.TXT_DepthSTep.TabIndex = 49
        Me.TXT_DepthSTep.Text = "1.5"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(69, 17)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(123, 22)
        Me.Label11.TabIndex = 48
        Me.Label11.Text = "Maximum depth"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_MaxDepth
        '
        Me.TXT_MaxDepth.Location = New System.Drawing.Point(196, 18)
        Me.TXT_MaxDepth.Name = "TXT_MaxDepth"
        Me.TXT_MaxDepth.Size = New System.Drawing.Size(54, 20)
        Me.TXT_MaxDepth.TabIndex = 47
        Me.TXT_MaxDepth.Text = "1.5"
        '
        'CHK_DepthAnalysis
        '
        Me.CHK_DepthAnalysis.AutoSize = True
        Me.CHK_DepthAnalysis.BackColor = System.Drawing.Color.Transparent
        Me.CHK_DepthAnalysis.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_DepthAnalysis.Location = New System.Drawing.Point(0, 0)
        Me.CHK_DepthAnalysis.Name = "CHK_DepthAnalysis"
        Me.CHK_DepthAnalysis.Size = New System.Drawing.Size(552, 17)
        Me.CHK_DepthAnalysis.TabIndex = 1
        Me.CHK_DepthAnalysis.Text = "Investigate capacity for a range of depths"
        Me.CHK_DepthAnalysis.UseVisualStyleBackColor = False
        '
        'TabPage5
        '
        Me.TabPage5.ActiveControl = Nothing
        Me.TabPage5.Controls.Add(Me.GRB_Criteria)
        Me.TabPage5.Controls.Add(Me.GroupBox2)
        Me.TabPage5.Controls.Add(Me.CHK_PerformSettlement)
        Me.TabPage5.KeyTip = Nothing
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(552, 680)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "5. P-y response"
        '
        'GRB_Criteria
        '
        Me.GRB_Criteria.BackColor = System.Drawing.Color.Transparent
        Me.GRB_Criteria.Controls.Add(Me.LST_Sections)
        Me.GRB_Criteria.Controls.Add(Me.Panel2)
        Me.GRB_Criteria.Controls.Add(Me.Label37)
        Me.GRB_Criteria.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_Criteria.Location = New System.Drawing.Point(0, 168)
        Me.GRB_Criteria.Name = "GRB_Criteria"
        Me.GRB_Criteria.Size = New System.Drawing.Size(552, 512)
        Me.GRB_Criteria.TabIndex = 56
        Me.GRB_Criteria.TabStop = False
        Me.GRB_Criteria.Text = "Criteria"
        '
        'LST_Sections
        '
        Me.LST_Sections.AutoArrange = False
        Me.LST_Sections.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.LST_Sections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST_Sections.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LST_Sections.FullRowSelect = True
        Me.LST_Sections.GridLines = True
        Me.LST_Sections.HideSelection = False
        Me.LST_Sections.LabelWrap = False
        Me.LST_Sections.Location = New System.Drawing.Point(3, 108)
        Me.LST_Sections.MultiSelect = False
        Me.LST_Sections.Name = "LST_Sections"
        Me.LST_Sections.Size = New System.Drawing.Size(546, 401)
        Me.LST_Sections.TabIndex = 3
        Me.LST_Sections.UseCompatibleStateImageBehavior = False
        Me.LST_Sections.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Name"
        Me.ColumnHeader1.Width = 125
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Tag = "Fmax"
        Me.ColumnHeader2.Text = "a"
        Me.ColumnHeader2.Width = 50
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Tag = "Rmax"
        Me.ColumnHeader3.Text = "Bpl"
        Me.ColumnHeader3.Width = 50
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Tag = "FmaxT"
        Me.ColumnHeader4.Text = "Bs"
        Me.ColumnHeader4.Width = 50
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Tag = "RmaxT"
        Me.ColumnHeader5.Text = "m"
        Me.ColumnHeader5.Width = 50
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Type"
        Me.ColumnHeader6.Width = 50
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TXT_mEL)
        Me.Panel2.Controls.Add(Me.TXT_A)
        Me.Panel2.Controls.Add(Me.BTN_PY_Criteria)
        Me.Panel2.Controls.Add(Me.TXT_Bpl)
        Me.Panel2.Controls.Add(Me.Label18)
        Me.Panel2.Controls.Add(Me.Label31)
        Me.Panel2.Controls.Add(Me.Label24)
        Me.Panel2.Controls.Add(Me.Label34)
        Me.Panel2.Controls.Add(Me.Label36)
        Me.Panel2.Controls.Add(Me.Label35)
        Me.Panel2.Controls.Add(Me.Label27)
        Me.Panel2.Controls.Add(Me.Label26)
        Me.Panel2.Controls.Add(Me.TXT_Bs)
        Me.Panel2.Controls.Add(Me.Label23)
        Me.Panel2.Controls.Add(Me.Label15)
        Me.Panel2.Controls.Add(Me.Label20)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.Label19)
        Me.Panel2.Controls.Add(Me.Label17)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(3, 38)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(546, 70)
        Me.Panel2.TabIndex = 4
        '
        'TXT_mEL
        '
        Me.TXT_mEL.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_mEL.Enabled = False
        Me.TXT_mEL.Location = New System.Drawing.Point(252, 6)
        Me.TXT_mEL.Name = "TXT_mEL"
        Me.TXT_mEL.Size = New System.Drawing.Size(36, 20)
        Me.TXT_mEL.TabIndex = 12
        Me.TXT_mEL.Text = "m"
        '
        'TXT_A
        '
        Me.TXT_A.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_A.Enabled = False
        Me.TXT_A.Location = New System.Drawing.Point(48, 5)
        Me.TXT_A.Name = "TXT_A"
        Me.TXT_A.Size = New System.Drawing.Size(36, 20)
        Me.TXT_A.TabIndex = 1
        Me.TXT_A.Text = "a"
        '
        'BTN_PY_Criteria
        '
        Me.BTN_PY_Criteria.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_PY_Criteria.Id = "dd7f9cfb-519b-4a84-9648-7ea6d19c37b0"
        Me.BTN_PY_Criteria.Location = New System.Drawing.Point(471, 0)
        Me.BTN_PY_Criteria.Name = "BTN_PY_Criteria"
        Me.BTN_PY_Criteria.Size = New System.Drawing.Size(75, 70)
        Me.BTN_PY_Criteria.TabIndex = 59
        Me.BTN_PY_Criteria.Text = "Edit pile settlement acceptance criteria"
        Me.BTN_PY_Criteria.WordWrap = True
        '
        'TXT_Bpl
        '
        Me.TXT_Bpl.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Bpl.Enabled = False
        Me.TXT_Bpl.Location = New System.Drawing.Point(99, 6)
        Me.TXT_Bpl.Name = "TXT_Bpl"
        Me.TXT_Bpl.Size = New System.Drawing.Size(36, 20)
        Me.TXT_Bpl.TabIndex = 3
        Me.TXT_Bpl.Text = "Bpl"
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(27, 51)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(21, 15)
        Me.Label18.TabIndex = 14
        Me.Label18.Text = "PL"
        '
        'Label31
        '
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(144, 19)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(21, 15)
        Me.Label31.TabIndex = 5
        Me.Label31.Text = "PL"
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(221, 19)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(21, 15)
        Me.Label24.TabIndex = 9
        Me.Label24.Text = "S"
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(7, 6)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(39, 17)
        Me.Label34.TabIndex = 0
        Me.Label34.Text = "y ="
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(134, 6)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(21, 19)
        Me.Label36.TabIndex = 4
        Me.Label36.Text = "D"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(81, 6)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(21, 19)
        Me.Label35.TabIndex = 2
        Me.Label35.Text = "+"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(211, 6)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(21, 19)
        Me.Label27.TabIndex = 8
        Me.Label27.Text = "D"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(158, 6)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(21, 19)
        Me.Label26.TabIndex = 6
        Me.Label26.Text = "+"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TXT_Bs
        '
        Me.TXT_Bs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Bs.Enabled = False
        Me.TXT_Bs.Location = New System.Drawing.Point(175, 6)
        Me.TXT_Bs.Name = "TXT_Bs"
        Me.TXT_Bs.Size = New System.Drawing.Size(36, 20)
        Me.TXT_Bs.TabIndex = 7
        Me.TXT_Bs.Text = "Bs"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(289, 6)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(71, 19)
        Me.Label23.TabIndex = 10
        Me.Label23.Text = "P L / A E"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(211, 39)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(125, 19)
        Me.Label15.TabIndex = 18
        Me.Label15.Text = "= Shaft diameter"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(235, 6)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(21, 19)
        Me.Label20.TabIndex = 11
        Me.Label20.Text = "+"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(46, 38)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(125, 19)
        Me.Label14.TabIndex = 17
        Me.Label14.Text = "= Plate diameter"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(192, 52)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(21, 15)
        Me.Label16.TabIndex = 16
        Me.Label16.Text = "S"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(17, 38)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(21, 19)
        Me.Label19.TabIndex = 13
        Me.Label19.Text = "D"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(182, 39)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(21, 19)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "D"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label37
        '
        Me.Label37.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label37.Location = New System.Drawing.Point(3, 16)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(546, 22)
        Me.Label37.TabIndex = 19
        Me.Label37.Text = "Equations are used to determine ultimate pile capacity from settlement criteria"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.Label54)
        Me.GroupBox2.Controls.Add(Me.TXT_EXP_Rf)
        Me.GroupBox2.Controls.Add(Me.CHK_Settlement_IncludeCorrosion)
        Me.GroupBox2.Controls.Add(Me.CHK_DefineCapfromPY)
        Me.GroupBox2.Controls.Add(Me.Label42)
        Me.GroupBox2.Controls.Add(Me.Label44)
        Me.GroupBox2.Controls.Add(Me.TXT_Settlement_Aeff)
        Me.GroupBox2.Controls.Add(Me.LAB_DX2)
        Me.GroupBox2.Controls.Add(Me.Label41)
        Me.GroupBox2.Controls.Add(Me.TXT_Ymax)
        Me.GroupBox2.Controls.Add(Me.Label39)
        Me.GroupBox2.Controls.Add(Me.TXT_Shaft_EXP)
        Me.GroupBox2.Controls.Add(Me.Label38)
        Me.GroupBox2.Controls.Add(Me.TXT_Rm)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 17)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(552, 151)
        Me.GroupBox2.TabIndex = 60
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Typical P-y criterion equation"
        '
        'Label54
        '
        Me.Label54.Location = New System.Drawing.Point(288, 56)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(115, 19)
        Me.Label54.TabIndex = 64
        Me.Label54.Text = "Exp model Rf"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_EXP_Rf
        '
        Me.TXT_EXP_Rf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_EXP_Rf.Location = New System.Drawing.Point(407, 56)
        Me.TXT_EXP_Rf.Name = "TXT_EXP_Rf"
        Me.TXT_EXP_Rf.Size = New System.Drawing.Size(36, 20)
        Me.TXT_EXP_Rf.TabIndex = 63
        Me.TXT_EXP_Rf.Text = "1"
        '
        'CHK_Settlement_IncludeCorrosion
        '
        Me.CHK_Settlement_IncludeCorrosion.AutoSize = True
        Me.CHK_Settlement_IncludeCorrosion.BackColor = System.Drawing.Color.Transparent
        Me.CHK_Settlement_IncludeCorrosion.Location = New System.Drawing.Point(7, 37)
        Me.CHK_Settlement_IncludeCorrosion.Name = "CHK_Settlement_IncludeCorrosion"
        Me.CHK_Settlement_IncludeCorrosion.Size = New System.Drawing.Size(216, 17)
        Me.CHK_Settlement_IncludeCorrosion.TabIndex = 62
        Me.CHK_Settlement_IncludeCorrosion.Text = "Include corrosion effects in PY response"
        Me.CHK_Settlement_IncludeCorrosion.UseVisualStyleBackColor = False
        '
        'CHK_DefineCapfromPY
        '
        Me.CHK_DefineCapfromPY.AutoSize = True
        Me.CHK_DefineCapfromPY.BackColor = System.Drawing.Color.Transparent
        Me.CHK_DefineCapfromPY.Location = New System.Drawing.Point(7, 17)
        Me.CHK_DefineCapfromPY.Name = "CHK_DefineCapfromPY"
        Me.CHK_DefineCapfromPY.Size = New System.Drawing.Size(233, 17)
        Me.CHK_DefineCapfromPY.TabIndex = 61
        Me.CHK_DefineCapfromPY.Text = "Calculate design capacity from PY response"
        Me.CHK_DefineCapfromPY.UseVisualStyleBackColor = False
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(284, 123)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(71, 19)
        Me.Label42.TabIndex = 29
        Me.Label42.Text = "%"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label44
        '
        Me.Label44.Location = New System.Drawing.Point(7, 123)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(236, 19)
        Me.Label44.TabIndex = 28
        Me.Label44.Text = "Effective area percentage factor Aeff"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Settlement_Aeff
        '
        Me.TXT_Settlement_Aeff.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Settlement_Aeff.Location = New System.Drawing.Point(245, 123)
        Me.TXT_Settlement_Aeff.Name = "TXT_Settlement_Aeff"
        Me.TXT_Settlement_Aeff.Size = New System.Drawing.Size(36, 20)
        Me.TXT_Settlement_Aeff.TabIndex = 27
        Me.TXT_Settlement_Aeff.Text = "1"
        '
        'LAB_DX2
        '
        Me.LAB_DX2.Location = New System.Drawing.Point(284, 101)
        Me.LAB_DX2.Name = "LAB_DX2"
        Me.LAB_DX2.Size = New System.Drawing.Size(71, 19)
        Me.LAB_DX2.TabIndex = 26
        Me.LAB_DX2.Text = "P L / A E"
        Me.LAB_DX2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(7, 101)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(236, 19)
        Me.Label41.TabIndex = 25
        Me.Label41.Text = "Maximum settlement yMax"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Ymax
        '
        Me.TXT_Ymax.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Ymax.Location = New System.Drawing.Point(245, 101)
        Me.TXT_Ymax.Name = "TXT_Ymax"
        Me.TXT_Ymax.Size = New System.Drawing.Size(36, 20)
        Me.TXT_Ymax.TabIndex = 24
        Me.TXT_Ymax.Text = "1"
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(6, 78)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(236, 19)
        Me.Label39.TabIndex = 23
        Me.Label39.Text = "Advanced non-linear exponent for shaft mS"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Shaft_EXP
        '
        Me.TXT_Shaft_EXP.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Shaft_EXP.Location = New System.Drawing.Point(245, 78)
        Me.TXT_Shaft_EXP.Name = "TXT_Shaft_EXP"
        Me.TXT_Shaft_EXP.Size = New System.Drawing.Size(36, 20)
        Me.TXT_Shaft_EXP.TabIndex = 22
        Me.TXT_Shaft_EXP.Text = "1"
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(5, 57)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(236, 19)
        Me.Label38.TabIndex = 21
        Me.Label38.Text = "Inflection factor for shaft response Rm"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Rm
        '
        Me.TXT_Rm.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Rm.Location = New System.Drawing.Point(245, 57)
        Me.TXT_Rm.Name = "TXT_Rm"
        Me.TXT_Rm.Size = New System.Drawing.Size(36, 20)
        Me.TXT_Rm.TabIndex = 20
        Me.TXT_Rm.Text = "1"
        '
        'CHK_PerformSettlement
        '
        Me.CHK_PerformSettlement.AutoSize = True
        Me.CHK_PerformSettlement.BackColor = System.Drawing.Color.Transparent
        Me.CHK_PerformSettlement.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_PerformSettlement.Location = New System.Drawing.Point(0, 0)
        Me.CHK_PerformSettlement.Name = "CHK_PerformSettlement"
        Me.CHK_PerformSettlement.Size = New System.Drawing.Size(552, 17)
        Me.CHK_PerformSettlement.TabIndex = 58
        Me.CHK_PerformSettlement.Text = "Perform settlement analysis (program estimates pile settlement behavior)"
        Me.CHK_PerformSettlement.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CHK_ALLSTAGES)
        Me.Panel1.Controls.Add(Me.CHK_ApplyToAll)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 650)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(554, 29)
        Me.Panel1.TabIndex = 55
        '
        'CHK_ALLSTAGES
        '
        Me.CHK_ALLSTAGES.Checked = True
        Me.CHK_ALLSTAGES.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_ALLSTAGES.Location = New System.Drawing.Point(175, 4)
        Me.CHK_ALLSTAGES.Name = "CHK_ALLSTAGES"
        Me.CHK_ALLSTAGES.Size = New System.Drawing.Size(113, 22)
        Me.CHK_ALLSTAGES.TabIndex = 55
        Me.CHK_ALLSTAGES.Text = "All stages"
        '
        'CHK_ApplyToAll
        '
        Me.CHK_ApplyToAll.Location = New System.Drawing.Point(7, 3)
        Me.CHK_ApplyToAll.Name = "CHK_ApplyToAll"
        Me.CHK_ApplyToAll.Size = New System.Drawing.Size(165, 22)
        Me.CHK_ApplyToAll.TabIndex = 54
        Me.CHK_ApplyToAll.Text = "Apply to all design sections"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TabControl1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(554, 650)
        Me.Panel3.TabIndex = 56
        '
        'CBX_Norlund
        '
        Me.CBX_Norlund.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Norlund.FormattingEnabled = True
        Me.CBX_Norlund.Items.AddRange(New Object() {"Standard method", "Limit interface friction to user values", "Enhanced reductions to match monotube tests"})
        Me.CBX_Norlund.Location = New System.Drawing.Point(122, 4)
        Me.CBX_Norlund.Name = "CBX_Norlund"
        Me.CBX_Norlund.Size = New System.Drawing.Size(301, 21)
        Me.CBX_Norlund.TabIndex = 52
        '
        'PAN_Norlund
        '
        Me.PAN_Norlund.Controls.Add(Me.Label62)
        Me.PAN_Norlund.Controls.Add(Me.CBX_Norlund)
        Me.PAN_Norlund.Location = New System.Drawing.Point(3, 76)
        Me.PAN_Norlund.Name = "PAN_Norlund"
        Me.PAN_Norlund.Size = New System.Drawing.Size(431, 27)
        Me.PAN_Norlund.TabIndex = 53
        '
        'Label62
        '
        Me.Label62.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label62.Location = New System.Drawing.Point(8, 6)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(111, 18)
        Me.Label62.TabIndex = 53
        Me.Label62.Text = "Norlund"
        Me.Label62.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FRM_HelicalAnalysisSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(554, 679)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_HelicalAnalysisSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Pile capacity analysis settings"
        Me.EfgGroupBox5.ResumeLayout(False)
        Me.EfgGroupBox5.PerformLayout()
        Me.GRB_Shaft.ResumeLayout(False)
        Me.GRP_DrilledPiles.ResumeLayout(False)
        Me.GRP_DrilledPiles.PerformLayout()
        Me.EfgGroupBox10.ResumeLayout(False)
        Me.EfgGroupBox10.PerformLayout()
        Me.PAN_ADH_SINGLE.ResumeLayout(False)
        Me.PAN_ADH_SINGLE.PerformLayout()
        Me.PAN_ADH.ResumeLayout(False)
        Me.PAN_ADH.PerformLayout()
        Me.EfgGroupBox9.ResumeLayout(False)
        Me.EfgGroupBox9.PerformLayout()
        Me.EfgGroupBox7.ResumeLayout(False)
        Me.PAN_BOND.ResumeLayout(False)
        Me.PAN_BOND.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.PAN_LimitFgamma.ResumeLayout(False)
        Me.PAN_LimitFgamma.PerformLayout()
        Me.PAN_SVE.ResumeLayout(False)
        Me.PAN_SVE.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel_LimQtensSVE.ResumeLayout(False)
        Me.Panel_LimQtensSVE.PerformLayout()
        Me.PAN_BEARING_FORM.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.EfgGroupBox13.ResumeLayout(False)
        Me.EfgGroupBox13.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.EfgGroupBox11.ResumeLayout(False)
        Me.EfgGroupBox11.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GRB_CorMethod.ResumeLayout(False)
        Me.GRB_DesignTime.ResumeLayout(False)
        Me.GRB_DesignTime.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.GRB_DepthOptions.ResumeLayout(False)
        Me.GRB_DepthOptions.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.GRB_Criteria.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.PAN_Norlund.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
