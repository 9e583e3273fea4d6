<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_PileCapWiz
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
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.TXT_T = New System.Windows.Forms.TextBox()
    Me.Label10 = New System.Windows.Forms.Label()
    Me.LAB_L5 = New System.Windows.Forms.Label()
    Me.TXT_X = New System.Windows.Forms.TextBox()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.TXT_Z = New System.Windows.Forms.TextBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.LAB_L3 = New System.Windows.Forms.Label()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.LAB_L1 = New System.Windows.Forms.Label()
    Me.TXT_Y = New System.Windows.Forms.TextBox()
    Me.LAB_L2 = New System.Windows.Forms.Label()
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
    Me.CBX_Shape = New System.Windows.Forms.ComboBox()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.PAN_PILE_SEC = New System.Windows.Forms.Panel()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.TXT_Lpile = New System.Windows.Forms.TextBox()
    Me.LAB_L4 = New System.Windows.Forms.Label()
    Me.RB_NoPile = New System.Windows.Forms.RadioButton()
    Me.CBX_HelicalPile = New System.Windows.Forms.ComboBox()
    Me.CBX_GenPileSec = New System.Windows.Forms.ComboBox()
    Me.RB_Helical = New System.Windows.Forms.RadioButton()
    Me.RB_RegularPiles = New System.Windows.Forms.RadioButton()
    Me.CHK_UseDSpile = New System.Windows.Forms.CheckBox()
    Me.GRB_PILE_SPACE = New System.Windows.Forms.GroupBox()
    Me.PAN_PILE_SPACE = New System.Windows.Forms.Panel()
    Me.CBX_PileSpacing = New System.Windows.Forms.ComboBox()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.PAN_PILES_RECT = New System.Windows.Forms.Panel()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.TXT_nX = New System.Windows.Forms.TextBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.TXT_nY = New System.Windows.Forms.TextBox()
    Me.CHK_UsePileSpacing = New System.Windows.Forms.CheckBox()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.BTNok = New Elegant.Ui.Button()
    Me.Panel2 = New System.Windows.Forms.Panel()
    Me.BTNcancel = New Elegant.Ui.Button()
    Me.RB_STONEC = New System.Windows.Forms.RadioButton()
    Me.CBX_STONEC = New System.Windows.Forms.ComboBox()
    Me.GroupBox1.SuspendLayout()
    Me.GRB_Dims.SuspendLayout()
    Me.PAN_DIM_USER.SuspendLayout()
    Me.PAN_DIM_CHAMFER.SuspendLayout()
    Me.PAN_DIM_RAD.SuspendLayout()
    Me.PAN_DIM_RECT.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.PAN_PILE_SEC.SuspendLayout()
    Me.GRB_PILE_SPACE.SuspendLayout()
    Me.PAN_PILE_SPACE.SuspendLayout()
    Me.PAN_PILES_RECT.SuspendLayout()
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.TXT_T)
    Me.GroupBox1.Controls.Add(Me.Label10)
    Me.GroupBox1.Controls.Add(Me.LAB_L5)
    Me.GroupBox1.Controls.Add(Me.TXT_X)
    Me.GroupBox1.Controls.Add(Me.Label1)
    Me.GroupBox1.Controls.Add(Me.TXT_Z)
    Me.GroupBox1.Controls.Add(Me.Label2)
    Me.GroupBox1.Controls.Add(Me.LAB_L3)
    Me.GroupBox1.Controls.Add(Me.Label6)
    Me.GroupBox1.Controls.Add(Me.LAB_L1)
    Me.GroupBox1.Controls.Add(Me.TXT_Y)
    Me.GroupBox1.Controls.Add(Me.LAB_L2)
    Me.GroupBox1.Controls.Add(Me.GRB_Dims)
    Me.GroupBox1.Controls.Add(Me.CBX_Shape)
    Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
    Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(536, 127)
    Me.GroupBox1.TabIndex = 0
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "1. Select Shape and coordinates"
    '
    'TXT_T
    '
    Me.TXT_T.Location = New System.Drawing.Point(203, 47)
    Me.TXT_T.Name = "TXT_T"
    Me.TXT_T.Size = New System.Drawing.Size(48, 20)
    Me.TXT_T.TabIndex = 62
    Me.TXT_T.Text = "3"
    '
    'Label10
    '
    Me.Label10.Location = New System.Drawing.Point(129, 47)
    Me.Label10.Name = "Label10"
    Me.Label10.Size = New System.Drawing.Size(74, 16)
    Me.Label10.TabIndex = 63
    Me.Label10.Text = "thickness"
    Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'LAB_L5
    '
    Me.LAB_L5.Location = New System.Drawing.Point(251, 47)
    Me.LAB_L5.Name = "LAB_L5"
    Me.LAB_L5.Size = New System.Drawing.Size(32, 20)
    Me.LAB_L5.TabIndex = 64
    Me.LAB_L5.Text = "ft"
    Me.LAB_L5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'TXT_X
    '
    Me.TXT_X.Location = New System.Drawing.Point(44, 47)
    Me.TXT_X.Name = "TXT_X"
    Me.TXT_X.Size = New System.Drawing.Size(48, 20)
    Me.TXT_X.TabIndex = 53
    Me.TXT_X.Text = "0"
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(28, 47)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(16, 16)
    Me.Label1.TabIndex = 56
    Me.Label1.Text = "X"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'TXT_Z
    '
    Me.TXT_Z.Location = New System.Drawing.Point(44, 98)
    Me.TXT_Z.Name = "TXT_Z"
    Me.TXT_Z.Size = New System.Drawing.Size(48, 20)
    Me.TXT_Z.TabIndex = 54
    Me.TXT_Z.Text = "0"
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(12, 100)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(31, 16)
    Me.Label2.TabIndex = 57
    Me.Label2.Text = "Z"
    Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'LAB_L3
    '
    Me.LAB_L3.Location = New System.Drawing.Point(92, 72)
    Me.LAB_L3.Name = "LAB_L3"
    Me.LAB_L3.Size = New System.Drawing.Size(18, 20)
    Me.LAB_L3.TabIndex = 61
    Me.LAB_L3.Text = "ft"
    Me.LAB_L3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'Label6
    '
    Me.Label6.Location = New System.Drawing.Point(28, 72)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(16, 16)
    Me.Label6.TabIndex = 60
    Me.Label6.Text = "Y"
    Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'LAB_L1
    '
    Me.LAB_L1.Location = New System.Drawing.Point(92, 47)
    Me.LAB_L1.Name = "LAB_L1"
    Me.LAB_L1.Size = New System.Drawing.Size(32, 20)
    Me.LAB_L1.TabIndex = 58
    Me.LAB_L1.Text = "ft"
    Me.LAB_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'TXT_Y
    '
    Me.TXT_Y.Location = New System.Drawing.Point(44, 72)
    Me.TXT_Y.Name = "TXT_Y"
    Me.TXT_Y.Size = New System.Drawing.Size(48, 20)
    Me.TXT_Y.TabIndex = 55
    Me.TXT_Y.Text = "0"
    '
    'LAB_L2
    '
    Me.LAB_L2.Location = New System.Drawing.Point(92, 98)
    Me.LAB_L2.Name = "LAB_L2"
    Me.LAB_L2.Size = New System.Drawing.Size(32, 20)
    Me.LAB_L2.TabIndex = 59
    Me.LAB_L2.Text = "ft"
    Me.LAB_L2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'GRB_Dims
    '
    Me.GRB_Dims.Controls.Add(Me.PAN_DIM_USER)
    Me.GRB_Dims.Controls.Add(Me.PAN_DIM_CHAMFER)
    Me.GRB_Dims.Controls.Add(Me.PAN_DIM_RAD)
    Me.GRB_Dims.Controls.Add(Me.PAN_DIM_RECT)
    Me.GRB_Dims.Dock = System.Windows.Forms.DockStyle.Right
    Me.GRB_Dims.Location = New System.Drawing.Point(291, 16)
    Me.GRB_Dims.Name = "GRB_Dims"
    Me.GRB_Dims.Size = New System.Drawing.Size(242, 108)
    Me.GRB_Dims.TabIndex = 52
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
    Me.BTN_EDIT_USER_PTS.Id = "bfbc3345-54ef-4b52-ac0b-574466903e90"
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
    Me.TXT_Chamfer.Text = "3"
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
    Me.TXT_Radius.Text = "15"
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
    Me.TXT_Bx.Text = "30"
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
    Me.TXT_By.Text = "30"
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
    'CBX_Shape
    '
    Me.CBX_Shape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CBX_Shape.FormattingEnabled = True
    Me.CBX_Shape.Items.AddRange(New Object() {"Rectangular", "Circular", "Triangular"})
    Me.CBX_Shape.Location = New System.Drawing.Point(16, 20)
    Me.CBX_Shape.Name = "CBX_Shape"
    Me.CBX_Shape.Size = New System.Drawing.Size(269, 21)
    Me.CBX_Shape.TabIndex = 0
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.PAN_PILE_SEC)
    Me.GroupBox2.Controls.Add(Me.CHK_UseDSpile)
    Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
    Me.GroupBox2.Location = New System.Drawing.Point(0, 127)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(536, 171)
    Me.GroupBox2.TabIndex = 1
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "2. Select Pile"
    '
    'PAN_PILE_SEC
    '
    Me.PAN_PILE_SEC.Controls.Add(Me.CBX_STONEC)
    Me.PAN_PILE_SEC.Controls.Add(Me.RB_STONEC)
    Me.PAN_PILE_SEC.Controls.Add(Me.Label9)
    Me.PAN_PILE_SEC.Controls.Add(Me.TXT_Lpile)
    Me.PAN_PILE_SEC.Controls.Add(Me.LAB_L4)
    Me.PAN_PILE_SEC.Controls.Add(Me.RB_NoPile)
    Me.PAN_PILE_SEC.Controls.Add(Me.CBX_HelicalPile)
    Me.PAN_PILE_SEC.Controls.Add(Me.CBX_GenPileSec)
    Me.PAN_PILE_SEC.Controls.Add(Me.RB_Helical)
    Me.PAN_PILE_SEC.Controls.Add(Me.RB_RegularPiles)
    Me.PAN_PILE_SEC.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PAN_PILE_SEC.Enabled = False
    Me.PAN_PILE_SEC.Location = New System.Drawing.Point(3, 51)
    Me.PAN_PILE_SEC.Name = "PAN_PILE_SEC"
    Me.PAN_PILE_SEC.Size = New System.Drawing.Size(530, 117)
    Me.PAN_PILE_SEC.TabIndex = 5
    '
    'Label9
    '
    Me.Label9.Location = New System.Drawing.Point(377, 9)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(52, 16)
    Me.Label9.TabIndex = 34
    Me.Label9.Text = "Length"
    Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'TXT_Lpile
    '
    Me.TXT_Lpile.Location = New System.Drawing.Point(429, 7)
    Me.TXT_Lpile.Name = "TXT_Lpile"
    Me.TXT_Lpile.Size = New System.Drawing.Size(48, 20)
    Me.TXT_Lpile.TabIndex = 33
    Me.TXT_Lpile.Text = "40"
    '
    'LAB_L4
    '
    Me.LAB_L4.Location = New System.Drawing.Point(476, 9)
    Me.LAB_L4.Name = "LAB_L4"
    Me.LAB_L4.Size = New System.Drawing.Size(24, 18)
    Me.LAB_L4.TabIndex = 35
    Me.LAB_L4.Text = "ft"
    Me.LAB_L4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'RB_NoPile
    '
    Me.RB_NoPile.AutoSize = True
    Me.RB_NoPile.Location = New System.Drawing.Point(9, 87)
    Me.RB_NoPile.Name = "RB_NoPile"
    Me.RB_NoPile.Size = New System.Drawing.Size(101, 17)
    Me.RB_NoPile.TabIndex = 4
    Me.RB_NoPile.TabStop = True
    Me.RB_NoPile.Text = "Do not use piles"
    Me.RB_NoPile.UseVisualStyleBackColor = True
    '
    'CBX_HelicalPile
    '
    Me.CBX_HelicalPile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CBX_HelicalPile.FormattingEnabled = True
    Me.CBX_HelicalPile.Location = New System.Drawing.Point(114, 33)
    Me.CBX_HelicalPile.Name = "CBX_HelicalPile"
    Me.CBX_HelicalPile.Size = New System.Drawing.Size(255, 21)
    Me.CBX_HelicalPile.TabIndex = 3
    Me.CBX_HelicalPile.Visible = False
    '
    'CBX_GenPileSec
    '
    Me.CBX_GenPileSec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CBX_GenPileSec.FormattingEnabled = True
    Me.CBX_GenPileSec.Location = New System.Drawing.Point(114, 6)
    Me.CBX_GenPileSec.Name = "CBX_GenPileSec"
    Me.CBX_GenPileSec.Size = New System.Drawing.Size(255, 21)
    Me.CBX_GenPileSec.TabIndex = 2
    Me.CBX_GenPileSec.Visible = False
    '
    'RB_Helical
    '
    Me.RB_Helical.AutoSize = True
    Me.RB_Helical.Location = New System.Drawing.Point(9, 34)
    Me.RB_Helical.Name = "RB_Helical"
    Me.RB_Helical.Size = New System.Drawing.Size(76, 17)
    Me.RB_Helical.TabIndex = 1
    Me.RB_Helical.TabStop = True
    Me.RB_Helical.Text = "Helical pile"
    Me.RB_Helical.UseVisualStyleBackColor = True
    '
    'RB_RegularPiles
    '
    Me.RB_RegularPiles.AutoSize = True
    Me.RB_RegularPiles.Location = New System.Drawing.Point(9, 7)
    Me.RB_RegularPiles.Name = "RB_RegularPiles"
    Me.RB_RegularPiles.Size = New System.Drawing.Size(81, 17)
    Me.RB_RegularPiles.TabIndex = 0
    Me.RB_RegularPiles.TabStop = True
    Me.RB_RegularPiles.Text = "General pile"
    Me.RB_RegularPiles.UseVisualStyleBackColor = True
    '
    'CHK_UseDSpile
    '
    Me.CHK_UseDSpile.Dock = System.Windows.Forms.DockStyle.Top
    Me.CHK_UseDSpile.Location = New System.Drawing.Point(3, 16)
    Me.CHK_UseDSpile.Name = "CHK_UseDSpile"
    Me.CHK_UseDSpile.Size = New System.Drawing.Size(530, 35)
    Me.CHK_UseDSpile.TabIndex = 6
    Me.CHK_UseDSpile.Text = "Use design section pile"
    Me.CHK_UseDSpile.UseVisualStyleBackColor = True
    '
    'GRB_PILE_SPACE
    '
    Me.GRB_PILE_SPACE.Controls.Add(Me.PAN_PILE_SPACE)
    Me.GRB_PILE_SPACE.Controls.Add(Me.PAN_PILES_RECT)
    Me.GRB_PILE_SPACE.Controls.Add(Me.CHK_UsePileSpacing)
    Me.GRB_PILE_SPACE.Dock = System.Windows.Forms.DockStyle.Top
    Me.GRB_PILE_SPACE.Location = New System.Drawing.Point(0, 298)
    Me.GRB_PILE_SPACE.Name = "GRB_PILE_SPACE"
    Me.GRB_PILE_SPACE.Size = New System.Drawing.Size(536, 87)
    Me.GRB_PILE_SPACE.TabIndex = 2
    Me.GRB_PILE_SPACE.TabStop = False
    Me.GRB_PILE_SPACE.Text = "3. Pile Spacing Options"
    '
    'PAN_PILE_SPACE
    '
    Me.PAN_PILE_SPACE.Controls.Add(Me.CBX_PileSpacing)
    Me.PAN_PILE_SPACE.Controls.Add(Me.Label8)
    Me.PAN_PILE_SPACE.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PAN_PILE_SPACE.Location = New System.Drawing.Point(179, 33)
    Me.PAN_PILE_SPACE.Name = "PAN_PILE_SPACE"
    Me.PAN_PILE_SPACE.Size = New System.Drawing.Size(354, 51)
    Me.PAN_PILE_SPACE.TabIndex = 1
    Me.PAN_PILE_SPACE.Visible = False
    '
    'CBX_PileSpacing
    '
    Me.CBX_PileSpacing.FormattingEnabled = True
    Me.CBX_PileSpacing.Items.AddRange(New Object() {"3", "3.5", "4", "4.5", "5", "6"})
    Me.CBX_PileSpacing.Location = New System.Drawing.Point(201, 6)
    Me.CBX_PileSpacing.Name = "CBX_PileSpacing"
    Me.CBX_PileSpacing.Size = New System.Drawing.Size(52, 21)
    Me.CBX_PileSpacing.TabIndex = 31
    Me.CBX_PileSpacing.Text = "3"
    '
    'Label8
    '
    Me.Label8.Location = New System.Drawing.Point(6, 5)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(192, 20)
    Me.Label8.TabIndex = 30
    Me.Label8.Text = "Pile spacing in terms of pile diameter"
    Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'PAN_PILES_RECT
    '
    Me.PAN_PILES_RECT.Controls.Add(Me.Label5)
    Me.PAN_PILES_RECT.Controls.Add(Me.TXT_nX)
    Me.PAN_PILES_RECT.Controls.Add(Me.Label3)
    Me.PAN_PILES_RECT.Controls.Add(Me.TXT_nY)
    Me.PAN_PILES_RECT.Dock = System.Windows.Forms.DockStyle.Left
    Me.PAN_PILES_RECT.Location = New System.Drawing.Point(3, 33)
    Me.PAN_PILES_RECT.Name = "PAN_PILES_RECT"
    Me.PAN_PILES_RECT.Size = New System.Drawing.Size(176, 51)
    Me.PAN_PILES_RECT.TabIndex = 0
    Me.PAN_PILES_RECT.Visible = False
    '
    'Label5
    '
    Me.Label5.Location = New System.Drawing.Point(24, 30)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(62, 16)
    Me.Label5.TabIndex = 64
    Me.Label5.Text = "Piles in y"
    Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'TXT_nX
    '
    Me.TXT_nX.Location = New System.Drawing.Point(88, 3)
    Me.TXT_nX.Name = "TXT_nX"
    Me.TXT_nX.Size = New System.Drawing.Size(48, 20)
    Me.TXT_nX.TabIndex = 61
    Me.TXT_nX.Text = "3"
    '
    'Label3
    '
    Me.Label3.Location = New System.Drawing.Point(24, 5)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(62, 16)
    Me.Label3.TabIndex = 63
    Me.Label3.Text = "Piles in x"
    Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'TXT_nY
    '
    Me.TXT_nY.Location = New System.Drawing.Point(88, 28)
    Me.TXT_nY.Name = "TXT_nY"
    Me.TXT_nY.Size = New System.Drawing.Size(48, 20)
    Me.TXT_nY.TabIndex = 62
    Me.TXT_nY.Text = "3"
    '
    'CHK_UsePileSpacing
    '
    Me.CHK_UsePileSpacing.AutoSize = True
    Me.CHK_UsePileSpacing.Dock = System.Windows.Forms.DockStyle.Top
    Me.CHK_UsePileSpacing.Location = New System.Drawing.Point(3, 16)
    Me.CHK_UsePileSpacing.Name = "CHK_UsePileSpacing"
    Me.CHK_UsePileSpacing.Size = New System.Drawing.Size(530, 17)
    Me.CHK_UsePileSpacing.TabIndex = 2
    Me.CHK_UsePileSpacing.Text = "Use pile spacing to autosize pile cap"
    Me.CHK_UsePileSpacing.UseVisualStyleBackColor = True
    Me.CHK_UsePileSpacing.Visible = False
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.BTNok)
    Me.Panel1.Controls.Add(Me.Panel2)
    Me.Panel1.Controls.Add(Me.BTNcancel)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.Panel1.Location = New System.Drawing.Point(0, 387)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(536, 26)
    Me.Panel1.TabIndex = 35
    '
    'BTNok
    '
    Me.BTNok.Dock = System.Windows.Forms.DockStyle.Right
    Me.BTNok.Id = "eba818e8-4497-4ffc-a337-1c0a12786bca"
    Me.BTNok.Location = New System.Drawing.Point(368, 0)
    Me.BTNok.Name = "BTNok"
    Me.BTNok.Size = New System.Drawing.Size(75, 26)
    Me.BTNok.TabIndex = 31
    Me.BTNok.Text = "OK"
    Me.BTNok.WordWrap = True
    '
    'Panel2
    '
    Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
    Me.Panel2.Location = New System.Drawing.Point(443, 0)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(18, 26)
    Me.Panel2.TabIndex = 33
    '
    'BTNcancel
    '
    Me.BTNcancel.Dock = System.Windows.Forms.DockStyle.Right
    Me.BTNcancel.Id = "bbcd9465-3651-43fa-b44b-e1f5e66737c9"
    Me.BTNcancel.Location = New System.Drawing.Point(461, 0)
    Me.BTNcancel.Name = "BTNcancel"
    Me.BTNcancel.Size = New System.Drawing.Size(75, 26)
    Me.BTNcancel.TabIndex = 32
    Me.BTNcancel.Text = "Cancel"
    Me.BTNcancel.WordWrap = True
    '
    'RB_STONEC
    '
    Me.RB_STONEC.AutoSize = True
    Me.RB_STONEC.Location = New System.Drawing.Point(9, 61)
    Me.RB_STONEC.Name = "RB_STONEC"
    Me.RB_STONEC.Size = New System.Drawing.Size(90, 17)
    Me.RB_STONEC.TabIndex = 36
    Me.RB_STONEC.TabStop = True
    Me.RB_STONEC.Text = "Stone column"
    Me.RB_STONEC.UseVisualStyleBackColor = True
    '
    'CBX_STONEC
    '
    Me.CBX_STONEC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.CBX_STONEC.FormattingEnabled = True
    Me.CBX_STONEC.Location = New System.Drawing.Point(115, 58)
    Me.CBX_STONEC.Name = "CBX_STONEC"
    Me.CBX_STONEC.Size = New System.Drawing.Size(255, 21)
    Me.CBX_STONEC.TabIndex = 37
    Me.CBX_STONEC.Visible = False
    '
    'FRM_PileCapWiz
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
    Me.ClientSize = New System.Drawing.Size(536, 413)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.GRB_PILE_SPACE)
    Me.Controls.Add(Me.GroupBox2)
    Me.Controls.Add(Me.GroupBox1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FRM_PileCapWiz"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.Text = "Pile Cap Generator Wizard"
    Me.GroupBox1.ResumeLayout(False)
    Me.GroupBox1.PerformLayout()
    Me.GRB_Dims.ResumeLayout(False)
    Me.PAN_DIM_USER.ResumeLayout(False)
    Me.PAN_DIM_CHAMFER.ResumeLayout(False)
    Me.PAN_DIM_CHAMFER.PerformLayout()
    Me.PAN_DIM_RAD.ResumeLayout(False)
    Me.PAN_DIM_RAD.PerformLayout()
    Me.PAN_DIM_RECT.ResumeLayout(False)
    Me.PAN_DIM_RECT.PerformLayout()
    Me.GroupBox2.ResumeLayout(False)
    Me.PAN_PILE_SEC.ResumeLayout(False)
    Me.PAN_PILE_SEC.PerformLayout()
    Me.GRB_PILE_SPACE.ResumeLayout(False)
    Me.GRB_PILE_SPACE.PerformLayout()
    Me.PAN_PILE_SPACE.ResumeLayout(False)
    Me.PAN_PILES_RECT.ResumeLayout(False)
    Me.PAN_PILES_RECT.PerformLayout()
    Me.Panel1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents CBX_Shape As System.Windows.Forms.ComboBox
	Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
	Friend WithEvents CBX_HelicalPile As System.Windows.Forms.ComboBox
	Friend WithEvents CBX_GenPileSec As System.Windows.Forms.ComboBox
	Friend WithEvents RB_Helical As System.Windows.Forms.RadioButton
	Friend WithEvents RB_RegularPiles As System.Windows.Forms.RadioButton
	Friend WithEvents GRB_Dims As System.Windows.Forms.GroupBox
	Friend WithEvents PAN_DIM_USER As System.Windows.Forms.Panel
  Friend WithEvents BTN_EDIT_USER_PTS As Elegant.Ui.Button
	Friend WithEvents PAN_DIM_CHAMFER As System.Windows.Forms.Panel
	Friend WithEvents Label25 As System.Windows.Forms.Label
	Friend WithEvents TXT_Chamfer As System.Windows.Forms.TextBox
	Friend WithEvents LAB_L13 As System.Windows.Forms.Label
	Friend WithEvents PAN_DIM_RAD As System.Windows.Forms.Panel
	Friend WithEvents Label23 As System.Windows.Forms.Label
	Friend WithEvents TXT_Radius As System.Windows.Forms.TextBox
	Friend WithEvents LAB_L12 As System.Windows.Forms.Label
	Friend WithEvents PAN_DIM_RECT As System.Windows.Forms.Panel
	Friend WithEvents TXT_Bx As System.Windows.Forms.TextBox
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents TXT_By As System.Windows.Forms.TextBox
	Friend WithEvents LAB_L10 As System.Windows.Forms.Label
	Friend WithEvents LAB_L9 As System.Windows.Forms.Label
	Friend WithEvents TXT_X As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents TXT_Z As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents LAB_L3 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents LAB_L1 As System.Windows.Forms.Label
	Friend WithEvents TXT_Y As System.Windows.Forms.TextBox
	Friend WithEvents LAB_L2 As System.Windows.Forms.Label
	Friend WithEvents RB_NoPile As System.Windows.Forms.RadioButton
	Friend WithEvents PAN_PILE_SEC As System.Windows.Forms.Panel
	Friend WithEvents CHK_UseDSpile As System.Windows.Forms.CheckBox
	Friend WithEvents GRB_PILE_SPACE As System.Windows.Forms.GroupBox
	Friend WithEvents PAN_PILE_SPACE As System.Windows.Forms.Panel
	Friend WithEvents CBX_PileSpacing As System.Windows.Forms.ComboBox
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents PAN_PILES_RECT As System.Windows.Forms.Panel
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents TXT_nX As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents TXT_nY As System.Windows.Forms.TextBox
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents TXT_Lpile As System.Windows.Forms.TextBox
	Friend WithEvents LAB_L4 As System.Windows.Forms.Label
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents BTNok As Elegant.Ui.Button
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents BTNcancel As Elegant.Ui.Button
	Friend WithEvents TXT_T As System.Windows.Forms.TextBox
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents LAB_L5 As System.Windows.Forms.Label
	Friend WithEvents CHK_UsePileSpacing As System.Windows.Forms.CheckBox
	Friend WithEvents CBX_STONEC As System.Windows.Forms.ComboBox
	Friend WithEvents RB_STONEC As System.Windows.Forms.RadioButton
End Class
