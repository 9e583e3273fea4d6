<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_PierToDeckConnection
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
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.Cancel = New System.Windows.Forms.Button
        Me.Ok = New System.Windows.Forms.Button
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.BTN_editBearings = New System.Windows.Forms.Button
        Me.RBTN_doubleBearingLine = New System.Windows.Forms.RadioButton
        Me.RBTN_singleBearingLine = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.prismTab = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GB_bearings = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Sy = New System.Windows.Forms.TextBox
        Me.CBX_bearings = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Sx = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Ny = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Nx = New System.Windows.Forms.TextBox
        Me.CHB_monolithic = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.nonprismTab = New System.Windows.Forms.TabPage
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.GB_bearingsRight = New System.Windows.Forms.GroupBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.CBX_bearingsright = New System.Windows.Forms.ComboBox
        Me.TXT_Syright = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.TXT_Sxright = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.TXT_Nyright = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TXT_Nxright = New System.Windows.Forms.TextBox
        Me.CHB_monolithicRight = New System.Windows.Forms.CheckBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.GB_bearingsLeft = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.CBX_bearingsLeft = New System.Windows.Forms.ComboBox
        Me.TXT_Syleft = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.TXT_Sxleft = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TXT_Nyleft = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TXT_Nxleft = New System.Windows.Forms.TextBox
        Me.CHB_monolithicLeft = New System.Windows.Forms.CheckBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.prismTab.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GB_bearings.SuspendLayout()
        Me.nonprismTab.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GB_bearingsRight.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GB_bearingsLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Cancel)
        Me.GroupBox7.Controls.Add(Me.Ok)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox7.Location = New System.Drawing.Point(0, 394)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(436, 53)
        Me.GroupBox7.TabIndex = 14
        Me.GroupBox7.TabStop = False
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(274, 24)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 1
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'Ok
        '
        Me.Ok.Location = New System.Drawing.Point(355, 24)
        Me.Ok.Name = "Ok"
        Me.Ok.Size = New System.Drawing.Size(75, 23)
        Me.Ok.TabIndex = 0
        Me.Ok.Text = "Ok"
        Me.Ok.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.GroupBox1)
        Me.GroupBox6.Controls.Add(Me.GroupBox3)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox6.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(436, 394)
        Me.GroupBox6.TabIndex = 15
        Me.GroupBox6.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BTN_editBearings)
        Me.GroupBox1.Controls.Add(Me.RBTN_doubleBearingLine)
        Me.GroupBox1.Controls.Add(Me.RBTN_singleBearingLine)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(430, 69)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        'BTN_editBearings
        '
        Me.BTN_editBearings.Location = New System.Drawing.Point(271, 28)
        Me.BTN_editBearings.Name = "BTN_editBearings"
        Me.BTN_editBearings.Size = New System.Drawing.Size(139, 23)
        Me.BTN_editBearings.TabIndex = 2
        Me.BTN_editBearings.Text = "Edit Bearings"
        Me.BTN_editBearings.UseVisualStyleBackColor = True
        '
        'RBTN_doubleBearingLine
        '
        Me.RBTN_doubleBearingLine.AutoSize = True
        Me.RBTN_doubleBearingLine.Location = New System.Drawing.Point(23, 42)
        Me.RBTN_doubleBearingLine.Name = "RBTN_doubleBearingLine"
        Me.RBTN_doubleBearingLine.Size = New System.Drawing.Size(228, 17)
        Me.RBTN_doubleBearingLine.TabIndex = 16
        Me.RBTN_doubleBearingLine.TabStop = True
        Me.RBTN_doubleBearingLine.Text = "Double Bearing line (Non-contineous deck)"
        Me.RBTN_doubleBearingLine.UseVisualStyleBackColor = True
        '
        'RBTN_singleBearingLine
        '
        Me.RBTN_singleBearingLine.AutoSize = True
        Me.RBTN_singleBearingLine.Location = New System.Drawing.Point(23, 19)
        Me.RBTN_singleBearingLine.Name = "RBTN_singleBearingLine"
        Me.RBTN_singleBearingLine.Size = New System.Drawing.Size(201, 17)
        Me.RBTN_singleBearingLine.TabIndex = 15
        Me.RBTN_singleBearingLine.TabStop = True
        Me.RBTN_singleBearingLine.Text = "Single Bearing line (Contineous deck)"
        Me.RBTN_singleBearingLine.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TabControl1)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox3.Location = New System.Drawing.Point(3, 85)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(430, 306)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Connection Details"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.prismTab)
        Me.TabControl1.Controls.Add(Me.nonprismTab)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 16)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(424, 287)
        Me.TabControl1.TabIndex = 3
        '
        'prismTab
        '
        Me.prismTab.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.prismTab.Controls.Add(Me.GroupBox2)
        Me.prismTab.Location = New System.Drawing.Point(4, 22)
        Me.prismTab.Name = "prismTab"
        Me.prismTab.Padding = New System.Windows.Forms.Padding(3)
        Me.prismTab.Size = New System.Drawing.Size(416, 261)
        Me.prismTab.TabIndex = 1
        Me.prismTab.Text = "single"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox2.Controls.Add(Me.GB_bearings)
        Me.GroupBox2.Controls.Add(Me.CHB_monolithic)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(410, 255)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        '
        'GB_bearings
        '
        Me.GB_bearings.Controls.Add(Me.Label1)
        Me.GB_bearings.Controls.Add(Me.Label3)
        Me.GB_bearings.Controls.Add(Me.Sy)
        Me.GB_bearings.Controls.Add(Me.CBX_bearings)
        Me.GB_bearings.Controls.Add(Me.Label6)
        Me.GB_bearings.Controls.Add(Me.Sx)
        Me.GB_bearings.Controls.Add(Me.Label8)
        Me.GB_bearings.Controls.Add(Me.Ny)
        Me.GB_bearings.Controls.Add(Me.Label7)
        Me.GB_bearings.Controls.Add(Me.Nx)
        Me.GB_bearings.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GB_bearings.Location = New System.Drawing.Point(3, 51)
        Me.GB_bearings.Name = "GB_bearings"
        Me.GB_bearings.Size = New System.Drawing.Size(404, 201)
        Me.GB_bearings.TabIndex = 15
        Me.GB_bearings.TabStop = False
        Me.GB_bearings.Text = "Bearing properties"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(75, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Selected Bearing:"
        Me.Label1.UseWaitCursor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(123, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(23, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Nx:"
        Me.Label3.UseWaitCursor = True
        '
        'Sy
        '
        Me.Sy.Location = New System.Drawing.Point(172, 144)
        Me.Sy.Name = "Sy"
        Me.Sy.Size = New System.Drawing.Size(100, 20)
        Me.Sy.TabIndex = 13
        '
        'CBX_bearings
        '
        Me.CBX_bearings.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_bearings.FormattingEnabled = True
        Me.CBX_bearings.Location = New System.Drawing.Point(172, 23)
        Me.CBX_bearings.Name = "CBX_bearings"
        Me.CBX_bearings.Size = New System.Drawing.Size(121, 21)
        Me.CBX_bearings.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(123, 91)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(23, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Ny:"
        Me.Label6.UseWaitCursor = True
        '
        'Sx
        '
        Me.Sx.Location = New System.Drawing.Point(172, 113)
        Me.Sx.Name = "Sx"
        Me.Sx.Size = New System.Drawing.Size(100, 20)
        Me.Sx.TabIndex = 12
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(123, 121)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(22, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Sx:"
        Me.Label8.UseWaitCursor = True
        '
        'Ny
        '
        Me.Ny.Location = New System.Drawing.Point(172, 86)
        Me.Ny.Name = "Ny"
        Me.Ny.Size = New System.Drawing.Size(100, 20)
        Me.Ny.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(123, 147)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(22, 13)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Sy:"
        Me.Label7.UseWaitCursor = True
        '
        'Nx
        '
        Me.Nx.Location = New System.Drawing.Point(172, 59)
        Me.Nx.Name = "Nx"
        Me.Nx.Size = New System.Drawing.Size(100, 20)
        Me.Nx.TabIndex = 10
        '
        'CHB_monolithic
        '
        Me.CHB_monolithic.AutoSize = True
        Me.CHB_monolithic.Location = New System.Drawing.Point(131, 25)
        Me.CHB_monolithic.Name = "CHB_monolithic"
        Me.CHB_monolithic.Size = New System.Drawing.Size(15, 14)
        Me.CHB_monolithic.TabIndex = 14
        Me.CHB_monolithic.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(114, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Monolithic connection:"
        Me.Label2.UseWaitCursor = True
        '
        'nonprismTab
        '
        Me.nonprismTab.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.nonprismTab.Controls.Add(Me.GroupBox8)
        Me.nonprismTab.Controls.Add(Me.GroupBox4)
        Me.nonprismTab.Location = New System.Drawing.Point(4, 22)
        Me.nonprismTab.Name = "nonprismTab"
        Me.nonprismTab.Padding = New System.Windows.Forms.Padding(3)
        Me.nonprismTab.Size = New System.Drawing.Size(416, 261)
        Me.nonprismTab.TabIndex = 0
        Me.nonprismTab.Text = "nonprismatic"
        '
        'GroupBox8
        '
        Me.GroupBox8.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox8.Controls.Add(Me.GB_bearingsRight)
        Me.GroupBox8.Controls.Add(Me.CHB_monolithicRight)
        Me.GroupBox8.Controls.Add(Me.Label18)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox8.Location = New System.Drawing.Point(201, 3)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(198, 255)
        Me.GroupBox8.TabIndex = 18
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "connection with right span"
        '
        'GB_bearingsRight
        '
        Me.GB_bearingsRight.Controls.Add(Me.Label14)
        Me.GB_bearingsRight.Controls.Add(Me.Label16)
        Me.GB_bearingsRight.Controls.Add(Me.CBX_bearingsright)
        Me.GB_bearingsRight.Controls.Add(Me.TXT_Syright)
        Me.GB_bearingsRight.Controls.Add(Me.Label15)
        Me.GB_bearingsRight.Controls.Add(Me.TXT_Sxright)
        Me.GB_bearingsRight.Controls.Add(Me.Label13)
        Me.GB_bearingsRight.Controls.Add(Me.TXT_Nyright)
        Me.GB_bearingsRight.Controls.Add(Me.Label12)
        Me.GB_bearingsRight.Controls.Add(Me.TXT_Nxright)
        Me.GB_bearingsRight.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GB_bearingsRight.Location = New System.Drawing.Point(3, 49)
        Me.GB_bearingsRight.Name = "GB_bearingsRight"
        Me.GB_bearingsRight.Size = New System.Drawing.Size(192, 203)
        Me.GB_bearingsRight.TabIndex = 18
        Me.GB_bearingsRight.TabStop = False
        Me.GB_bearingsRight.Text = "Bearing properties"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 16)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(91, 13)
        Me.Label14.TabIndex = 4
        Me.Label14.Text = "Selected Bearing:"
        Me.Label14.UseWaitCursor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(28, 53)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(23, 13)
        Me.Label16.TabIndex = 6
        Me.Label16.Text = "Nx:"
        Me.Label16.UseWaitCursor = True
        '
        'CBX_bearingsright
        '
        Me.CBX_bearingsright.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_bearingsright.FormattingEnabled = True
        Me.CBX_bearingsright.Location = New System.Drawing.Point(121, 13)
        Me.CBX_bearingsright.Name = "CBX_bearingsright"
        Me.CBX_bearingsright.Size = New System.Drawing.Size(57, 21)
        Me.CBX_bearingsright.TabIndex = 3
        '
        'TXT_Syright
        '
        Me.TXT_Syright.Location = New System.Drawing.Point(77, 132)
        Me.TXT_Syright.Name = "TXT_Syright"
        Me.TXT_Syright.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Syright.TabIndex = 13
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(28, 79)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(23, 13)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Ny:"
        Me.Label15.UseWaitCursor = True
        '
        'TXT_Sxright
        '
        Me.TXT_Sxright.Location = New System.Drawing.Point(77, 101)
        Me.TXT_Sxright.Name = "TXT_Sxright"
        Me.TXT_Sxright.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Sxright.TabIndex = 12
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(28, 109)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(22, 13)
        Me.Label13.TabIndex = 8
        Me.Label13.Text = "Sx:"
        Me.Label13.UseWaitCursor = True
        '
        'TXT_Nyright
        '
        Me.TXT_Nyright.Location = New System.Drawing.Point(77, 74)
        Me.TXT_Nyright.Name = "TXT_Nyright"
        Me.TXT_Nyright.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Nyright.TabIndex = 11
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(28, 135)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(22, 13)
        Me.Label12.TabIndex = 9
        Me.Label12.Text = "Sy:"
        Me.Label12.UseWaitCursor = True
        '
        'TXT_Nxright
        '
        Me.TXT_Nxright.Location = New System.Drawing.Point(77, 47)
        Me.TXT_Nxright.Name = "TXT_Nxright"
        Me.TXT_Nxright.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Nxright.TabIndex = 10
        '
        'CHB_monolithicRight
        '
        Me.CHB_monolithicRight.AutoSize = True
        Me.CHB_monolithicRight.Location = New System.Drawing.Point(128, 20)
        Me.CHB_monolithicRight.Name = "CHB_monolithicRight"
        Me.CHB_monolithicRight.Size = New System.Drawing.Size(15, 14)
        Me.CHB_monolithicRight.TabIndex = 16
        Me.CHB_monolithicRight.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(7, 20)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(114, 13)
        Me.Label18.TabIndex = 15
        Me.Label18.Text = "Monolithic connection:"
        Me.Label18.UseWaitCursor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox4.Controls.Add(Me.GB_bearingsLeft)
        Me.GroupBox4.Controls.Add(Me.CHB_monolithicLeft)
        Me.GroupBox4.Controls.Add(Me.Label17)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox4.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(198, 255)
        Me.GroupBox4.TabIndex = 17
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "connection with left span"
        '
        'GB_bearingsLeft
        '
        Me.GB_bearingsLeft.Controls.Add(Me.Label9)
        Me.GB_bearingsLeft.Controls.Add(Me.Label11)
        Me.GB_bearingsLeft.Controls.Add(Me.CBX_bearingsLeft)
        Me.GB_bearingsLeft.Controls.Add(Me.TXT_Syleft)
        Me.GB_bearingsLeft.Controls.Add(Me.Label10)
        Me.GB_bearingsLeft.Controls.Add(Me.TXT_Sxleft)
        Me.GB_bearingsLeft.Controls.Add(Me.Label5)
        Me.GB_bearingsLeft.Controls.Add(Me.TXT_Nyleft)
        Me.GB_bearingsLeft.Controls.Add(Me.Label4)
        Me.GB_bearingsLeft.Controls.Add(Me.TXT_Nxleft)
        Me.GB_bearingsLeft.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GB_bearingsLeft.Location = New System.Drawing.Point(3, 49)
        Me.GB_bearingsLeft.Name = "GB_bearingsLeft"
        Me.GB_bearingsLeft.Size = New System.Drawing.Size(192, 203)
        Me.GB_bearingsLeft.TabIndex = 17
        Me.GB_bearingsLeft.TabStop = False
        Me.GB_bearingsLeft.Text = "Bearing properties"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(7, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(91, 13)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "Selected Bearing:"
        Me.Label9.UseWaitCursor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(30, 47)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(23, 13)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "Nx:"
        Me.Label11.UseWaitCursor = True
        '
        'CBX_bearingsLeft
        '
        Me.CBX_bearingsLeft.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_bearingsLeft.FormattingEnabled = True
        Me.CBX_bearingsLeft.Location = New System.Drawing.Point(122, 13)
        Me.CBX_bearingsLeft.Name = "CBX_bearingsLeft"
        Me.CBX_bearingsLeft.Size = New System.Drawing.Size(57, 21)
        Me.CBX_bearingsLeft.TabIndex = 3
        '
        'TXT_Syleft
        '
        Me.TXT_Syleft.Location = New System.Drawing.Point(79, 126)
        Me.TXT_Syleft.Name = "TXT_Syleft"
        Me.TXT_Syleft.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Syleft.TabIndex = 13
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(30, 73)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(23, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Ny:"
        Me.Label10.UseWaitCursor = True
        '
        'TXT_Sxleft
        '
        Me.TXT_Sxleft.Location = New System.Drawing.Point(79, 95)
        Me.TXT_Sxleft.Name = "TXT_Sxleft"
        Me.TXT_Sxleft.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Sxleft.TabIndex = 12
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(30, 103)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(22, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Sx:"
        Me.Label5.UseWaitCursor = True
        '
        'TXT_Nyleft
        '
        Me.TXT_Nyleft.Location = New System.Drawing.Point(79, 68)
        Me.TXT_Nyleft.Name = "TXT_Nyleft"
        Me.TXT_Nyleft.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Nyleft.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(30, 129)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(22, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Sy:"
        Me.Label4.UseWaitCursor = True
        '
        'TXT_Nxleft
        '
        Me.TXT_Nxleft.Location = New System.Drawing.Point(79, 41)
        Me.TXT_Nxleft.Name = "TXT_Nxleft"
        Me.TXT_Nxleft.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Nxleft.TabIndex = 10
        '
        'CHB_monolithicLeft
        '
        Me.CHB_monolithicLeft.AutoSize = True
        Me.CHB_monolithicLeft.Location = New System.Drawing.Point(131, 20)
        Me.CHB_monolithicLeft.Name = "CHB_monolithicLeft"
        Me.CHB_monolithicLeft.Size = New System.Drawing.Size(15, 14)
        Me.CHB_monolithicLeft.TabIndex = 16
        Me.CHB_monolithicLeft.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(10, 20)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(114, 13)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "Monolithic connection:"
        Me.Label17.UseWaitCursor = True
        '
        'Form_PierToDeckConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(436, 447)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox7)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_PierToDeckConnection"
        Me.ShowIcon = False
        Me.Text = "Pier to Deck Connection"
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.prismTab.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GB_bearings.ResumeLayout(False)
        Me.GB_bearings.PerformLayout()
        Me.nonprismTab.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GB_bearingsRight.ResumeLayout(False)
        Me.GB_bearingsRight.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GB_bearingsLeft.ResumeLayout(False)
        Me.GB_bearingsLeft.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Ok As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents BTN_editBearings As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents prismTab As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Sy As System.Windows.Forms.TextBox
    Friend WithEvents Sx As System.Windows.Forms.TextBox
    Friend WithEvents Ny As System.Windows.Forms.TextBox
    Friend WithEvents Nx As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CBX_bearings As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nonprismTab As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Syright As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Sxright As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Nyright As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Nxright As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents CBX_bearingsright As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Syleft As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Sxleft As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Nyleft As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Nxleft As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CBX_bearingsLeft As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RBTN_doubleBearingLine As System.Windows.Forms.RadioButton
    Friend WithEvents RBTN_singleBearingLine As System.Windows.Forms.RadioButton
    Friend WithEvents CHB_monolithic As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CHB_monolithicRight As System.Windows.Forms.CheckBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents CHB_monolithicLeft As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents GB_bearings As System.Windows.Forms.GroupBox
    Friend WithEvents GB_bearingsRight As System.Windows.Forms.GroupBox
    Friend WithEvents GB_bearingsLeft As System.Windows.Forms.GroupBox
End Class
