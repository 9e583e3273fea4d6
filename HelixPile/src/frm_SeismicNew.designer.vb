Partial Class FRM_SeismicNew
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata con l'utilizzo di Progettazione Windows Form.  
    'Non modificarla con l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.Label23 = New Elegant.Ui.Label()
		Me.Label22 = New Elegant.Ui.Label()
		Me.CH_UseEQ = New Elegant.Ui.CheckBox()
		Me.TXT_Ay = New Elegant.Ui.TextBox()
		Me.Label19 = New Elegant.Ui.Label()
		Me.TXT_Ax = New Elegant.Ui.TextBox()
		Me.Label20 = New Elegant.Ui.Label()
		Me.GRB3 = New System.Windows.Forms.GroupBox()
		Me.GRB3C = New System.Windows.Forms.GroupBox()
		Me.GRB_3C2 = New System.Windows.Forms.GroupBox()
		Me.BTN_VmaxByAmax = New Elegant.Ui.Button()
		Me.LAB_DX1 = New Elegant.Ui.Label()
		Me.LAB_Amax = New Elegant.Ui.Label()
		Me.LAB_Vmax = New Elegant.Ui.Label()
		Me.BTN_CalcRdisplacement = New Elegant.Ui.Button()
		Me.TXT_aMax = New Elegant.Ui.TextBox()
		Me.Label10 = New Elegant.Ui.Label()
		Me.TXT_Vmax = New Elegant.Ui.TextBox()
		Me.Label11 = New Elegant.Ui.Label()
		Me.TXT_VmaxByAmax = New Elegant.Ui.TextBox()
		Me.Label9 = New Elegant.Ui.Label()
		Me.TXT_EQ_Dx = New Elegant.Ui.TextBox()
		Me.Label8 = New Elegant.Ui.Label()
		Me.GRB_3C1 = New System.Windows.Forms.GroupBox()
		Me.BTN_EQ_R = New Elegant.Ui.Button()
		Me.DropDown_Ruser = New Elegant.Ui.DropDown()
		Me.TXT_EQ_R = New Elegant.Ui.TextBox()
		Me.Label7 = New Elegant.Ui.Label()
		Me.GRB_3C3 = New System.Windows.Forms.GroupBox()
		Me.BTN_R_DM08_Calculate = New Elegant.Ui.Button()
		Me.Label13 = New Elegant.Ui.Label()
		Me.Label14 = New Elegant.Ui.Label()
		Me.TXT_ITA_bFactor = New Elegant.Ui.TextBox()
		Me.b = New Elegant.Ui.Label()
		Me.TXT_ITA_aFactor = New Elegant.Ui.TextBox()
		Me.Label16 = New Elegant.Ui.Label()
		Me.TXT_Hwall = New Elegant.Ui.TextBox()
		Me.Label17 = New Elegant.Ui.Label()
		Me.TXT_ITA_Us = New Elegant.Ui.TextBox()
		Me.Label18 = New Elegant.Ui.Label()
		Me.CHK_ItaManual = New Elegant.Ui.CheckBox()
		Me.GRB3B = New System.Windows.Forms.GroupBox()
		Me.RB_R_LiaoWhitman = New Elegant.Ui.RadioButton()
		Me.RB_R_RichardsElms = New Elegant.Ui.RadioButton()
		Me.RB_R_BuildingCode = New Elegant.Ui.RadioButton()
		Me.RB_R_User = New Elegant.Ui.RadioButton()
		Me.GroupBox7 = New System.Windows.Forms.GroupBox()
		Me.RB_Wall_Rigid = New Elegant.Ui.RadioButton()
		Me.RB_Wall_Flexible = New Elegant.Ui.RadioButton()
		Me.PopupMenu1 = New Elegant.Ui.PopupMenu(Me.components)
		Me.GRB2 = New System.Windows.Forms.GroupBox()
		Me.GRB2B = New System.Windows.Forms.GroupBox()
		Me.TXT_EQ_Fo = New Elegant.Ui.TextBox()
		Me.LAB_Fo = New Elegant.Ui.Label()
		Me.BTN_EQ_St = New Elegant.Ui.Button()
		Me.BTN_EQ_S = New Elegant.Ui.Button()
		Me.BTN_I = New Elegant.Ui.Button()
		Me.BTN_aBase = New Elegant.Ui.Button()
		Me.Label12 = New Elegant.Ui.Label()
		Me.TXT_EQ_St = New Elegant.Ui.TextBox()
		Me.Label5 = New Elegant.Ui.Label()
		Me.TXT_EQ_S = New Elegant.Ui.TextBox()
		Me.Label6 = New Elegant.Ui.Label()
		Me.TXT_EQ_I = New Elegant.Ui.TextBox()
		Me.Label4 = New Elegant.Ui.Label()
		Me.TXT_AxBase = New Elegant.Ui.TextBox()
		Me.Label3 = New Elegant.Ui.Label()
		Me.GroupBox8 = New System.Windows.Forms.GroupBox()
		Me.LST_EQ_SoilClass = New Elegant.Ui.ComboBox()
		Me.Label2 = New Elegant.Ui.Label()
		Me.LST_EQ_Code = New Elegant.Ui.ComboBox()
		Me.Label1 = New Elegant.Ui.Label()
		Me.CHK_EQ_UseCodeAx = New Elegant.Ui.CheckBox()
		Me.RB_WOOD_EXTERNAL = New Elegant.Ui.RadioButton()
		Me.GRB_4 = New System.Windows.Forms.GroupBox()
		Me.CBX_Method = New System.Windows.Forms.ComboBox()
		Me.PANEL_FLEXIBLE = New Elegant.Ui.Panel()
		Me.BTN_Edit_CustomPress = New System.Windows.Forms.Button()
		Me.EFG7_UserEQ = New System.Windows.Forms.GroupBox()
		Me.PAN_EQ_USER = New System.Windows.Forms.Panel()
		Me.TXT_EQ_Pbot = New Elegant.Ui.TextBox()
		Me.TXT_EQ_Ptop = New Elegant.Ui.TextBox()
		Me.TXT_EQ_Zbot = New Elegant.Ui.TextBox()
		Me.TXT_EQ_Ztop = New Elegant.Ui.TextBox()
		Me.Label24 = New Elegant.Ui.Label()
		Me.Label21 = New Elegant.Ui.Label()
		Me.LAB_S2 = New Elegant.Ui.Label()
		Me.LAB_S1 = New Elegant.Ui.Label()
		Me.Label26 = New Elegant.Ui.Label()
		Me.Label27 = New Elegant.Ui.Label()
		Me.Panel4 = New Elegant.Ui.Panel()
		Me.Panel3 = New Elegant.Ui.Panel()
		Me.Label25 = New System.Windows.Forms.Label()
		Me.GRB_TrapezoidalPressures = New System.Windows.Forms.GroupBox()
		Me.CBX_MO_Formulation = New System.Windows.Forms.ComboBox()
		Me.CHK_EQ_UseCustomTrapezoi = New System.Windows.Forms.CheckBox()
		Me.Panel_TrapValues = New System.Windows.Forms.Panel()
		Me.Label31 = New Elegant.Ui.Label()
		Me.Label30 = New Elegant.Ui.Label()
		Me.TXT_EQ_TrapezoidTop = New Elegant.Ui.TextBox()
		Me.Panel5 = New Elegant.Ui.Panel()
		Me.Label15 = New Elegant.Ui.Label()
		Me.TXT_EQ_B = New Elegant.Ui.TextBox()
		Me.PANEL_RIGIG = New Elegant.Ui.Panel()
		Me.Panel6 = New Elegant.Ui.Panel()
		Me.Label28 = New System.Windows.Forms.Label()
		Me.EFG_Water = New System.Windows.Forms.GroupBox()
		Me.CHK_IgnoreFreeWaterHydrodynamic = New Elegant.Ui.CheckBox()
		Me.CHK_EQ_HydroPressures = New Elegant.Ui.CheckBox()
		Me.PANEL_Ru = New Elegant.Ui.Panel()
		Me.Label29 = New Elegant.Ui.Label()
		Me.TXT_EQ_Ru = New Elegant.Ui.TextBox()
		Me.LAB_EQ_ExcessRu = New Elegant.Ui.Label()
		Me.RB_EQwatAuto = New Elegant.Ui.RadioButton()
		Me.RB_EQ_Impervious = New Elegant.Ui.RadioButton()
		Me.RB_EQ_Pervious = New Elegant.Ui.RadioButton()
		Me.ContextMenuExtenderProvider1 = New Elegant.Ui.ContextMenuExtenderProvider(Me.components)
		Me.Panel2 = New System.Windows.Forms.Panel()
		Me.GroupBox13 = New System.Windows.Forms.GroupBox()
		Me.CheckBox2 = New Elegant.Ui.CheckBox()
		Me.GroupBox6 = New System.Windows.Forms.GroupBox()
		Me.CHK_IncludeWallInertia = New Elegant.Ui.CheckBox()
		Me.EFG_Depth = New System.Windows.Forms.GroupBox()
		Me.RB_EQtoBottom = New Elegant.Ui.RadioButton()
		Me.RB_EQtoHexc = New Elegant.Ui.RadioButton()
		Me.CNTM_Importance = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.BuildingsCat1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.BuildingsCat214ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.BuildingsCat310ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.BridgesCat113ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.BridgesCat210ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.CNTM_VmaxByAmax = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.Vmax_Rock = New System.Windows.Forms.ToolStripMenuItem()
		Me.Vmax_Soil = New System.Windows.Forms.ToolStripMenuItem()
		Me.CNTM_Abase = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.Zone1 = New System.Windows.Forms.ToolStripMenuItem()
		Me.Zone2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.Zone3 = New System.Windows.Forms.ToolStripMenuItem()
		Me.Zone4 = New System.Windows.Forms.ToolStripMenuItem()
		Me.Zone5 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ZoneOther = New System.Windows.Forms.ToolStripMenuItem()
		Me.CNTM_S = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.S_CatA = New System.Windows.Forms.ToolStripMenuItem()
		Me.S_CatB = New System.Windows.Forms.ToolStripMenuItem()
		Me.S_CatC = New System.Windows.Forms.ToolStripMenuItem()
		Me.S_CatD = New System.Windows.Forms.ToolStripMenuItem()
		Me.S_CatE = New System.Windows.Forms.ToolStripMenuItem()
		Me.S_catF = New System.Windows.Forms.ToolStripMenuItem()
		Me.S_CatOtherOptions = New System.Windows.Forms.ToolStripMenuItem()
		Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.SETR_To1 = New System.Windows.Forms.ToolStripMenuItem()
		Me.SETR_AdmitableDX = New System.Windows.Forms.ToolStripMenuItem()
		Me.SetR_AdmitableDX_EQ = New System.Windows.Forms.ToolStripMenuItem()
		Me.CNTM_Stopo = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.T1_St = New System.Windows.Forms.ToolStripMenuItem()
		Me.T2_St = New System.Windows.Forms.ToolStripMenuItem()
		Me.T3_St = New System.Windows.Forms.ToolStripMenuItem()
		Me.T4_St = New System.Windows.Forms.ToolStripMenuItem()
		Me.CNTM_R = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
		Me.BTN_ComputeAx = New Elegant.Ui.Button()
		Me.Panel1 = New Elegant.Ui.Panel()
		Me.BTN_cancel = New Elegant.Ui.Button()
		Me.BTN_ok = New Elegant.Ui.Button()
		Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
		Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
		Me.Panel7 = New System.Windows.Forms.Panel()
		Me.Panel8 = New System.Windows.Forms.Panel()
		Me.GroupBox1.SuspendLayout()
		Me.GRB3.SuspendLayout()
		Me.GRB3C.SuspendLayout()
		Me.GRB_3C2.SuspendLayout()
		Me.GRB_3C1.SuspendLayout()
		Me.GRB_3C3.SuspendLayout()
		Me.GRB3B.SuspendLayout()
		Me.GroupBox7.SuspendLayout()
		CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.GRB2.SuspendLayout()
		Me.GRB2B.SuspendLayout()
		Me.GroupBox8.SuspendLayout()
		Me.GRB_4.SuspendLayout()
		Me.PANEL_FLEXIBLE.SuspendLayout()
		Me.EFG7_UserEQ.SuspendLayout()
		Me.PAN_EQ_USER.SuspendLayout()
		Me.Panel3.SuspendLayout()
		Me.GRB_TrapezoidalPressures.SuspendLayout()
		Me.Panel_TrapValues.SuspendLayout()
		Me.Panel5.SuspendLayout()
		Me.PANEL_RIGIG.SuspendLayout()
		Me.Panel6.SuspendLayout()
		Me.EFG_Water.SuspendLayout()
		Me.PANEL_Ru.SuspendLayout()
		Me.Panel2.SuspendLayout()
		Me.GroupBox13.SuspendLayout()
		Me.GroupBox6.SuspendLayout()
		Me.EFG_Depth.SuspendLayout()
		Me.CNTM_Importance.SuspendLayout()
		Me.CNTM_VmaxByAmax.SuspendLayout()
		Me.CNTM_Abase.SuspendLayout()
		Me.CNTM_S.SuspendLayout()
		Me.ContextMenuStrip1.SuspendLayout()
		Me.CNTM_Stopo.SuspendLayout()
		Me.CNTM_R.SuspendLayout()
		CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Panel7.SuspendLayout()
		Me.SuspendLayout()
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.Label23)
		Me.GroupBox1.Controls.Add(Me.Label22)
		Me.GroupBox1.Controls.Add(Me.CH_UseEQ)
		Me.GroupBox1.Controls.Add(Me.TXT_Ay)
		Me.GroupBox1.Controls.Add(Me.Label19)
		Me.GroupBox1.Controls.Add(Me.TXT_Ax)
		Me.GroupBox1.Controls.Add(Me.Label20)
		Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GroupBox1.Location = New System.Drawing.Point(2, 2)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(404, 60)
		Me.GroupBox1.TabIndex = 0
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "1. Design Accelerations"
		'
		'Label23
		'
		Me.Label23.Location = New System.Drawing.Point(360, 38)
		Me.Label23.Name = "Label23"
		Me.Label23.Size = New System.Drawing.Size(38, 16)
		Me.Label23.TabIndex = 16
		Me.Label23.Text = "g"
		'
		'Label22
		'
		Me.Label22.Location = New System.Drawing.Point(128, 38)
		Me.Label22.Name = "Label22"
		Me.Label22.Size = New System.Drawing.Size(38, 16)
		Me.Label22.TabIndex = 15
		Me.Label22.Text = "g"
		'
		'CH_UseEQ
		'
		Me.CH_UseEQ.Id = "53849f6c-7531-48e0-a89c-921819a0f27a"
		Me.CH_UseEQ.Location = New System.Drawing.Point(16, 16)
		Me.CH_UseEQ.Name = "CH_UseEQ"
		Me.CH_UseEQ.Size = New System.Drawing.Size(204, 18)
		Me.CH_UseEQ.TabIndex = 14
		Me.CH_UseEQ.Text = "Include seismic effects in this stage"
		'
		'TXT_Ay
		'
		Me.TXT_Ay.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Ay.Id = "f4fb087c-f157-4350-b05d-022e7898cbda"
		Me.TXT_Ay.Location = New System.Drawing.Point(302, 35)
		Me.TXT_Ay.Name = "TXT_Ay"
		Me.TXT_Ay.Size = New System.Drawing.Size(56, 21)
		Me.TXT_Ay.TabIndex = 13
		Me.TXT_Ay.Text = "TextBox3"
		'
		'Label19
		'
		Me.Label19.AutoSize = False
		Me.Label19.Location = New System.Drawing.Point(210, 35)
		Me.Label19.Name = "Label19"
		Me.Label19.Size = New System.Drawing.Size(91, 22)
		Me.Label19.TabIndex = 12
		Me.Label19.Text = "AzDesign="
		Me.Label19.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_Ax
		'
		Me.TXT_Ax.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Ax.Id = "58ddefd6-1a36-4df0-8a25-ecf72003c08b"
		Me.TXT_Ax.Location = New System.Drawing.Point(69, 35)
		Me.TXT_Ax.Name = "TXT_Ax"
		Me.TXT_Ax.Size = New System.Drawing.Size(56, 21)
		Me.TXT_Ax.TabIndex = 11
		Me.TXT_Ax.Text = "TextBox2"
		'
		'Label20
		'
		Me.Label20.AutoSize = False
		Me.Label20.Location = New System.Drawing.Point(4, 34)
		Me.Label20.Name = "Label20"
		Me.Label20.Size = New System.Drawing.Size(64, 24)
		Me.Label20.TabIndex = 10
		Me.Label20.Text = "AxDesign"
		Me.Label20.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'GRB3
		'
		Me.GRB3.Controls.Add(Me.GRB3C)
		Me.GRB3.Controls.Add(Me.GRB3B)
		Me.GRB3.Controls.Add(Me.GroupBox7)
		Me.GRB3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB3.Location = New System.Drawing.Point(3, 245)
		Me.GRB3.Name = "GRB3"
		Me.GRB3.Size = New System.Drawing.Size(403, 314)
		Me.GRB3.TabIndex = 1
		Me.GRB3.TabStop = False
		Me.GRB3.Text = "3. Wall Behavior and Response R factor"
		'
		'GRB3C
		'
		Me.GRB3C.Controls.Add(Me.GRB_3C2)
		Me.GRB3C.Controls.Add(Me.GRB_3C1)
		Me.GRB3C.Controls.Add(Me.GRB_3C3)
		Me.GRB3C.Dock = System.Windows.Forms.DockStyle.Fill
		Me.GRB3C.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB3C.Location = New System.Drawing.Point(3, 107)
		Me.GRB3C.Name = "GRB3C"
		Me.GRB3C.Size = New System.Drawing.Size(397, 204)
		Me.GRB3C.TabIndex = 8
		Me.GRB3C.TabStop = False
		Me.GRB3C.Text = "3.c Specific R method options"
		'
		'GRB_3C2
		'
		Me.GRB_3C2.Controls.Add(Me.BTN_VmaxByAmax)
		Me.GRB_3C2.Controls.Add(Me.LAB_DX1)
		Me.GRB_3C2.Controls.Add(Me.LAB_Amax)
		Me.GRB_3C2.Controls.Add(Me.LAB_Vmax)
		Me.GRB_3C2.Controls.Add(Me.BTN_CalcRdisplacement)
		Me.GRB_3C2.Controls.Add(Me.TXT_aMax)
		Me.GRB_3C2.Controls.Add(Me.Label10)
		Me.GRB_3C2.Controls.Add(Me.TXT_Vmax)
		Me.GRB_3C2.Controls.Add(Me.Label11)
		Me.GRB_3C2.Controls.Add(Me.TXT_VmaxByAmax)
		Me.GRB_3C2.Controls.Add(Me.Label9)
		Me.GRB_3C2.Controls.Add(Me.TXT_EQ_Dx)
		Me.GRB_3C2.Controls.Add(Me.Label8)
		Me.GRB_3C2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB_3C2.Location = New System.Drawing.Point(5, 57)
		Me.GRB_3C2.Name = "GRB_3C2"
		Me.GRB_3C2.Size = New System.Drawing.Size(389, 141)
		Me.GRB_3C2.TabIndex = 8
		Me.GRB_3C2.TabStop = False
		Me.GRB_3C2.Text = "3.c.2. Permissible Displacement"
		'
		'BTN_VmaxByAmax
		'
		Me.BTN_VmaxByAmax.Id = "446f9068-fcaf-4aa5-9592-a6f086939294"
		Me.BTN_VmaxByAmax.Location = New System.Drawing.Point(162, 64)
		Me.BTN_VmaxByAmax.Name = "BTN_VmaxByAmax"
		Me.BTN_VmaxByAmax.Size = New System.Drawing.Size(23, 21)
		Me.BTN_VmaxByAmax.TabIndex = 29
		Me.BTN_VmaxByAmax.Text = ">"
		'
		'LAB_DX1
		'
		Me.LAB_DX1.Location = New System.Drawing.Point(162, 35)
		Me.LAB_DX1.Name = "LAB_DX1"
		Me.LAB_DX1.Size = New System.Drawing.Size(38, 18)
		Me.LAB_DX1.TabIndex = 28
		Me.LAB_DX1.Text = "Label12"
		Me.LAB_DX1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LAB_Amax
		'
		Me.LAB_Amax.Location = New System.Drawing.Point(327, 65)
		Me.LAB_Amax.Name = "LAB_Amax"
		Me.LAB_Amax.Size = New System.Drawing.Size(38, 18)
		Me.LAB_Amax.TabIndex = 18
		Me.LAB_Amax.Text = "Label12"
		Me.LAB_Amax.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LAB_Vmax
		'
		Me.LAB_Vmax.Location = New System.Drawing.Point(327, 36)
		Me.LAB_Vmax.Name = "LAB_Vmax"
		Me.LAB_Vmax.Size = New System.Drawing.Size(38, 18)
		Me.LAB_Vmax.TabIndex = 17
		Me.LAB_Vmax.Text = "Label12"
		Me.LAB_Vmax.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'BTN_CalcRdisplacement
		'
		Me.BTN_CalcRdisplacement.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.BTN_CalcRdisplacement.Id = "ccbca18b-afc2-4927-8043-291def920a67"
		Me.BTN_CalcRdisplacement.Location = New System.Drawing.Point(3, 114)
		Me.BTN_CalcRdisplacement.Name = "BTN_CalcRdisplacement"
		Me.BTN_CalcRdisplacement.Size = New System.Drawing.Size(383, 24)
		Me.BTN_CalcRdisplacement.TabIndex = 16
		Me.BTN_CalcRdisplacement.Tag = "Calculate R according to: "
		Me.BTN_CalcRdisplacement.Text = "Recalculate R according to selected Method: "
		Me.BTN_CalcRdisplacement.WordWrap = True
		'
		'TXT_aMax
		'
		Me.TXT_aMax.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_aMax.Id = "c609bce3-5ade-4822-8c43-fec2ea738c28"
		Me.TXT_aMax.Location = New System.Drawing.Point(270, 64)
		Me.TXT_aMax.Name = "TXT_aMax"
		Me.TXT_aMax.Size = New System.Drawing.Size(56, 21)
		Me.TXT_aMax.TabIndex = 15
		'
		'Label10
		'
		Me.Label10.AutoSize = False
		Me.Label10.Location = New System.Drawing.Point(220, 64)
		Me.Label10.Name = "Label10"
		Me.Label10.Size = New System.Drawing.Size(49, 21)
		Me.Label10.TabIndex = 14
		Me.Label10.Text = "amax="
		Me.Label10.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_Vmax
		'
		Me.TXT_Vmax.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Vmax.Id = "9ec1c314-65a4-440a-9726-d3da449a780b"
		Me.TXT_Vmax.Location = New System.Drawing.Point(270, 32)
		Me.TXT_Vmax.Name = "TXT_Vmax"
		Me.TXT_Vmax.Size = New System.Drawing.Size(56, 21)
		Me.TXT_Vmax.TabIndex = 13
		'
		'Label11
		'
		Me.Label11.AutoSize = False
		Me.Label11.Location = New System.Drawing.Point(212, 30)
		Me.Label11.Name = "Label11"
		Me.Label11.Size = New System.Drawing.Size(57, 20)
		Me.Label11.TabIndex = 12
		Me.Label11.Text = "Vmax="
		Me.Label11.TextAlignment = System.Drawing.ContentAlignment.BottomRight
		'
		'TXT_VmaxByAmax
		'
		Me.TXT_VmaxByAmax.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_VmaxByAmax.Id = "c6158bc7-7834-4d12-800e-43f84c10b5de"
		Me.TXT_VmaxByAmax.Location = New System.Drawing.Point(105, 64)
		Me.TXT_VmaxByAmax.Name = "TXT_VmaxByAmax"
		Me.TXT_VmaxByAmax.Size = New System.Drawing.Size(56, 21)
		Me.TXT_VmaxByAmax.TabIndex = 11
		'
		'Label9
		'
		Me.Label9.Location = New System.Drawing.Point(4, 66)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(99, 17)
		Me.Label9.TabIndex = 10
		Me.Label9.Text = "Vmax/amax  = "
		Me.Label9.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_EQ_Dx
		'
		Me.TXT_EQ_Dx.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_Dx.Id = "0d4c0207-f664-4f84-a6d8-2f4708005962"
		Me.TXT_EQ_Dx.Location = New System.Drawing.Point(105, 33)
		Me.TXT_EQ_Dx.Name = "TXT_EQ_Dx"
		Me.TXT_EQ_Dx.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_Dx.TabIndex = 9
		'
		'Label8
		'
		Me.Label8.AutoSize = False
		Me.Label8.Location = New System.Drawing.Point(5, 14)
		Me.Label8.Name = "Label8"
		Me.Label8.Size = New System.Drawing.Size(99, 40)
		Me.Label8.TabIndex = 8
		Me.Label8.Text = "Permanent Design Displacement DxPerm="
		Me.Label8.TextAlignment = System.Drawing.ContentAlignment.BottomRight
		'
		'GRB_3C1
		'
		Me.GRB_3C1.Controls.Add(Me.BTN_EQ_R)
		Me.GRB_3C1.Controls.Add(Me.DropDown_Ruser)
		Me.GRB_3C1.Controls.Add(Me.TXT_EQ_R)
		Me.GRB_3C1.Controls.Add(Me.Label7)
		Me.GRB_3C1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB_3C1.Location = New System.Drawing.Point(5, 15)
		Me.GRB_3C1.Name = "GRB_3C1"
		Me.GRB_3C1.Size = New System.Drawing.Size(392, 41)
		Me.GRB_3C1.TabIndex = 8
		Me.GRB_3C1.TabStop = False
		Me.GRB_3C1.Text = "3.c.1: R value (Structure Response)"
		'
		'BTN_EQ_R
		'
		Me.BTN_EQ_R.Id = "7b7dd692-4911-437c-92bb-f40197a84fd7"
		Me.BTN_EQ_R.Location = New System.Drawing.Point(159, 16)
		Me.BTN_EQ_R.Name = "BTN_EQ_R"
		Me.BTN_EQ_R.Size = New System.Drawing.Size(23, 21)
		Me.BTN_EQ_R.TabIndex = 9
		Me.BTN_EQ_R.Text = ">"
		'
		'DropDown_Ruser
		'
		Me.DropDown_Ruser.Id = "01300f16-0ad5-4213-af9b-b9b12df1d760"
		Me.DropDown_Ruser.Location = New System.Drawing.Point(250, 16)
		Me.DropDown_Ruser.Name = "DropDown_Ruser"
		Me.DropDown_Ruser.Size = New System.Drawing.Size(87, 20)
		Me.DropDown_Ruser.TabIndex = 8
		Me.DropDown_Ruser.Text = "Select Value"
		Me.DropDown_Ruser.Visible = False
		'
		'TXT_EQ_R
		'
		Me.TXT_EQ_R.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_R.Id = "a7676a5b-eecf-48a7-94df-459add3978e7"
		Me.TXT_EQ_R.Location = New System.Drawing.Point(96, 16)
		Me.TXT_EQ_R.Name = "TXT_EQ_R"
		Me.TXT_EQ_R.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_R.TabIndex = 7
		'
		'Label7
		'
		Me.Label7.AutoSize = False
		Me.Label7.Location = New System.Drawing.Point(56, 14)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(36, 25)
		Me.Label7.TabIndex = 6
		Me.Label7.Text = "R="
		Me.Label7.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'GRB_3C3
		'
		Me.GRB_3C3.Controls.Add(Me.BTN_R_DM08_Calculate)
		Me.GRB_3C3.Controls.Add(Me.Label13)
		Me.GRB_3C3.Controls.Add(Me.Label14)
		Me.GRB_3C3.Controls.Add(Me.TXT_ITA_bFactor)
		Me.GRB_3C3.Controls.Add(Me.b)
		Me.GRB_3C3.Controls.Add(Me.TXT_ITA_aFactor)
		Me.GRB_3C3.Controls.Add(Me.Label16)
		Me.GRB_3C3.Controls.Add(Me.TXT_Hwall)
		Me.GRB_3C3.Controls.Add(Me.Label17)
		Me.GRB_3C3.Controls.Add(Me.TXT_ITA_Us)
		Me.GRB_3C3.Controls.Add(Me.Label18)
		Me.GRB_3C3.Controls.Add(Me.CHK_ItaManual)
		Me.GRB_3C3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB_3C3.Location = New System.Drawing.Point(40, 200)
		Me.GRB_3C3.Name = "GRB_3C3"
		Me.GRB_3C3.Size = New System.Drawing.Size(389, 122)
		Me.GRB_3C3.TabIndex = 8
		Me.GRB_3C3.TabStop = False
		Me.GRB_3C3.Text = "3.c.3 Italian Code"
		'
		'BTN_R_DM08_Calculate
		'
		Me.BTN_R_DM08_Calculate.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.BTN_R_DM08_Calculate.Id = "e8304f0b-a0af-4f93-ac9c-75f12c88e83a"
		Me.BTN_R_DM08_Calculate.Location = New System.Drawing.Point(3, 95)
		Me.BTN_R_DM08_Calculate.Name = "BTN_R_DM08_Calculate"
		Me.BTN_R_DM08_Calculate.Size = New System.Drawing.Size(383, 24)
		Me.BTN_R_DM08_Calculate.TabIndex = 29
		Me.BTN_R_DM08_Calculate.Text = "Recalculate R according to DM08 (Italian Code)"
		'
		'Label13
		'
		Me.Label13.Location = New System.Drawing.Point(129, 38)
		Me.Label13.Name = "Label13"
		Me.Label13.Size = New System.Drawing.Size(38, 18)
		Me.Label13.TabIndex = 28
		Me.Label13.Text = "LAB_L1"
		Me.Label13.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label14
		'
		Me.Label14.Location = New System.Drawing.Point(129, 69)
		Me.Label14.Name = "Label14"
		Me.Label14.Size = New System.Drawing.Size(38, 18)
		Me.Label14.TabIndex = 27
		Me.Label14.Text = "Label12"
		Me.Label14.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'TXT_ITA_bFactor
		'
		Me.TXT_ITA_bFactor.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_ITA_bFactor.Enabled = False
		Me.TXT_ITA_bFactor.Id = "2dfeb98b-ff79-449b-bf68-bf4fc0d8b8c9"
		Me.TXT_ITA_bFactor.Location = New System.Drawing.Point(243, 69)
		Me.TXT_ITA_bFactor.Name = "TXT_ITA_bFactor"
		Me.TXT_ITA_bFactor.Size = New System.Drawing.Size(56, 21)
		Me.TXT_ITA_bFactor.TabIndex = 26
		'
		'b
		'
		Me.b.AutoSize = False
		Me.b.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
		Me.b.Location = New System.Drawing.Point(193, 68)
		Me.b.Name = "b"
		Me.b.Size = New System.Drawing.Size(49, 21)
		Me.b.TabIndex = 25
		Me.b.Text = "b="
		Me.b.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_ITA_aFactor
		'
		Me.TXT_ITA_aFactor.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_ITA_aFactor.Enabled = False
		Me.TXT_ITA_aFactor.Id = "bc31eaea-3e71-4c76-8745-acbf87b2ff97"
		Me.TXT_ITA_aFactor.Location = New System.Drawing.Point(243, 38)
		Me.TXT_ITA_aFactor.Name = "TXT_ITA_aFactor"
		Me.TXT_ITA_aFactor.Size = New System.Drawing.Size(56, 21)
		Me.TXT_ITA_aFactor.TabIndex = 24
		'
		'Label16
		'
		Me.Label16.AutoSize = False
		Me.Label16.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
		Me.Label16.Location = New System.Drawing.Point(185, 37)
		Me.Label16.Name = "Label16"
		Me.Label16.Size = New System.Drawing.Size(57, 20)
		Me.Label16.TabIndex = 23
		Me.Label16.Text = "a="
		Me.Label16.TextAlignment = System.Drawing.ContentAlignment.BottomRight
		'
		'TXT_Hwall
		'
		Me.TXT_Hwall.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Hwall.Enabled = False
		Me.TXT_Hwall.Id = "58ffcc23-ea84-4b00-8dc9-3e23f2cbccb8"
		Me.TXT_Hwall.Location = New System.Drawing.Point(72, 37)
		Me.TXT_Hwall.Name = "TXT_Hwall"
		Me.TXT_Hwall.Size = New System.Drawing.Size(56, 21)
		Me.TXT_Hwall.TabIndex = 22
		'
		'Label17
		'
		Me.Label17.Location = New System.Drawing.Point(10, 38)
		Me.Label17.Name = "Label17"
		Me.Label17.Size = New System.Drawing.Size(61, 18)
		Me.Label17.TabIndex = 21
		Me.Label17.Text = "Hwall  = "
		Me.Label17.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_ITA_Us
		'
		Me.TXT_ITA_Us.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_ITA_Us.Enabled = False
		Me.TXT_ITA_Us.Id = "0570bf17-2f7c-405b-8765-4b008061cf41"
		Me.TXT_ITA_Us.Location = New System.Drawing.Point(72, 68)
		Me.TXT_ITA_Us.Name = "TXT_ITA_Us"
		Me.TXT_ITA_Us.Size = New System.Drawing.Size(56, 21)
		Me.TXT_ITA_Us.TabIndex = 20
		'
		'Label18
		'
		Me.Label18.AutoSize = False
		Me.Label18.Location = New System.Drawing.Point(11, 68)
		Me.Label18.Name = "Label18"
		Me.Label18.Size = New System.Drawing.Size(60, 18)
		Me.Label18.TabIndex = 19
		Me.Label18.Text = "Us ="
		Me.Label18.TextAlignment = System.Drawing.ContentAlignment.BottomRight
		'
		'CHK_ItaManual
		'
		Me.CHK_ItaManual.Id = "56ae9206-999f-448d-bd9b-e92b9134b5ed"
		Me.CHK_ItaManual.Location = New System.Drawing.Point(7, 15)
		Me.CHK_ItaManual.Name = "CHK_ItaManual"
		Me.CHK_ItaManual.Size = New System.Drawing.Size(263, 21)
		Me.CHK_ItaManual.TabIndex = 0
		Me.CHK_ItaManual.Text = "Manually calculate Italian Code R from factors"
		'
		'GRB3B
		'
		Me.GRB3B.Controls.Add(Me.RB_R_LiaoWhitman)
		Me.GRB3B.Controls.Add(Me.RB_R_RichardsElms)
		Me.GRB3B.Controls.Add(Me.RB_R_BuildingCode)
		Me.GRB3B.Controls.Add(Me.RB_R_User)
		Me.GRB3B.Dock = System.Windows.Forms.DockStyle.Top
		Me.GRB3B.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB3B.Location = New System.Drawing.Point(3, 50)
		Me.GRB3B.Name = "GRB3B"
		Me.GRB3B.Size = New System.Drawing.Size(397, 57)
		Me.GRB3B.TabIndex = 4
		Me.GRB3B.TabStop = False
		Me.GRB3B.Text = "3.b. Flexible Wall Behavior - R calculations"
		'
		'RB_R_LiaoWhitman
		'
		Me.RB_R_LiaoWhitman.Id = "f62645e0-d102-49b1-8fa6-f62637bd4647"
		Me.RB_R_LiaoWhitman.Location = New System.Drawing.Point(173, 32)
		Me.RB_R_LiaoWhitman.Name = "RB_R_LiaoWhitman"
		Me.RB_R_LiaoWhitman.RadioGroupName = "R_Method"
		Me.RB_R_LiaoWhitman.Size = New System.Drawing.Size(169, 23)
		Me.RB_R_LiaoWhitman.TabIndex = 3
		Me.RB_R_LiaoWhitman.Text = "R according to Liao Whitman"
		'
		'RB_R_RichardsElms
		'
		Me.RB_R_RichardsElms.Id = "34142b4e-af37-44a4-8459-0ed6d7b60286"
		Me.RB_R_RichardsElms.Location = New System.Drawing.Point(173, 12)
		Me.RB_R_RichardsElms.Name = "RB_R_RichardsElms"
		Me.RB_R_RichardsElms.RadioGroupName = "R_Method"
		Me.RB_R_RichardsElms.Size = New System.Drawing.Size(169, 23)
		Me.RB_R_RichardsElms.TabIndex = 2
		Me.RB_R_RichardsElms.Text = "R according to Richards Elms"
		'
		'RB_R_BuildingCode
		'
		Me.RB_R_BuildingCode.Id = "6a8d5300-7d62-4bd5-9504-fabb8b8985b5"
		Me.RB_R_BuildingCode.Location = New System.Drawing.Point(5, 31)
		Me.RB_R_BuildingCode.Name = "RB_R_BuildingCode"
		Me.RB_R_BuildingCode.RadioGroupName = "R_Method"
		Me.RB_R_BuildingCode.Size = New System.Drawing.Size(169, 23)
		Me.RB_R_BuildingCode.TabIndex = 1
		Me.RB_R_BuildingCode.Text = "R according to Building Code"
		'
		'RB_R_User
		'
		Me.RB_R_User.Id = "8353115f-db52-4ddf-b91b-012a8740b5e5"
		Me.RB_R_User.Location = New System.Drawing.Point(5, 12)
		Me.RB_R_User.Name = "RB_R_User"
		Me.RB_R_User.RadioGroupName = "R_Method"
		Me.RB_R_User.Size = New System.Drawing.Size(129, 23)
		Me.RB_R_User.TabIndex = 0
		Me.RB_R_User.Text = "R= User"
		'
		'GroupBox7
		'
		Me.GroupBox7.Controls.Add(Me.RB_Wall_Rigid)
		Me.GroupBox7.Controls.Add(Me.RB_Wall_Flexible)
		Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Top
		Me.GroupBox7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GroupBox7.Location = New System.Drawing.Point(3, 16)
		Me.GroupBox7.Name = "GroupBox7"
		Me.GroupBox7.Size = New System.Drawing.Size(397, 34)
		Me.GroupBox7.TabIndex = 6
		Me.GroupBox7.TabStop = False
		Me.GroupBox7.Text = "3.a Basic Wall Behavior"
		'
		'RB_Wall_Rigid
		'
		Me.RB_Wall_Rigid.Id = "1d5e609f-b3ad-4d1b-925e-16c07d8bec7e"
		Me.RB_Wall_Rigid.Location = New System.Drawing.Point(139, 12)
		Me.RB_Wall_Rigid.Name = "RB_Wall_Rigid"
		Me.RB_Wall_Rigid.Size = New System.Drawing.Size(147, 19)
		Me.RB_Wall_Rigid.TabIndex = 1
		Me.RB_Wall_Rigid.Text = "Rigid (Wood Method)"
		'
		'RB_Wall_Flexible
		'
		Me.RB_Wall_Flexible.Id = "3b67426c-e29e-4a3d-858e-d0f4f215f7f5"
		Me.RB_Wall_Flexible.Location = New System.Drawing.Point(6, 12)
		Me.RB_Wall_Flexible.Name = "RB_Wall_Flexible"
		Me.RB_Wall_Flexible.Size = New System.Drawing.Size(105, 19)
		Me.RB_Wall_Flexible.TabIndex = 0
		Me.RB_Wall_Flexible.Text = "Flexible"
		'
		'PopupMenu1
		'
		Me.PopupMenu1.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
		Me.PopupMenu1.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomOrTop
		Me.PopupMenu1.Size = New System.Drawing.Size(100, 100)
		'
		'GRB2
		'
		Me.GRB2.Controls.Add(Me.GRB2B)
		Me.GRB2.Controls.Add(Me.GroupBox8)
		Me.GRB2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB2.Location = New System.Drawing.Point(2, 64)
		Me.GRB2.Name = "GRB2"
		Me.GRB2.Size = New System.Drawing.Size(404, 179)
		Me.GRB2.TabIndex = 2
		Me.GRB2.TabStop = False
		Me.GRB2.Text = "2. Base Acceleration and site effects"
		'
		'GRB2B
		'
		Me.GRB2B.Controls.Add(Me.TXT_EQ_Fo)
		Me.GRB2B.Controls.Add(Me.LAB_Fo)
		Me.GRB2B.Controls.Add(Me.BTN_EQ_St)
		Me.GRB2B.Controls.Add(Me.BTN_EQ_S)
		Me.GRB2B.Controls.Add(Me.BTN_I)
		Me.GRB2B.Controls.Add(Me.BTN_aBase)
		Me.GRB2B.Controls.Add(Me.Label12)
		Me.GRB2B.Controls.Add(Me.TXT_EQ_St)
		Me.GRB2B.Controls.Add(Me.Label5)
		Me.GRB2B.Controls.Add(Me.TXT_EQ_S)
		Me.GRB2B.Controls.Add(Me.Label6)
		Me.GRB2B.Controls.Add(Me.TXT_EQ_I)
		Me.GRB2B.Controls.Add(Me.Label4)
		Me.GRB2B.Controls.Add(Me.TXT_AxBase)
		Me.GRB2B.Controls.Add(Me.Label3)
		Me.GRB2B.Dock = System.Windows.Forms.DockStyle.Fill
		Me.GRB2B.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB2B.Location = New System.Drawing.Point(3, 76)
		Me.GRB2B.Name = "GRB2B"
		Me.GRB2B.Size = New System.Drawing.Size(398, 100)
		Me.GRB2B.TabIndex = 7
		Me.GRB2B.TabStop = False
		Me.GRB2B.Text = "2.b Base Acceleration and Site Effects"
		'
		'TXT_EQ_Fo
		'
		Me.TXT_EQ_Fo.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_Fo.Id = "85be96a2-a144-4c54-99c0-acab69106ff9"
		Me.TXT_EQ_Fo.Location = New System.Drawing.Point(102, 72)
		Me.TXT_EQ_Fo.Name = "TXT_EQ_Fo"
		Me.TXT_EQ_Fo.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_Fo.TabIndex = 16
		Me.TXT_EQ_Fo.Text = "TextBox1"
		Me.TXT_EQ_Fo.Visible = False
		'
		'LAB_Fo
		'
		Me.LAB_Fo.AutoSize = False
		Me.LAB_Fo.Location = New System.Drawing.Point(6, 49)
		Me.LAB_Fo.Name = "LAB_Fo"
		Me.LAB_Fo.Size = New System.Drawing.Size(92, 45)
		Me.LAB_Fo.TabIndex = 15
		Me.LAB_Fo.Text = "Hor. spectrum max. amplification factor Fo="
		Me.LAB_Fo.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		Me.LAB_Fo.Visible = False
		'
		'BTN_EQ_St
		'
		Me.BTN_EQ_St.Id = "f70d345d-beed-44f7-bf53-fc717bd21442"
		Me.BTN_EQ_St.Location = New System.Drawing.Point(366, 50)
		Me.BTN_EQ_St.Name = "BTN_EQ_St"
		Me.BTN_EQ_St.Size = New System.Drawing.Size(23, 21)
		Me.BTN_EQ_St.TabIndex = 14
		Me.BTN_EQ_St.Text = ">"
		'
		'BTN_EQ_S
		'
		Me.BTN_EQ_S.Id = "531d6ee8-fd32-41b4-8ca8-4df833e80507"
		Me.BTN_EQ_S.Location = New System.Drawing.Point(366, 21)
		Me.BTN_EQ_S.Name = "BTN_EQ_S"
		Me.BTN_EQ_S.Size = New System.Drawing.Size(23, 21)
		Me.BTN_EQ_S.TabIndex = 13
		Me.BTN_EQ_S.Text = ">"
		'
		'BTN_I
		'
		Me.BTN_I.Id = "6a2c6c5d-5ff7-4ced-90f7-e322d2aeeaa1"
		Me.BTN_I.Location = New System.Drawing.Point(366, 75)
		Me.BTN_I.Name = "BTN_I"
		Me.BTN_I.Size = New System.Drawing.Size(23, 21)
		Me.BTN_I.TabIndex = 12
		Me.BTN_I.Text = ">"
		'
		'BTN_aBase
		'
		Me.BTN_aBase.Id = "f84f9706-ae2a-4e2c-a9d3-93c52abeee11"
		Me.BTN_aBase.Location = New System.Drawing.Point(176, 21)
		Me.BTN_aBase.Name = "BTN_aBase"
		Me.BTN_aBase.Size = New System.Drawing.Size(23, 21)
		Me.BTN_aBase.TabIndex = 11
		Me.BTN_aBase.Text = ">"
		Me.BTN_aBase.Visible = False
		'
		'Label12
		'
		Me.Label12.Location = New System.Drawing.Point(161, 24)
		Me.Label12.Name = "Label12"
		Me.Label12.Size = New System.Drawing.Size(38, 16)
		Me.Label12.TabIndex = 10
		Me.Label12.Text = "g"
		'
		'TXT_EQ_St
		'
		Me.TXT_EQ_St.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_St.Id = "175d482d-1088-4029-87da-bf12db3306cb"
		Me.TXT_EQ_St.Location = New System.Drawing.Point(308, 50)
		Me.TXT_EQ_St.Name = "TXT_EQ_St"
		Me.TXT_EQ_St.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_St.TabIndex = 9
		Me.TXT_EQ_St.Text = "TextBox3"
		'
		'Label5
		'
		Me.Label5.AutoSize = False
		Me.Label5.Location = New System.Drawing.Point(213, 46)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(91, 26)
		Me.Label5.TabIndex = 8
		Me.Label5.Text = "Topographic Site Response St="
		Me.Label5.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_EQ_S
		'
		Me.TXT_EQ_S.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_S.Id = "c77c3239-123e-4f1a-9402-573cedeb18f7"
		Me.TXT_EQ_S.Location = New System.Drawing.Point(308, 21)
		Me.TXT_EQ_S.Name = "TXT_EQ_S"
		Me.TXT_EQ_S.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_S.TabIndex = 7
		Me.TXT_EQ_S.Text = "TextBox4"
		'
		'Label6
		'
		Me.Label6.AutoSize = False
		Me.Label6.Location = New System.Drawing.Point(213, 13)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(91, 33)
		Me.Label6.TabIndex = 6
		Me.Label6.Text = "Site Soil Response Factor Ss="
		Me.Label6.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_EQ_I
		'
		Me.TXT_EQ_I.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_I.Id = "fd8c097c-e7fd-4837-ad4e-e4f0f300cc89"
		Me.TXT_EQ_I.Location = New System.Drawing.Point(308, 75)
		Me.TXT_EQ_I.Name = "TXT_EQ_I"
		Me.TXT_EQ_I.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_I.TabIndex = 5
		Me.TXT_EQ_I.Text = "TextBox2"
		'
		'Label4
		'
		Me.Label4.AutoSize = False
		Me.Label4.Location = New System.Drawing.Point(197, 72)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(107, 22)
		Me.Label4.TabIndex = 4
		Me.Label4.Text = "Importance Factor I="
		Me.Label4.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_AxBase
		'
		Me.TXT_AxBase.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_AxBase.Id = "fe4cbd30-da29-4832-9185-13dda8fe0752"
		Me.TXT_AxBase.Location = New System.Drawing.Point(102, 21)
		Me.TXT_AxBase.Name = "TXT_AxBase"
		Me.TXT_AxBase.Size = New System.Drawing.Size(56, 21)
		Me.TXT_AxBase.TabIndex = 3
		Me.TXT_AxBase.Text = "TextBox1"
		'
		'Label3
		'
		Me.Label3.AutoSize = False
		Me.Label3.Location = New System.Drawing.Point(7, 13)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(91, 33)
		Me.Label3.TabIndex = 2
		Me.Label3.Text = "Base Acceleration AxBase="
		Me.Label3.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'GroupBox8
		'
		Me.GroupBox8.Controls.Add(Me.LST_EQ_SoilClass)
		Me.GroupBox8.Controls.Add(Me.Label2)
		Me.GroupBox8.Controls.Add(Me.LST_EQ_Code)
		Me.GroupBox8.Controls.Add(Me.Label1)
		Me.GroupBox8.Controls.Add(Me.CHK_EQ_UseCodeAx)
		Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Top
		Me.GroupBox8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GroupBox8.Location = New System.Drawing.Point(3, 16)
		Me.GroupBox8.Name = "GroupBox8"
		Me.GroupBox8.Size = New System.Drawing.Size(398, 60)
		Me.GroupBox8.TabIndex = 6
		Me.GroupBox8.TabStop = False
		Me.GroupBox8.Text = "2.a Building Code Options"
		'
		'LST_EQ_SoilClass
		'
		Me.LST_EQ_SoilClass.BackColor = System.Drawing.SystemColors.Window
		Me.LST_EQ_SoilClass.Editable = False
		Me.LST_EQ_SoilClass.FormattingEnabled = False
		Me.LST_EQ_SoilClass.Id = "145557a2-ba6e-4129-861a-364d0837306f"
		Me.LST_EQ_SoilClass.Location = New System.Drawing.Point(247, 35)
		Me.LST_EQ_SoilClass.Name = "LST_EQ_SoilClass"
		Me.LST_EQ_SoilClass.Size = New System.Drawing.Size(129, 21)
		Me.LST_EQ_SoilClass.TabIndex = 4
		Me.LST_EQ_SoilClass.TextEditorWidth = 110
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(159, 35)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(87, 21)
		Me.Label2.TabIndex = 3
		Me.Label2.Text = "Soil Type Class"
		Me.Label2.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'LST_EQ_Code
		'
		Me.LST_EQ_Code.BackColor = System.Drawing.SystemColors.Window
		Me.LST_EQ_Code.Editable = False
		Me.LST_EQ_Code.FormattingEnabled = False
		Me.LST_EQ_Code.Id = "d6ddd75e-a3c7-4a79-86b8-4e6a92fec334"
		Me.LST_EQ_Code.Items.AddRange(New Object() {"None", "DM08 - Italian Seismic Code"})
		Me.LST_EQ_Code.Location = New System.Drawing.Point(218, 10)
		Me.LST_EQ_Code.Name = "LST_EQ_Code"
		Me.LST_EQ_Code.Size = New System.Drawing.Size(158, 21)
		Me.LST_EQ_Code.TabIndex = 2
		Me.LST_EQ_Code.Text = "None"
		Me.LST_EQ_Code.TextEditorWidth = 139
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(140, 10)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(77, 21)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "Building Code"
		Me.Label1.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'CHK_EQ_UseCodeAx
		'
		Me.CHK_EQ_UseCodeAx.Id = "0c315a74-1bce-4a15-86a3-22e60d2d7cca"
		Me.CHK_EQ_UseCodeAx.Location = New System.Drawing.Point(7, 15)
		Me.CHK_EQ_UseCodeAx.Name = "CHK_EQ_UseCodeAx"
		Me.CHK_EQ_UseCodeAx.Size = New System.Drawing.Size(114, 36)
		Me.CHK_EQ_UseCodeAx.TabIndex = 0
		Me.CHK_EQ_UseCodeAx.Text = "Use a Building Code for Accelerations"
		'
		'RB_WOOD_EXTERNAL
		'
		Me.RB_WOOD_EXTERNAL.Checked = True
		Me.RB_WOOD_EXTERNAL.Id = "b0210745-03ee-445d-8056-ac12b9b47c9c"
		Me.RB_WOOD_EXTERNAL.Location = New System.Drawing.Point(0, 0)
		Me.RB_WOOD_EXTERNAL.Name = "RB_WOOD_EXTERNAL"
		Me.RB_WOOD_EXTERNAL.Size = New System.Drawing.Size(345, 30)
		Me.RB_WOOD_EXTERNAL.TabIndex = 1
		Me.RB_WOOD_EXTERNAL.Text = "Earth pressures are computed according to the Wood Method for both conventional (l" &
    "imit-equilbrium) and Beam on Elastic (Paratie) solutions. "
		Me.RB_WOOD_EXTERNAL.WordWrap = True
		'
		'GRB_4
		'
		Me.GRB_4.Controls.Add(Me.CBX_Method)
		Me.GRB_4.Controls.Add(Me.PANEL_FLEXIBLE)
		Me.GRB_4.Controls.Add(Me.PANEL_RIGIG)
		Me.GRB_4.Controls.Add(Me.Panel6)
		Me.GRB_4.Dock = System.Windows.Forms.DockStyle.Top
		Me.GRB_4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GRB_4.Location = New System.Drawing.Point(0, 0)
		Me.GRB_4.Name = "GRB_4"
		Me.GRB_4.Size = New System.Drawing.Size(351, 301)
		Me.GRB_4.TabIndex = 5
		Me.GRB_4.TabStop = False
		Me.GRB_4.Text = "4. Seismic Thrust Options"
		'
		'CBX_Method
		'
		Me.CBX_Method.Dock = System.Windows.Forms.DockStyle.Top
		Me.CBX_Method.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CBX_Method.FormattingEnabled = True
		Me.CBX_Method.Items.AddRange(New Object() {"Semirigid (qEQ= aDesign x B x Sv_total)", "Richards-Shi (includes cohesion effects)", "Building Code (if applicable)", "User defined pressures trapezoidal", "Wood for rigid walls (automatic)", "Mononobe-Okabe", "Wood user defined trapezoidal", "User defined multiple points", "Machairas-Iskander (cohesion effects)"})
		Me.CBX_Method.Location = New System.Drawing.Point(3, 64)
		Me.CBX_Method.Name = "CBX_Method"
		Me.CBX_Method.Size = New System.Drawing.Size(345, 21)
		Me.CBX_Method.TabIndex = 15
		'
		'PANEL_FLEXIBLE
		'
		Me.PANEL_FLEXIBLE.Controls.Add(Me.BTN_Edit_CustomPress)
		Me.PANEL_FLEXIBLE.Controls.Add(Me.EFG7_UserEQ)
		Me.PANEL_FLEXIBLE.Controls.Add(Me.Panel4)
		Me.PANEL_FLEXIBLE.Controls.Add(Me.Panel3)
		Me.PANEL_FLEXIBLE.Controls.Add(Me.GRB_TrapezoidalPressures)
		Me.PANEL_FLEXIBLE.Controls.Add(Me.Panel5)
		Me.PANEL_FLEXIBLE.Location = New System.Drawing.Point(3, 93)
		Me.PANEL_FLEXIBLE.Name = "PANEL_FLEXIBLE"
		Me.PANEL_FLEXIBLE.Size = New System.Drawing.Size(345, 181)
		Me.PANEL_FLEXIBLE.TabIndex = 2
		Me.PANEL_FLEXIBLE.Text = "Panel1"
		'
		'BTN_Edit_CustomPress
		'
		Me.BTN_Edit_CustomPress.Dock = System.Windows.Forms.DockStyle.Top
		Me.BTN_Edit_CustomPress.Location = New System.Drawing.Point(0, 168)
		Me.BTN_Edit_CustomPress.Name = "BTN_Edit_CustomPress"
		Me.BTN_Edit_CustomPress.Size = New System.Drawing.Size(345, 22)
		Me.BTN_Edit_CustomPress.TabIndex = 42
		Me.BTN_Edit_CustomPress.Text = "Edit custom pressures"
		Me.BTN_Edit_CustomPress.UseVisualStyleBackColor = True
		Me.BTN_Edit_CustomPress.Visible = False
		'
		'EFG7_UserEQ
		'
		Me.EFG7_UserEQ.Controls.Add(Me.PAN_EQ_USER)
		Me.EFG7_UserEQ.Dock = System.Windows.Forms.DockStyle.Top
		Me.EFG7_UserEQ.Enabled = False
		Me.EFG7_UserEQ.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.EFG7_UserEQ.Location = New System.Drawing.Point(0, 84)
		Me.EFG7_UserEQ.Name = "EFG7_UserEQ"
		Me.EFG7_UserEQ.Size = New System.Drawing.Size(345, 84)
		Me.EFG7_UserEQ.TabIndex = 9
		Me.EFG7_UserEQ.TabStop = False
		Me.EFG7_UserEQ.Text = "User specified seismic pressures"
		'
		'PAN_EQ_USER
		'
		Me.PAN_EQ_USER.Controls.Add(Me.TXT_EQ_Pbot)
		Me.PAN_EQ_USER.Controls.Add(Me.TXT_EQ_Ptop)
		Me.PAN_EQ_USER.Controls.Add(Me.TXT_EQ_Zbot)
		Me.PAN_EQ_USER.Controls.Add(Me.TXT_EQ_Ztop)
		Me.PAN_EQ_USER.Controls.Add(Me.Label24)
		Me.PAN_EQ_USER.Controls.Add(Me.Label21)
		Me.PAN_EQ_USER.Controls.Add(Me.LAB_S2)
		Me.PAN_EQ_USER.Controls.Add(Me.LAB_S1)
		Me.PAN_EQ_USER.Controls.Add(Me.Label26)
		Me.PAN_EQ_USER.Controls.Add(Me.Label27)
		Me.PAN_EQ_USER.Location = New System.Drawing.Point(16, 12)
		Me.PAN_EQ_USER.Name = "PAN_EQ_USER"
		Me.PAN_EQ_USER.Size = New System.Drawing.Size(309, 67)
		Me.PAN_EQ_USER.TabIndex = 41
		'
		'TXT_EQ_Pbot
		'
		Me.TXT_EQ_Pbot.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_Pbot.Id = "ea78e64d-a2cb-4cdb-83fd-5bcd80100ec3"
		Me.TXT_EQ_Pbot.Location = New System.Drawing.Point(199, 40)
		Me.TXT_EQ_Pbot.Name = "TXT_EQ_Pbot"
		Me.TXT_EQ_Pbot.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_Pbot.TabIndex = 36
		'
		'TXT_EQ_Ptop
		'
		Me.TXT_EQ_Ptop.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_Ptop.Id = "7d06b2aa-cf94-4c22-afea-4bd9b97dcb6a"
		Me.TXT_EQ_Ptop.Location = New System.Drawing.Point(199, 19)
		Me.TXT_EQ_Ptop.Name = "TXT_EQ_Ptop"
		Me.TXT_EQ_Ptop.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_Ptop.TabIndex = 34
		'
		'TXT_EQ_Zbot
		'
		Me.TXT_EQ_Zbot.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_Zbot.Id = "96433bdf-15cb-4785-9ba6-0b860a887953"
		Me.TXT_EQ_Zbot.Location = New System.Drawing.Point(74, 40)
		Me.TXT_EQ_Zbot.Name = "TXT_EQ_Zbot"
		Me.TXT_EQ_Zbot.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_Zbot.TabIndex = 32
		'
		'TXT_EQ_Ztop
		'
		Me.TXT_EQ_Ztop.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_Ztop.Id = "61d5339b-dcc8-4463-89be-e8d1885fead2"
		Me.TXT_EQ_Ztop.Location = New System.Drawing.Point(74, 19)
		Me.TXT_EQ_Ztop.Name = "TXT_EQ_Ztop"
		Me.TXT_EQ_Ztop.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_Ztop.TabIndex = 30
		'
		'Label24
		'
		Me.Label24.Location = New System.Drawing.Point(200, 2)
		Me.Label24.Name = "Label24"
		Me.Label24.Size = New System.Drawing.Size(71, 18)
		Me.Label24.TabIndex = 40
		Me.Label24.Text = "Pressures"
		Me.Label24.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label21
		'
		Me.Label21.Location = New System.Drawing.Point(76, 3)
		Me.Label21.Name = "Label21"
		Me.Label21.Size = New System.Drawing.Size(56, 18)
		Me.Label21.TabIndex = 39
		Me.Label21.Text = "Elevations"
		Me.Label21.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LAB_S2
		'
		Me.LAB_S2.Location = New System.Drawing.Point(257, 42)
		Me.LAB_S2.Name = "LAB_S2"
		Me.LAB_S2.Size = New System.Drawing.Size(38, 18)
		Me.LAB_S2.TabIndex = 38
		Me.LAB_S2.Text = "Label12"
		Me.LAB_S2.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LAB_S1
		'
		Me.LAB_S1.Location = New System.Drawing.Point(256, 20)
		Me.LAB_S1.Name = "LAB_S1"
		Me.LAB_S1.Size = New System.Drawing.Size(38, 18)
		Me.LAB_S1.TabIndex = 37
		Me.LAB_S1.Text = "Label12"
		Me.LAB_S1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label26
		'
		Me.Label26.Location = New System.Drawing.Point(7, 40)
		Me.Label26.Name = "Label26"
		Me.Label26.Size = New System.Drawing.Size(65, 19)
		Me.Label26.TabIndex = 31
		Me.Label26.Text = "Bottom"
		Me.Label26.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label27
		'
		Me.Label27.AutoSize = False
		Me.Label27.Location = New System.Drawing.Point(7, 22)
		Me.Label27.Name = "Label27"
		Me.Label27.Size = New System.Drawing.Size(66, 18)
		Me.Label27.TabIndex = 29
		Me.Label27.Text = "Top"
		Me.Label27.TextAlignment = System.Drawing.ContentAlignment.BottomRight
		'
		'Panel4
		'
		Me.Panel4.BackColor = System.Drawing.Color.CornflowerBlue
		Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel4.Location = New System.Drawing.Point(0, 82)
		Me.Panel4.Name = "Panel4"
		Me.Panel4.Size = New System.Drawing.Size(345, 2)
		Me.Panel4.TabIndex = 14
		Me.Panel4.Text = "Panel4"
		Me.Panel4.UseVisualThemeForBackground = False
		'
		'Panel3
		'
		Me.Panel3.BackColor = System.Drawing.Color.CornflowerBlue
		Me.Panel3.Controls.Add(Me.Label25)
		Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel3.ForeColor = System.Drawing.Color.Black
		Me.Panel3.Location = New System.Drawing.Point(0, 68)
		Me.Panel3.Name = "Panel3"
		Me.Panel3.Size = New System.Drawing.Size(345, 14)
		Me.Panel3.TabIndex = 13
		Me.Panel3.Text = "Automatic Procedure"
		Me.Panel3.UseVisualThemeForBackground = False
		'
		'Label25
		'
		Me.Label25.AutoSize = True
		Me.Label25.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label25.Location = New System.Drawing.Point(0, 0)
		Me.Label25.Name = "Label25"
		Me.Label25.Size = New System.Drawing.Size(307, 13)
		Me.Label25.TabIndex = 0
		Me.Label25.Text = "Automatic Seismic Procedure (Use with R=1 see theory manual)"
		'
		'GRB_TrapezoidalPressures
		'
		Me.GRB_TrapezoidalPressures.Controls.Add(Me.CBX_MO_Formulation)
		Me.GRB_TrapezoidalPressures.Controls.Add(Me.CHK_EQ_UseCustomTrapezoi)
		Me.GRB_TrapezoidalPressures.Controls.Add(Me.Panel_TrapValues)
		Me.GRB_TrapezoidalPressures.Dock = System.Windows.Forms.DockStyle.Top
		Me.GRB_TrapezoidalPressures.Location = New System.Drawing.Point(0, 18)
		Me.GRB_TrapezoidalPressures.Name = "GRB_TrapezoidalPressures"
		Me.GRB_TrapezoidalPressures.Size = New System.Drawing.Size(345, 50)
		Me.GRB_TrapezoidalPressures.TabIndex = 16
		Me.GRB_TrapezoidalPressures.TabStop = False
		Me.GRB_TrapezoidalPressures.Text = "Trapezoidal distribution"
		Me.GRB_TrapezoidalPressures.Visible = False
		'
		'CBX_MO_Formulation
		'
		Me.CBX_MO_Formulation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CBX_MO_Formulation.FormattingEnabled = True
		Me.CBX_MO_Formulation.Items.AddRange(New Object() {"Eurocode 8 MO equation", "Navfac ITL-92-11"})
		Me.CBX_MO_Formulation.Location = New System.Drawing.Point(18, 29)
		Me.CBX_MO_Formulation.Name = "CBX_MO_Formulation"
		Me.CBX_MO_Formulation.Size = New System.Drawing.Size(316, 21)
		Me.CBX_MO_Formulation.TabIndex = 65
		'
		'CHK_EQ_UseCustomTrapezoi
		'
		Me.CHK_EQ_UseCustomTrapezoi.AutoSize = True
		Me.CHK_EQ_UseCustomTrapezoi.Location = New System.Drawing.Point(2, 14)
		Me.CHK_EQ_UseCustomTrapezoi.Name = "CHK_EQ_UseCustomTrapezoi"
		Me.CHK_EQ_UseCustomTrapezoi.Size = New System.Drawing.Size(139, 17)
		Me.CHK_EQ_UseCustomTrapezoi.TabIndex = 0
		Me.CHK_EQ_UseCustomTrapezoi.Text = "User defined distribution"
		Me.CHK_EQ_UseCustomTrapezoi.UseVisualStyleBackColor = True
		'
		'Panel_TrapValues
		'
		Me.Panel_TrapValues.Controls.Add(Me.Label31)
		Me.Panel_TrapValues.Controls.Add(Me.Label30)
		Me.Panel_TrapValues.Controls.Add(Me.TXT_EQ_TrapezoidTop)
		Me.Panel_TrapValues.Location = New System.Drawing.Point(193, 6)
		Me.Panel_TrapValues.Name = "Panel_TrapValues"
		Me.Panel_TrapValues.Size = New System.Drawing.Size(149, 22)
		Me.Panel_TrapValues.TabIndex = 64
		Me.Panel_TrapValues.Visible = False
		'
		'Label31
		'
		Me.Label31.Location = New System.Drawing.Point(122, 4)
		Me.Label31.Name = "Label31"
		Me.Label31.Size = New System.Drawing.Size(25, 16)
		Me.Label31.TabIndex = 63
		Me.Label31.Text = "%"
		'
		'Label30
		'
		Me.Label30.Location = New System.Drawing.Point(1, 2)
		Me.Label30.Name = "Label30"
		Me.Label30.Size = New System.Drawing.Size(69, 18)
		Me.Label30.TabIndex = 62
		Me.Label30.Text = "top eq="
		Me.Label30.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_EQ_TrapezoidTop
		'
		Me.TXT_EQ_TrapezoidTop.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_TrapezoidTop.Id = "675a2417-66d7-4898-a502-e61fb68733cf"
		Me.TXT_EQ_TrapezoidTop.Location = New System.Drawing.Point(73, 1)
		Me.TXT_EQ_TrapezoidTop.Name = "TXT_EQ_TrapezoidTop"
		Me.TXT_EQ_TrapezoidTop.Size = New System.Drawing.Size(48, 21)
		Me.TXT_EQ_TrapezoidTop.TabIndex = 61
		Me.TXT_EQ_TrapezoidTop.Text = "TextBox1"
		Me.TXT_EQ_TrapezoidTop.TextEditorWidth = 42
		'
		'Panel5
		'
		Me.Panel5.Controls.Add(Me.Label15)
		Me.Panel5.Controls.Add(Me.TXT_EQ_B)
		Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel5.Location = New System.Drawing.Point(0, 0)
		Me.Panel5.Name = "Panel5"
		Me.Panel5.Size = New System.Drawing.Size(345, 18)
		Me.Panel5.TabIndex = 15
		Me.Panel5.Text = "Panel5"
		'
		'Label15
		'
		Me.Label15.Location = New System.Drawing.Point(240, 1)
		Me.Label15.Name = "Label15"
		Me.Label15.Size = New System.Drawing.Size(23, 18)
		Me.Label15.TabIndex = 60
		Me.Label15.Text = "B="
		Me.Label15.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'TXT_EQ_B
		'
		Me.TXT_EQ_B.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_B.Id = "f1f3b0f6-99d7-4709-adea-c060e2e5fc15"
		Me.TXT_EQ_B.Location = New System.Drawing.Point(265, 0)
		Me.TXT_EQ_B.Name = "TXT_EQ_B"
		Me.TXT_EQ_B.Size = New System.Drawing.Size(75, 21)
		Me.TXT_EQ_B.TabIndex = 59
		Me.TXT_EQ_B.Text = "TextBox1"
		Me.TXT_EQ_B.TextEditorWidth = 69
		'
		'PANEL_RIGIG
		'
		Me.PANEL_RIGIG.Controls.Add(Me.RB_WOOD_EXTERNAL)
		Me.PANEL_RIGIG.Dock = System.Windows.Forms.DockStyle.Top
		Me.PANEL_RIGIG.Location = New System.Drawing.Point(3, 30)
		Me.PANEL_RIGIG.Name = "PANEL_RIGIG"
		Me.PANEL_RIGIG.Size = New System.Drawing.Size(345, 34)
		Me.PANEL_RIGIG.TabIndex = 4
		Me.PANEL_RIGIG.Text = "Panel1"
		'
		'Panel6
		'
		Me.Panel6.BackColor = System.Drawing.Color.CornflowerBlue
		Me.Panel6.Controls.Add(Me.Label28)
		Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel6.ForeColor = System.Drawing.Color.Black
		Me.Panel6.Location = New System.Drawing.Point(3, 16)
		Me.Panel6.Name = "Panel6"
		Me.Panel6.Size = New System.Drawing.Size(345, 14)
		Me.Panel6.TabIndex = 14
		Me.Panel6.Text = "Seismic Pressures added as external thrust"
		Me.Panel6.UseVisualThemeForBackground = False
		'
		'Label28
		'
		Me.Label28.AutoSize = True
		Me.Label28.Dock = System.Windows.Forms.DockStyle.Left
		Me.Label28.Location = New System.Drawing.Point(0, 0)
		Me.Label28.Name = "Label28"
		Me.Label28.Size = New System.Drawing.Size(226, 13)
		Me.Label28.TabIndex = 1
		Me.Label28.Text = "Seismic pressures added as external pressures"
		'
		'EFG_Water
		'
		Me.EFG_Water.Controls.Add(Me.CHK_IgnoreFreeWaterHydrodynamic)
		Me.EFG_Water.Controls.Add(Me.CHK_EQ_HydroPressures)
		Me.EFG_Water.Controls.Add(Me.PANEL_Ru)
		Me.EFG_Water.Controls.Add(Me.RB_EQwatAuto)
		Me.EFG_Water.Controls.Add(Me.RB_EQ_Impervious)
		Me.EFG_Water.Controls.Add(Me.RB_EQ_Pervious)
		Me.EFG_Water.Dock = System.Windows.Forms.DockStyle.Top
		Me.EFG_Water.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.EFG_Water.Location = New System.Drawing.Point(0, 301)
		Me.EFG_Water.Name = "EFG_Water"
		Me.EFG_Water.Size = New System.Drawing.Size(351, 99)
		Me.EFG_Water.TabIndex = 7
		Me.EFG_Water.TabStop = False
		Me.EFG_Water.Text = "5. Water Behavior"
		'
		'CHK_IgnoreFreeWaterHydrodynamic
		'
		Me.CHK_IgnoreFreeWaterHydrodynamic.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.CHK_IgnoreFreeWaterHydrodynamic.Id = "63484848-256d-43cc-9b0e-0c62404ffbf9"
		Me.CHK_IgnoreFreeWaterHydrodynamic.Location = New System.Drawing.Point(3, 33)
		Me.CHK_IgnoreFreeWaterHydrodynamic.Name = "CHK_IgnoreFreeWaterHydrodynamic"
		Me.CHK_IgnoreFreeWaterHydrodynamic.Size = New System.Drawing.Size(345, 19)
		Me.CHK_IgnoreFreeWaterHydrodynamic.TabIndex = 5
		Me.CHK_IgnoreFreeWaterHydrodynamic.Text = "Ignore free water hydrodynamic pressures"
		'
		'CHK_EQ_HydroPressures
		'
		Me.CHK_EQ_HydroPressures.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.CHK_EQ_HydroPressures.Id = "e805dfa6-723e-4ce7-acbe-53a548cc8bfc"
		Me.CHK_EQ_HydroPressures.Location = New System.Drawing.Point(3, 52)
		Me.CHK_EQ_HydroPressures.Name = "CHK_EQ_HydroPressures"
		Me.CHK_EQ_HydroPressures.Size = New System.Drawing.Size(345, 19)
		Me.CHK_EQ_HydroPressures.TabIndex = 4
		Me.CHK_EQ_HydroPressures.Text = "Use actual water pressures for Hydrodynamic effects"
		'
		'PANEL_Ru
		'
		Me.PANEL_Ru.Controls.Add(Me.Label29)
		Me.PANEL_Ru.Controls.Add(Me.TXT_EQ_Ru)
		Me.PANEL_Ru.Controls.Add(Me.LAB_EQ_ExcessRu)
		Me.PANEL_Ru.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.PANEL_Ru.Location = New System.Drawing.Point(3, 71)
		Me.PANEL_Ru.Name = "PANEL_Ru"
		Me.PANEL_Ru.Size = New System.Drawing.Size(345, 25)
		Me.PANEL_Ru.TabIndex = 3
		Me.PANEL_Ru.Text = "Panel3"
		'
		'Label29
		'
		Me.Label29.Location = New System.Drawing.Point(276, 4)
		Me.Label29.Name = "Label29"
		Me.Label29.Size = New System.Drawing.Size(38, 18)
		Me.Label29.TabIndex = 39
		Me.Label29.Text = "(0 to 1)"
		Me.Label29.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
		'
		'TXT_EQ_Ru
		'
		Me.TXT_EQ_Ru.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_EQ_Ru.Id = "e2edf30c-7814-4656-8337-a87cdec3c2d0"
		Me.TXT_EQ_Ru.Location = New System.Drawing.Point(219, 1)
		Me.TXT_EQ_Ru.Name = "TXT_EQ_Ru"
		Me.TXT_EQ_Ru.Size = New System.Drawing.Size(56, 21)
		Me.TXT_EQ_Ru.TabIndex = 9
		'
		'LAB_EQ_ExcessRu
		'
		Me.LAB_EQ_ExcessRu.AutoSize = False
		Me.LAB_EQ_ExcessRu.Location = New System.Drawing.Point(1, 1)
		Me.LAB_EQ_ExcessRu.Name = "LAB_EQ_ExcessRu"
		Me.LAB_EQ_ExcessRu.Size = New System.Drawing.Size(216, 23)
		Me.LAB_EQ_ExcessRu.TabIndex = 8
		Me.LAB_EQ_ExcessRu.Text = "Excess Porepressure Parameter Ru="
		Me.LAB_EQ_ExcessRu.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
		'
		'RB_EQwatAuto
		'
		Me.RB_EQwatAuto.Id = "5617c5f8-da55-4419-bc11-62e7747f24bd"
		Me.RB_EQwatAuto.Location = New System.Drawing.Point(198, 10)
		Me.RB_EQwatAuto.Name = "RB_EQwatAuto"
		Me.RB_EQwatAuto.RadioGroupName = "R_Water"
		Me.RB_EQwatAuto.Size = New System.Drawing.Size(134, 23)
		Me.RB_EQwatAuto.TabIndex = 2
		Me.RB_EQwatAuto.Text = "Automatic (EC8 Limits)"
		'
		'RB_EQ_Impervious
		'
		Me.RB_EQ_Impervious.Id = "789b7513-5a16-4c5e-af04-505f86d77fac"
		Me.RB_EQ_Impervious.Location = New System.Drawing.Point(109, 10)
		Me.RB_EQ_Impervious.Name = "RB_EQ_Impervious"
		Me.RB_EQ_Impervious.RadioGroupName = "R_Water"
		Me.RB_EQ_Impervious.Size = New System.Drawing.Size(86, 23)
		Me.RB_EQ_Impervious.TabIndex = 1
		Me.RB_EQ_Impervious.Text = "Impervious"
		'
		'RB_EQ_Pervious
		'
		Me.RB_EQ_Pervious.Id = "f3af957d-b165-4831-8fb6-0469233ccb3a"
		Me.RB_EQ_Pervious.Location = New System.Drawing.Point(7, 13)
		Me.RB_EQ_Pervious.Name = "RB_EQ_Pervious"
		Me.RB_EQ_Pervious.RadioGroupName = "R_Water"
		Me.RB_EQ_Pervious.Size = New System.Drawing.Size(91, 20)
		Me.RB_EQ_Pervious.TabIndex = 0
		Me.RB_EQ_Pervious.Text = "Pervious"
		'
		'Panel2
		'
		Me.Panel2.Controls.Add(Me.GroupBox13)
		Me.Panel2.Controls.Add(Me.GroupBox6)
		Me.Panel2.Controls.Add(Me.EFG_Depth)
		Me.Panel2.Controls.Add(Me.EFG_Water)
		Me.Panel2.Controls.Add(Me.GRB_4)
		Me.Panel2.Location = New System.Drawing.Point(420, 2)
		Me.Panel2.Name = "Panel2"
		Me.Panel2.Size = New System.Drawing.Size(351, 548)
		Me.Panel2.TabIndex = 10
		'
		'GroupBox13
		'
		Me.GroupBox13.Controls.Add(Me.CheckBox2)
		Me.GroupBox13.Dock = System.Windows.Forms.DockStyle.Top
		Me.GroupBox13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GroupBox13.Location = New System.Drawing.Point(0, 494)
		Me.GroupBox13.Name = "GroupBox13"
		Me.GroupBox13.Size = New System.Drawing.Size(351, 40)
		Me.GroupBox13.TabIndex = 10
		Me.GroupBox13.TabStop = False
		Me.GroupBox13.Text = "8. Apply General Settings"
		'
		'CheckBox2
		'
		Me.CheckBox2.Checked = True
		Me.CheckBox2.CheckState = System.Windows.Forms.CheckState.Checked
		Me.CheckBox2.Id = "1710f531-e014-46e0-a431-e6cac02ec4d1"
		Me.CheckBox2.Location = New System.Drawing.Point(8, 15)
		Me.CheckBox2.Name = "CheckBox2"
		Me.CheckBox2.Size = New System.Drawing.Size(329, 21)
		Me.CheckBox2.TabIndex = 0
		Me.CheckBox2.Text = "Apply settings to all stages (except use of seismic)"
		'
		'GroupBox6
		'
		Me.GroupBox6.Controls.Add(Me.CHK_IncludeWallInertia)
		Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Top
		Me.GroupBox6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.GroupBox6.Location = New System.Drawing.Point(0, 451)
		Me.GroupBox6.Name = "GroupBox6"
		Me.GroupBox6.Size = New System.Drawing.Size(351, 43)
		Me.GroupBox6.TabIndex = 9
		Me.GroupBox6.TabStop = False
		Me.GroupBox6.Text = "7. Wall Inertia Options"
		'
		'CHK_IncludeWallInertia
		'
		Me.CHK_IncludeWallInertia.Id = "85967eae-1186-4a00-95fa-72f216e6a48b"
		Me.CHK_IncludeWallInertia.Location = New System.Drawing.Point(7, 13)
		Me.CHK_IncludeWallInertia.Name = "CHK_IncludeWallInertia"
		Me.CHK_IncludeWallInertia.Size = New System.Drawing.Size(249, 27)
		Me.CHK_IncludeWallInertia.TabIndex = 0
		Me.CHK_IncludeWallInertia.Text = "Include wall inertia (for non gravity walls)"
		'
		'EFG_Depth
		'
		Me.EFG_Depth.Controls.Add(Me.RB_EQtoBottom)
		Me.EFG_Depth.Controls.Add(Me.RB_EQtoHexc)
		Me.EFG_Depth.Dock = System.Windows.Forms.DockStyle.Top
		Me.EFG_Depth.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
		Me.EFG_Depth.Location = New System.Drawing.Point(0, 400)
		Me.EFG_Depth.Name = "EFG_Depth"
		Me.EFG_Depth.Size = New System.Drawing.Size(351, 51)
		Me.EFG_Depth.TabIndex = 8
		Me.EFG_Depth.TabStop = False
		Me.EFG_Depth.Text = "6. Height Options"
		'
		'RB_EQtoBottom
		'
		Me.RB_EQtoBottom.Id = "cee4ccd0-ca21-4961-ab70-08c863ca672e"
		Me.RB_EQtoBottom.Location = New System.Drawing.Point(187, 16)
		Me.RB_EQtoBottom.Name = "RB_EQtoBottom"
		Me.RB_EQtoBottom.RadioGroupName = "R_WallHeight"
		Me.RB_EQtoBottom.Size = New System.Drawing.Size(142, 27)
		Me.RB_EQtoBottom.TabIndex = 1
		Me.RB_EQtoBottom.Text = "Calculate thrust to bottom of wall."
		Me.RB_EQtoBottom.WordWrap = True
		'
		'RB_EQtoHexc
		'
		Me.RB_EQtoHexc.Id = "24b5ad39-fa7e-40d2-a4c3-358c20759d98"
		Me.RB_EQtoHexc.Location = New System.Drawing.Point(7, 15)
		Me.RB_EQtoHexc.Name = "RB_EQtoHexc"
		Me.RB_EQtoHexc.RadioGroupName = "R_WallHeight"
		Me.RB_EQtoHexc.Size = New System.Drawing.Size(142, 27)
		Me.RB_EQtoHexc.TabIndex = 0
		Me.RB_EQtoHexc.Text = "Calculate thrust to excavation subgrade."
		Me.RB_EQtoHexc.WordWrap = True
		'
		'CNTM_Importance
		'
		Me.CNTM_Importance.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BuildingsCat1ToolStripMenuItem, Me.BuildingsCat214ToolStripMenuItem, Me.BuildingsCat310ToolStripMenuItem, Me.BridgesCat113ToolStripMenuItem, Me.BridgesCat210ToolStripMenuItem})
		Me.CNTM_Importance.Name = "CNTM_Importance"
		Me.CNTM_Importance.Size = New System.Drawing.Size(186, 114)
		'
		'BuildingsCat1ToolStripMenuItem
		'
		Me.BuildingsCat1ToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.BuildingsCat1ToolStripMenuItem.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.BuildingsCat1ToolStripMenuItem.Name = "BuildingsCat1ToolStripMenuItem"
		Me.BuildingsCat1ToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
		Me.BuildingsCat1ToolStripMenuItem.Tag = "1.4"
		Me.BuildingsCat1ToolStripMenuItem.Text = "Buildings Cat 1  -  1.4"
		Me.BuildingsCat1ToolStripMenuItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.BuildingsCat1ToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
		'
		'BuildingsCat214ToolStripMenuItem
		'
		Me.BuildingsCat214ToolStripMenuItem.Name = "BuildingsCat214ToolStripMenuItem"
		Me.BuildingsCat214ToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
		Me.BuildingsCat214ToolStripMenuItem.Tag = "1.2"
		Me.BuildingsCat214ToolStripMenuItem.Text = "Buildings Cat 2  -  1.2"
		'
		'BuildingsCat310ToolStripMenuItem
		'
		Me.BuildingsCat310ToolStripMenuItem.Name = "BuildingsCat310ToolStripMenuItem"
		Me.BuildingsCat310ToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
		Me.BuildingsCat310ToolStripMenuItem.Tag = "1.0"
		Me.BuildingsCat310ToolStripMenuItem.Text = "Buildings Cat 3  -  1.0"
		'
		'BridgesCat113ToolStripMenuItem
		'
		Me.BridgesCat113ToolStripMenuItem.Name = "BridgesCat113ToolStripMenuItem"
		Me.BridgesCat113ToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
		Me.BridgesCat113ToolStripMenuItem.Tag = "1.3"
		Me.BridgesCat113ToolStripMenuItem.Text = "Bridges Cat. 1     - 1.3"
		'
		'BridgesCat210ToolStripMenuItem
		'
		Me.BridgesCat210ToolStripMenuItem.Name = "BridgesCat210ToolStripMenuItem"
		Me.BridgesCat210ToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
		Me.BridgesCat210ToolStripMenuItem.Tag = "1.0"
		Me.BridgesCat210ToolStripMenuItem.Text = "Bridges Cat. 2     - 1.0"
		'
		'CNTM_VmaxByAmax
		'
		Me.CNTM_VmaxByAmax.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Vmax_Rock, Me.Vmax_Soil})
		Me.CNTM_VmaxByAmax.Name = "CNTM_VmaxByAmax"
		Me.CNTM_VmaxByAmax.Size = New System.Drawing.Size(282, 48)
		'
		'Vmax_Rock
		'
		Me.Vmax_Rock.Name = "Vmax_Rock"
		Me.Vmax_Rock.Size = New System.Drawing.Size(281, 22)
		Me.Vmax_Rock.Tag = "0.05"
		Me.Vmax_Rock.Text = "Rock         - 0.05 sec"
		'
		'Vmax_Soil
		'
		Me.Vmax_Soil.Name = "Vmax_Soil"
		Me.Vmax_Soil.Size = New System.Drawing.Size(281, 22)
		Me.Vmax_Soil.Tag = "0.15"
		Me.Vmax_Soil.Text = "Deformable soil on rigid layer - 0.15 sec"
		'
		'CNTM_Abase
		'
		Me.CNTM_Abase.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Zone1, Me.Zone2, Me.Zone3, Me.Zone4, Me.Zone5, Me.ZoneOther})
		Me.CNTM_Abase.Name = "CNTM_Abase"
		Me.CNTM_Abase.Size = New System.Drawing.Size(150, 136)
		'
		'Zone1
		'
		Me.Zone1.Name = "Zone1"
		Me.Zone1.Size = New System.Drawing.Size(149, 22)
		Me.Zone1.Tag = "0.35"
		Me.Zone1.Text = "Zone 1 - 0.35g"
		Me.Zone1.Visible = False
		'
		'Zone2
		'
		Me.Zone2.Name = "Zone2"
		Me.Zone2.Size = New System.Drawing.Size(149, 22)
		Me.Zone2.Tag = "0.25"
		Me.Zone2.Text = "Zone 2 - 0.25g"
		Me.Zone2.Visible = False
		'
		'Zone3
		'
		Me.Zone3.Name = "Zone3"
		Me.Zone3.Size = New System.Drawing.Size(149, 22)
		Me.Zone3.Tag = "0.15"
		Me.Zone3.Text = "Zone 3 - 0.15g"
		Me.Zone3.Visible = False
		'
		'Zone4
		'
		Me.Zone4.AutoSize = False
		Me.Zone4.Name = "Zone4"
		Me.Zone4.Size = New System.Drawing.Size(152, 22)
		Me.Zone4.Tag = "0.05"
		Me.Zone4.Text = "Zone 4 - 0.05g"
		Me.Zone4.Visible = False
		'
		'Zone5
		'
		Me.Zone5.Name = "Zone5"
		Me.Zone5.Size = New System.Drawing.Size(149, 22)
		Me.Zone5.Text = "Zone 5 - 0.01g"
		Me.Zone5.Visible = False
		'
		'ZoneOther
		'
		Me.ZoneOther.Name = "ZoneOther"
		Me.ZoneOther.Size = New System.Drawing.Size(149, 22)
		Me.ZoneOther.Text = "Other"
		Me.ZoneOther.Visible = False
		'
		'CNTM_S
		'
		Me.CNTM_S.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.S_CatA, Me.S_CatB, Me.S_CatC, Me.S_CatD, Me.S_CatE, Me.S_catF, Me.S_CatOtherOptions})
		Me.CNTM_S.Name = "CNTM_S"
		Me.CNTM_S.Size = New System.Drawing.Size(216, 158)
		'
		'S_CatA
		'
		Me.S_CatA.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.S_CatA.Name = "S_CatA"
		Me.S_CatA.Size = New System.Drawing.Size(215, 22)
		Me.S_CatA.Tag = "1"
		Me.S_CatA.Text = "Rock-Soil Category A - 1.0"
		Me.S_CatA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.S_CatA.Visible = False
		'
		'S_CatB
		'
		Me.S_CatB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.S_CatB.Name = "S_CatB"
		Me.S_CatB.Size = New System.Drawing.Size(215, 22)
		Me.S_CatB.Tag = "1.25"
		Me.S_CatB.Text = "Soil Category B - 1.25"
		Me.S_CatB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.S_CatB.Visible = False
		'
		'S_CatC
		'
		Me.S_CatC.Name = "S_CatC"
		Me.S_CatC.Size = New System.Drawing.Size(215, 22)
		Me.S_CatC.Tag = "1.25"
		Me.S_CatC.Text = "Soil Category C - 1.25"
		Me.S_CatC.Visible = False
		'
		'S_CatD
		'
		Me.S_CatD.Name = "S_CatD"
		Me.S_CatD.Size = New System.Drawing.Size(215, 22)
		Me.S_CatD.Tag = "1.25"
		Me.S_CatD.Text = "Soil Category D   - 1.25"
		Me.S_CatD.Visible = False
		'
		'S_CatE
		'
		Me.S_CatE.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.S_CatE.Name = "S_CatE"
		Me.S_CatE.Size = New System.Drawing.Size(215, 22)
		Me.S_CatE.Tag = "1.35"
		Me.S_CatE.Text = "Soil Category E           - 1.35"
		Me.S_CatE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.S_CatE.Visible = False
		'
		'S_catF
		'
		Me.S_catF.Name = "S_catF"
		Me.S_catF.Size = New System.Drawing.Size(215, 22)
		Me.S_catF.Tag = "2"
		Me.S_catF.Text = "Soil Category F        2"
		Me.S_catF.Visible = False
		'
		'S_CatOtherOptions
		'
		Me.S_CatOtherOptions.Name = "S_CatOtherOptions"
		Me.S_CatOtherOptions.Size = New System.Drawing.Size(215, 22)
		Me.S_CatOtherOptions.Text = "Other Options"
		Me.S_CatOtherOptions.Visible = False
		'
		'ContextMenuStrip1
		'
		Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SETR_To1, Me.SETR_AdmitableDX, Me.SetR_AdmitableDX_EQ})
		Me.ContextMenuStrip1.Name = "CNTM_R"
		Me.ContextMenuStrip1.Size = New System.Drawing.Size(303, 70)
		'
		'SETR_To1
		'
		Me.SETR_To1.Name = "SETR_To1"
		Me.SETR_To1.Size = New System.Drawing.Size(302, 22)
		Me.SETR_To1.Tag = "1"
		Me.SETR_To1.Text = "Set R= 1"
		'
		'SETR_AdmitableDX
		'
		Me.SETR_AdmitableDX.Name = "SETR_AdmitableDX"
		Me.SETR_AdmitableDX.Size = New System.Drawing.Size(302, 22)
		Me.SETR_AdmitableDX.Text = "Admittable Displacement (EC8)"
		'
		'SetR_AdmitableDX_EQ
		'
		Me.SetR_AdmitableDX_EQ.Name = "SetR_AdmitableDX_EQ"
		Me.SetR_AdmitableDX_EQ.Size = New System.Drawing.Size(302, 22)
		Me.SetR_AdmitableDX_EQ.Text = "Admittable Displacement (EC8 - Equations)"
		'
		'CNTM_Stopo
		'
		Me.CNTM_Stopo.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.T1_St, Me.T2_St, Me.T3_St, Me.T4_St})
		Me.CNTM_Stopo.Name = "CNTM_Stopo"
		Me.CNTM_Stopo.Size = New System.Drawing.Size(254, 92)
		'
		'T1_St
		'
		Me.T1_St.Name = "T1_St"
		Me.T1_St.Size = New System.Drawing.Size(253, 22)
		Me.T1_St.Tag = "1"
		Me.T1_St.Text = "T1 - Level Ground         St = 1.0"
		'
		'T2_St
		'
		Me.T2_St.Name = "T2_St"
		Me.T2_St.Size = New System.Drawing.Size(253, 22)
		Me.T2_St.Tag = "1.2"
		Me.T2_St.Text = "T2 - Summit of a hill    St = 1.2"
		'
		'T3_St
		'
		Me.T3_St.Name = "T3_St"
		Me.T3_St.Size = New System.Drawing.Size(253, 22)
		Me.T3_St.Tag = "1.2"
		Me.T3_St.Text = "T3 - Relief valley bottom    St = 1.2"
		'
		'T4_St
		'
		Me.T4_St.Name = "T4_St"
		Me.T4_St.Size = New System.Drawing.Size(253, 22)
		Me.T4_St.Tag = "1.4"
		Me.T4_St.Text = "T4 - Relief valley bottom    St = 1.4"
		'
		'CNTM_R
		'
		Me.CNTM_R.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripMenuItem3})
		Me.CNTM_R.Name = "CNTM_R"
		Me.CNTM_R.Size = New System.Drawing.Size(303, 70)
		'
		'ToolStripMenuItem1
		'
		Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
		Me.ToolStripMenuItem1.Size = New System.Drawing.Size(302, 22)
		Me.ToolStripMenuItem1.Tag = "1"
		Me.ToolStripMenuItem1.Text = "Set R= 1"
		'
		'ToolStripMenuItem2
		'
		Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
		Me.ToolStripMenuItem2.Size = New System.Drawing.Size(302, 22)
		Me.ToolStripMenuItem2.Text = "Admittable Displacement (EC8)"
		'
		'ToolStripMenuItem3
		'
		Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
		Me.ToolStripMenuItem3.Size = New System.Drawing.Size(302, 22)
		Me.ToolStripMenuItem3.Text = "Admittable Displacement (EC8 - Equations)"
		Me.ToolStripMenuItem3.Visible = False
		'
		'BTN_ComputeAx
		'
		Me.BTN_ComputeAx.Dock = System.Windows.Forms.DockStyle.Left
		Me.BTN_ComputeAx.Id = "c6eccd9d-a73e-4b0c-b11b-4608c0794ac2"
		Me.BTN_ComputeAx.Location = New System.Drawing.Point(0, 0)
		Me.BTN_ComputeAx.Name = "BTN_ComputeAx"
		Me.BTN_ComputeAx.Size = New System.Drawing.Size(406, 45)
		Me.BTN_ComputeAx.TabIndex = 11
		Me.BTN_ComputeAx.Text = "Recalculate Design Accelerations"
		Me.BTN_ComputeAx.WordWrap = True
		'
		'Panel1
		'
		Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
		Me.Panel1.Location = New System.Drawing.Point(407, 1)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(10, 552)
		Me.Panel1.TabIndex = 9
		Me.Panel1.Text = "Panel1"
		Me.Panel1.UseVisualThemeForBackground = False
		'
		'BTN_cancel
		'
		Me.BTN_cancel.Dock = System.Windows.Forms.DockStyle.Right
		Me.BTN_cancel.Id = "89cc46e1-bf66-4296-a659-2ad430915fcb"
		Me.BTN_cancel.Location = New System.Drawing.Point(726, 0)
		Me.BTN_cancel.Name = "BTN_cancel"
		Me.BTN_cancel.Size = New System.Drawing.Size(75, 45)
		Me.BTN_cancel.TabIndex = 58
		Me.BTN_cancel.Text = "Cancel"
		'
		'BTN_ok
		'
		Me.BTN_ok.Dock = System.Windows.Forms.DockStyle.Right
		Me.BTN_ok.Id = "2568b4d8-32a8-4918-bb55-8cfbf0566171"
		Me.BTN_ok.Location = New System.Drawing.Point(635, 0)
		Me.BTN_ok.Name = "BTN_ok"
		Me.BTN_ok.Size = New System.Drawing.Size(75, 45)
		Me.BTN_ok.TabIndex = 57
		Me.BTN_ok.Text = "OK"
		'
		'FormFrameSkinner1
		'
		Me.FormFrameSkinner1.Form = Me
		'
		'ErrorProvider1
		'
		Me.ErrorProvider1.ContainerControl = Me
		'
		'Panel7
		'
		Me.Panel7.Controls.Add(Me.BTN_ok)
		Me.Panel7.Controls.Add(Me.Panel8)
		Me.Panel7.Controls.Add(Me.BTN_cancel)
		Me.Panel7.Controls.Add(Me.BTN_ComputeAx)
		Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel7.Location = New System.Drawing.Point(0, 577)
		Me.Panel7.Name = "Panel7"
		Me.Panel7.Size = New System.Drawing.Size(801, 45)
		Me.Panel7.TabIndex = 59
		'
		'Panel8
		'
		Me.Panel8.Dock = System.Windows.Forms.DockStyle.Right
		Me.Panel8.Location = New System.Drawing.Point(710, 0)
		Me.Panel8.Name = "Panel8"
		Me.Panel8.Size = New System.Drawing.Size(16, 45)
		Me.Panel8.TabIndex = 59
		'
		'FRM_SeismicNew
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(801, 622)
		Me.Controls.Add(Me.Panel7)
		Me.Controls.Add(Me.Panel2)
		Me.Controls.Add(Me.Panel1)
		Me.Controls.Add(Me.GRB3)
		Me.Controls.Add(Me.GRB2)
		Me.Controls.Add(Me.GroupBox1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FRM_SeismicNew"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.Text = "Seismic Effects"
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.GRB3.ResumeLayout(False)
		Me.GRB3C.ResumeLayout(False)
		Me.GRB_3C2.ResumeLayout(False)
		Me.GRB_3C2.PerformLayout()
		Me.GRB_3C1.ResumeLayout(False)
		Me.GRB_3C1.PerformLayout()
		Me.GRB_3C3.ResumeLayout(False)
		Me.GRB_3C3.PerformLayout()
		Me.GRB3B.ResumeLayout(False)
		Me.GroupBox7.ResumeLayout(False)
		CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.GRB2.ResumeLayout(False)
		Me.GRB2B.ResumeLayout(False)
		Me.GRB2B.PerformLayout()
		Me.GroupBox8.ResumeLayout(False)
		Me.GroupBox8.PerformLayout()
		Me.GRB_4.ResumeLayout(False)
		Me.PANEL_FLEXIBLE.ResumeLayout(False)
		Me.EFG7_UserEQ.ResumeLayout(False)
		Me.PAN_EQ_USER.ResumeLayout(False)
		Me.PAN_EQ_USER.PerformLayout()
		Me.Panel3.ResumeLayout(False)
		Me.Panel3.PerformLayout()
		Me.GRB_TrapezoidalPressures.ResumeLayout(False)
		Me.GRB_TrapezoidalPressures.PerformLayout()
		Me.Panel_TrapValues.ResumeLayout(False)
		Me.Panel_TrapValues.PerformLayout()
		Me.Panel5.ResumeLayout(False)
		Me.Panel5.PerformLayout()
		Me.PANEL_RIGIG.ResumeLayout(False)
		Me.Panel6.ResumeLayout(False)
		Me.Panel6.PerformLayout()
		Me.EFG_Water.ResumeLayout(False)
		Me.PANEL_Ru.ResumeLayout(False)
		Me.PANEL_Ru.PerformLayout()
		Me.Panel2.ResumeLayout(False)
		Me.GroupBox13.ResumeLayout(False)
		Me.GroupBox6.ResumeLayout(False)
		Me.EFG_Depth.ResumeLayout(False)
		Me.CNTM_Importance.ResumeLayout(False)
		Me.CNTM_VmaxByAmax.ResumeLayout(False)
		Me.CNTM_Abase.ResumeLayout(False)
		Me.CNTM_S.ResumeLayout(False)
		Me.ContextMenuStrip1.ResumeLayout(False)
		Me.CNTM_Stopo.ResumeLayout(False)
		Me.CNTM_R.ResumeLayout(False)
		CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Panel7.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
