<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WaterData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents RB_User As System.Windows.Forms.RadioButton
    Friend WithEvents BTN_UserNew As Elegant.Ui.Button
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_UseLining As Elegant.Ui.CheckBox
    Friend WithEvents GRB_WALL2 As System.Windows.Forms.GroupBox
    Friend WithEvents LAB_L4 As System.Windows.Forms.Label
    Friend WithEvents TXT_ELR As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents BTN_2ndWallUser As Elegant.Ui.Button
    Friend WithEvents CHK_CenterEL As Elegant.Ui.CheckBox
    Friend WithEvents LAB_L5 As System.Windows.Forms.Label
    Friend WithEvents TXT_ELC As System.Windows.Forms.TextBox
    Friend WithEvents LAB_W2_ELC As System.Windows.Forms.Label
    Friend WithEvents CHK_UpdateR As Elegant.Ui.CheckBox
    Friend WithEvents CHK_UpdateL As Elegant.Ui.CheckBox
    Friend WithEvents CHK_ConstantHead As Elegant.Ui.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents GRB_L As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RBwaterHydrostatic As System.Windows.Forms.RadioButton
    Friend WithEvents TXBhydrostaticWater As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents RBwaterSimple As System.Windows.Forms.RadioButton
    Friend WithEvents RBwaterFull As System.Windows.Forms.RadioButton
    Friend WithEvents TXTgw As System.Windows.Forms.TextBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents GRB_R As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Wexc As System.Windows.Forms.TextBox
    Friend WithEvents RB_Dewater As System.Windows.Forms.RadioButton
    Friend WithEvents RB_GWTgeneral As System.Windows.Forms.RadioButton
    Friend WithEvents TXT_Dewater As System.Windows.Forms.TextBox
    Friend WithEvents RB_GWTatSubgrade As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Stage As System.Windows.Forms.Label
    Friend WithEvents GRB_3 As System.Windows.Forms.GroupBox
    Friend WithEvents RB_PrestALL As System.Windows.Forms.RadioButton
    Friend WithEvents TXT_Pr2 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Pr1 As System.Windows.Forms.TextBox
    Friend WithEvents RB_PrestThisStage As System.Windows.Forms.RadioButton
    Friend WithEvents RB_PrestFromTo As System.Windows.Forms.RadioButton
    Friend WithEvents LAB_g As System.Windows.Forms.Label
    Friend WithEvents Lab_L1 As System.Windows.Forms.Label
    Friend WithEvents LAB_L2 As System.Windows.Forms.Label
    Friend WithEvents LAB_L3 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WaterData))
        Me.GRB_L = New System.Windows.Forms.GroupBox()
        Me.Lab_L1 = New System.Windows.Forms.Label()
        Me.TXBhydrostaticWater = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXTgw = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LAB_g = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CHK_ConstantHead = New Elegant.Ui.CheckBox()
        Me.BTN_UserNew = New Elegant.Ui.Button()
        Me.RB_User = New System.Windows.Forms.RadioButton()
        Me.RBwaterFull = New System.Windows.Forms.RadioButton()
        Me.RBwaterSimple = New System.Windows.Forms.RadioButton()
        Me.RBwaterHydrostatic = New System.Windows.Forms.RadioButton()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TXT_Wexc = New System.Windows.Forms.TextBox()
        Me.TXT_Dewater = New System.Windows.Forms.TextBox()
        Me.CHK_UseLining = New Elegant.Ui.CheckBox()
        Me.TXT_ELR = New System.Windows.Forms.TextBox()
        Me.CHK_CenterEL = New Elegant.Ui.CheckBox()
        Me.TXT_ELC = New System.Windows.Forms.TextBox()
        Me.CHK_UpdateL = New Elegant.Ui.CheckBox()
        Me.CHK_UpdateR = New Elegant.Ui.CheckBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GRB_R = New System.Windows.Forms.GroupBox()
        Me.RB_GWTatSubgrade = New System.Windows.Forms.RadioButton()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.RB_Dewater = New System.Windows.Forms.RadioButton()
        Me.RB_GWTgeneral = New System.Windows.Forms.RadioButton()
        Me.LAB_L3 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TXT_Stage = New System.Windows.Forms.Label()
        Me.GRB_3 = New System.Windows.Forms.GroupBox()
        Me.RB_PrestALL = New System.Windows.Forms.RadioButton()
        Me.TXT_Pr2 = New System.Windows.Forms.TextBox()
        Me.TXT_Pr1 = New System.Windows.Forms.TextBox()
        Me.RB_PrestThisStage = New System.Windows.Forms.RadioButton()
        Me.RB_PrestFromTo = New System.Windows.Forms.RadioButton()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GRB_WALL2 = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LAB_W2_ELC = New System.Windows.Forms.Label()
        Me.LAB_L5 = New System.Windows.Forms.Label()
        Me.BTN_2ndWallUser = New Elegant.Ui.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.GRB_L.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_R.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GRB_3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GRB_WALL2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'GRB_L
        '
        Me.GRB_L.Controls.Add(Me.Lab_L1)
        Me.GRB_L.Controls.Add(Me.TXBhydrostaticWater)
        Me.GRB_L.Controls.Add(Me.Label1)
        Me.GRB_L.Location = New System.Drawing.Point(8, 6)
        Me.GRB_L.Name = "GRB_L"
        Me.GRB_L.Size = New System.Drawing.Size(152, 58)
        Me.GRB_L.TabIndex = 0
        Me.GRB_L.TabStop = False
        Me.GRB_L.Text = "Left Side Water"
        '
        'Lab_L1
        '
        Me.Lab_L1.Location = New System.Drawing.Point(114, 26)
        Me.Lab_L1.Name = "Lab_L1"
        Me.Lab_L1.Size = New System.Drawing.Size(16, 24)
        Me.Lab_L1.TabIndex = 2
        Me.Lab_L1.Text = "ft"
        Me.Lab_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXBhydrostaticWater
        '
        Me.TXBhydrostaticWater.Location = New System.Drawing.Point(60, 28)
        Me.TXBhydrostaticWater.Name = "TXBhydrostaticWater"
        Me.TXBhydrostaticWater.Size = New System.Drawing.Size(48, 20)
        Me.TXBhydrostaticWater.TabIndex = 0
        Me.TXBhydrostaticWater.Text = "90"
        Me.ToolTip1.SetToolTip(Me.TXBhydrostaticWater, "Water elevation")
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(11, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Elev."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXTgw
        '
        Me.TXTgw.Location = New System.Drawing.Point(59, 13)
        Me.TXTgw.Name = "TXTgw"
        Me.TXTgw.Size = New System.Drawing.Size(48, 20)
        Me.TXTgw.TabIndex = 3
        Me.TXTgw.Text = "62.4"
        Me.ToolTip1.SetToolTip(Me.TXTgw, "Fluid unit weight")
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(43, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 16)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "w"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(32, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(16, 16)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "g"
        '
        'LAB_g
        '
        Me.LAB_g.Location = New System.Drawing.Point(107, 13)
        Me.LAB_g.Name = "LAB_g"
        Me.LAB_g.Size = New System.Drawing.Size(40, 24)
        Me.LAB_g.TabIndex = 4
        Me.LAB_g.Text = "pcf"
        Me.LAB_g.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CHK_ConstantHead)
        Me.GroupBox2.Controls.Add(Me.BTN_UserNew)
        Me.GroupBox2.Controls.Add(Me.RB_User)
        Me.GroupBox2.Controls.Add(Me.RBwaterFull)
        Me.GroupBox2.Controls.Add(Me.RBwaterSimple)
        Me.GroupBox2.Controls.Add(Me.RBwaterHydrostatic)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox2.Location = New System.Drawing.Point(175, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(215, 224)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Groundwater Options"
        '
        'CHK_ConstantHead
        '
        Me.CHK_ConstantHead.Id = "ba4fdb3c-a23b-403b-9e67-95446b4baee6"
        Me.CHK_ConstantHead.Location = New System.Drawing.Point(3, 124)
        Me.CHK_ConstantHead.Name = "CHK_ConstantHead"
        Me.CHK_ConstantHead.Size = New System.Drawing.Size(116, 26)
        Me.CHK_ConstantHead.TabIndex = 45
        Me.CHK_ConstantHead.Text = "Constant head on lower boundary."
        Me.ToolTip1.SetToolTip(Me.CHK_ConstantHead, "Sets the lower side vertical boundary to constant head.")
        Me.CHK_ConstantHead.Visible = False
        Me.CHK_ConstantHead.WordWrap = True
        '
        'BTN_UserNew
        '
        Me.BTN_UserNew.Enabled = False
        Me.BTN_UserNew.Id = "4c68d2ed-3eae-4b7e-9474-952ad9db260f"
        Me.BTN_UserNew.Location = New System.Drawing.Point(43, 59)
        Me.BTN_UserNew.Name = "BTN_UserNew"
        Me.BTN_UserNew.Size = New System.Drawing.Size(139, 23)
        Me.BTN_UserNew.TabIndex = 44
        Me.BTN_UserNew.Text = "Define"
        Me.BTN_UserNew.Visible = False
        '
        'RB_User
        '
        Me.RB_User.Dock = System.Windows.Forms.DockStyle.Top
        Me.RB_User.Location = New System.Drawing.Point(3, 32)
        Me.RB_User.Name = "RB_User"
        Me.RB_User.Size = New System.Drawing.Size(209, 24)
        Me.RB_User.TabIndex = 4
        Me.RB_User.Text = "User defined water pressures"
        '
        'RBwaterFull
        '
        Me.RBwaterFull.Location = New System.Drawing.Point(6, 105)
        Me.RBwaterFull.Name = "RBwaterFull"
        Me.RBwaterFull.Size = New System.Drawing.Size(128, 16)
        Me.RBwaterFull.TabIndex = 3
        Me.RBwaterFull.Text = "Full flow net analysis"
        Me.RBwaterFull.Visible = False
        '
        'RBwaterSimple
        '
        Me.RBwaterSimple.Location = New System.Drawing.Point(6, 87)
        Me.RBwaterSimple.Name = "RBwaterSimple"
        Me.RBwaterSimple.Size = New System.Drawing.Size(136, 16)
        Me.RBwaterSimple.TabIndex = 2
        Me.RBwaterSimple.Text = "Simplified flow net"
        Me.RBwaterSimple.Visible = False
        '
        'RBwaterHydrostatic
        '
        Me.RBwaterHydrostatic.Checked = True
        Me.RBwaterHydrostatic.Dock = System.Windows.Forms.DockStyle.Top
        Me.RBwaterHydrostatic.Location = New System.Drawing.Point(3, 16)
        Me.RBwaterHydrostatic.Name = "RBwaterHydrostatic"
        Me.RBwaterHydrostatic.Size = New System.Drawing.Size(209, 16)
        Me.RBwaterHydrostatic.TabIndex = 0
        Me.RBwaterHydrostatic.TabStop = True
        Me.RBwaterHydrostatic.Text = "Hydrostatic"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.DataMember = ""
        '
        'TXT_Wexc
        '
        Me.TXT_Wexc.Enabled = False
        Me.TXT_Wexc.Location = New System.Drawing.Point(112, 80)
        Me.TXT_Wexc.Name = "TXT_Wexc"
        Me.TXT_Wexc.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Wexc.TabIndex = 0
        Me.TXT_Wexc.Text = "90"
        Me.ToolTip1.SetToolTip(Me.TXT_Wexc, "Water elevation")
        '
        'TXT_Dewater
        '
        Me.TXT_Dewater.Enabled = False
        Me.TXT_Dewater.Location = New System.Drawing.Point(112, 48)
        Me.TXT_Dewater.Name = "TXT_Dewater"
        Me.TXT_Dewater.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Dewater.TabIndex = 5
        Me.TXT_Dewater.Text = "5"
        Me.ToolTip1.SetToolTip(Me.TXT_Dewater, "Water elevation")
        '
        'CHK_UseLining
        '
        Me.CHK_UseLining.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_UseLining.Id = "e5b5af06-4c77-4c79-8644-15a28b082831"
        Me.CHK_UseLining.Location = New System.Drawing.Point(3, 16)
        Me.CHK_UseLining.Name = "CHK_UseLining"
        Me.CHK_UseLining.Size = New System.Drawing.Size(198, 26)
        Me.CHK_UseLining.TabIndex = 0
        Me.CHK_UseLining.Text = "Create seal at excavation bottom (See Theory Manual)."
        Me.ToolTip1.SetToolTip(Me.CHK_UseLining, "This option seals the excavation bottom. It is used as a ")
        Me.CHK_UseLining.WordWrap = True
        '
        'TXT_ELR
        '
        Me.TXT_ELR.Location = New System.Drawing.Point(57, 19)
        Me.TXT_ELR.Name = "TXT_ELR"
        Me.TXT_ELR.Size = New System.Drawing.Size(48, 20)
        Me.TXT_ELR.TabIndex = 0
        Me.TXT_ELR.Text = "90"
        Me.ToolTip1.SetToolTip(Me.TXT_ELR, "Water elevation")
        '
        'CHK_CenterEL
        '
        Me.CHK_CenterEL.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_CenterEL.Id = "0c941422-b793-4236-a052-278014bb3ca6"
        Me.CHK_CenterEL.Location = New System.Drawing.Point(3, 16)
        Me.CHK_CenterEL.Name = "CHK_CenterEL"
        Me.CHK_CenterEL.Size = New System.Drawing.Size(280, 42)
        Me.CHK_CenterEL.TabIndex = 46
        Me.CHK_CenterEL.Text = "Specify different center water elevation for 2nd wall"
        Me.ToolTip1.SetToolTip(Me.CHK_CenterEL, "This option seals the excavation bottom. It is used as a ")
        '
        'TXT_ELC
        '
        Me.TXT_ELC.Location = New System.Drawing.Point(74, 21)
        Me.TXT_ELC.Name = "TXT_ELC"
        Me.TXT_ELC.Size = New System.Drawing.Size(48, 20)
        Me.TXT_ELC.TabIndex = 47
        Me.TXT_ELC.Text = "90"
        Me.ToolTip1.SetToolTip(Me.TXT_ELC, "Water elevation")
        Me.TXT_ELC.Visible = False
        '
        'CHK_UpdateL
        '
        Me.CHK_UpdateL.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_UpdateL.Id = "04172e83-2649-4393-b505-e3f6c4955cc1"
        Me.CHK_UpdateL.Location = New System.Drawing.Point(3, 42)
        Me.CHK_UpdateL.Name = "CHK_UpdateL"
        Me.CHK_UpdateL.Size = New System.Drawing.Size(198, 26)
        Me.CHK_UpdateL.TabIndex = 1
        Me.CHK_UpdateL.Text = "Update pressures"
        Me.ToolTip1.SetToolTip(Me.CHK_UpdateL, "Advanced option see theory manual.")
        Me.CHK_UpdateL.WordWrap = True
        '
        'CHK_UpdateR
        '
        Me.CHK_UpdateR.Id = "429051e9-2255-4d62-808e-697fd65bb617"
        Me.CHK_UpdateR.Location = New System.Drawing.Point(7, 122)
        Me.CHK_UpdateR.Name = "CHK_UpdateR"
        Me.CHK_UpdateR.Size = New System.Drawing.Size(159, 21)
        Me.CHK_UpdateR.TabIndex = 50
        Me.CHK_UpdateR.Text = "Update pressures"
        Me.ToolTip1.SetToolTip(Me.CHK_UpdateR, "Advanced see theory manual")
        '
        'GRB_R
        '
        Me.GRB_R.Controls.Add(Me.TXT_Wexc)
        Me.GRB_R.Controls.Add(Me.RB_GWTatSubgrade)
        Me.GRB_R.Controls.Add(Me.LAB_L2)
        Me.GRB_R.Controls.Add(Me.TXT_Dewater)
        Me.GRB_R.Controls.Add(Me.RB_Dewater)
        Me.GRB_R.Controls.Add(Me.RB_GWTgeneral)
        Me.GRB_R.Controls.Add(Me.LAB_L3)
        Me.GRB_R.Location = New System.Drawing.Point(441, 183)
        Me.GRB_R.Name = "GRB_R"
        Me.GRB_R.Size = New System.Drawing.Size(204, 110)
        Me.GRB_R.TabIndex = 8
        Me.GRB_R.TabStop = False
        Me.GRB_R.Text = "Water on Excavated Side"
        '
        'RB_GWTatSubgrade
        '
        Me.RB_GWTatSubgrade.Checked = True
        Me.RB_GWTatSubgrade.Location = New System.Drawing.Point(8, 16)
        Me.RB_GWTatSubgrade.Name = "RB_GWTatSubgrade"
        Me.RB_GWTatSubgrade.Size = New System.Drawing.Size(128, 24)
        Me.RB_GWTatSubgrade.TabIndex = 8
        Me.RB_GWTatSubgrade.TabStop = True
        Me.RB_GWTatSubgrade.Text = "Maintain at subgrade"
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(160, 48)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(16, 24)
        Me.LAB_L2.TabIndex = 7
        Me.LAB_L2.Text = "ft"
        Me.LAB_L2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RB_Dewater
        '
        Me.RB_Dewater.Location = New System.Drawing.Point(8, 40)
        Me.RB_Dewater.Name = "RB_Dewater"
        Me.RB_Dewater.Size = New System.Drawing.Size(120, 32)
        Me.RB_Dewater.TabIndex = 4
        Me.RB_Dewater.Text = "Dewater below subgrade"
        '
        'RB_GWTgeneral
        '
        Me.RB_GWTgeneral.Location = New System.Drawing.Point(8, 80)
        Me.RB_GWTgeneral.Name = "RB_GWTgeneral"
        Me.RB_GWTgeneral.Size = New System.Drawing.Size(104, 19)
        Me.RB_GWTgeneral.TabIndex = 3
        Me.RB_GWTgeneral.Text = "Use general EL"
        '
        'LAB_L3
        '
        Me.LAB_L3.Location = New System.Drawing.Point(160, 80)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(16, 24)
        Me.LAB_L3.TabIndex = 2
        Me.LAB_L3.Text = "ft"
        Me.LAB_L3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TXT_Stage)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox4.Location = New System.Drawing.Point(0, 182)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(390, 42)
        Me.GroupBox4.TabIndex = 9
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Stage"
        '
        'TXT_Stage
        '
        Me.TXT_Stage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_Stage.Location = New System.Drawing.Point(8, 16)
        Me.TXT_Stage.Name = "TXT_Stage"
        Me.TXT_Stage.Size = New System.Drawing.Size(136, 16)
        Me.TXT_Stage.TabIndex = 0
        '
        'GRB_3
        '
        Me.GRB_3.Controls.Add(Me.RB_PrestALL)
        Me.GRB_3.Controls.Add(Me.TXT_Pr2)
        Me.GRB_3.Controls.Add(Me.TXT_Pr1)
        Me.GRB_3.Controls.Add(Me.RB_PrestThisStage)
        Me.GRB_3.Controls.Add(Me.RB_PrestFromTo)
        Me.GRB_3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GRB_3.Location = New System.Drawing.Point(0, 224)
        Me.GRB_3.Name = "GRB_3"
        Me.GRB_3.Size = New System.Drawing.Size(390, 72)
        Me.GRB_3.TabIndex = 27
        Me.GRB_3.TabStop = False
        Me.GRB_3.Text = "Apply Changes  to Stages"
        '
        'RB_PrestALL
        '
        Me.RB_PrestALL.Location = New System.Drawing.Point(8, 16)
        Me.RB_PrestALL.Name = "RB_PrestALL"
        Me.RB_PrestALL.Size = New System.Drawing.Size(100, 16)
        Me.RB_PrestALL.TabIndex = 4
        Me.RB_PrestALL.Text = "All Stages"
        '
        'TXT_Pr2
        '
        Me.TXT_Pr2.Location = New System.Drawing.Point(144, 48)
        Me.TXT_Pr2.Name = "TXT_Pr2"
        Me.TXT_Pr2.Size = New System.Drawing.Size(32, 20)
        Me.TXT_Pr2.TabIndex = 3
        '
        'TXT_Pr1
        '
        Me.TXT_Pr1.Location = New System.Drawing.Point(88, 48)
        Me.TXT_Pr1.Name = "TXT_Pr1"
        Me.TXT_Pr1.Size = New System.Drawing.Size(32, 20)
        Me.TXT_Pr1.TabIndex = 2
        Me.TXT_Pr1.Text = "0"
        '
        'RB_PrestThisStage
        '
        Me.RB_PrestThisStage.Checked = True
        Me.RB_PrestThisStage.Location = New System.Drawing.Point(8, 32)
        Me.RB_PrestThisStage.Name = "RB_PrestThisStage"
        Me.RB_PrestThisStage.Size = New System.Drawing.Size(120, 16)
        Me.RB_PrestThisStage.TabIndex = 0
        Me.RB_PrestThisStage.TabStop = True
        Me.RB_PrestThisStage.Text = "This Stage Only"
        '
        'RB_PrestFromTo
        '
        Me.RB_PrestFromTo.Location = New System.Drawing.Point(8, 48)
        Me.RB_PrestFromTo.Name = "RB_PrestFromTo"
        Me.RB_PrestFromTo.Size = New System.Drawing.Size(168, 18)
        Me.RB_PrestFromTo.TabIndex = 1
        Me.RB_PrestFromTo.Text = "From Stage                to"
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "43780f1d-3c6b-46d5-b748-566ed6badcb7"
        Me.BTNCancel.Location = New System.Drawing.Point(315, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 27)
        Me.BTNCancel.TabIndex = 44
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "99c49121-4d90-4276-b004-c105be775b33"
        Me.BTNOk.Location = New System.Drawing.Point(213, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 27)
        Me.BTNOk.TabIndex = 43
        Me.BTNOk.Text = "OK"
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CHK_UpdateL)
        Me.GroupBox1.Controls.Add(Me.CHK_UseLining)
        Me.GroupBox1.Location = New System.Drawing.Point(391, 225)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(204, 68)
        Me.GroupBox1.TabIndex = 45
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Liner Effect (Advanced)"
        '
        'GRB_WALL2
        '
        Me.GRB_WALL2.Controls.Add(Me.Panel1)
        Me.GRB_WALL2.Controls.Add(Me.BTN_2ndWallUser)
        Me.GRB_WALL2.Controls.Add(Me.CHK_UpdateR)
        Me.GRB_WALL2.Controls.Add(Me.CHK_CenterEL)
        Me.GRB_WALL2.Location = New System.Drawing.Point(364, 2)
        Me.GRB_WALL2.Name = "GRB_WALL2"
        Me.GRB_WALL2.Size = New System.Drawing.Size(286, 180)
        Me.GRB_WALL2.TabIndex = 46
        Me.GRB_WALL2.TabStop = False
        Me.GRB_WALL2.Text = "2nd Wall Right Side Water"
        Me.GRB_WALL2.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(3, 58)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(280, 43)
        Me.Panel1.TabIndex = 51
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TXT_ELR)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.LAB_L4)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(144, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(136, 43)
        Me.Panel2.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(6, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(45, 17)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Elev."
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L4
        '
        Me.LAB_L4.Location = New System.Drawing.Point(109, 17)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(16, 24)
        Me.LAB_L4.TabIndex = 2
        Me.LAB_L4.Text = "ft"
        Me.LAB_L4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LAB_W2_ELC)
        Me.Panel3.Controls.Add(Me.TXT_ELC)
        Me.Panel3.Controls.Add(Me.LAB_L5)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(144, 43)
        Me.Panel3.TabIndex = 1
        Me.Panel3.Visible = False
        '
        'LAB_W2_ELC
        '
        Me.LAB_W2_ELC.Dock = System.Windows.Forms.DockStyle.Left
        Me.LAB_W2_ELC.Location = New System.Drawing.Point(0, 0)
        Me.LAB_W2_ELC.Name = "LAB_W2_ELC"
        Me.LAB_W2_ELC.Size = New System.Drawing.Size(72, 43)
        Me.LAB_W2_ELC.TabIndex = 48
        Me.LAB_W2_ELC.Text = "Center Elevation"
        Me.LAB_W2_ELC.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.LAB_W2_ELC.Visible = False
        '
        'LAB_L5
        '
        Me.LAB_L5.Location = New System.Drawing.Point(123, 19)
        Me.LAB_L5.Name = "LAB_L5"
        Me.LAB_L5.Size = New System.Drawing.Size(16, 24)
        Me.LAB_L5.TabIndex = 49
        Me.LAB_L5.Text = "ft"
        Me.LAB_L5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LAB_L5.Visible = False
        '
        'BTN_2ndWallUser
        '
        Me.BTN_2ndWallUser.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_2ndWallUser.Enabled = False
        Me.BTN_2ndWallUser.Id = "15d1e7ba-1d3c-43ab-97d2-85f9ef521483"
        Me.BTN_2ndWallUser.Location = New System.Drawing.Point(3, 143)
        Me.BTN_2ndWallUser.Name = "BTN_2ndWallUser"
        Me.BTN_2ndWallUser.Size = New System.Drawing.Size(280, 34)
        Me.BTN_2ndWallUser.TabIndex = 45
        Me.BTN_2ndWallUser.Text = "Edit user water pressures (2nd Wall)"
        Me.BTN_2ndWallUser.WordWrap = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TXTgw)
        Me.GroupBox3.Controls.Add(Me.LAB_g)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 70)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(152, 41)
        Me.GroupBox3.TabIndex = 47
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Water density"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.BTNOk)
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Controls.Add(Me.BTNCancel)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(0, 296)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(390, 27)
        Me.Panel4.TabIndex = 48
        '
        'Panel5
        '
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel5.Location = New System.Drawing.Point(288, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(27, 27)
        Me.Panel5.TabIndex = 45
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.GRB_L)
        Me.Panel6.Controls.Add(Me.GroupBox3)
        Me.Panel6.Controls.Add(Me.GroupBox2)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(390, 224)
        Me.Panel6.TabIndex = 49
        '
        'WaterData
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(390, 323)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.GRB_3)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.GRB_WALL2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GRB_R)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WaterData"
        Me.ShowInTaskbar = False
        Me.Text = "Ground Water Table"
        Me.GRB_L.ResumeLayout(False)
        Me.GRB_L.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_R.ResumeLayout(False)
        Me.GRB_R.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GRB_3.ResumeLayout(False)
        Me.GRB_3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GRB_WALL2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
