Partial Class FRM_StructuralMaterials
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_StructuralMaterials))
        Me.TabCon = New System.Windows.Forms.TabControl()
        Me.Tab_Steel = New System.Windows.Forms.TabPage()
        Me.TXT_ST_PoissonV = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.DGR_SteelM = New System.Windows.Forms.DataGridView()
        Me.S_TH1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.S_FY1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.S_FU1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.S_Fa1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGR_Steel = New System.Windows.Forms.DataGridView()
        Me.COL_Name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Fy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Esteel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Gsteel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LST_STL = New System.Windows.Forms.ListBox()
        Me.LAB_FC8 = New System.Windows.Forms.Label()
        Me.TXT_S_Name = New System.Windows.Forms.TextBox()
        Me.TXT_S_E = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TXT_S_Fu = New System.Windows.Forms.TextBox()
        Me.TXT_S_fy = New System.Windows.Forms.TextBox()
        Me.LAB_FC3 = New System.Windows.Forms.Label()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.LAB_FC4 = New System.Windows.Forms.Label()
        Me.LAB_G2 = New System.Windows.Forms.Label()
        Me.TXT_S_g = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BTN_AddSteel = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CBX_SteelMat = New System.Windows.Forms.ComboBox()
        Me.BTN_ImportSteel = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CBX_SteelStandard = New System.Windows.Forms.ComboBox()
        Me.Tab_Concrete = New System.Windows.Forms.TabPage()
        Me.TXT_CONC_Poisson = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BTN_Add_Conc = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CBX_Conc = New System.Windows.Forms.ComboBox()
        Me.BTN_Import_Conc = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CBX_ConcStandard = New System.Windows.Forms.ComboBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.DGR_Conc = New System.Windows.Forms.DataGridView()
        Me.COL_CName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col_CFc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Cg = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col_CE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Cfctp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LST_CONC = New System.Windows.Forms.ListBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_C_E = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TXT_Fc = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TXT_C_Ft = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LAB_FC1 = New System.Windows.Forms.Label()
        Me.LAB_G1 = New System.Windows.Forms.Label()
        Me.TXT_C_Name = New System.Windows.Forms.TextBox()
        Me.LAB_FC2 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TXT_C_g = New System.Windows.Forms.TextBox()
        Me.Tab_Rebar = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.BTN_Add_RebarSteel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_RebarSteel = New System.Windows.Forms.ComboBox()
        Me.BTN_Import_RebarSteel = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CBX_RebarStandard = New System.Windows.Forms.ComboBox()
        Me.LST_REB = New System.Windows.Forms.ListBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TXT_R_Name = New System.Windows.Forms.TextBox()
        Me.TXT_R_Fy = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TXT_R_E = New System.Windows.Forms.TextBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.LAB_Fc5 = New System.Windows.Forms.Label()
        Me.LAB_Fc6 = New System.Windows.Forms.Label()
        Me.Tab_User = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.LAB_Fc7 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TXT_UserE = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.LST_User = New System.Windows.Forms.ListBox()
        Me.TXT_User_Name = New System.Windows.Forms.TextBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TXT_W_Fcu = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.LAB_Fc14 = New System.Windows.Forms.Label()
        Me.BTN_TIMBER_DEFAULT = New Elegant.Ui.Button()
        Me.LAB_g4 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.TXT_W_g = New System.Windows.Forms.TextBox()
        Me.TXT_W_Fvu = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.LAB_Fc12 = New System.Windows.Forms.Label()
        Me.TXT_W_Ftu = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.LAB_Fc11 = New System.Windows.Forms.Label()
        Me.LST_WOOD = New System.Windows.Forms.ListBox()
        Me.TXT_W_Name = New System.Windows.Forms.TextBox()
        Me.TXT_W_Fbu = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_W_E = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LAB_Fc10 = New System.Windows.Forms.Label()
        Me.LAB_Fc13 = New System.Windows.Forms.Label()
        Me.TabPageGFRP = New System.Windows.Forms.TabPage()
        Me.GRB_GFRP = New System.Windows.Forms.GroupBox()
        Me.DGV_GFRP = New System.Windows.Forms.DataGridView()
        Me.COL_DIAM_GFRP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_GFRP_Fy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TXT_GFRP_E = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.LAB_E_GFRP = New System.Windows.Forms.Label()
        Me.TXT_GFRP_Name = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.LST_GFRP = New System.Windows.Forms.ListBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.BTNDelete = New Elegant.Ui.Button()
        Me.BTNNew = New Elegant.Ui.Button()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label37b = New System.Windows.Forms.Label()
        Me.Label37bb = New System.Windows.Forms.Label()
        Me.TXT_R_eRU = New System.Windows.Forms.TextBox()
        Me.TabCon.SuspendLayout()
        Me.Tab_Steel.SuspendLayout()
        CType(Me.DGR_SteelM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGR_Steel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.Tab_Concrete.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGR_Conc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_Rebar.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_User.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPageGFRP.SuspendLayout()
        Me.GRB_GFRP.SuspendLayout()
        CType(Me.DGV_GFRP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabCon
        '
        Me.TabCon.Controls.Add(Me.Tab_Steel)
        Me.TabCon.Controls.Add(Me.Tab_Concrete)
        Me.TabCon.Controls.Add(Me.Tab_Rebar)
        Me.TabCon.Controls.Add(Me.Tab_User)
        Me.TabCon.Controls.Add(Me.TabPage1)
        Me.TabCon.Controls.Add(Me.TabPageGFRP)
        Me.TabCon.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabCon.Location = New System.Drawing.Point(0, 0)
        Me.TabCon.Name = "TabCon"
        Me.TabCon.SelectedIndex = 0
        Me.TabCon.Size = New System.Drawing.Size(621, 265)
        Me.TabCon.TabIndex = 1
        '
        'Tab_Steel
        '
        Me.Tab_Steel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Tab_Steel.Controls.Add(Me.TXT_ST_PoissonV)
        Me.Tab_Steel.Controls.Add(Me.Label20)
        Me.Tab_Steel.Controls.Add(Me.DGR_SteelM)
        Me.Tab_Steel.Controls.Add(Me.DGR_Steel)
        Me.Tab_Steel.Controls.Add(Me.LST_STL)
        Me.Tab_Steel.Controls.Add(Me.LAB_FC8)
        Me.Tab_Steel.Controls.Add(Me.TXT_S_Name)
        Me.Tab_Steel.Controls.Add(Me.TXT_S_E)
        Me.Tab_Steel.Controls.Add(Me.Label21)
        Me.Tab_Steel.Controls.Add(Me.Label23)
        Me.Tab_Steel.Controls.Add(Me.Label22)
        Me.Tab_Steel.Controls.Add(Me.TXT_S_Fu)
        Me.Tab_Steel.Controls.Add(Me.TXT_S_fy)
        Me.Tab_Steel.Controls.Add(Me.LAB_FC3)
        Me.Tab_Steel.Controls.Add(Me.PictureBox4)
        Me.Tab_Steel.Controls.Add(Me.Label24)
        Me.Tab_Steel.Controls.Add(Me.LAB_FC4)
        Me.Tab_Steel.Controls.Add(Me.LAB_G2)
        Me.Tab_Steel.Controls.Add(Me.TXT_S_g)
        Me.Tab_Steel.Controls.Add(Me.Label19)
        Me.Tab_Steel.Controls.Add(Me.GroupBox1)
        Me.Tab_Steel.Location = New System.Drawing.Point(4, 22)
        Me.Tab_Steel.Name = "Tab_Steel"
        Me.Tab_Steel.Size = New System.Drawing.Size(613, 239)
        Me.Tab_Steel.TabIndex = 0
        Me.Tab_Steel.Text = "Steel"
        '
        'TXT_ST_PoissonV
        '
        Me.TXT_ST_PoissonV.Location = New System.Drawing.Point(150, 123)
        Me.TXT_ST_PoissonV.Name = "TXT_ST_PoissonV"
        Me.TXT_ST_PoissonV.Size = New System.Drawing.Size(75, 20)
        Me.TXT_ST_PoissonV.TabIndex = 18
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(93, 127)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(57, 14)
        Me.Label20.TabIndex = 19
        Me.Label20.Text = "Poisson v"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DGR_SteelM
        '
        Me.DGR_SteelM.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR_SteelM.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.S_TH1, Me.S_FY1, Me.S_FU1, Me.S_Fa1})
        Me.DGR_SteelM.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DGR_SteelM.Location = New System.Drawing.Point(71, 149)
        Me.DGR_SteelM.Name = "DGR_SteelM"
        Me.DGR_SteelM.Size = New System.Drawing.Size(351, 90)
        Me.DGR_SteelM.TabIndex = 16
        '
        'S_TH1
        '
        Me.S_TH1.FillWeight = 60.0!
        Me.S_TH1.HeaderText = "Thick"
        Me.S_TH1.Name = "S_TH1"
        Me.S_TH1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.S_TH1.Width = 60
        '
        'S_FY1
        '
        Me.S_FY1.FillWeight = 50.0!
        Me.S_FY1.HeaderText = "Fy"
        Me.S_FY1.Name = "S_FY1"
        Me.S_FY1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.S_FY1.Width = 50
        '
        'S_FU1
        '
        Me.S_FU1.FillWeight = 50.0!
        Me.S_FU1.HeaderText = "Fu"
        Me.S_FU1.Name = "S_FU1"
        Me.S_FU1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.S_FU1.Width = 50
        '
        'S_Fa1
        '
        Me.S_Fa1.FillWeight = 60.0!
        Me.S_Fa1.HeaderText = "Fallow"
        Me.S_Fa1.Name = "S_Fa1"
        Me.S_Fa1.Width = 60
        '
        'DGR_Steel
        '
        Me.DGR_Steel.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR_Steel.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_Name, Me.COL_Fy, Me.COL_Esteel, Me.COL_Gsteel})
        Me.DGR_Steel.Location = New System.Drawing.Point(587, 106)
        Me.DGR_Steel.Name = "DGR_Steel"
        Me.DGR_Steel.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DGR_Steel.Size = New System.Drawing.Size(355, 97)
        Me.DGR_Steel.TabIndex = 0
        Me.DGR_Steel.Visible = False
        '
        'COL_Name
        '
        Me.COL_Name.HeaderText = "Name"
        Me.COL_Name.Name = "COL_Name"
        Me.COL_Name.Width = 60
        '
        'COL_Fy
        '
        Me.COL_Fy.HeaderText = "Fy"
        Me.COL_Fy.Name = "COL_Fy"
        Me.COL_Fy.Width = 70
        '
        'COL_Esteel
        '
        Me.COL_Esteel.HeaderText = "E"
        Me.COL_Esteel.Name = "COL_Esteel"
        Me.COL_Esteel.Width = 70
        '
        'COL_Gsteel
        '
        Me.COL_Gsteel.HeaderText = "g"
        Me.COL_Gsteel.Name = "COL_Gsteel"
        Me.COL_Gsteel.Width = 70
        '
        'LST_STL
        '
        Me.LST_STL.Dock = System.Windows.Forms.DockStyle.Left
        Me.LST_STL.FormattingEnabled = True
        Me.LST_STL.Location = New System.Drawing.Point(0, 0)
        Me.LST_STL.Name = "LST_STL"
        Me.LST_STL.Size = New System.Drawing.Size(71, 239)
        Me.LST_STL.TabIndex = 1
        '
        'LAB_FC8
        '
        Me.LAB_FC8.AutoSize = True
        Me.LAB_FC8.Location = New System.Drawing.Point(228, 58)
        Me.LAB_FC8.Name = "LAB_FC8"
        Me.LAB_FC8.Size = New System.Drawing.Size(45, 13)
        Me.LAB_FC8.TabIndex = 15
        Me.LAB_FC8.Text = "Label20"
        '
        'TXT_S_Name
        '
        Me.TXT_S_Name.Location = New System.Drawing.Point(150, 7)
        Me.TXT_S_Name.Name = "TXT_S_Name"
        Me.TXT_S_Name.Size = New System.Drawing.Size(125, 20)
        Me.TXT_S_Name.TabIndex = 0
        '
        'TXT_S_E
        '
        Me.TXT_S_E.Location = New System.Drawing.Point(150, 76)
        Me.TXT_S_E.Name = "TXT_S_E"
        Me.TXT_S_E.Size = New System.Drawing.Size(75, 20)
        Me.TXT_S_E.TabIndex = 5
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(81, 55)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(68, 19)
        Me.Label21.TabIndex = 14
        Me.Label21.Text = "Fu"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(71, 26)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(80, 26)
        Me.Label23.TabIndex = 4
        Me.Label23.Text = "Strength Fy"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(93, 79)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(57, 14)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "Elastic E"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S_Fu
        '
        Me.TXT_S_Fu.Location = New System.Drawing.Point(150, 53)
        Me.TXT_S_Fu.Name = "TXT_S_Fu"
        Me.TXT_S_Fu.Size = New System.Drawing.Size(75, 20)
        Me.TXT_S_Fu.TabIndex = 13
        '
        'TXT_S_fy
        '
        Me.TXT_S_fy.Location = New System.Drawing.Point(150, 29)
        Me.TXT_S_fy.Name = "TXT_S_fy"
        Me.TXT_S_fy.Size = New System.Drawing.Size(75, 20)
        Me.TXT_S_fy.TabIndex = 3
        '
        'LAB_FC3
        '
        Me.LAB_FC3.AutoSize = True
        Me.LAB_FC3.Location = New System.Drawing.Point(228, 36)
        Me.LAB_FC3.Name = "LAB_FC3"
        Me.LAB_FC3.Size = New System.Drawing.Size(52, 13)
        Me.LAB_FC3.TabIndex = 7
        Me.LAB_FC3.Text = "LAB_FC3"
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(290, 27)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(75, 106)
        Me.PictureBox4.TabIndex = 12
        Me.PictureBox4.TabStop = False
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(87, 9)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(57, 14)
        Me.Label24.TabIndex = 2
        Me.Label24.Text = "Name"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_FC4
        '
        Me.LAB_FC4.AutoSize = True
        Me.LAB_FC4.Location = New System.Drawing.Point(228, 80)
        Me.LAB_FC4.Name = "LAB_FC4"
        Me.LAB_FC4.Size = New System.Drawing.Size(52, 13)
        Me.LAB_FC4.TabIndex = 8
        Me.LAB_FC4.Text = "LAB_FC4"
        '
        'LAB_G2
        '
        Me.LAB_G2.AutoSize = True
        Me.LAB_G2.Location = New System.Drawing.Point(228, 104)
        Me.LAB_G2.Name = "LAB_G2"
        Me.LAB_G2.Size = New System.Drawing.Size(45, 13)
        Me.LAB_G2.TabIndex = 11
        Me.LAB_G2.Text = "Label13"
        '
        'TXT_S_g
        '
        Me.TXT_S_g.Location = New System.Drawing.Point(150, 100)
        Me.TXT_S_g.Name = "TXT_S_g"
        Me.TXT_S_g.Size = New System.Drawing.Size(75, 20)
        Me.TXT_S_g.TabIndex = 9
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(93, 104)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(57, 14)
        Me.Label19.TabIndex = 10
        Me.Label19.Text = "Density g"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BTN_AddSteel)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.CBX_SteelMat)
        Me.GroupBox1.Controls.Add(Me.BTN_ImportSteel)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.CBX_SteelStandard)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(422, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(191, 239)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Import Standard Steel Materials"
        '
        'BTN_AddSteel
        '
        Me.BTN_AddSteel.Location = New System.Drawing.Point(13, 193)
        Me.BTN_AddSteel.Name = "BTN_AddSteel"
        Me.BTN_AddSteel.Size = New System.Drawing.Size(172, 41)
        Me.BTN_AddSteel.TabIndex = 5
        Me.BTN_AddSteel.Text = "Import and Add as new material"
        Me.BTN_AddSteel.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 27)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(170, 18)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Reference Standard"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label9.Visible = False
        '
        'CBX_SteelMat
        '
        Me.CBX_SteelMat.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.CBX_SteelMat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SteelMat.FormattingEnabled = True
        Me.CBX_SteelMat.Location = New System.Drawing.Point(13, 98)
        Me.CBX_SteelMat.Name = "CBX_SteelMat"
        Me.CBX_SteelMat.Size = New System.Drawing.Size(173, 21)
        Me.CBX_SteelMat.TabIndex = 2
        '
        'BTN_ImportSteel
        '
        Me.BTN_ImportSteel.Location = New System.Drawing.Point(13, 148)
        Me.BTN_ImportSteel.Name = "BTN_ImportSteel"
        Me.BTN_ImportSteel.Size = New System.Drawing.Size(174, 41)
        Me.BTN_ImportSteel.TabIndex = 4
        Me.BTN_ImportSteel.Text = "Import and Replace Selected Material"
        Me.BTN_ImportSteel.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(15, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(170, 18)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Material"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CBX_SteelStandard
        '
        Me.CBX_SteelStandard.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.CBX_SteelStandard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SteelStandard.FormattingEnabled = True
        Me.CBX_SteelStandard.Items.AddRange(New Object() {"AISC (US)", "EUR", "BS", "GB 50010-2010 (China)"})
        Me.CBX_SteelStandard.Location = New System.Drawing.Point(14, 45)
        Me.CBX_SteelStandard.Name = "CBX_SteelStandard"
        Me.CBX_SteelStandard.Size = New System.Drawing.Size(173, 21)
        Me.CBX_SteelStandard.TabIndex = 0
        Me.CBX_SteelStandard.Visible = False
        '
        'Tab_Concrete
        '
        Me.Tab_Concrete.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Tab_Concrete.Controls.Add(Me.TXT_CONC_Poisson)
        Me.Tab_Concrete.Controls.Add(Me.Label25)
        Me.Tab_Concrete.Controls.Add(Me.GroupBox2)
        Me.Tab_Concrete.Controls.Add(Me.PictureBox1)
        Me.Tab_Concrete.Controls.Add(Me.DGR_Conc)
        Me.Tab_Concrete.Controls.Add(Me.LST_CONC)
        Me.Tab_Concrete.Controls.Add(Me.Label13)
        Me.Tab_Concrete.Controls.Add(Me.Label11)
        Me.Tab_Concrete.Controls.Add(Me.TXT_C_E)
        Me.Tab_Concrete.Controls.Add(Me.Label15)
        Me.Tab_Concrete.Controls.Add(Me.TXT_Fc)
        Me.Tab_Concrete.Controls.Add(Me.Label12)
        Me.Tab_Concrete.Controls.Add(Me.TXT_C_Ft)
        Me.Tab_Concrete.Controls.Add(Me.Label10)
        Me.Tab_Concrete.Controls.Add(Me.LAB_FC1)
        Me.Tab_Concrete.Controls.Add(Me.LAB_G1)
        Me.Tab_Concrete.Controls.Add(Me.TXT_C_Name)
        Me.Tab_Concrete.Controls.Add(Me.LAB_FC2)
        Me.Tab_Concrete.Controls.Add(Me.Label14)
        Me.Tab_Concrete.Controls.Add(Me.TXT_C_g)
        Me.Tab_Concrete.Location = New System.Drawing.Point(4, 22)
        Me.Tab_Concrete.Name = "Tab_Concrete"
        Me.Tab_Concrete.Size = New System.Drawing.Size(613, 239)
        Me.Tab_Concrete.TabIndex = 1
        Me.Tab_Concrete.Text = "Concrete"
        '
        'TXT_CONC_Poisson
        '
        Me.TXT_CONC_Poisson.Location = New System.Drawing.Point(150, 140)
        Me.TXT_CONC_Poisson.Name = "TXT_CONC_Poisson"
        Me.TXT_CONC_Poisson.Size = New System.Drawing.Size(75, 20)
        Me.TXT_CONC_Poisson.TabIndex = 71
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(93, 144)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(57, 14)
        Me.Label25.TabIndex = 72
        Me.Label25.Text = "Poisson v"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BTN_Add_Conc)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.CBX_Conc)
        Me.GroupBox2.Controls.Add(Me.BTN_Import_Conc)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.CBX_ConcStandard)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(422, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(191, 239)
        Me.GroupBox2.TabIndex = 70
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Import Standard Concrete Materials"
        '
        'BTN_Add_Conc
        '
        Me.BTN_Add_Conc.Location = New System.Drawing.Point(10, 183)
        Me.BTN_Add_Conc.Name = "BTN_Add_Conc"
        Me.BTN_Add_Conc.Size = New System.Drawing.Size(171, 41)
        Me.BTN_Add_Conc.TabIndex = 5
        Me.BTN_Add_Conc.Text = "Import and Add as new material"
        Me.BTN_Add_Conc.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(170, 18)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Reference Standard"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CBX_Conc
        '
        Me.CBX_Conc.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.CBX_Conc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Conc.FormattingEnabled = True
        Me.CBX_Conc.Location = New System.Drawing.Point(9, 87)
        Me.CBX_Conc.Name = "CBX_Conc"
        Me.CBX_Conc.Size = New System.Drawing.Size(173, 21)
        Me.CBX_Conc.TabIndex = 2
        '
        'BTN_Import_Conc
        '
        Me.BTN_Import_Conc.Location = New System.Drawing.Point(9, 137)
        Me.BTN_Import_Conc.Name = "BTN_Import_Conc"
        Me.BTN_Import_Conc.Size = New System.Drawing.Size(174, 41)
        Me.BTN_Import_Conc.TabIndex = 4
        Me.BTN_Import_Conc.Text = "Import and Replace Selected Material"
        Me.BTN_Import_Conc.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(11, 69)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(170, 18)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Material"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CBX_ConcStandard
        '
        Me.CBX_ConcStandard.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.CBX_ConcStandard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ConcStandard.FormattingEnabled = True
        Me.CBX_ConcStandard.Items.AddRange(New Object() {"None", "EC2 (Europe)", "ACI 318 (US)", "DIN 1045 (Germany)", "NTC 2008 (Italy)", "GB 50010-2010 (China)"})
        Me.CBX_ConcStandard.Location = New System.Drawing.Point(10, 34)
        Me.CBX_ConcStandard.Name = "CBX_ConcStandard"
        Me.CBX_ConcStandard.Size = New System.Drawing.Size(173, 21)
        Me.CBX_ConcStandard.TabIndex = 0
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(290, 116)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(75, 106)
        Me.PictureBox1.TabIndex = 15
        Me.PictureBox1.TabStop = False
        '
        'DGR_Conc
        '
        Me.DGR_Conc.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR_Conc.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_CName, Me.Col_CFc, Me.COL_Cg, Me.Col_CE, Me.COL_Cfctp})
        Me.DGR_Conc.Location = New System.Drawing.Point(632, 106)
        Me.DGR_Conc.Name = "DGR_Conc"
        Me.DGR_Conc.Size = New System.Drawing.Size(355, 76)
        Me.DGR_Conc.TabIndex = 0
        Me.DGR_Conc.Visible = False
        '
        'COL_CName
        '
        Me.COL_CName.HeaderText = "Name"
        Me.COL_CName.Name = "COL_CName"
        Me.COL_CName.Width = 70
        '
        'Col_CFc
        '
        Me.Col_CFc.HeaderText = "Fc'"
        Me.Col_CFc.Name = "Col_CFc"
        Me.Col_CFc.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col_CFc.ToolTipText = "Compressive strength"
        Me.Col_CFc.Width = 60
        '
        'COL_Cg
        '
        Me.COL_Cg.HeaderText = "g"
        Me.COL_Cg.Name = "COL_Cg"
        Me.COL_Cg.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Cg.ToolTipText = "Unit weight"
        Me.COL_Cg.Width = 60
        '
        'Col_CE
        '
        Me.Col_CE.HeaderText = "Econc"
        Me.Col_CE.Name = "Col_CE"
        Me.Col_CE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col_CE.ToolTipText = "Elasticity modulus"
        Me.Col_CE.Width = 60
        '
        'COL_Cfctp
        '
        Me.COL_Cfctp.HeaderText = "Ft (% Fc)"
        Me.COL_Cfctp.Name = "COL_Cfctp"
        Me.COL_Cfctp.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Cfctp.ToolTipText = "Tensile strenth - percent of compression strength"
        Me.COL_Cfctp.Width = 60
        '
        'LST_CONC
        '
        Me.LST_CONC.Dock = System.Windows.Forms.DockStyle.Left
        Me.LST_CONC.FormattingEnabled = True
        Me.LST_CONC.Location = New System.Drawing.Point(0, 0)
        Me.LST_CONC.Name = "LST_CONC"
        Me.LST_CONC.Size = New System.Drawing.Size(71, 239)
        Me.LST_CONC.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(228, 118)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(38, 13)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "(% Fc')"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(78, 30)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(72, 26)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Strength Fc'"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_C_E
        '
        Me.TXT_C_E.Location = New System.Drawing.Point(150, 59)
        Me.TXT_C_E.Name = "TXT_C_E"
        Me.TXT_C_E.Size = New System.Drawing.Size(75, 20)
        Me.TXT_C_E.TabIndex = 5
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(81, 106)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(69, 34)
        Me.Label15.TabIndex = 13
        Me.Label15.Text = "Tension Strength Ft"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Fc
        '
        Me.TXT_Fc.Location = New System.Drawing.Point(150, 33)
        Me.TXT_Fc.Name = "TXT_Fc"
        Me.TXT_Fc.Size = New System.Drawing.Size(75, 20)
        Me.TXT_Fc.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(77, 62)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(73, 16)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Elastic E"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_C_Ft
        '
        Me.TXT_C_Ft.Location = New System.Drawing.Point(150, 114)
        Me.TXT_C_Ft.Name = "TXT_C_Ft"
        Me.TXT_C_Ft.Size = New System.Drawing.Size(75, 20)
        Me.TXT_C_Ft.TabIndex = 12
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(93, 12)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(57, 14)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Name"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_FC1
        '
        Me.LAB_FC1.AutoSize = True
        Me.LAB_FC1.Location = New System.Drawing.Point(230, 37)
        Me.LAB_FC1.Name = "LAB_FC1"
        Me.LAB_FC1.Size = New System.Drawing.Size(45, 13)
        Me.LAB_FC1.TabIndex = 7
        Me.LAB_FC1.Text = "Label13"
        '
        'LAB_G1
        '
        Me.LAB_G1.AutoSize = True
        Me.LAB_G1.Location = New System.Drawing.Point(230, 88)
        Me.LAB_G1.Name = "LAB_G1"
        Me.LAB_G1.Size = New System.Drawing.Size(45, 13)
        Me.LAB_G1.TabIndex = 11
        Me.LAB_G1.Text = "Label13"
        '
        'TXT_C_Name
        '
        Me.TXT_C_Name.Location = New System.Drawing.Point(150, 7)
        Me.TXT_C_Name.Name = "TXT_C_Name"
        Me.TXT_C_Name.Size = New System.Drawing.Size(125, 20)
        Me.TXT_C_Name.TabIndex = 0
        '
        'LAB_FC2
        '
        Me.LAB_FC2.AutoSize = True
        Me.LAB_FC2.Location = New System.Drawing.Point(230, 62)
        Me.LAB_FC2.Name = "LAB_FC2"
        Me.LAB_FC2.Size = New System.Drawing.Size(45, 13)
        Me.LAB_FC2.TabIndex = 8
        Me.LAB_FC2.Text = "Label13"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(63, 87)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(87, 18)
        Me.Label14.TabIndex = 10
        Me.Label14.Text = "Density g"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_C_g
        '
        Me.TXT_C_g.Location = New System.Drawing.Point(150, 85)
        Me.TXT_C_g.Name = "TXT_C_g"
        Me.TXT_C_g.Size = New System.Drawing.Size(75, 20)
        Me.TXT_C_g.TabIndex = 9
        '
        'Tab_Rebar
        '
        Me.Tab_Rebar.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Tab_Rebar.Controls.Add(Me.TXT_R_eRU)
        Me.Tab_Rebar.Controls.Add(Me.Label37bb)
        Me.Tab_Rebar.Controls.Add(Me.Label37b)
        Me.Tab_Rebar.Controls.Add(Me.GroupBox3)
        Me.Tab_Rebar.Controls.Add(Me.LST_REB)
        Me.Tab_Rebar.Controls.Add(Me.Label17)
        Me.Tab_Rebar.Controls.Add(Me.TXT_R_Name)
        Me.Tab_Rebar.Controls.Add(Me.TXT_R_Fy)
        Me.Tab_Rebar.Controls.Add(Me.Label16)
        Me.Tab_Rebar.Controls.Add(Me.Label27)
        Me.Tab_Rebar.Controls.Add(Me.PictureBox3)
        Me.Tab_Rebar.Controls.Add(Me.Label28)
        Me.Tab_Rebar.Controls.Add(Me.TXT_R_E)
        Me.Tab_Rebar.Controls.Add(Me.PictureBox2)
        Me.Tab_Rebar.Controls.Add(Me.Label26)
        Me.Tab_Rebar.Controls.Add(Me.LAB_Fc5)
        Me.Tab_Rebar.Controls.Add(Me.LAB_Fc6)
        Me.Tab_Rebar.Location = New System.Drawing.Point(4, 22)
        Me.Tab_Rebar.Name = "Tab_Rebar"
        Me.Tab_Rebar.Size = New System.Drawing.Size(613, 239)
        Me.Tab_Rebar.TabIndex = 2
        Me.Tab_Rebar.Text = "Steel Rebar"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.BTN_Add_RebarSteel)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.CBX_RebarSteel)
        Me.GroupBox3.Controls.Add(Me.BTN_Import_RebarSteel)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.CBX_RebarStandard)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(422, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(191, 239)
        Me.GroupBox3.TabIndex = 70
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Import Standard Rebar Materials"
        '
        'BTN_Add_RebarSteel
        '
        Me.BTN_Add_RebarSteel.Location = New System.Drawing.Point(10, 184)
        Me.BTN_Add_RebarSteel.Name = "BTN_Add_RebarSteel"
        Me.BTN_Add_RebarSteel.Size = New System.Drawing.Size(171, 41)
        Me.BTN_Add_RebarSteel.TabIndex = 5
        Me.BTN_Add_RebarSteel.Text = "Import and Add as new material"
        Me.BTN_Add_RebarSteel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(13, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(170, 18)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Reference Standard"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CBX_RebarSteel
        '
        Me.CBX_RebarSteel.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.CBX_RebarSteel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RebarSteel.FormattingEnabled = True
        Me.CBX_RebarSteel.Location = New System.Drawing.Point(10, 87)
        Me.CBX_RebarSteel.Name = "CBX_RebarSteel"
        Me.CBX_RebarSteel.Size = New System.Drawing.Size(173, 21)
        Me.CBX_RebarSteel.TabIndex = 2
        '
        'BTN_Import_RebarSteel
        '
        Me.BTN_Import_RebarSteel.Location = New System.Drawing.Point(10, 137)
        Me.BTN_Import_RebarSteel.Name = "BTN_Import_RebarSteel"
        Me.BTN_Import_RebarSteel.Size = New System.Drawing.Size(174, 41)
        Me.BTN_Import_RebarSteel.TabIndex = 4
        Me.BTN_Import_RebarSteel.Text = "Import and Replace Selected Material"
        Me.BTN_Import_RebarSteel.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(170, 18)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Material"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CBX_RebarStandard
        '
        Me.CBX_RebarStandard.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.CBX_RebarStandard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RebarStandard.FormattingEnabled = True
        Me.CBX_RebarStandard.Items.AddRange(New Object() {"None", "EC2 (Europe)", "ASTM (US)", "DIN 1045 (Germany)", "NTC 2008 (Italy)", "GB 50010-2010 (China)"})
        Me.CBX_RebarStandard.Location = New System.Drawing.Point(11, 34)
        Me.CBX_RebarStandard.Name = "CBX_RebarStandard"
        Me.CBX_RebarStandard.Size = New System.Drawing.Size(173, 21)
        Me.CBX_RebarStandard.TabIndex = 0
        '
        'LST_REB
        '
        Me.LST_REB.Dock = System.Windows.Forms.DockStyle.Left
        Me.LST_REB.FormattingEnabled = True
        Me.LST_REB.Location = New System.Drawing.Point(0, 0)
        Me.LST_REB.Name = "LST_REB"
        Me.LST_REB.Size = New System.Drawing.Size(71, 239)
        Me.LST_REB.TabIndex = 1
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(231, 150)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(90, 13)
        Me.Label17.TabIndex = 12
        Me.Label17.Text = "Used for tiebacks"
        '
        'TXT_R_Name
        '
        Me.TXT_R_Name.Location = New System.Drawing.Point(177, 8)
        Me.TXT_R_Name.Name = "TXT_R_Name"
        Me.TXT_R_Name.Size = New System.Drawing.Size(121, 20)
        Me.TXT_R_Name.TabIndex = 0
        '
        'TXT_R_Fy
        '
        Me.TXT_R_Fy.Location = New System.Drawing.Point(177, 34)
        Me.TXT_R_Fy.Name = "TXT_R_Fy"
        Me.TXT_R_Fy.Size = New System.Drawing.Size(75, 20)
        Me.TXT_R_Fy.TabIndex = 3
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(81, 125)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(114, 13)
        Me.Label16.TabIndex = 11
        Me.Label16.Text = "Used for reinforcement"
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(77, 34)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(100, 19)
        Me.Label27.TabIndex = 4
        Me.Label27.Text = "Strength Fy"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(211, 166)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(141, 38)
        Me.PictureBox3.TabIndex = 10
        Me.PictureBox3.TabStop = False
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(86, 8)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(91, 19)
        Me.Label28.TabIndex = 2
        Me.Label28.Text = "Name"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_R_E
        '
        Me.TXT_R_E.Location = New System.Drawing.Point(177, 60)
        Me.TXT_R_E.Name = "TXT_R_E"
        Me.TXT_R_E.Size = New System.Drawing.Size(75, 20)
        Me.TXT_R_E.TabIndex = 5
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(77, 141)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(128, 93)
        Me.PictureBox2.TabIndex = 9
        Me.PictureBox2.TabStop = False
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(77, 60)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(100, 17)
        Me.Label26.TabIndex = 6
        Me.Label26.Text = "Elastic E"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fc5
        '
        Me.LAB_Fc5.AutoSize = True
        Me.LAB_Fc5.Location = New System.Drawing.Point(257, 38)
        Me.LAB_Fc5.Name = "LAB_Fc5"
        Me.LAB_Fc5.Size = New System.Drawing.Size(52, 13)
        Me.LAB_Fc5.TabIndex = 7
        Me.LAB_Fc5.Text = "LAB_FC3"
        '
        'LAB_Fc6
        '
        Me.LAB_Fc6.AutoSize = True
        Me.LAB_Fc6.Location = New System.Drawing.Point(257, 64)
        Me.LAB_Fc6.Name = "LAB_Fc6"
        Me.LAB_Fc6.Size = New System.Drawing.Size(52, 13)
        Me.LAB_Fc6.TabIndex = 8
        Me.LAB_Fc6.Text = "LAB_FC4"
        '
        'Tab_User
        '
        Me.Tab_User.Controls.Add(Me.Panel2)
        Me.Tab_User.Location = New System.Drawing.Point(4, 22)
        Me.Tab_User.Name = "Tab_User"
        Me.Tab_User.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_User.Size = New System.Drawing.Size(603, 239)
        Me.Tab_User.TabIndex = 3
        Me.Tab_User.Text = "User Materials"
        Me.Tab_User.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel2.Controls.Add(Me.Label18)
        Me.Panel2.Controls.Add(Me.LAB_Fc7)
        Me.Panel2.Controls.Add(Me.Label29)
        Me.Panel2.Controls.Add(Me.TXT_UserE)
        Me.Panel2.Controls.Add(Me.Label31)
        Me.Panel2.Controls.Add(Me.LST_User)
        Me.Panel2.Controls.Add(Me.TXT_User_Name)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(597, 233)
        Me.Panel2.TabIndex = 28
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(77, 92)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(326, 62)
        Me.Label18.TabIndex = 9
        Me.Label18.Text = "Note: User materials can be used for wall sections when you do not want to calcula" & _
    "te structural wall capacities. To use these materials select the custom wall typ" & _
    "e in the wall sections dialog."
        '
        'LAB_Fc7
        '
        Me.LAB_Fc7.AutoSize = True
        Me.LAB_Fc7.Location = New System.Drawing.Point(229, 37)
        Me.LAB_Fc7.Name = "LAB_Fc7"
        Me.LAB_Fc7.Size = New System.Drawing.Size(45, 13)
        Me.LAB_Fc7.TabIndex = 8
        Me.LAB_Fc7.Text = "Label21"
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(77, 35)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(73, 20)
        Me.Label29.TabIndex = 6
        Me.Label29.Text = "Elastic E"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_UserE
        '
        Me.TXT_UserE.Location = New System.Drawing.Point(150, 33)
        Me.TXT_UserE.Name = "TXT_UserE"
        Me.TXT_UserE.Size = New System.Drawing.Size(75, 20)
        Me.TXT_UserE.TabIndex = 5
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(77, 7)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(73, 19)
        Me.Label31.TabIndex = 2
        Me.Label31.Text = "Name"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LST_User
        '
        Me.LST_User.Dock = System.Windows.Forms.DockStyle.Left
        Me.LST_User.FormattingEnabled = True
        Me.LST_User.Location = New System.Drawing.Point(0, 0)
        Me.LST_User.Name = "LST_User"
        Me.LST_User.Size = New System.Drawing.Size(71, 233)
        Me.LST_User.TabIndex = 1
        '
        'TXT_User_Name
        '
        Me.TXT_User_Name.Location = New System.Drawing.Point(150, 7)
        Me.TXT_User_Name.Name = "TXT_User_Name"
        Me.TXT_User_Name.Size = New System.Drawing.Size(121, 20)
        Me.TXT_User_Name.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.TXT_W_Fcu)
        Me.TabPage1.Controls.Add(Me.Label32)
        Me.TabPage1.Controls.Add(Me.LAB_Fc14)
        Me.TabPage1.Controls.Add(Me.BTN_TIMBER_DEFAULT)
        Me.TabPage1.Controls.Add(Me.LAB_g4)
        Me.TabPage1.Controls.Add(Me.Label36)
        Me.TabPage1.Controls.Add(Me.TXT_W_g)
        Me.TabPage1.Controls.Add(Me.TXT_W_Fvu)
        Me.TabPage1.Controls.Add(Me.Label33)
        Me.TabPage1.Controls.Add(Me.LAB_Fc12)
        Me.TabPage1.Controls.Add(Me.TXT_W_Ftu)
        Me.TabPage1.Controls.Add(Me.Label30)
        Me.TabPage1.Controls.Add(Me.LAB_Fc11)
        Me.TabPage1.Controls.Add(Me.LST_WOOD)
        Me.TabPage1.Controls.Add(Me.TXT_W_Name)
        Me.TabPage1.Controls.Add(Me.TXT_W_Fbu)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.TXT_W_E)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.LAB_Fc10)
        Me.TabPage1.Controls.Add(Me.LAB_Fc13)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(603, 239)
        Me.TabPage1.TabIndex = 4
        Me.TabPage1.Text = "Wood"
        '
        'TXT_W_Fcu
        '
        Me.TXT_W_Fcu.Location = New System.Drawing.Point(265, 68)
        Me.TXT_W_Fcu.Name = "TXT_W_Fcu"
        Me.TXT_W_Fcu.Size = New System.Drawing.Size(75, 20)
        Me.TXT_W_Fcu.TabIndex = 44
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(126, 64)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(138, 29)
        Me.Label32.TabIndex = 45
        Me.Label32.Text = "Ultimate Compressive Strength Fcu"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fc14
        '
        Me.LAB_Fc14.AutoSize = True
        Me.LAB_Fc14.Location = New System.Drawing.Point(345, 72)
        Me.LAB_Fc14.Name = "LAB_Fc14"
        Me.LAB_Fc14.Size = New System.Drawing.Size(52, 13)
        Me.LAB_Fc14.TabIndex = 46
        Me.LAB_Fc14.Text = "LAB_FC3"
        '
        'BTN_TIMBER_DEFAULT
        '
        Me.BTN_TIMBER_DEFAULT.Id = "938def62-a689-4683-a491-e705c1326860"
        Me.BTN_TIMBER_DEFAULT.Location = New System.Drawing.Point(453, 85)
        Me.BTN_TIMBER_DEFAULT.Name = "BTN_TIMBER_DEFAULT"
        Me.BTN_TIMBER_DEFAULT.Size = New System.Drawing.Size(117, 65)
        Me.BTN_TIMBER_DEFAULT.TabIndex = 43
        Me.BTN_TIMBER_DEFAULT.Text = "Set default timber materials"
        Me.BTN_TIMBER_DEFAULT.WordWrap = True
        '
        'LAB_g4
        '
        Me.LAB_g4.AutoSize = True
        Me.LAB_g4.Location = New System.Drawing.Point(345, 164)
        Me.LAB_g4.Name = "LAB_g4"
        Me.LAB_g4.Size = New System.Drawing.Size(45, 13)
        Me.LAB_g4.TabIndex = 26
        Me.LAB_g4.Text = "Label13"
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(208, 164)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(57, 14)
        Me.Label36.TabIndex = 25
        Me.Label36.Text = "Density g"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_W_g
        '
        Me.TXT_W_g.Location = New System.Drawing.Point(265, 161)
        Me.TXT_W_g.Name = "TXT_W_g"
        Me.TXT_W_g.Size = New System.Drawing.Size(75, 20)
        Me.TXT_W_g.TabIndex = 24
        '
        'TXT_W_Fvu
        '
        Me.TXT_W_Fvu.Location = New System.Drawing.Point(266, 130)
        Me.TXT_W_Fvu.Name = "TXT_W_Fvu"
        Me.TXT_W_Fvu.Size = New System.Drawing.Size(75, 20)
        Me.TXT_W_Fvu.TabIndex = 21
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(157, 126)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(108, 29)
        Me.Label33.TabIndex = 22
        Me.Label33.Text = "Ultimate Shear Strength Fvu"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fc12
        '
        Me.LAB_Fc12.AutoSize = True
        Me.LAB_Fc12.Location = New System.Drawing.Point(346, 134)
        Me.LAB_Fc12.Name = "LAB_Fc12"
        Me.LAB_Fc12.Size = New System.Drawing.Size(52, 13)
        Me.LAB_Fc12.TabIndex = 23
        Me.LAB_Fc12.Text = "LAB_FC3"
        '
        'TXT_W_Ftu
        '
        Me.TXT_W_Ftu.Location = New System.Drawing.Point(266, 98)
        Me.TXT_W_Ftu.Name = "TXT_W_Ftu"
        Me.TXT_W_Ftu.Size = New System.Drawing.Size(75, 20)
        Me.TXT_W_Ftu.TabIndex = 18
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(157, 94)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(108, 29)
        Me.Label30.TabIndex = 19
        Me.Label30.Text = "Ultimate Tensile Strength Ftu"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fc11
        '
        Me.LAB_Fc11.AutoSize = True
        Me.LAB_Fc11.Location = New System.Drawing.Point(346, 102)
        Me.LAB_Fc11.Name = "LAB_Fc11"
        Me.LAB_Fc11.Size = New System.Drawing.Size(52, 13)
        Me.LAB_Fc11.TabIndex = 20
        Me.LAB_Fc11.Text = "LAB_FC3"
        '
        'LST_WOOD
        '
        Me.LST_WOOD.Dock = System.Windows.Forms.DockStyle.Left
        Me.LST_WOOD.FormattingEnabled = True
        Me.LST_WOOD.Location = New System.Drawing.Point(3, 3)
        Me.LST_WOOD.Name = "LST_WOOD"
        Me.LST_WOOD.Size = New System.Drawing.Size(102, 233)
        Me.LST_WOOD.TabIndex = 10
        '
        'TXT_W_Name
        '
        Me.TXT_W_Name.Location = New System.Drawing.Point(266, 9)
        Me.TXT_W_Name.Name = "TXT_W_Name"
        Me.TXT_W_Name.Size = New System.Drawing.Size(121, 20)
        Me.TXT_W_Name.TabIndex = 9
        '
        'TXT_W_Fbu
        '
        Me.TXT_W_Fbu.Location = New System.Drawing.Point(266, 38)
        Me.TXT_W_Fbu.Name = "TXT_W_Fbu"
        Me.TXT_W_Fbu.Size = New System.Drawing.Size(75, 20)
        Me.TXT_W_Fbu.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(157, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 29)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Ultimate Bending Strength Fbu"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(208, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 14)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Name"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_W_E
        '
        Me.TXT_W_E.Location = New System.Drawing.Point(266, 193)
        Me.TXT_W_E.Name = "TXT_W_E"
        Me.TXT_W_E.Size = New System.Drawing.Size(75, 20)
        Me.TXT_W_E.TabIndex = 14
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(208, 197)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(57, 14)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Elastic E"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fc10
        '
        Me.LAB_Fc10.AutoSize = True
        Me.LAB_Fc10.Location = New System.Drawing.Point(346, 42)
        Me.LAB_Fc10.Name = "LAB_Fc10"
        Me.LAB_Fc10.Size = New System.Drawing.Size(52, 13)
        Me.LAB_Fc10.TabIndex = 16
        Me.LAB_Fc10.Text = "LAB_FC3"
        '
        'LAB_Fc13
        '
        Me.LAB_Fc13.AutoSize = True
        Me.LAB_Fc13.Location = New System.Drawing.Point(346, 196)
        Me.LAB_Fc13.Name = "LAB_Fc13"
        Me.LAB_Fc13.Size = New System.Drawing.Size(52, 13)
        Me.LAB_Fc13.TabIndex = 17
        Me.LAB_Fc13.Text = "LAB_FC4"
        '
        'TabPageGFRP
        '
        Me.TabPageGFRP.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPageGFRP.Controls.Add(Me.GRB_GFRP)
        Me.TabPageGFRP.Controls.Add(Me.TXT_GFRP_E)
        Me.TabPageGFRP.Controls.Add(Me.Label35)
        Me.TabPageGFRP.Controls.Add(Me.LAB_E_GFRP)
        Me.TabPageGFRP.Controls.Add(Me.TXT_GFRP_Name)
        Me.TabPageGFRP.Controls.Add(Me.Label34)
        Me.TabPageGFRP.Controls.Add(Me.LST_GFRP)
        Me.TabPageGFRP.Location = New System.Drawing.Point(4, 22)
        Me.TabPageGFRP.Name = "TabPageGFRP"
        Me.TabPageGFRP.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageGFRP.Size = New System.Drawing.Size(603, 239)
        Me.TabPageGFRP.TabIndex = 5
        Me.TabPageGFRP.Text = "GFRP"
        '
        'GRB_GFRP
        '
        Me.GRB_GFRP.Controls.Add(Me.DGV_GFRP)
        Me.GRB_GFRP.Location = New System.Drawing.Point(111, 61)
        Me.GRB_GFRP.Name = "GRB_GFRP"
        Me.GRB_GFRP.Size = New System.Drawing.Size(296, 174)
        Me.GRB_GFRP.TabIndex = 21
        Me.GRB_GFRP.TabStop = False
        Me.GRB_GFRP.Text = "Strength vs bar diameter"
        '
        'DGV_GFRP
        '
        Me.DGV_GFRP.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_GFRP.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_DIAM_GFRP, Me.COL_GFRP_Fy})
        Me.DGV_GFRP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_GFRP.Location = New System.Drawing.Point(3, 16)
        Me.DGV_GFRP.Name = "DGV_GFRP"
        Me.DGV_GFRP.Size = New System.Drawing.Size(290, 155)
        Me.DGV_GFRP.TabIndex = 17
        '
        'COL_DIAM_GFRP
        '
        Me.COL_DIAM_GFRP.FillWeight = 80.0!
        Me.COL_DIAM_GFRP.HeaderText = "Diameter"
        Me.COL_DIAM_GFRP.Name = "COL_DIAM_GFRP"
        Me.COL_DIAM_GFRP.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_DIAM_GFRP.Width = 80
        '
        'COL_GFRP_Fy
        '
        Me.COL_GFRP_Fy.FillWeight = 50.0!
        Me.COL_GFRP_Fy.HeaderText = "Fy"
        Me.COL_GFRP_Fy.Name = "COL_GFRP_Fy"
        Me.COL_GFRP_Fy.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_GFRP_Fy.Width = 80
        '
        'TXT_GFRP_E
        '
        Me.TXT_GFRP_E.Location = New System.Drawing.Point(179, 32)
        Me.TXT_GFRP_E.Name = "TXT_GFRP_E"
        Me.TXT_GFRP_E.Size = New System.Drawing.Size(75, 20)
        Me.TXT_GFRP_E.TabIndex = 18
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(121, 36)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(57, 14)
        Me.Label35.TabIndex = 19
        Me.Label35.Text = "Elastic E"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_E_GFRP
        '
        Me.LAB_E_GFRP.AutoSize = True
        Me.LAB_E_GFRP.Location = New System.Drawing.Point(259, 35)
        Me.LAB_E_GFRP.Name = "LAB_E_GFRP"
        Me.LAB_E_GFRP.Size = New System.Drawing.Size(52, 13)
        Me.LAB_E_GFRP.TabIndex = 20
        Me.LAB_E_GFRP.Text = "LAB_FC4"
        '
        'TXT_GFRP_Name
        '
        Me.TXT_GFRP_Name.Location = New System.Drawing.Point(179, 6)
        Me.TXT_GFRP_Name.Name = "TXT_GFRP_Name"
        Me.TXT_GFRP_Name.Size = New System.Drawing.Size(121, 20)
        Me.TXT_GFRP_Name.TabIndex = 12
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(121, 8)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(57, 14)
        Me.Label34.TabIndex = 13
        Me.Label34.Text = "Name"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LST_GFRP
        '
        Me.LST_GFRP.Dock = System.Windows.Forms.DockStyle.Left
        Me.LST_GFRP.FormattingEnabled = True
        Me.LST_GFRP.Location = New System.Drawing.Point(3, 3)
        Me.LST_GFRP.Name = "LST_GFRP"
        Me.LST_GFRP.Size = New System.Drawing.Size(102, 233)
        Me.LST_GFRP.TabIndex = 11
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "c753b0d4-d912-48be-9b35-4e8d4faa819e"
        Me.BTNCancel.Location = New System.Drawing.Point(491, 2)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 40
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "bc4b32ca-2649-4c91-9f89-5d2adc4faebd"
        Me.BTNOk.Location = New System.Drawing.Point(411, 2)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 23)
        Me.BTNOk.TabIndex = 39
        Me.BTNOk.Text = "OK"
        '
        'BTNDelete
        '
        Me.BTNDelete.Id = "a206a3f3-335e-4449-b54a-37ebde3ae155"
        Me.BTNDelete.Location = New System.Drawing.Point(90, 2)
        Me.BTNDelete.Name = "BTNDelete"
        Me.BTNDelete.Size = New System.Drawing.Size(75, 23)
        Me.BTNDelete.TabIndex = 42
        Me.BTNDelete.Text = "Delete"
        '
        'BTNNew
        '
        Me.BTNNew.Id = "f4d4e806-988f-4068-b980-1feee34089e2"
        Me.BTNNew.Location = New System.Drawing.Point(10, 2)
        Me.BTNNew.Name = "BTNNew"
        Me.BTNNew.Size = New System.Drawing.Size(75, 23)
        Me.BTNNew.TabIndex = 41
        Me.BTNNew.Text = "New"
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNNew)
        Me.Panel1.Controls.Add(Me.BTNDelete)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 277)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(621, 36)
        Me.Panel1.TabIndex = 43
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TabCon)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(621, 265)
        Me.Panel3.TabIndex = 44
        '
        'Label37b
        '
        Me.Label37b.Location = New System.Drawing.Point(148, 89)
        Me.Label37b.Name = "Label37b"
        Me.Label37b.Size = New System.Drawing.Size(29, 14)
        Me.Label37b.TabIndex = 73
        Me.Label37b.Text = "ru"
        Me.Label37b.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label37bb
        '
        Me.Label37bb.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label37bb.Location = New System.Drawing.Point(132, 87)
        Me.Label37bb.Name = "Label37bb"
        Me.Label37bb.Size = New System.Drawing.Size(29, 14)
        Me.Label37bb.TabIndex = 74
        Me.Label37bb.Text = "e"
        Me.Label37bb.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_R_eRU
        '
        Me.TXT_R_eRU.Location = New System.Drawing.Point(177, 88)
        Me.TXT_R_eRU.Name = "TXT_R_eRU"
        Me.TXT_R_eRU.Size = New System.Drawing.Size(75, 20)
        Me.TXT_R_eRU.TabIndex = 75
        '
        'FRM_StructuralMaterials
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(621, 313)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_StructuralMaterials"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Edit Structural Materials (for walls and supports)"
        Me.TabCon.ResumeLayout(False)
        Me.Tab_Steel.ResumeLayout(False)
        Me.Tab_Steel.PerformLayout()
        CType(Me.DGR_SteelM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGR_Steel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.Tab_Concrete.ResumeLayout(False)
        Me.Tab_Concrete.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGR_Conc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_Rebar.ResumeLayout(False)
        Me.Tab_Rebar.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_User.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPageGFRP.ResumeLayout(False)
        Me.TabPageGFRP.PerformLayout()
        Me.GRB_GFRP.ResumeLayout(False)
        CType(Me.DGV_GFRP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
