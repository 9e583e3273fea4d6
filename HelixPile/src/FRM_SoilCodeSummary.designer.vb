Partial Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        GroupBox1 = New GroupBox()
        Panel3 = New Panel()
        TabControl1 = New TabControl()
        TabPage1 = New TabPage()
        Panel2 = New Panel()
        DGV1 = New DataGridView()
        COL_DS = New DataGridViewTextBoxColumn()
        COL_Stages = New DataGridViewTextBoxColumn()
        COL_DA = New DataGridViewTextBoxColumn()
        COL_DAcase = New DataGridViewTextBoxColumn()
        GRB_Codes = New GroupBox()
        BTN_Apply = New Elegant.Ui.Button()
        Label24 = New Label()
        Label23 = New Label()
        CBX_SoilCodeCase = New ComboBox()
        CBX_SoilCode = New ComboBox()
        GroupBox2 = New GroupBox()
        DGV_Case = New DataGridView()
        COL_Factor = New DataGridViewTextBoxColumn()
        LAB_DECRIBE = New Label()
        TabPage2 = New TabPage()
        SplitContainer1 = New SplitContainer()
        GRB_Codes2 = New GroupBox()
        BTN_Okstandard = New Elegant.Ui.Button()
        BTN_CancelStand = New Elegant.Ui.Button()
        Label1 = New Label()
        Label2 = New Label()
        CBX_SoilCodeCase2 = New ComboBox()
        CBX_SoilCode2 = New ComboBox()
        DGR = New DataGridView()
        DGV_DSuserNew = New DataGridView()
        COL_UseComb1 = New DataGridViewCheckBoxColumn()
        COL_UseList = New DataGridViewComboBoxColumn()
        Label3 = New Label()
        Panel6 = New Panel()
        Panel7 = New Panel()
        BTN_SaveDatabase = New Elegant.Ui.Button()
        BTN_ImportDatabase = New Elegant.Ui.Button()
        Button1 = New Elegant.Ui.Button()
        BTN_ImportFromTXT = New Elegant.Ui.Button()
        BTN_Import_Combination = New Elegant.Ui.Button()
        BTN_Add_Combination = New Elegant.Ui.Button()
        Panel1 = New Panel()
        Panel5 = New Panel()
        BTNok = New Elegant.Ui.Button()
        BTN_Exit = New Elegant.Ui.Button()
        Panel4 = New Panel()
        FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        OpenFileDialog1 = New OpenFileDialog()
        ErrorProvider1 = New ErrorProvider(components)
        Col1B = New DataGridViewTextBoxColumn()
        Col1C = New DataGridViewTextBoxColumn()
        COL_SLS = New DataGridViewCheckBoxColumn()
        Col2 = New DataGridViewTextBoxColumn()
        Col3 = New DataGridViewTextBoxColumn()
        Col4 = New DataGridViewTextBoxColumn()
        Col9 = New DataGridViewTextBoxColumn()
        Col6 = New DataGridViewTextBoxColumn()
        Col7 = New DataGridViewTextBoxColumn()
        Col8 = New DataGridViewTextBoxColumn()
        Col10 = New DataGridViewTextBoxColumn()
        Col11 = New DataGridViewTextBoxColumn()
        Col12 = New DataGridViewTextBoxColumn()
        Col13 = New DataGridViewTextBoxColumn()
        COL_FSearthRes = New DataGridViewTextBoxColumn()
        COL_FdriveEarth = New DataGridViewTextBoxColumn()
        COL_WatDR = New DataGridViewTextBoxColumn()
        COL_WatRES = New DataGridViewTextBoxColumn()
        COL_FHYD = New DataGridViewTextBoxColumn()
        COL_FHYD_dSTAB = New DataGridViewTextBoxColumn()
        COL_MultInParatie = New DataGridViewCheckBoxColumn()
        COL_UseWallFS = New DataGridViewCheckBoxColumn()
        CBX_Qskin = New DataGridViewCheckBoxColumn()
        COL_FS_Qskin = New DataGridViewTextBoxColumn()
        COL_Qnails = New DataGridViewTextBoxColumn()
        COL_PL = New DataGridViewTextBoxColumn()
        COL_NailsFR = New DataGridViewTextBoxColumn()
        COL_Cnails = New DataGridViewTextBoxColumn()
        COL_SuNail = New DataGridViewTextBoxColumn()
        COL_UseFS_STR_Nails = New DataGridViewCheckBoxColumn()
        COL_FS_STR_NAILS = New DataGridViewTextBoxColumn()
        COL_DivideRatEnd = New DataGridViewCheckBoxColumn()
        COL_UseFS_Str_SNFacing = New DataGridViewCheckBoxColumn()
        COL_FS_SNFacing = New DataGridViewTextBoxColumn()
        COL_FS_SNFacingPermanent = New DataGridViewTextBoxColumn()
        COL_Use_SR_FS = New DataGridViewCheckBoxColumn()
        COL_FS_steelstrips_static = New DataGridViewTextBoxColumn()
        COL_FS_steelstrips_eq = New DataGridViewTextBoxColumn()
        COL_FS_steelgrids_static = New DataGridViewTextBoxColumn()
        COL_FS_steelgrids_eq = New DataGridViewTextBoxColumn()
        COL_FS_geosynthetic_static = New DataGridViewTextBoxColumn()
        COL_FS_geosynthetic_eq = New DataGridViewTextBoxColumn()
        COL_DoNotUseNetWater = New DataGridViewCheckBoxColumn()
        COL_FS_Bearing = New DataGridViewTextBoxColumn()
        COL_FS_Sliding = New DataGridViewTextBoxColumn()
        COL_F_VAR_FAR = New DataGridViewTextBoxColumn()
        COL_F_PERM_FAV = New DataGridViewTextBoxColumn()
        COL_Use_FS_SoilR_GEO = New DataGridViewCheckBoxColumn()
        COL_FS_SoilR_GEO = New DataGridViewTextBoxColumn()
        COL_FS_SoilR_GEO_EQ = New DataGridViewTextBoxColumn()
        COL_FS_BEAR_MSE = New DataGridViewTextBoxColumn()
        COL_CASE_EDIT = New DataGridViewButtonColumn()
        GroupBox1.SuspendLayout()
        Panel3.SuspendLayout()
        TabControl1.SuspendLayout()
        TabPage1.SuspendLayout()
        CType(DGV1, ComponentModel.ISupportInitialize).BeginInit()
        GRB_Codes.SuspendLayout()
        GroupBox2.SuspendLayout()
        CType(DGV_Case, ComponentModel.ISupportInitialize).BeginInit()
        TabPage2.SuspendLayout()
        CType(SplitContainer1, ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer1.Panel1.SuspendLayout()
        SplitContainer1.Panel2.SuspendLayout()
        SplitContainer1.SuspendLayout()
        GRB_Codes2.SuspendLayout()
        CType(DGR, ComponentModel.ISupportInitialize).BeginInit()
        CType(DGV_DSuserNew, ComponentModel.ISupportInitialize).BeginInit()
        Panel6.SuspendLayout()
        Panel7.SuspendLayout()
        Panel1.SuspendLayout()
        Panel5.SuspendLayout()
        CType(ErrorProvider1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' GroupBox1
        GroupBox1.Controls.Add(Panel3)
        GroupBox1.Dock = DockStyle.Fill
        GroupBox1.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox1.Location = New Point(0, 0)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(885, 579)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        GroupBox1.Text = "Design Sections"
        ' Panel3
        Panel3.Controls.Add(TabControl1)
        Panel3.Dock = DockStyle.Fill
        Panel3.Location = New Point(3, 16)
        Panel3.Name = "Panel3"
        Panel3.Size = New Size(879, 560)
        Panel3.TabIndex = 2
        ' TabControl1
        TabControl1.Controls.Add(TabPage1)
        TabControl1.Controls.Add(TabPage2)
        TabControl1.Dock = DockStyle.Fill
        TabControl1.Location = New Point(0, 0)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New Size(879, 560)
        TabControl1.TabIndex = 1
        ' TabPage1
        TabPage1.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage1.Controls.Add(Panel2)
        TabPage1.Controls.Add(DGV1)
        TabPage1.Controls.Add(GRB_Codes)
        TabPage1.Controls.Add(GroupBox2)
        TabPage1.Location = New Point(4, 22)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New Padding(3)
        TabPage1.Size = New Size(871, 534)
        TabPage1.TabIndex = 0
        TabPage1.Text = "Design Approach"
        TabPage1.UseVisualStyleBackColor = True
        ' Panel2
        Panel2.Dock = DockStyle.Right
        Panel2.Location = New Point(590, 3)
        Panel2.Name = "Panel2"
        Panel2.Size = New Size(12, 456)
        Panel2.TabIndex = 15
        ' DGV1
        DGV1.AllowUserToAddRows = False
        DGV1.AllowUserToDeleteRows = False
        DGV1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DGV1.Columns.AddRange(New DataGridViewColumn() {COL_DS, COL_Stages, COL_DA, COL_DAcase})
        DGV1.Dock = DockStyle.Fill
        DGV1.Location = New Point(3, 3)
        DGV1.Name = "DGV1"
        DGV1.Size = New Size(599, 456)
        DGV1.TabIndex = 0
        ' COL_DS
        COL_DS.HeaderText = "Design Section"
        COL_DS.Name = "COL_DS"
        COL_DS.ReadOnly = True
        COL_DS.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_DS.Width = 150
        ' COL_Stages
        COL_Stages.HeaderText = "Stage"
        COL_Stages.Name = "COL_Stages"
        COL_Stages.ReadOnly = True
        COL_Stages.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_Stages.Width = 80
        ' COL_DA
        COL_DA.HeaderText = "Design Approach"
        COL_DA.Name = "COL_DA"
        COL_DA.ReadOnly = True
        COL_DA.SortMode = DataGridViewColumnSortMode.NotSortable
        ' COL_DAcase
        COL_DAcase.HeaderText = "Design Approach Case"
        COL_DAcase.Name = "COL_DAcase"
        COL_DAcase.ReadOnly = True
        COL_DAcase.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_DAcase.Width = 150
        ' GRB_Codes
        GRB_Codes.Controls.Add(BTN_Apply)
        GRB_Codes.Controls.Add(Label24)
        GRB_Codes.Controls.Add(Label23)
        GRB_Codes.Controls.Add(CBX_SoilCodeCase)
        GRB_Codes.Controls.Add(CBX_SoilCode)
        GRB_Codes.Dock = DockStyle.Bottom
        GRB_Codes.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GRB_Codes.Location = New Point(3, 459)
        GRB_Codes.Name = "GRB_Codes"
        GRB_Codes.Size = New Size(599, 72)
        GRB_Codes.TabIndex = 9
        GRB_Codes.TabStop = False
        GRB_Codes.Text = "Select from Available Codes"
        ' BTN_Apply
        BTN_Apply.Dock = DockStyle.Right
        BTN_Apply.Id = "62bdee95-777c-405d-a57a-1a0ace32f736"
        BTN_Apply.Location = New Point(506, 16)
        BTN_Apply.Name = "BTN_Apply"
        BTN_Apply.Size = New Size(90, 53)
        BTN_Apply.TabIndex = 9
        BTN_Apply.Text = "Appy selected code settings"
        BTN_Apply.WordWrap = True
        ' Label24
        Label24.Location = New Point(6, 44)
        Label24.Name = "Label24"
        Label24.Size = New Size(143, 19)
        Label24.TabIndex = 8
        Label24.Text = "Load Case"
        Label24.TextAlign = ContentAlignment.MiddleRight
        ' Label23
        Label23.Location = New Point(6, 17)
        Label23.Name = "Label23"
        Label23.Size = New Size(143, 19)
        Label23.TabIndex = 7
        Label23.Text = "Design Code"
        Label23.TextAlign = ContentAlignment.MiddleRight
        ' CBX_SoilCodeCase
        CBX_SoilCodeCase.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SoilCodeCase.Location = New Point(149, 43)
        CBX_SoilCodeCase.Name = "CBX_SoilCodeCase"
        CBX_SoilCodeCase.Size = New Size(200, 21)
        CBX_SoilCodeCase.TabIndex = 6
        ' CBX_SoilCode
        CBX_SoilCode.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SoilCode.Location = New Point(149, 16)
        CBX_SoilCode.Name = "CBX_SoilCode"
        CBX_SoilCode.Size = New Size(200, 21)
        CBX_SoilCode.TabIndex = 5
        ' GroupBox2
        GroupBox2.Controls.Add(DGV_Case)
        GroupBox2.Controls.Add(LAB_DECRIBE)
        GroupBox2.Dock = DockStyle.Right
        GroupBox2.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox2.Location = New Point(602, 3)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(266, 528)
        GroupBox2.TabIndex = 1
        GroupBox2.TabStop = False
        GroupBox2.Text = "Load Combination"
        ' DGV_Case
        DGV_Case.AllowUserToAddRows = False
        DGV_Case.AllowUserToDeleteRows = False
        DGV_Case.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DGV_Case.Columns.AddRange(New DataGridViewColumn() {COL_Factor})
        DGV_Case.Dock = DockStyle.Fill
        DGV_Case.Location = New Point(3, 16)
        DGV_Case.Name = "DGV_Case"
        DGV_Case.RowHeadersWidth = 155
        DGV_Case.Size = New Size(260, 443)
        DGV_Case.TabIndex = 0
        ' COL_Factor
        COL_Factor.HeaderText = "Factor"
        COL_Factor.Name = "COL_Factor"
        COL_Factor.ReadOnly = True
        COL_Factor.Resizable = DataGridViewTriState.False
        COL_Factor.SortMode = DataGridViewColumnSortMode.NotSortable
        ' LAB_DECRIBE
        LAB_DECRIBE.Dock = DockStyle.Bottom
        LAB_DECRIBE.Location = New Point(3, 459)
        LAB_DECRIBE.Name = "LAB_DECRIBE"
        LAB_DECRIBE.Size = New Size(260, 66)
        LAB_DECRIBE.TabIndex = 1
        LAB_DECRIBE.Text = "case description"
        ' TabPage2
        TabPage2.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage2.Controls.Add(SplitContainer1)
        TabPage2.Controls.Add(Panel6)
        TabPage2.Location = New Point(4, 22)
        TabPage2.Name = "TabPage2"
        TabPage2.Padding = New Padding(3)
        TabPage2.Size = New Size(871, 534)
        TabPage2.TabIndex = 1
        TabPage2.Text = "User Defined Combination"
        TabPage2.UseVisualStyleBackColor = True
        ' SplitContainer1
        SplitContainer1.Dock = DockStyle.Fill
        SplitContainer1.Location = New Point(3, 3)
        SplitContainer1.Name = "SplitContainer1"
        SplitContainer1.Orientation = Orientation.Horizontal
        ' SplitContainer1.Panel1
        SplitContainer1.Panel1.Controls.Add(GRB_Codes2)
        SplitContainer1.Panel1.Controls.Add(DGR)
        ' SplitContainer1.Panel2
        SplitContainer1.Panel2.Controls.Add(DGV_DSuserNew)
        SplitContainer1.Panel2.Controls.Add(Label3)
        SplitContainer1.Size = New Size(865, 477)
        SplitContainer1.SplitterDistance = 272
        SplitContainer1.TabIndex = 4
        ' GRB_Codes2
        GRB_Codes2.Controls.Add(BTN_Okstandard)
        GRB_Codes2.Controls.Add(BTN_CancelStand)
        GRB_Codes2.Controls.Add(Label1)
        GRB_Codes2.Controls.Add(Label2)
        GRB_Codes2.Controls.Add(CBX_SoilCodeCase2)
        GRB_Codes2.Controls.Add(CBX_SoilCode2)
        GRB_Codes2.Location = New Point(150, 56)
        GRB_Codes2.Name = "GRB_Codes2"
        GRB_Codes2.Size = New Size(297, 99)
        GRB_Codes2.TabIndex = 31
        GRB_Codes2.TabStop = False
        GRB_Codes2.Text = "Select from Available Codes"
        GRB_Codes2.Visible = False
        ' BTN_Okstandard
        BTN_Okstandard.Id = "b8e0c40a-415c-4e33-9e57-e40095a7c062"
        BTN_Okstandard.Location = New Point(126, 69)
        BTN_Okstandard.Name = "BTN_Okstandard"
        BTN_Okstandard.Size = New Size(75, 23)
        BTN_Okstandard.TabIndex = 29
        BTN_Okstandard.Text = "OK"
        ' BTN_CancelStand
        BTN_CancelStand.Id = "aadbf93d-e5f7-4efe-9b4b-402f6955003d"
        BTN_CancelStand.Location = New Point(216, 69)
        BTN_CancelStand.Name = "BTN_CancelStand"
        BTN_CancelStand.Size = New Size(75, 23)
        BTN_CancelStand.TabIndex = 28
        BTN_CancelStand.Text = "Cancel"
        ' Label1
        Label1.Location = New Point(3, 42)
        Label1.Name = "Label1"
        Label1.Size = New Size(89, 19)
        Label1.TabIndex = 8
        Label1.Text = "Load Case"
        Label1.TextAlign = ContentAlignment.MiddleRight
        ' Label2
        Label2.Location = New Point(3, 17)
        Label2.Name = "Label2"
        Label2.Size = New Size(89, 19)
        Label2.TabIndex = 7
        Label2.Text = "Design Code"
        Label2.TextAlign = ContentAlignment.MiddleRight
        ' CBX_SoilCodeCase2
        CBX_SoilCodeCase2.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SoilCodeCase2.Location = New Point(92, 41)
        CBX_SoilCodeCase2.Name = "CBX_SoilCodeCase2"
        CBX_SoilCodeCase2.Size = New Size(200, 21)
        CBX_SoilCodeCase2.TabIndex = 6
        ' CBX_SoilCode2
        CBX_SoilCode2.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SoilCode2.Location = New Point(92, 16)
        CBX_SoilCode2.Name = "CBX_SoilCode2"
        CBX_SoilCode2.Size = New Size(200, 21)
        CBX_SoilCode2.TabIndex = 5
        ' DGR
        DGR.AllowUserToAddRows = False
        DGR.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        DGR.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DGR.Columns.AddRange(New DataGridViewColumn() {Col1B, Col1C, COL_SLS, Col2, Col3, Col4, Col9, Col6, Col7, Col8, Col10, Col11, Col12, Col13, COL_FSearthRes, COL_FdriveEarth, COL_WatDR, COL_WatRES, COL_FHYD, COL_FHYD_dSTAB, COL_MultInParatie, COL_UseWallFS, CBX_Qskin, COL_FS_Qskin, COL_Qnails, COL_PL, COL_NailsFR, COL_Cnails, COL_SuNail, COL_UseFS_STR_Nails, COL_FS_STR_NAILS, COL_DivideRatEnd, COL_UseFS_Str_SNFacing, COL_FS_SNFacing, COL_FS_SNFacingPermanent, COL_Use_SR_FS, COL_FS_steelstrips_static, COL_FS_steelstrips_eq, COL_FS_steelgrids_static, COL_FS_steelgrids_eq, COL_FS_geosynthetic_static, COL_FS_geosynthetic_eq, COL_DoNotUseNetWater, COL_FS_Bearing, COL_FS_Sliding, COL_F_VAR_FAR, COL_F_PERM_FAV, COL_Use_FS_SoilR_GEO, COL_FS_SoilR_GEO, COL_FS_SoilR_GEO_EQ, COL_FS_BEAR_MSE, COL_CASE_EDIT})
        DGR.Dock = DockStyle.Fill
        DGR.Location = New Point(0, 0)
        DGR.MultiSelect = False
        DGR.Name = "DGR"
        DGR.Size = New Size(865, 272)
        DGR.TabIndex = 2
        ' DGV_DSuserNew
        DGV_DSuserNew.AllowUserToAddRows = False
        DGV_DSuserNew.AllowUserToDeleteRows = False
        DGV_DSuserNew.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DGV_DSuserNew.Columns.AddRange(New DataGridViewColumn() {COL_UseComb1, COL_UseList})
        DGV_DSuserNew.Dock = DockStyle.Fill
        DGV_DSuserNew.Location = New Point(0, 0)
        DGV_DSuserNew.Name = "DGV_DSuserNew"
        DGV_DSuserNew.RowHeadersWidth = 200
        DGV_DSuserNew.Size = New Size(865, 170)
        DGV_DSuserNew.TabIndex = 34
        ' COL_UseComb1
        COL_UseComb1.FalseValue = "0"
        COL_UseComb1.HeaderText = "Use user combination"
        COL_UseComb1.IndeterminateValue = "-1"
        COL_UseComb1.Name = "COL_UseComb1"
        COL_UseComb1.Resizable = DataGridViewTriState.True
        COL_UseComb1.TrueValue = "1"
        ' COL_UseList
        COL_UseList.HeaderText = "User combination"
        COL_UseList.Name = "COL_UseList"
        COL_UseList.Width = 300
        ' Label3
        Label3.Dock = DockStyle.Bottom
        Label3.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label3.Location = New Point(0, 170)
        Label3.Name = "Label3"
        Label3.Size = New Size(865, 31)
        Label3.TabIndex = 33
        Label3.Text = "Please be extremely careful when using your own combinations."
        ' Panel6
        Panel6.Controls.Add(Panel7)
        Panel6.Dock = DockStyle.Bottom
        Panel6.Location = New Point(3, 480)
        Panel6.Name = "Panel6"
        Panel6.Size = New Size(865, 51)
        Panel6.TabIndex = 3
        ' Panel7
        Panel7.Controls.Add(BTN_SaveDatabase)
        Panel7.Controls.Add(BTN_ImportDatabase)
        Panel7.Controls.Add(Button1)
        Panel7.Controls.Add(BTN_ImportFromTXT)
        Panel7.Controls.Add(BTN_Import_Combination)
        Panel7.Controls.Add(BTN_Add_Combination)
        Panel7.Dock = DockStyle.Bottom
        Panel7.Location = New Point(0, 6)
        Panel7.Name = "Panel7"
        Panel7.Size = New Size(865, 45)
        Panel7.TabIndex = 30
        ' BTN_SaveDatabase
        BTN_SaveDatabase.Dock = DockStyle.Left
        BTN_SaveDatabase.Id = "a8075e28-f10d-45bf-9357-8768cad7aad7"
        BTN_SaveDatabase.Location = New Point(530, 0)
        BTN_SaveDatabase.Name = "BTN_SaveDatabase"
        BTN_SaveDatabase.Size = New Size(120, 45)
        BTN_SaveDatabase.TabIndex = 4
        BTN_SaveDatabase.Text = "Save Combinations to Program Database"
        BTN_SaveDatabase.WordWrap = True
        ' BTN_ImportDatabase
        BTN_ImportDatabase.Dock = DockStyle.Left
        BTN_ImportDatabase.Id = "b1d04d5b-8fd8-477e-8198-b41bc4d40b8e"
        BTN_ImportDatabase.Location = New Point(420, 0)
        BTN_ImportDatabase.Name = "BTN_ImportDatabase"
        BTN_ImportDatabase.Size = New Size(110, 45)
        BTN_ImportDatabase.TabIndex = 3
        BTN_ImportDatabase.Text = "Import Combinations from Database"
        BTN_ImportDatabase.WordWrap = True
        ' Button1
        Button1.Dock = DockStyle.Left
        Button1.Id = "1c42ec61-7803-470c-89a4-1ec8d8fb7068"
        Button1.Location = New Point(310, 0)
        Button1.Name = "Button1"
        Button1.Size = New Size(110, 45)
        Button1.TabIndex = 5
        Button1.Text = "Save Combinations in an External Text File"
        Button1.WordWrap = True
        ' BTN_ImportFromTXT
        BTN_ImportFromTXT.Dock = DockStyle.Left
        BTN_ImportFromTXT.Id = "11a3cc2e-b0f0-4619-bb83-61a287d2e47d"
        BTN_ImportFromTXT.Location = New Point(200, 0)
        BTN_ImportFromTXT.Name = "BTN_ImportFromTXT"
        BTN_ImportFromTXT.Size = New Size(110, 45)
        BTN_ImportFromTXT.TabIndex = 2
        BTN_ImportFromTXT.Text = "Import Combinations from Text File"
        BTN_ImportFromTXT.WordWrap = True
        ' BTN_Import_Combination
        BTN_Import_Combination.Dock = DockStyle.Left
        BTN_Import_Combination.Id = "9cc7ced4-6a3a-42cd-8ab3-59dccd0c3c4f"
        BTN_Import_Combination.Location = New Point(100, 0)
        BTN_Import_Combination.Name = "BTN_Import_Combination"
        BTN_Import_Combination.Size = New Size(100, 45)
        BTN_Import_Combination.TabIndex = 1
        BTN_Import_Combination.Text = "Import Standard Combination"
        BTN_Import_Combination.WordWrap = True
        ' BTN_Add_Combination
        BTN_Add_Combination.Dock = DockStyle.Left
        BTN_Add_Combination.Id = "35721b44-ee47-47e9-8e2b-4568b0c5965e"
        BTN_Add_Combination.Location = New Point(0, 0)
        BTN_Add_Combination.Name = "BTN_Add_Combination"
        BTN_Add_Combination.Size = New Size(100, 45)
        BTN_Add_Combination.TabIndex = 0
        BTN_Add_Combination.Text = "Add Combination"
        BTN_Add_Combination.WordWrap = True
        ' Panel1
        Panel1.Controls.Add(Panel5)
        Panel1.Dock = DockStyle.Bottom
        Panel1.Location = New Point(0, 587)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(885, 33)
        Panel1.TabIndex = 13
        ' Panel5
        Panel5.Controls.Add(BTNok)
        Panel5.Controls.Add(BTN_Exit)
        Panel5.Dock = DockStyle.Right
        Panel5.Location = New Point(685, 0)
        Panel5.Name = "Panel5"
        Panel5.Size = New Size(200, 33)
        Panel5.TabIndex = 29
        ' BTNok
        BTNok.Id = "16ddc5df-dd27-4f7b-93d0-847d5096927b"
        BTNok.Location = New Point(34, 3)
        BTNok.Name = "BTNok"
        BTNok.Size = New Size(75, 23)
        BTNok.TabIndex = 28
        BTNok.Text = "OK"
        ' BTN_Exit
        BTN_Exit.Id = "6552aad4-1ac9-4dc5-be4f-4dc99315c2f3"
        BTN_Exit.Location = New Point(121, 3)
        BTN_Exit.Name = "BTN_Exit"
        BTN_Exit.Size = New Size(76, 23)
        BTN_Exit.TabIndex = 12
        BTN_Exit.Text = "Cancel"
        ' Panel4
        Panel4.Dock = DockStyle.Bottom
        Panel4.Location = New Point(0, 579)
        Panel4.Name = "Panel4"
        Panel4.Size = New Size(885, 8)
        Panel4.TabIndex = 15
        ' FormFrameSkinner1
        FormFrameSkinner1.Form = Me
        ' OpenFileDialog1
        OpenFileDialog1.FileName = "OpenFileDialog1"
        ' ErrorProvider1
        ErrorProvider1.ContainerControl = Me
        ' Col1B
        Col1B.HeaderText = "Design Code Name"
        Col1B.Name = "Col1B"
        Col1B.SortMode = DataGridViewColumnSortMode.NotSortable
        Col1B.Width = 80
        ' Col1C
        Col1C.FillWeight = 50F
        Col1C.HeaderText = "Case"
        Col1C.Name = "Col1C"
        Col1C.SortMode = DataGridViewColumnSortMode.NotSortable
        Col1C.Width = 50
        ' COL_SLS
        COL_SLS.FalseValue = "0"
        COL_SLS.FillWeight = 50F
        COL_SLS.HeaderText = "Is Service (SLS)"
        COL_SLS.IndeterminateValue = "-1"
        COL_SLS.Name = "COL_SLS"
        COL_SLS.Resizable = DataGridViewTriState.True
        COL_SLS.TrueValue = "1"
        COL_SLS.Width = 50
        ' Col2
        Col2.HeaderText = "F(tan fr)"
        Col2.Name = "Col2"
        Col2.Resizable = DataGridViewTriState.True
        Col2.SortMode = DataGridViewColumnSortMode.NotSortable
        Col2.ToolTipText = "Safety factor on tangent of friction angle"
        Col2.Width = 50
        ' Col3
        Col3.HeaderText = "F (c')"
        Col3.Name = "Col3"
        Col3.Resizable = DataGridViewTriState.True
        Col3.SortMode = DataGridViewColumnSortMode.NotSortable
        Col3.ToolTipText = "Safety factor on effective cohesion"
        Col3.Width = 50
        ' Col4
        Col4.HeaderText = "F (Su)"
        Col4.Name = "Col4"
        Col4.SortMode = DataGridViewColumnSortMode.NotSortable
        Col4.ToolTipText = "Safety factor on Undrained Shear Strength"
        Col4.Width = 50
        ' Col9
        Col9.HeaderText = "F(Wall)"
        Col9.Name = "Col9"
        Col9.SortMode = DataGridViewColumnSortMode.NotSortable
        Col9.ToolTipText = "Safety Factor on Wall Strength"
        Col9.Width = 50
        ' Col6
        Col6.HeaderText = "F(Var. Load)"
        Col6.Name = "Col6"
        Col6.SortMode = DataGridViewColumnSortMode.NotSortable
        Col6.ToolTipText = "Safety factor on variable loads (not footings)"
        Col6.Width = 65
        ' Col7
        Col7.HeaderText = "F(Perm Load)"
        Col7.Name = "Col7"
        Col7.SortMode = DataGridViewColumnSortMode.NotSortable
        Col7.ToolTipText = "Safety factor on Permanent Loads"
        Col7.Width = 65
        ' Col8
        Col8.HeaderText = "F(Temp Anch.)"
        Col8.Name = "Col8"
        Col8.SortMode = DataGridViewColumnSortMode.NotSortable
        Col8.ToolTipText = "Safety factor on temporary anchor design"
        Col8.Width = 65
        ' Col10
        Col10.HeaderText = "F(Perm Anch)"
        Col10.Name = "Col10"
        Col10.SortMode = DataGridViewColumnSortMode.NotSortable
        Col10.ToolTipText = "Safety factors on Permanent Anchors"
        Col10.Width = 65
        ' Col11
        Col11.FillWeight = 50F
        Col11.HeaderText = "F(EQ.)"
        Col11.Name = "Col11"
        Col11.SortMode = DataGridViewColumnSortMode.NotSortable
        Col11.ToolTipText = "Factor for Seismic Pressures"
        Col11.Width = 50
        ' Col12
        Col12.FillWeight = 50F
        Col12.HeaderText = "Fg(Dstab)"
        Col12.Name = "Col12"
        Col12.SortMode = DataGridViewColumnSortMode.NotSortable
        Col12.Width = 50
        ' Col13
        Col13.FillWeight = 50F
        Col13.HeaderText = "Fg(stab)"
        Col13.Name = "Col13"
        Col13.SortMode = DataGridViewColumnSortMode.NotSortable
        Col13.Width = 50
        ' COL_FSearthRes
        COL_FSearthRes.FillWeight = 50F
        COL_FSearthRes.HeaderText = "F Earth Res"
        COL_FSearthRes.Name = "COL_FSearthRes"
        COL_FSearthRes.SortMode = DataGridViewColumnSortMode.NotSortable
        ' COL_FdriveEarth
        COL_FdriveEarth.HeaderText = "F(Drive Earth)"
        COL_FdriveEarth.Name = "COL_FdriveEarth"
        COL_FdriveEarth.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FdriveEarth.Width = 50
        ' COL_WatDR
        COL_WatDR.HeaderText = "F(Water Drive)"
        COL_WatDR.Name = "COL_WatDR"
        COL_WatDR.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_WatDR.Width = 50
        ' COL_WatRES
        COL_WatRES.HeaderText = "F (Water Resist)"
        COL_WatRES.Name = "COL_WatRES"
        COL_WatRES.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_WatRES.Width = 50
        ' COL_FHYD
        COL_FHYD.HeaderText = "F Hyd (Stab)"
        COL_FHYD.Name = "COL_FHYD"
        COL_FHYD.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FHYD.Width = 50
        ' COL_FHYD_dSTAB
        COL_FHYD_dSTAB.HeaderText = "F Hyd (dStab)"
        COL_FHYD_dSTAB.Name = "COL_FHYD_dSTAB"
        COL_FHYD_dSTAB.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FHYD_dSTAB.Width = 50
        ' COL_MultInParatie
        COL_MultInParatie.FalseValue = "0"
        COL_MultInParatie.HeaderText = "Use Multiplication in Paratie"
        COL_MultInParatie.IndeterminateValue = "-1"
        COL_MultInParatie.Name = "COL_MultInParatie"
        COL_MultInParatie.Resizable = DataGridViewTriState.True
        COL_MultInParatie.TrueValue = "1"
        COL_MultInParatie.Width = 50
        ' COL_UseWallFS
        COL_UseWallFS.FalseValue = "0"
        COL_UseWallFS.HeaderText = "Use F(Wall)"
        COL_UseWallFS.IndeterminateValue = "-1"
        COL_UseWallFS.Name = "COL_UseWallFS"
        COL_UseWallFS.Resizable = DataGridViewTriState.True
        COL_UseWallFS.TrueValue = "1"
        ' CBX_Qskin
        CBX_Qskin.FalseValue = "0"
        CBX_Qskin.HeaderText = "Use Custom FS Qskin (Anchors)"
        CBX_Qskin.IndeterminateValue = "-1"
        CBX_Qskin.Name = "CBX_Qskin"
        CBX_Qskin.TrueValue = "1"
        CBX_Qskin.Width = 50
        ' COL_FS_Qskin
        COL_FS_Qskin.HeaderText = "FS Qskin (Anchors)"
        COL_FS_Qskin.Name = "COL_FS_Qskin"
        COL_FS_Qskin.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_Qskin.Width = 50
        ' COL_Qnails
        COL_Qnails.HeaderText = "FS Qskin Soil Nails"
        COL_Qnails.Name = "COL_Qnails"
        COL_Qnails.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_Qnails.Width = 50
        ' COL_PL
        COL_PL.HeaderText = "FS PL (nails)"
        COL_PL.Name = "COL_PL"
        COL_PL.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_PL.Width = 50
        ' COL_NailsFR
        COL_NailsFR.HeaderText = "F(Fr nail mass)"
        COL_NailsFR.Name = "COL_NailsFR"
        COL_NailsFR.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_NailsFR.Width = 50
        ' COL_Cnails
        COL_Cnails.HeaderText = "F(c' nail mass)"
        COL_Cnails.Name = "COL_Cnails"
        COL_Cnails.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_Cnails.Width = 50
        ' COL_SuNail
        COL_SuNail.HeaderText = "F(Su nail mass)"
        COL_SuNail.Name = "COL_SuNail"
        COL_SuNail.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_SuNail.Width = 50
        ' COL_UseFS_STR_Nails
        COL_UseFS_STR_Nails.FalseValue = "0"
        COL_UseFS_STR_Nails.HeaderText = "Use FS_STR_Nails"
        COL_UseFS_STR_Nails.IndeterminateValue = "-1"
        COL_UseFS_STR_Nails.Name = "COL_UseFS_STR_Nails"
        COL_UseFS_STR_Nails.TrueValue = "1"
        COL_UseFS_STR_Nails.Width = 80
        ' COL_FS_STR_NAILS
        COL_FS_STR_NAILS.HeaderText = "FSstrNails"
        COL_FS_STR_NAILS.Name = "COL_FS_STR_NAILS"
        COL_FS_STR_NAILS.Resizable = DataGridViewTriState.True
        COL_FS_STR_NAILS.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_STR_NAILS.Width = 50
        ' COL_DivideRatEnd
        COL_DivideRatEnd.FalseValue = "0"
        COL_DivideRatEnd.HeaderText = "Divide Fpassive at End"
        COL_DivideRatEnd.IndeterminateValue = "-1"
        COL_DivideRatEnd.Name = "COL_DivideRatEnd"
        COL_DivideRatEnd.Resizable = DataGridViewTriState.True
        COL_DivideRatEnd.TrueValue = "1"
        ' COL_UseFS_Str_SNFacing
        COL_UseFS_Str_SNFacing.FalseValue = "0"
        COL_UseFS_Str_SNFacing.HeaderText = "Use Soil nail facing FS"
        COL_UseFS_Str_SNFacing.IndeterminateValue = "-1"
        COL_UseFS_Str_SNFacing.Name = "COL_UseFS_Str_SNFacing"
        COL_UseFS_Str_SNFacing.Resizable = DataGridViewTriState.True
        COL_UseFS_Str_SNFacing.TrueValue = "1"
        ' COL_FS_SNFacing
        COL_FS_SNFacing.HeaderText = "Soil nail Facing FS"
        COL_FS_SNFacing.Name = "COL_FS_SNFacing"
        COL_FS_SNFacing.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_SNFacing.Width = 50
        ' COL_FS_SNFacingPermanent
        COL_FS_SNFacingPermanent.HeaderText = "Soil Nain Facing Permanent FS"
        COL_FS_SNFacingPermanent.Name = "COL_FS_SNFacingPermanent"
        COL_FS_SNFacingPermanent.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_SNFacingPermanent.Width = 60
        ' COL_Use_SR_FS
        COL_Use_SR_FS.FalseValue = "0"
        COL_Use_SR_FS.HeaderText = "Use soil reinforcement FS"
        COL_Use_SR_FS.IndeterminateValue = "-1"
        COL_Use_SR_FS.Name = "COL_Use_SR_FS"
        COL_Use_SR_FS.Resizable = DataGridViewTriState.True
        COL_Use_SR_FS.TrueValue = "1"
        COL_Use_SR_FS.Visible = False
        ' COL_FS_steelstrips_static
        COL_FS_steelstrips_static.HeaderText = "FS Steelstrips Static"
        COL_FS_steelstrips_static.Name = "COL_FS_steelstrips_static"
        COL_FS_steelstrips_static.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_steelstrips_static.Visible = False
        COL_FS_steelstrips_static.Width = 50
        ' COL_FS_steelstrips_eq
        COL_FS_steelstrips_eq.HeaderText = "FS Steelstrips Seismic"
        COL_FS_steelstrips_eq.Name = "COL_FS_steelstrips_eq"
        COL_FS_steelstrips_eq.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_steelstrips_eq.Visible = False
        COL_FS_steelstrips_eq.Width = 50
        ' COL_FS_steelgrids_static
        COL_FS_steelgrids_static.HeaderText = "FS Steelgrigs Static"
        COL_FS_steelgrids_static.Name = "COL_FS_steelgrids_static"
        COL_FS_steelgrids_static.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_steelgrids_static.Visible = False
        COL_FS_steelgrids_static.Width = 50
        ' COL_FS_steelgrids_eq
        COL_FS_steelgrids_eq.HeaderText = "FS Steelgrids Seismic"
        COL_FS_steelgrids_eq.Name = "COL_FS_steelgrids_eq"
        COL_FS_steelgrids_eq.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_steelgrids_eq.Visible = False
        COL_FS_steelgrids_eq.Width = 50
        ' COL_FS_geosynthetic_static
        COL_FS_geosynthetic_static.HeaderText = "FS Geosynthetic Static"
        COL_FS_geosynthetic_static.Name = "COL_FS_geosynthetic_static"
        COL_FS_geosynthetic_static.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_geosynthetic_static.Visible = False
        COL_FS_geosynthetic_static.Width = 50
        ' COL_FS_geosynthetic_eq
        COL_FS_geosynthetic_eq.HeaderText = "FS Geosynthetic seismic"
        COL_FS_geosynthetic_eq.Name = "COL_FS_geosynthetic_eq"
        COL_FS_geosynthetic_eq.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_geosynthetic_eq.Visible = False
        COL_FS_geosynthetic_eq.Width = 50
        ' COL_DoNotUseNetWater
        COL_DoNotUseNetWater.FalseValue = "0"
        COL_DoNotUseNetWater.HeaderText = "Do not use net water method"
        COL_DoNotUseNetWater.Name = "COL_DoNotUseNetWater"
        COL_DoNotUseNetWater.TrueValue = "1"
        COL_DoNotUseNetWater.Width = 60
        ' COL_FS_Bearing
        COL_FS_Bearing.HeaderText = "FS Bearing"
        COL_FS_Bearing.Name = "COL_FS_Bearing"
        COL_FS_Bearing.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_Bearing.Width = 60
        ' COL_FS_Sliding
        COL_FS_Sliding.HeaderText = "FS Sliding"
        COL_FS_Sliding.Name = "COL_FS_Sliding"
        COL_FS_Sliding.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_Sliding.Width = 60
        ' COL_F_VAR_FAR
        COL_F_VAR_FAR.HeaderText = "F (var load favorable)"
        COL_F_VAR_FAR.Name = "COL_F_VAR_FAR"
        COL_F_VAR_FAR.SortMode = DataGridViewColumnSortMode.NotSortable
        ' COL_F_PERM_FAV
        COL_F_PERM_FAV.HeaderText = "F (perm load favorable)"
        COL_F_PERM_FAV.Name = "COL_F_PERM_FAV"
        COL_F_PERM_FAV.SortMode = DataGridViewColumnSortMode.NotSortable
        ' COL_Use_FS_SoilR_GEO
        COL_Use_FS_SoilR_GEO.FalseValue = "0"
        COL_Use_FS_SoilR_GEO.HeaderText = "Use soil reinforcement GEO FS"
        COL_Use_FS_SoilR_GEO.IndeterminateValue = "-1"
        COL_Use_FS_SoilR_GEO.Name = "COL_Use_FS_SoilR_GEO"
        COL_Use_FS_SoilR_GEO.Resizable = DataGridViewTriState.True
        COL_Use_FS_SoilR_GEO.TrueValue = "1"
        COL_Use_FS_SoilR_GEO.Width = 60
        ' COL_FS_SoilR_GEO
        COL_FS_SoilR_GEO.HeaderText = "FS Soil Reinf GEO Static"
        COL_FS_SoilR_GEO.Name = "COL_FS_SoilR_GEO"
        COL_FS_SoilR_GEO.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_SoilR_GEO.Width = 60
        ' COL_FS_SoilR_GEO_EQ
        COL_FS_SoilR_GEO_EQ.HeaderText = "FS Soil Reinf GEO EQ"
        COL_FS_SoilR_GEO_EQ.Name = "COL_FS_SoilR_GEO_EQ"
        COL_FS_SoilR_GEO_EQ.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_SoilR_GEO_EQ.Width = 60
        ' COL_FS_BEAR_MSE
        COL_FS_BEAR_MSE.HeaderText = "FS Bearing MSE"
        COL_FS_BEAR_MSE.Name = "COL_FS_BEAR_MSE"
        COL_FS_BEAR_MSE.SortMode = DataGridViewColumnSortMode.NotSortable
        COL_FS_BEAR_MSE.Width = 60
        ' COL_CASE_EDIT
        COL_CASE_EDIT.HeaderText = "Edit full options"
        COL_CASE_EDIT.Name = "COL_CASE_EDIT"
        COL_CASE_EDIT.Width = 80
        ' FRM_SoilCodeSummary
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        ClientSize = New Size(885, 620)
        Controls.Add(GroupBox1)
        Controls.Add(Panel4)
        Controls.Add(Panel1)
        MinimizeBox = False
        Name = "FRM_SoilCodeSummary"
        ShowIcon = False
        ShowInTaskbar = False
        Text = "Summary of Soil Codes for Design Sections"
        GroupBox1.ResumeLayout(False)
        Panel3.ResumeLayout(False)
        TabControl1.ResumeLayout(False)
        TabPage1.ResumeLayout(False)
        CType(DGV1, ComponentModel.ISupportInitialize).EndInit()
        GRB_Codes.ResumeLayout(False)
        GroupBox2.ResumeLayout(False)
        CType(DGV_Case, ComponentModel.ISupportInitialize).EndInit()
        TabPage2.ResumeLayout(False)
        SplitContainer1.Panel1.ResumeLayout(False)
        SplitContainer1.Panel2.ResumeLayout(False)
        CType(SplitContainer1, ComponentModel.ISupportInitialize).EndInit()
        SplitContainer1.ResumeLayout(False)
        GRB_Codes2.ResumeLayout(False)
        CType(DGR, ComponentModel.ISupportInitialize).EndInit()
        CType(DGV_DSuserNew, ComponentModel.ISupportInitialize).EndInit()
        Panel6.ResumeLayout(False)
        Panel7.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        Panel5.ResumeLayout(False)
        CType(ErrorProvider1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

End Class
