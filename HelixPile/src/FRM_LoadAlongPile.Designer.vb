<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_LoadAlongPile
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_IncludePileWeight = New System.Windows.Forms.ComboBox()
        Me.CHK_ApplyToAll = New System.Windows.Forms.CheckBox()
        Me.BTNOk = New System.Windows.Forms.Button()
        Me.Panel6 = New Elegant.Ui.Panel()
        Me.BTNCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LST = New System.Windows.Forms.ListBox()
        Me.RBTN_New1 = New Elegant.Ui.Button()
        Me.RBTN_Delete1 = New Elegant.Ui.Button()
        Me.GRB_PROP = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GRB_F2 = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_IsActive = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_FY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Lateral = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Fyy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_M = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_my = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GRB_F1 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LAB_F2 = New System.Windows.Forms.Label()
        Me.TXT_Fyy = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LAB_M2 = New System.Windows.Forms.Label()
        Me.TXT_My = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LAB_M1 = New System.Windows.Forms.Label()
        Me.LAB_FL1 = New System.Windows.Forms.Label()
        Me.TXT_Mx = New System.Windows.Forms.TextBox()
        Me.TXT_Fx = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LAB_FL2 = New System.Windows.Forms.Label()
        Me.TXT_Fz = New System.Windows.Forms.TextBox()
        Me.CHK_IsActive = New System.Windows.Forms.CheckBox()
        Me.CHK_ApplySameAllStages = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.BTN_editTimeHistory = New System.Windows.Forms.Button()
        Me.LBL_dyn = New System.Windows.Forms.Label()
        Me.CBX_dynamicMultipliers = New System.Windows.Forms.ComboBox()
        Me.CHBX_isdynamic = New System.Windows.Forms.CheckBox()
        Me.CBX_Type = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.PAN_COORD = New System.Windows.Forms.Panel()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GRB_PROP.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GRB_F2.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_F1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.PAN_COORD.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.CBX_IncludePileWeight)
        Me.Panel1.Controls.Add(Me.CHK_ApplyToAll)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 444)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(741, 32)
        Me.Panel1.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(195, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 16)
        Me.Label2.TabIndex = 57
        Me.Label2.Text = "Pile weight"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_IncludePileWeight
        '
        Me.CBX_IncludePileWeight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_IncludePileWeight.FormattingEnabled = True
        Me.CBX_IncludePileWeight.Items.AddRange(New Object() {"Ignore pile weight", "Include in all cases", "Include only in tension"})
        Me.CBX_IncludePileWeight.Location = New System.Drawing.Point(287, 5)
        Me.CBX_IncludePileWeight.Name = "CBX_IncludePileWeight"
        Me.CBX_IncludePileWeight.Size = New System.Drawing.Size(221, 21)
        Me.CBX_IncludePileWeight.TabIndex = 56
        '
        'CHK_ApplyToAll
        '
        Me.CHK_ApplyToAll.Location = New System.Drawing.Point(8, 5)
        Me.CHK_ApplyToAll.Name = "CHK_ApplyToAll"
        Me.CHK_ApplyToAll.Size = New System.Drawing.Size(165, 22)
        Me.CHK_ApplyToAll.TabIndex = 55
        Me.CHK_ApplyToAll.Text = "Apply to all design sections"
        '
        'BTNOk
        '
        Me.BTNOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Location = New System.Drawing.Point(572, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 32)
        Me.BTNOk.TabIndex = 45
        Me.BTNOk.Text = "OK"
        Me.BTNOk.UseVisualStyleBackColor = False
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(647, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(19, 32)
        Me.Panel6.TabIndex = 44
        Me.Panel6.Text = "Panel6"
        '
        'BTNCancel
        '
        Me.BTNCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Location = New System.Drawing.Point(666, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 32)
        Me.BTNCancel.TabIndex = 46
        Me.BTNCancel.Text = "Cancel"
        Me.BTNCancel.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LST)
        Me.GroupBox1.Controls.Add(Me.RBTN_New1)
        Me.GroupBox1.Controls.Add(Me.RBTN_Delete1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(138, 444)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "List of loads"
        '
        'LST
        '
        Me.LST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST.FormattingEnabled = True
        Me.LST.Location = New System.Drawing.Point(3, 16)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(132, 339)
        Me.LST.TabIndex = 23
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "1f2deb9a-aa6b-4b92-9910-c678595db7e2"
        Me.RBTN_New1.Location = New System.Drawing.Point(3, 355)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(132, 43)
        Me.RBTN_New1.TabIndex = 21
        Me.RBTN_New1.Text = "Add new load"
        Me.RBTN_New1.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "58d2a4e8-6d05-4196-81eb-899c7a5ab5ac"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(3, 398)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(132, 43)
        Me.RBTN_Delete1.TabIndex = 22
        Me.RBTN_Delete1.Text = "Delete selected load"
        Me.RBTN_Delete1.WordWrap = True
        '
        'GRB_PROP
        '
        Me.GRB_PROP.Controls.Add(Me.GroupBox5)
        Me.GRB_PROP.Controls.Add(Me.GroupBox4)
        Me.GRB_PROP.Controls.Add(Me.GroupBox3)
        Me.GRB_PROP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_PROP.Enabled = False
        Me.GRB_PROP.Location = New System.Drawing.Point(138, 0)
        Me.GRB_PROP.Name = "GRB_PROP"
        Me.GRB_PROP.Size = New System.Drawing.Size(603, 444)
        Me.GRB_PROP.TabIndex = 4
        Me.GRB_PROP.TabStop = False
        Me.GRB_PROP.Text = "Load properties"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.GRB_F2)
        Me.GroupBox5.Controls.Add(Me.GRB_F1)
        Me.GroupBox5.Controls.Add(Me.CHK_IsActive)
        Me.GroupBox5.Controls.Add(Me.CHK_ApplySameAllStages)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox5.Location = New System.Drawing.Point(3, 172)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(597, 269)
        Me.GroupBox5.TabIndex = 47
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "3. Load magnitude"
        '
        'GRB_F2
        '
        Me.GRB_F2.Controls.Add(Me.DGV)
        Me.GRB_F2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_F2.Location = New System.Drawing.Point(3, 119)
        Me.GRB_F2.Name = "GRB_F2"
        Me.GRB_F2.Size = New System.Drawing.Size(591, 147)
        Me.GRB_F2.TabIndex = 47
        Me.GRB_F2.TabStop = False
        Me.GRB_F2.Text = "Load for every stage"
        Me.GRB_F2.Visible = False
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.AllowUserToDeleteRows = False
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_IsActive, Me.COL_FY, Me.COL_Lateral, Me.COL_Fyy, Me.COL_M, Me.COL_my})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.RowHeadersWidth = 100
        Me.DGV.Size = New System.Drawing.Size(585, 128)
        Me.DGV.TabIndex = 0
        '
        'COL_IsActive
        '
        Me.COL_IsActive.FalseValue = "0"
        Me.COL_IsActive.HeaderText = "Active"
        Me.COL_IsActive.IndeterminateValue = "-1"
        Me.COL_IsActive.Name = "COL_IsActive"
        Me.COL_IsActive.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_IsActive.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.COL_IsActive.TrueValue = "1"
        Me.COL_IsActive.Width = 60
        '
        'COL_FY
        '
        Me.COL_FY.HeaderText = "Axial force"
        Me.COL_FY.Name = "COL_FY"
        Me.COL_FY.Width = 80
        '
        'COL_Lateral
        '
        Me.COL_Lateral.HeaderText = "Horizontal x-x"
        Me.COL_Lateral.Name = "COL_Lateral"
        Me.COL_Lateral.Width = 60
        '
        'COL_Fyy
        '
        Me.COL_Fyy.HeaderText = "Horizontal y-y"
        Me.COL_Fyy.Name = "COL_Fyy"
        Me.COL_Fyy.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Fyy.Width = 60
        '
        'COL_M
        '
        Me.COL_M.HeaderText = "Moment x-x"
        Me.COL_M.Name = "COL_M"
        '
        'COL_my
        '
        Me.COL_my.HeaderText = "Moment y-y"
        Me.COL_my.Name = "COL_my"
        Me.COL_my.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GRB_F1
        '
        Me.GRB_F1.Controls.Add(Me.Label9)
        Me.GRB_F1.Controls.Add(Me.LAB_F2)
        Me.GRB_F1.Controls.Add(Me.TXT_Fyy)
        Me.GRB_F1.Controls.Add(Me.Label6)
        Me.GRB_F1.Controls.Add(Me.LAB_M2)
        Me.GRB_F1.Controls.Add(Me.TXT_My)
        Me.GRB_F1.Controls.Add(Me.Label1)
        Me.GRB_F1.Controls.Add(Me.Label4)
        Me.GRB_F1.Controls.Add(Me.LAB_M1)
        Me.GRB_F1.Controls.Add(Me.LAB_FL1)
        Me.GRB_F1.Controls.Add(Me.TXT_Mx)
        Me.GRB_F1.Controls.Add(Me.TXT_Fx)
        Me.GRB_F1.Controls.Add(Me.Label3)
        Me.GRB_F1.Controls.Add(Me.LAB_FL2)
        Me.GRB_F1.Controls.Add(Me.TXT_Fz)
        Me.GRB_F1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_F1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_F1.Location = New System.Drawing.Point(3, 50)
        Me.GRB_F1.Name = "GRB_F1"
        Me.GRB_F1.Size = New System.Drawing.Size(591, 69)
        Me.GRB_F1.TabIndex = 46
        Me.GRB_F1.TabStop = False
        Me.GRB_F1.Text = "3.1. Forces"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(355, 35)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 16)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Horizontal y"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_F2
        '
        Me.LAB_F2.Location = New System.Drawing.Point(491, 34)
        Me.LAB_F2.Name = "LAB_F2"
        Me.LAB_F2.Size = New System.Drawing.Size(32, 16)
        Me.LAB_F2.TabIndex = 14
        Me.LAB_F2.Text = "k/ft"
        Me.LAB_F2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Fyy
        '
        Me.TXT_Fyy.Location = New System.Drawing.Point(427, 34)
        Me.TXT_Fyy.Name = "TXT_Fyy"
        Me.TXT_Fyy.Size = New System.Drawing.Size(64, 20)
        Me.TXT_Fyy.TabIndex = 12
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(191, 35)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(61, 16)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Moment. y"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_M2
        '
        Me.LAB_M2.Location = New System.Drawing.Point(317, 34)
        Me.LAB_M2.Name = "LAB_M2"
        Me.LAB_M2.Size = New System.Drawing.Size(32, 16)
        Me.LAB_M2.TabIndex = 11
        Me.LAB_M2.Text = "k/ft"
        Me.LAB_M2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_My
        '
        Me.TXT_My.Location = New System.Drawing.Point(253, 34)
        Me.TXT_My.Name = "TXT_My"
        Me.TXT_My.Size = New System.Drawing.Size(64, 20)
        Me.TXT_My.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(191, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 16)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Moment. x"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(355, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Horizontal x"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_M1
        '
        Me.LAB_M1.Location = New System.Drawing.Point(317, 12)
        Me.LAB_M1.Name = "LAB_M1"
        Me.LAB_M1.Size = New System.Drawing.Size(32, 16)
        Me.LAB_M1.TabIndex = 8
        Me.LAB_M1.Text = "k/ft"
        Me.LAB_M1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_FL1
        '
        Me.LAB_FL1.Location = New System.Drawing.Point(491, 12)
        Me.LAB_FL1.Name = "LAB_FL1"
        Me.LAB_FL1.Size = New System.Drawing.Size(32, 16)
        Me.LAB_FL1.TabIndex = 4
        Me.LAB_FL1.Text = "k/ft"
        Me.LAB_FL1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Mx
        '
        Me.TXT_Mx.Location = New System.Drawing.Point(253, 12)
        Me.TXT_Mx.Name = "TXT_Mx"
        Me.TXT_Mx.Size = New System.Drawing.Size(64, 20)
        Me.TXT_Mx.TabIndex = 6
        '
        'TXT_Fx
        '
        Me.TXT_Fx.Location = New System.Drawing.Point(427, 12)
        Me.TXT_Fx.Name = "TXT_Fx"
        Me.TXT_Fx.Size = New System.Drawing.Size(64, 20)
        Me.TXT_Fx.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 16)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Axial load"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_FL2
        '
        Me.LAB_FL2.Location = New System.Drawing.Point(161, 12)
        Me.LAB_FL2.Name = "LAB_FL2"
        Me.LAB_FL2.Size = New System.Drawing.Size(32, 16)
        Me.LAB_FL2.TabIndex = 5
        Me.LAB_FL2.Text = "k/ft"
        Me.LAB_FL2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Fz
        '
        Me.TXT_Fz.Location = New System.Drawing.Point(97, 12)
        Me.TXT_Fz.Name = "TXT_Fz"
        Me.TXT_Fz.Size = New System.Drawing.Size(64, 20)
        Me.TXT_Fz.TabIndex = 2
        '
        'CHK_IsActive
        '
        Me.CHK_IsActive.AutoSize = True
        Me.CHK_IsActive.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_IsActive.Location = New System.Drawing.Point(3, 33)
        Me.CHK_IsActive.Name = "CHK_IsActive"
        Me.CHK_IsActive.Size = New System.Drawing.Size(591, 17)
        Me.CHK_IsActive.TabIndex = 7
        Me.CHK_IsActive.Text = "Activate for current stage"
        Me.CHK_IsActive.UseVisualStyleBackColor = True
        '
        'CHK_ApplySameAllStages
        '
        Me.CHK_ApplySameAllStages.AutoSize = True
        Me.CHK_ApplySameAllStages.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_ApplySameAllStages.Location = New System.Drawing.Point(3, 16)
        Me.CHK_ApplySameAllStages.Name = "CHK_ApplySameAllStages"
        Me.CHK_ApplySameAllStages.Size = New System.Drawing.Size(591, 17)
        Me.CHK_ApplySameAllStages.TabIndex = 6
        Me.CHK_ApplySameAllStages.Text = "Apply same load on all stages"
        Me.CHK_ApplySameAllStages.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.BTN_editTimeHistory)
        Me.GroupBox4.Controls.Add(Me.LBL_dyn)
        Me.GroupBox4.Controls.Add(Me.CBX_dynamicMultipliers)
        Me.GroupBox4.Controls.Add(Me.CHBX_isdynamic)
        Me.GroupBox4.Controls.Add(Me.CBX_Type)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Location = New System.Drawing.Point(3, 93)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(597, 79)
        Me.GroupBox4.TabIndex = 46
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "2. Load Type"
        '
        'BTN_editTimeHistory
        '
        Me.BTN_editTimeHistory.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_editTimeHistory.Location = New System.Drawing.Point(417, 46)
        Me.BTN_editTimeHistory.Name = "BTN_editTimeHistory"
        Me.BTN_editTimeHistory.Size = New System.Drawing.Size(41, 21)
        Me.BTN_editTimeHistory.TabIndex = 46
        Me.BTN_editTimeHistory.Text = "Edit"
        Me.BTN_editTimeHistory.UseVisualStyleBackColor = False
        Me.BTN_editTimeHistory.Visible = False
        '
        'LBL_dyn
        '
        Me.LBL_dyn.Location = New System.Drawing.Point(156, 48)
        Me.LBL_dyn.Name = "LBL_dyn"
        Me.LBL_dyn.Size = New System.Drawing.Size(126, 17)
        Me.LBL_dyn.TabIndex = 6
        Me.LBL_dyn.Text = "time history:"
        Me.LBL_dyn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LBL_dyn.Visible = False
        '
        'CBX_dynamicMultipliers
        '
        Me.CBX_dynamicMultipliers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_dynamicMultipliers.FormattingEnabled = True
        Me.CBX_dynamicMultipliers.Location = New System.Drawing.Point(285, 46)
        Me.CBX_dynamicMultipliers.Name = "CBX_dynamicMultipliers"
        Me.CBX_dynamicMultipliers.Size = New System.Drawing.Size(126, 21)
        Me.CBX_dynamicMultipliers.TabIndex = 2
        Me.CBX_dynamicMultipliers.Visible = False
        '
        'CHBX_isdynamic
        '
        Me.CHBX_isdynamic.AutoSize = True
        Me.CHBX_isdynamic.Location = New System.Drawing.Point(40, 48)
        Me.CHBX_isdynamic.Name = "CHBX_isdynamic"
        Me.CHBX_isdynamic.Size = New System.Drawing.Size(105, 17)
        Me.CHBX_isdynamic.TabIndex = 1
        Me.CHBX_isdynamic.Text = "Is Dynamic Load"
        Me.CHBX_isdynamic.UseVisualStyleBackColor = True
        '
        'CBX_Type
        '
        Me.CBX_Type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Type.FormattingEnabled = True
        Me.CBX_Type.Location = New System.Drawing.Point(40, 14)
        Me.CBX_Type.Name = "CBX_Type"
        Me.CBX_Type.Size = New System.Drawing.Size(221, 21)
        Me.CBX_Type.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.PAN_COORD)
        Me.GroupBox3.Controls.Add(Me.TXT_Name)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(597, 77)
        Me.GroupBox3.TabIndex = 45
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "1. Name"
        '
        'PAN_COORD
        '
        Me.PAN_COORD.Controls.Add(Me.LAB_L2)
        Me.PAN_COORD.Controls.Add(Me.Label7)
        Me.PAN_COORD.Controls.Add(Me.TXT_Y)
        Me.PAN_COORD.Controls.Add(Me.LAB_L1)
        Me.PAN_COORD.Controls.Add(Me.Label5)
        Me.PAN_COORD.Controls.Add(Me.TXT_X)
        Me.PAN_COORD.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_COORD.Location = New System.Drawing.Point(3, 44)
        Me.PAN_COORD.Name = "PAN_COORD"
        Me.PAN_COORD.Size = New System.Drawing.Size(591, 30)
        Me.PAN_COORD.TabIndex = 1
        Me.PAN_COORD.Visible = False
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(321, 7)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(32, 16)
        Me.LAB_L2.TabIndex = 12
        Me.LAB_L2.Text = "k/ft"
        Me.LAB_L2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(203, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 16)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "y"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Y
        '
        Me.TXT_Y.Location = New System.Drawing.Point(253, 5)
        Me.TXT_Y.Name = "TXT_Y"
        Me.TXT_Y.Size = New System.Drawing.Size(64, 20)
        Me.TXT_Y.TabIndex = 10
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(165, 5)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(32, 16)
        Me.LAB_L1.TabIndex = 9
        Me.LAB_L1.Text = "k/ft"
        Me.LAB_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(41, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(54, 16)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "x"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_X
        '
        Me.TXT_X.Location = New System.Drawing.Point(97, 3)
        Me.TXT_X.Name = "TXT_X"
        Me.TXT_X.Size = New System.Drawing.Size(64, 20)
        Me.TXT_X.TabIndex = 4
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(6, 19)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(255, 20)
        Me.TXT_Name.TabIndex = 0
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FRM_LoadAlongPile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(741, 476)
        Me.Controls.Add(Me.GRB_PROP)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_LoadAlongPile"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Loads on pile"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GRB_PROP.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GRB_F2.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_F1.ResumeLayout(False)
        Me.GRB_F1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.PAN_COORD.ResumeLayout(False)
        Me.PAN_COORD.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As System.Windows.Forms.Button
    Friend WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GRB_PROP As System.Windows.Forms.GroupBox
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents LST As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_Type As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GRB_F1 As System.Windows.Forms.GroupBox
    Friend WithEvents LAB_FL2 As System.Windows.Forms.Label
    Friend WithEvents TXT_Fx As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Fz As System.Windows.Forms.TextBox
    Friend WithEvents LAB_FL1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CHK_ApplySameAllStages As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_IsActive As System.Windows.Forms.CheckBox
    Friend WithEvents GRB_F2 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents CHK_ApplyToAll As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LAB_M1 As System.Windows.Forms.Label
    Friend WithEvents TXT_Mx As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CBX_IncludePileWeight As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_COORD As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_X As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_Y As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L1 As System.Windows.Forms.Label
    Friend WithEvents COL_IsActive As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_FY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Lateral As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Fyy As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_M As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_my As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label9 As Label
    Friend WithEvents LAB_F2 As Label
    Friend WithEvents TXT_Fyy As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents LAB_M2 As Label
    Friend WithEvents TXT_My As TextBox
    Friend WithEvents LBL_dyn As Label
    Friend WithEvents CBX_dynamicMultipliers As ComboBox
    Friend WithEvents CHBX_isdynamic As CheckBox
    Friend WithEvents BTN_editTimeHistory As Button
End Class
