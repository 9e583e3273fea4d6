Partial Class FRM_NonhelicalSection
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()


        Me.Panel_Circ.Controls.Add(Me.label444)
        Me.Panel_Circ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Circ.Location = New System.Drawing.Point(3, 16)
        Me.Panel_Circ.Name = "Panel_Circ"
        Me.Panel_Circ.Size = New System.Drawing.Size(324, 40)
        Me.Panel_Circ.TabIndex = 105
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(7, 10)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(81, 16)
        Me.Label41.TabIndex = 74
        Me.Label41.Text = "Concrete mat."
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S1_Fc
        '
        Me.TXT_S1_Fc.Enabled = False
        Me.TXT_S1_Fc.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S1_Fc.Location = New System.Drawing.Point(211, 9)
        Me.TXT_S1_Fc.Name = "TXT_S1_Fc"
        Me.TXT_S1_Fc.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S1_Fc.TabIndex = 72
        '
        'LAB_Fc1
        '
        Me.LAB_Fc1.Location = New System.Drawing.Point(281, 10)
        Me.LAB_Fc1.Name = "LAB_Fc1"
        Me.LAB_Fc1.Size = New System.Drawing.Size(40, 18)
        Me.LAB_Fc1.TabIndex = 71
        Me.LAB_Fc1.Text = "ksi"
        '
        'CBX_S1_CONC
        '
        Me.CBX_S1_CONC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S1_CONC.FormattingEnabled = True
        Me.CBX_S1_CONC.Location = New System.Drawing.Point(90, 10)
        Me.CBX_S1_CONC.Name = "CBX_S1_CONC"
        Me.CBX_S1_CONC.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S1_CONC.TabIndex = 73
        '
        'label444
        '
        Me.label444.Location = New System.Drawing.Point(183, 10)
        Me.label444.Name = "label444"
        Me.label444.Size = New System.Drawing.Size(24, 16)
        Me.label444.TabIndex = 70
        Me.label444.Text = "fc'"
        Me.label444.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.GroupBox10)
        Me.TabPage2.Controls.Add(Me.GroupBox11)
        Me.TabPage2.Controls.Add(Me.GroupBox14)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(336, 310)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Steel Reinforcement"
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Panel1)
        Me.GroupBox10.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox10.Location = New System.Drawing.Point(3, 206)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(330, 92)
        Me.GroupBox10.TabIndex = 115
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Transverse Reinforcement"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LAB_DX5)
        Me.Panel1.Controls.Add(Me.S1Dtran)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LAB_DX6)
        Me.Panel1.Controls.Add(Me.S1Stran)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(324, 73)
        Me.Panel1.TabIndex = 105
        '
        'LAB_DX5
        '
        Me.LAB_DX5.Location = New System.Drawing.Point(225, 13)
        Me.LAB_DX5.Name = "LAB_DX5"
        Me.LAB_DX5.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX5.TabIndex = 107
        Me.LAB_DX5.Text = "in"
        '
        'S1Dtran
        '
        Me.S1Dtran.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S1Dtran.Location = New System.Drawing.Point(177, 39)
        Me.S1Dtran.Name = "S1Dtran"
        Me.S1Dtran.Size = New System.Drawing.Size(48, 20)
        Me.S1Dtran.TabIndex = 105
        Me.S1Dtran.Text = "0"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 17)
        Me.Label1.TabIndex = 104
        Me.Label1.Text = "Bar Diameter"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX6
        '
        Me.LAB_DX6.Location = New System.Drawing.Point(225, 41)
        Me.LAB_DX6.Name = "LAB_DX6"
        Me.LAB_DX6.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX6.TabIndex = 106
        Me.LAB_DX6.Text = "in"
        '
        'S1Stran
        '
        Me.S1Stran.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S1Stran.Location = New System.Drawing.Point(177, 11)
        Me.S1Stran.Name = "S1Stran"
        Me.S1Stran.Size = New System.Drawing.Size(48, 20)
        Me.S1Stran.TabIndex = 102
        Me.S1Stran.Text = "0"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(5, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(170, 18)
        Me.Label6.TabIndex = 101
        Me.Label6.Text = "S (Distance between spirals)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Panel7)
        Me.GroupBox11.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox11.Location = New System.Drawing.Point(3, 64)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(330, 142)
        Me.GroupBox11.TabIndex = 114
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "Longitudinal Reinforcement"
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.CBX_S1_Nbundle)
        Me.Panel7.Controls.Add(Me.S1Dlong)
        Me.Panel7.Controls.Add(Me.Label25)
        Me.Panel7.Controls.Add(Me.LAB_DX4)
        Me.Panel7.Controls.Add(Me.S1Nlong)
        Me.Panel7.Controls.Add(Me.Label21)
        Me.Panel7.Controls.Add(Me.Label32)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(3, 16)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(324, 123)
        Me.Panel7.TabIndex = 105
        '
        'CBX_S1_Nbundle
        '
        Me.CBX_S1_Nbundle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S1_Nbundle.FormattingEnabled = True
        Me.CBX_S1_Nbundle.Items.AddRange(New Object() {"1", "2", "3"})
        Me.CBX_S1_Nbundle.Location = New System.Drawing.Point(222, 7)
        Me.CBX_S1_Nbundle.Name = "CBX_S1_Nbundle"
        Me.CBX_S1_Nbundle.Size = New System.Drawing.Size(51, 21)
        Me.CBX_S1_Nbundle.TabIndex = 107
        '
        'S1Dlong
        '
        Me.S1Dlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S1Dlong.Location = New System.Drawing.Point(224, 61)
        Me.S1Dlong.Name = "S1Dlong"
        Me.S1Dlong.Size = New System.Drawing.Size(48, 20)
        Me.S1Dlong.TabIndex = 105
        Me.S1Dlong.Text = "0"
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(17, 62)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(80, 17)
        Me.Label25.TabIndex = 104
        Me.Label25.Text = "Bar Diameter"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX4
        '
        Me.LAB_DX4.Location = New System.Drawing.Point(272, 63)
        Me.LAB_DX4.Name = "LAB_DX4"
        Me.LAB_DX4.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX4.TabIndex = 106
        Me.LAB_DX4.Text = "in"
        '
        'S1Nlong
        '
        Me.S1Nlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S1Nlong.Location = New System.Drawing.Point(224, 34)
        Me.S1Nlong.Name = "S1Nlong"
        Me.S1Nlong.Size = New System.Drawing.Size(48, 20)
        Me.S1Nlong.TabIndex = 102
        Me.S1Nlong.Text = "0"
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(9, 34)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(206, 19)
        Me.Label21.TabIndex = 101
        Me.Label21.Text = "Number of bars/bundles in section"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label32
        '
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(8, 7)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(139, 21)
        Me.Label32.TabIndex = 98
        Me.Label32.Text = "Single Bars Per Bundle"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.Panel8)
        Me.GroupBox14.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox14.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(330, 61)
        Me.GroupBox14.TabIndex = 113
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "Material Properties"
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Label34)
        Me.Panel8.Controls.Add(Me.TXT_S1_Fy)
        Me.Panel8.Controls.Add(Me.LAB_Fc3)
        Me.Panel8.Controls.Add(Me.CBX_S1_RBSTEEL)
        Me.Panel8.Controls.Add(Me.Label36)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(3, 16)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(324, 42)
        Me.Panel8.TabIndex = 105
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(11, 12)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(90, 19)
        Me.Label34.TabIndex = 79
        Me.Label34.Text = "Rebar Steel mat."
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S1_Fy
        '
        Me.TXT_S1_Fy.Enabled = False
        Me.TXT_S1_Fy.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S1_Fy.Location = New System.Drawing.Point(222, 11)
        Me.TXT_S1_Fy.Name = "TXT_S1_Fy"
        Me.TXT_S1_Fy.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S1_Fy.TabIndex = 77
        '
        'LAB_Fc3
        '
        Me.LAB_Fc3.Location = New System.Drawing.Point(292, 14)
        Me.LAB_Fc3.Name = "LAB_Fc3"
        Me.LAB_Fc3.Size = New System.Drawing.Size(24, 16)
        Me.LAB_Fc3.TabIndex = 76
        Me.LAB_Fc3.Text = "ksi"
        '
        'CBX_S1_RBSTEEL
        '
        Me.CBX_S1_RBSTEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S1_RBSTEEL.FormattingEnabled = True
        Me.CBX_S1_RBSTEEL.Location = New System.Drawing.Point(101, 12)
        Me.CBX_S1_RBSTEEL.Name = "CBX_S1_RBSTEEL"
        Me.CBX_S1_RBSTEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S1_RBSTEEL.TabIndex = 78
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(194, 11)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(24, 16)
        Me.Label36.TabIndex = 75
        Me.Label36.Text = "fy"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TAB_ConRec
        '
        Me.TAB_ConRec.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_ConRec.Controls.Add(Me.TabControl3)
        Me.TAB_ConRec.Location = New System.Drawing.Point(4, 22)
        Me.TAB_ConRec.Name = "TAB_ConRec"
        Me.TAB_ConRec.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_ConRec.Size = New System.Drawing.Size(350, 342)
        Me.TAB_ConRec.TabIndex = 1
        Me.TAB_ConRec.Text = "Concrete Rectangular"
        '
        'TabControl3
        '
        Me.TabControl3.Controls.Add(Me.TabPage3)
        Me.TabControl3.Controls.Add(Me.TabPage4)
        Me.TabControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl3.Location = New System.Drawing.Point(3, 3)
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        Me.TabControl3.Size = New System.Drawing.Size(344, 336)
        Me.TabControl3.TabIndex = 1
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.GroupBox7)
        Me.TabPage3.Controls.Add(Me.GroupBox8)
        Me.TabPage3.Controls.Add(Me.GroupBox15)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(336, 310)
        Me.TabPage3.TabIndex = 0
        Me.TabPage3.Text = "Concrete Section"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.PNL_S2EX)
        Me.GroupBox7.Controls.Add(Me.S2externalcasing)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox7.Location = New System.Drawing.Point(3, 197)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(330, 114)
        Me.GroupBox7.TabIndex = 112
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "External Casing"
        '
        'PNL_S2EX
        '
        Me.PNL_S2EX.Controls.Add(Me.TXT_S2_Fyex)
        Me.PNL_S2EX.Controls.Add(Me.Label27)
        Me.PNL_S2EX.Controls.Add(Me.CBX_S2_EXSTEEL)
        Me.PNL_S2EX.Controls.Add(Me.Label28)
        Me.PNL_S2EX.Controls.Add(Me.S2_tfex)
        Me.PNL_S2EX.Controls.Add(Me.Label29)
        Me.PNL_S2EX.Controls.Add(Me.Label30)
        Me.PNL_S2EX.Controls.Add(Me.Label31)
        Me.PNL_S2EX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S2EX.Location = New System.Drawing.Point(3, 50)
        Me.PNL_S2EX.Name = "PNL_S2EX"
        Me.PNL_S2EX.Size = New System.Drawing.Size(324, 61)
        Me.PNL_S2EX.TabIndex = 105
        '
        'TXT_S2_Fyex
        '
        Me.TXT_S2_Fyex.Enabled = False
        Me.TXT_S2_Fyex.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S2_Fyex.Location = New System.Drawing.Point(225, 7)
        Me.TXT_S2_Fyex.Name = "TXT_S2_Fyex"
        Me.TXT_S2_Fyex.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S2_Fyex.TabIndex = 113
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(292, 8)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(29, 18)
        Me.Label27.TabIndex = 112
        Me.Label27.Text = "ksi"
        '
        'CBX_S2_EXSTEEL
        '
        Me.CBX_S2_EXSTEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S2_EXSTEEL.FormattingEnabled = True
        Me.CBX_S2_EXSTEEL.Location = New System.Drawing.Point(102, 8)
        Me.CBX_S2_EXSTEEL.Name = "CBX_S2_EXSTEEL"
        Me.CBX_S2_EXSTEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S2_EXSTEEL.TabIndex = 114
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(197, 7)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(24, 16)
        Me.Label28.TabIndex = 111
        Me.Label28.Text = "fy"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S2_tfex
        '
        Me.S2_tfex.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_tfex.Location = New System.Drawing.Point(34, 36)
        Me.S2_tfex.Name = "S2_tfex"
        Me.S2_tfex.Size = New System.Drawing.Size(48, 20)
        Me.S2_tfex.TabIndex = 105
        Me.S2_tfex.Text = "0"
        '
        'Label29
        '
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(3, 37)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(24, 16)
        Me.Label29.TabIndex = 104
        Me.Label29.Text = "tf"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(7, 5)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(93, 26)
        Me.Label30.TabIndex = 110
        Me.Label30.Text = "Casing Steel mat."
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(81, 39)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(24, 16)
        Me.Label31.TabIndex = 106
        Me.Label31.Text = "in"
        '
        'S2externalcasing
        '
        Me.S2externalcasing.AutoSize = True
        Me.S2externalcasing.Location = New System.Drawing.Point(6, 21)
        Me.S2externalcasing.Name = "S2externalcasing"
        Me.S2externalcasing.Size = New System.Drawing.Size(99, 17)
        Me.S2externalcasing.TabIndex = 105
        Me.S2externalcasing.Text = "External Casing"
        Me.S2externalcasing.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Panel10)
        Me.GroupBox8.Controls.Add(Me.Panel11)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox8.Location = New System.Drawing.Point(3, 62)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(330, 135)
        Me.GroupBox8.TabIndex = 111
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Dimensions"
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.Label33)
        Me.Panel10.Controls.Add(Me.TextBox2)
        Me.Panel10.Controls.Add(Me.Label37)
        Me.Panel10.Controls.Add(Me.Label38)
        Me.Panel10.Controls.Add(Me.Label39)
        Me.Panel10.Controls.Add(Me.TextBox3)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(163, 16)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(164, 116)
        Me.Panel10.TabIndex = 106
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(104, 34)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(32, 16)
        Me.Label33.TabIndex = 121
        Me.Label33.Text = "in^4"
        Me.Label33.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.Enabled = False
        Me.TextBox2.Location = New System.Drawing.Point(56, 34)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(48, 20)
        Me.TextBox2.TabIndex = 120
        Me.TextBox2.Text = "0"
        Me.TextBox2.Visible = False
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(32, 34)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(24, 16)
        Me.Label37.TabIndex = 119
        Me.Label37.Text = "Ixx"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label37.Visible = False
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(105, 11)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(32, 16)
        Me.Label38.TabIndex = 118
        Me.Label38.Text = "in^2"
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(41, 11)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(16, 16)
        Me.Label39.TabIndex = 116
        Me.Label39.Text = "A"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox3
        '
        Me.TextBox3.Enabled = False
        Me.TextBox3.Location = New System.Drawing.Point(57, 11)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(48, 20)
        Me.TextBox3.TabIndex = 117
        Me.TextBox3.Text = "0"
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.S2_W)
        Me.Panel11.Controls.Add(Me.Label54)
        Me.Panel11.Controls.Add(Me.Label55)
        Me.Panel11.Controls.Add(Me.S2_hcW)
        Me.Panel11.Controls.Add(Me.Label48)
        Me.Panel11.Controls.Add(Me.Label49)
        Me.Panel11.Controls.Add(Me.S2_hcH)
        Me.Panel11.Controls.Add(Me.Label40)
        Me.Panel11.Controls.Add(Me.Label42)
        Me.Panel11.Controls.Add(Me.S2_H)
        Me.Panel11.Controls.Add(Me.Label43)
        Me.Panel11.Controls.Add(Me.Label44)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel11.Location = New System.Drawing.Point(3, 16)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(160, 116)
        Me.Panel11.TabIndex = 105
        '
        'S2_W
        '
        Me.S2_W.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_W.Location = New System.Drawing.Point(53, 32)
        Me.S2_W.Name = "S2_W"
        Me.S2_W.Size = New System.Drawing.Size(48, 20)
        Me.S2_W.TabIndex = 108
        Me.S2_W.Text = "0"
        '
        'Label54
        '
        Me.Label54.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.Location = New System.Drawing.Point(28, 33)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(24, 16)
        Me.Label54.TabIndex = 107
        Me.Label54.Text = "W"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label55
        '
        Me.Label55.Location = New System.Drawing.Point(101, 34)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(24, 16)
        Me.Label55.TabIndex = 109
        Me.Label55.Text = "in"
        '
        'S2_hcW
        '
        Me.S2_hcW.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_hcW.Location = New System.Drawing.Point(53, 84)
        Me.S2_hcW.Name = "S2_hcW"
        Me.S2_hcW.Size = New System.Drawing.Size(48, 20)
        Me.S2_hcW.TabIndex = 105
        Me.S2_hcW.Text = "0"
        '
        'Label48
        '
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(8, 85)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(44, 17)
        Me.Label48.TabIndex = 104
        Me.Label48.Text = "hcW"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label49
        '
        Me.Label49.Location = New System.Drawing.Point(101, 86)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(24, 16)
        Me.Label49.TabIndex = 106
        Me.Label49.Text = "in"
        '
        'S2_hcH
        '
        Me.S2_hcH.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_hcH.Location = New System.Drawing.Point(53, 57)
        Me.S2_hcH.Name = "S2_hcH"
        Me.S2_hcH.Size = New System.Drawing.Size(48, 20)
        Me.S2_hcH.TabIndex = 102
        Me.S2_hcH.Text = "0"
        '
        'Label40
        '
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(8, 58)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(44, 19)
        Me.Label40.TabIndex = 101
        Me.Label40.Text = "hcH"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(101, 59)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(24, 16)
        Me.Label42.TabIndex = 103
        Me.Label42.Text = "in"
        '
        'S2_H
        '
        Me.S2_H.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_H.Location = New System.Drawing.Point(53, 7)
        Me.S2_H.Name = "S2_H"
        Me.S2_H.Size = New System.Drawing.Size(48, 20)
        Me.S2_H.TabIndex = 99
        Me.S2_H.Text = "0"
        '
        'Label43
        '
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(25, 8)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(24, 16)
        Me.Label43.TabIndex = 98
        Me.Label43.Text = "H"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label44
        '
        Me.Label44.Location = New System.Drawing.Point(101, 9)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(24, 16)
        Me.Label44.TabIndex = 100
        Me.Label44.Text = "in"
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.Panel12)
        Me.GroupBox15.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox15.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(330, 59)
        Me.GroupBox15.TabIndex = 108
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Material Properties"
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.Label45)
        Me.Panel12.Controls.Add(Me.TXT_S2_Fc)
        Me.Panel12.Controls.Add(Me.Label46)
        Me.Panel12.Controls.Add(Me.CBX_S2_CONC)
        Me.Panel12.Controls.Add(Me.Label47)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(3, 16)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(324, 40)
        Me.Panel12.TabIndex = 105
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(7, 10)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(81, 16)
        Me.Label45.TabIndex = 74
        Me.Label45.Text = "Concrete mat."
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S2_Fc
        '
        Me.TXT_S2_Fc.Enabled = False
        Me.TXT_S2_Fc.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S2_Fc.Location = New System.Drawing.Point(211, 9)
        Me.TXT_S2_Fc.Name = "TXT_S2_Fc"
        Me.TXT_S2_Fc.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S2_Fc.TabIndex = 72
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(281, 10)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(43, 18)
        Me.Label46.TabIndex = 71
        Me.Label46.Text = "ksi"
        '
        'CBX_S2_CONC
        '
        Me.CBX_S2_CONC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S2_CONC.FormattingEnabled = True
        Me.CBX_S2_CONC.Location = New System.Drawing.Point(90, 10)
        Me.CBX_S2_CONC.Name = "CBX_S2_CONC"
        Me.CBX_S2_CONC.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S2_CONC.TabIndex = 73
        '
        'Label47
        '
        Me.Label47.Location = New System.Drawing.Point(183, 10)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(24, 16)
        Me.Label47.TabIndex = 70
        Me.Label47.Text = "fc'"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage4.Controls.Add(Me.GroupBox16)
        Me.TabPage4.Controls.Add(Me.GroupBox18)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(336, 310)
        Me.TabPage4.TabIndex = 1
        Me.TabPage4.Text = "Steel Reinforcement"
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.Panel47)
        Me.GroupBox16.Controls.Add(Me.Panel45)
        Me.GroupBox16.Controls.Add(Me.Panel40)
        Me.GroupBox16.Controls.Add(Me.Panel20)
        Me.GroupBox16.Controls.Add(Me.GroupBox17)
        Me.GroupBox16.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox16.Location = New System.Drawing.Point(3, 52)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(330, 255)
        Me.GroupBox16.TabIndex = 114
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "Reinforcement"
        '
        'Panel47
        '
        Me.Panel47.Controls.Add(Me.S2_Dright)
        Me.Panel47.Controls.Add(Me.TextBox22)
        Me.Panel47.Controls.Add(Me.Panel48)
        Me.Panel47.Controls.Add(Me.TextBox23)
        Me.Panel47.Controls.Add(Me.Label267)
        Me.Panel47.Controls.Add(Me.TextBox24)
        Me.Panel47.Controls.Add(Me.Label268)
        Me.Panel47.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel47.Location = New System.Drawing.Point(3, 145)
        Me.Panel47.Name = "Panel47"
        Me.Panel47.Size = New System.Drawing.Size(324, 44)
        Me.Panel47.TabIndex = 175
        '
        'S2_Dright
        '
        Me.S2_Dright.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Dright.Location = New System.Drawing.Point(174, 12)
        Me.S2_Dright.Name = "S2_Dright"
        Me.S2_Dright.Size = New System.Drawing.Size(48, 20)
        Me.S2_Dright.TabIndex = 172
        Me.S2_Dright.Text = "0"
        '
        'TextBox22
        '
        Me.TextBox22.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox22.Location = New System.Drawing.Point(174, 12)
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Size = New System.Drawing.Size(48, 20)
        Me.TextBox22.TabIndex = 173
        Me.TextBox22.Text = "0"
        '
        'Panel48
        '
        Me.Panel48.Controls.Add(Me.S2_NRight)
        Me.Panel48.Controls.Add(Me.Label266)
        Me.Panel48.Location = New System.Drawing.Point(228, 6)
        Me.Panel48.Name = "Panel48"
        Me.Panel48.Size = New System.Drawing.Size(89, 33)
        Me.Panel48.TabIndex = 163
        '
        'S2_NRight
        '
        Me.S2_NRight.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_NRight.Location = New System.Drawing.Point(34, 6)
        Me.S2_NRight.Name = "S2_NRight"
        Me.S2_NRight.Size = New System.Drawing.Size(48, 20)
        Me.S2_NRight.TabIndex = 133
        Me.S2_NRight.Text = "0"
        '
        'Label266
        '
        Me.Label266.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label266.Location = New System.Drawing.Point(8, 8)
        Me.Label266.Name = "Label266"
        Me.Label266.Size = New System.Drawing.Size(24, 16)
        Me.Label266.TabIndex = 142
        Me.Label266.Text = "N"
        Me.Label266.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox23
        '
        Me.TextBox23.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox23.Location = New System.Drawing.Point(174, 12)
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.Size = New System.Drawing.Size(48, 20)
        Me.TextBox23.TabIndex = 174
        Me.TextBox23.Text = "0"
        '
        'Label267
        '
        Me.Label267.Location = New System.Drawing.Point(4, 12)
        Me.Label267.Name = "Label267"
        Me.Label267.Size = New System.Drawing.Size(86, 20)
        Me.Label267.TabIndex = 132
        Me.Label267.Text = "Right Rebars "
        Me.Label267.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox24
        '
        Me.TextBox24.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox24.Location = New System.Drawing.Point(174, 12)
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.Size = New System.Drawing.Size(48, 20)
        Me.TextBox24.TabIndex = 175
        Me.TextBox24.Text = "0"
        '
        'Label268
        '
        Me.Label268.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label268.Location = New System.Drawing.Point(83, 12)
        Me.Label268.Name = "Label268"
        Me.Label268.Size = New System.Drawing.Size(54, 18)
        Me.Label268.TabIndex = 134
        Me.Label268.Text = "Bars #"
        Me.Label268.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel45
        '
        Me.Panel45.Controls.Add(Me.S2_Dleft)
        Me.Panel45.Controls.Add(Me.TextBox18)
        Me.Panel45.Controls.Add(Me.Panel46)
        Me.Panel45.Controls.Add(Me.TextBox19)
        Me.Panel45.Controls.Add(Me.Label264)
        Me.Panel45.Controls.Add(Me.TextBox20)
        Me.Panel45.Controls.Add(Me.Label265)
        Me.Panel45.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel45.Location = New System.Drawing.Point(3, 102)
        Me.Panel45.Name = "Panel45"
        Me.Panel45.Size = New System.Drawing.Size(324, 43)
        Me.Panel45.TabIndex = 174
        '
        'S2_Dleft
        '
        Me.S2_Dleft.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Dleft.Location = New System.Drawing.Point(174, 12)
        Me.S2_Dleft.Name = "S2_Dleft"
        Me.S2_Dleft.Size = New System.Drawing.Size(48, 20)
        Me.S2_Dleft.TabIndex = 168
        Me.S2_Dleft.Text = "0"
        '
        'TextBox18
        '
        Me.TextBox18.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox18.Location = New System.Drawing.Point(174, 12)
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Size = New System.Drawing.Size(48, 20)
        Me.TextBox18.TabIndex = 169
        Me.TextBox18.Text = "0"
        '
        'Panel46
        '
        Me.Panel46.Controls.Add(Me.S2_Nleft)
        Me.Panel46.Controls.Add(Me.Label63)
        Me.Panel46.Location = New System.Drawing.Point(228, 6)
        Me.Panel46.Name = "Panel46"
        Me.Panel46.Size = New System.Drawing.Size(89, 33)
        Me.Panel46.TabIndex = 163
        '
        'S2_Nleft
        '
        Me.S2_Nleft.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Nleft.Location = New System.Drawing.Point(34, 6)
        Me.S2_Nleft.Name = "S2_Nleft"
        Me.S2_Nleft.Size = New System.Drawing.Size(48, 20)
        Me.S2_Nleft.TabIndex = 133
        Me.S2_Nleft.Text = "0"
        '
        'Label63
        '
        Me.Label63.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label63.Location = New System.Drawing.Point(8, 8)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(24, 16)
        Me.Label63.TabIndex = 142
        Me.Label63.Text = "N"
        Me.Label63.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox19
        '
        Me.TextBox19.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox19.Location = New System.Drawing.Point(174, 12)
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Size = New System.Drawing.Size(48, 20)
        Me.TextBox19.TabIndex = 170
        Me.TextBox19.Text = "0"
        '
        'Label264
        '
        Me.Label264.Location = New System.Drawing.Point(4, 12)
        Me.Label264.Name = "Label264"
        Me.Label264.Size = New System.Drawing.Size(86, 20)
        Me.Label264.TabIndex = 132
        Me.Label264.Text = "Left Rebars "
        Me.Label264.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox20
        '
        Me.TextBox20.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox20.Location = New System.Drawing.Point(174, 12)
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Size = New System.Drawing.Size(48, 20)
        Me.TextBox20.TabIndex = 171
        Me.TextBox20.Text = "0"
        '
        'Label265
        '
        Me.Label265.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label265.Location = New System.Drawing.Point(83, 12)
        Me.Label265.Name = "Label265"
        Me.Label265.Size = New System.Drawing.Size(54, 18)
        Me.Label265.TabIndex = 134
        Me.Label265.Text = "Bars #"
        Me.Label265.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel40
        '
        Me.Panel40.Controls.Add(Me.S2_Dtop)
        Me.Panel40.Controls.Add(Me.TextBox11)
        Me.Panel40.Controls.Add(Me.Panel44)
        Me.Panel40.Controls.Add(Me.TextBox15)
        Me.Panel40.Controls.Add(Me.Label53)
        Me.Panel40.Controls.Add(Me.TextBox16)
        Me.Panel40.Controls.Add(Me.Label61)
        Me.Panel40.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel40.Location = New System.Drawing.Point(3, 59)
        Me.Panel40.Name = "Panel40"
        Me.Panel40.Size = New System.Drawing.Size(324, 43)
        Me.Panel40.TabIndex = 173
        '
        'S2_Dtop
        '
        Me.S2_Dtop.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Dtop.Location = New System.Drawing.Point(174, 12)
        Me.S2_Dtop.Name = "S2_Dtop"
        Me.S2_Dtop.Size = New System.Drawing.Size(48, 20)
        Me.S2_Dtop.TabIndex = 164
        Me.S2_Dtop.Text = "0"
        '
        'TextBox11
        '
        Me.TextBox11.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox11.Location = New System.Drawing.Point(174, 12)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(48, 20)
        Me.TextBox11.TabIndex = 165
        Me.TextBox11.Text = "0"
        '
        'Panel44
        '
        Me.Panel44.Controls.Add(Me.S2_NTot)
        Me.Panel44.Controls.Add(Me.Label56)
        Me.Panel44.Location = New System.Drawing.Point(228, 6)
        Me.Panel44.Name = "Panel44"
        Me.Panel44.Size = New System.Drawing.Size(89, 31)
        Me.Panel44.TabIndex = 163
        '
        'S2_NTot
        '
        Me.S2_NTot.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_NTot.Location = New System.Drawing.Point(34, 6)
        Me.S2_NTot.Name = "S2_NTot"
        Me.S2_NTot.Size = New System.Drawing.Size(48, 20)
        Me.S2_NTot.TabIndex = 133
        Me.S2_NTot.Text = "0"
        '
        'Label56
        '
        Me.Label56.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label56.Location = New System.Drawing.Point(8, 8)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(24, 16)
        Me.Label56.TabIndex = 142
        Me.Label56.Text = "N"
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox15
        '
        Me.TextBox15.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox15.Location = New System.Drawing.Point(174, 12)
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Size = New System.Drawing.Size(48, 20)
        Me.TextBox15.TabIndex = 166
        Me.TextBox15.Text = "0"
        '
        'Label53
        '
        Me.Label53.Location = New System.Drawing.Point(3, 12)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(86, 20)
        Me.Label53.TabIndex = 132
        Me.Label53.Text = "Bottom Rebars "
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox16
        '
        Me.TextBox16.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox16.Location = New System.Drawing.Point(174, 12)
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Size = New System.Drawing.Size(48, 20)
        Me.TextBox16.TabIndex = 167
        Me.TextBox16.Text = "0"
        '
        'Label61
        '
        Me.Label61.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label61.Location = New System.Drawing.Point(83, 12)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(54, 18)
        Me.Label61.TabIndex = 134
        Me.Label61.Text = "Bars #"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel20
        '
        Me.Panel20.Controls.Add(Me.S2_Dbot)
        Me.Panel20.Controls.Add(Me.TextBox4)
        Me.Panel20.Controls.Add(Me.Panel39)
        Me.Panel20.Controls.Add(Me.TextBox5)
        Me.Panel20.Controls.Add(Me.TextBox6)
        Me.Panel20.Controls.Add(Me.Label60)
        Me.Panel20.Controls.Add(Me.Label263)
        Me.Panel20.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel20.Location = New System.Drawing.Point(3, 16)
        Me.Panel20.Name = "Panel20"
        Me.Panel20.Size = New System.Drawing.Size(324, 43)
        Me.Panel20.TabIndex = 172
        '
        'S2_Dbot
        '
        Me.S2_Dbot.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Dbot.Location = New System.Drawing.Point(174, 12)
        Me.S2_Dbot.Name = "S2_Dbot"
        Me.S2_Dbot.Size = New System.Drawing.Size(48, 20)
        Me.S2_Dbot.TabIndex = 143
        Me.S2_Dbot.Text = "0"
        '
        'TextBox4
        '
        Me.TextBox4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox4.Location = New System.Drawing.Point(174, 12)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(48, 20)
        Me.TextBox4.TabIndex = 144
        Me.TextBox4.Text = "0"
        '
        'Panel39
        '
        Me.Panel39.Controls.Add(Me.S2_Nbot)
        Me.Panel39.Controls.Add(Me.Label52)
        Me.Panel39.Location = New System.Drawing.Point(228, 6)
        Me.Panel39.Name = "Panel39"
        Me.Panel39.Size = New System.Drawing.Size(89, 30)
        Me.Panel39.TabIndex = 163
        '
        'S2_Nbot
        '
        Me.S2_Nbot.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Nbot.Location = New System.Drawing.Point(34, 6)
        Me.S2_Nbot.Name = "S2_Nbot"
        Me.S2_Nbot.Size = New System.Drawing.Size(48, 20)
        Me.S2_Nbot.TabIndex = 133
        Me.S2_Nbot.Text = "0"
        '
        'Label52
        '
        Me.Label52.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.Location = New System.Drawing.Point(8, 8)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(24, 16)
        Me.Label52.TabIndex = 142
        Me.Label52.Text = "N"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox5
        '
        Me.TextBox5.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox5.Location = New System.Drawing.Point(174, 12)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(48, 20)
        Me.TextBox5.TabIndex = 145
        Me.TextBox5.Text = "0"
        '
        'TextBox6
        '
        Me.TextBox6.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox6.Location = New System.Drawing.Point(174, 12)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(48, 20)
        Me.TextBox6.TabIndex = 146
        Me.TextBox6.Text = "0"
        '
        'Label60
        '
        Me.Label60.Location = New System.Drawing.Point(5, 12)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(86, 20)
        Me.Label60.TabIndex = 132
        Me.Label60.Text = "Top Rebars "
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label263
        '
        Me.Label263.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label263.Location = New System.Drawing.Point(83, 12)
        Me.Label263.Name = "Label263"
        Me.Label263.Size = New System.Drawing.Size(54, 18)
        Me.Label263.TabIndex = 134
        Me.Label263.Text = "Bars #"
        Me.Label263.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.S2_Dtrans)
        Me.GroupBox17.Controls.Add(Me.Label269)
        Me.GroupBox17.Controls.Add(Me.S2_Strans)
        Me.GroupBox17.Controls.Add(Me.Label270)
        Me.GroupBox17.Controls.Add(Me.Label50)
        Me.GroupBox17.Controls.Add(Me.Label51)
        Me.GroupBox17.Controls.Add(Me.S2_Nstirrups)
        Me.GroupBox17.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox17.Location = New System.Drawing.Point(3, 195)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(324, 57)
        Me.GroupBox17.TabIndex = 170
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Shear Reinforcement"
        '
        'S2_Dtrans
        '
        Me.S2_Dtrans.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Dtrans.Location = New System.Drawing.Point(66, 14)
        Me.S2_Dtrans.Name = "S2_Dtrans"
        Me.S2_Dtrans.Size = New System.Drawing.Size(48, 20)
        Me.S2_Dtrans.TabIndex = 176
        Me.S2_Dtrans.Text = "0"
        '
        'Label269
        '
        Me.Label269.Location = New System.Drawing.Point(219, 38)
        Me.Label269.Name = "Label269"
        Me.Label269.Size = New System.Drawing.Size(24, 16)
        Me.Label269.TabIndex = 173
        Me.Label269.Text = "in"
        '
        'S2_Strans
        '
        Me.S2_Strans.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Strans.Location = New System.Drawing.Point(171, 35)
        Me.S2_Strans.Name = "S2_Strans"
        Me.S2_Strans.Size = New System.Drawing.Size(48, 20)
        Me.S2_Strans.TabIndex = 172
        Me.S2_Strans.Text = "0"
        '
        'Label270
        '
        Me.Label270.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label270.Location = New System.Drawing.Point(20, 37)
        Me.Label270.Name = "Label270"
        Me.Label270.Size = New System.Drawing.Size(129, 18)
        Me.Label270.TabIndex = 171
        Me.Label270.Text = "S (Stirrups Distance)"
        Me.Label270.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label50
        '
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(6, 15)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(54, 18)
        Me.Label50.TabIndex = 170
        Me.Label50.Text = "Bars #"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label51
        '
        Me.Label51.Location = New System.Drawing.Point(139, 12)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(111, 22)
        Me.Label51.TabIndex = 169
        Me.Label51.Text = "Number of stirrup legs"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S2_Nstirrups
        '
        Me.S2_Nstirrups.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S2_Nstirrups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.S2_Nstirrups.Items.AddRange(New Object() {"2", "4"})
        Me.S2_Nstirrups.Location = New System.Drawing.Point(255, 13)
        Me.S2_Nstirrups.Name = "S2_Nstirrups"
        Me.S2_Nstirrups.Size = New System.Drawing.Size(57, 21)
        Me.S2_Nstirrups.TabIndex = 168
        '
        'GroupBox18
        '
        Me.GroupBox18.Controls.Add(Me.Panel15)
        Me.GroupBox18.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox18.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Size = New System.Drawing.Size(330, 49)
        Me.GroupBox18.TabIndex = 113
        Me.GroupBox18.TabStop = False
        Me.GroupBox18.Text = "Material Properties"
        '
        'Panel15
        '
        Me.Panel15.Controls.Add(Me.Label57)
        Me.Panel15.Controls.Add(Me.TXT_S2_Fy)
        Me.Panel15.Controls.Add(Me.Label58)
        Me.Panel15.Controls.Add(Me.CBX_S2_RBSTEEL)
        Me.Panel15.Controls.Add(Me.Label59)
        Me.Panel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel15.Location = New System.Drawing.Point(3, 16)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(324, 30)
        Me.Panel15.TabIndex = 105
        '
        'Label57
        '
        Me.Label57.Location = New System.Drawing.Point(3, 8)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(88, 17)
        Me.Label57.TabIndex = 79
        Me.Label57.Text = "Rebar Steel mat."
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S2_Fy
        '
        Me.TXT_S2_Fy.Enabled = False
        Me.TXT_S2_Fy.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S2_Fy.Location = New System.Drawing.Point(212, 5)
        Me.TXT_S2_Fy.Name = "TXT_S2_Fy"
        Me.TXT_S2_Fy.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S2_Fy.TabIndex = 77
        '
        'Label58
        '
        Me.Label58.Location = New System.Drawing.Point(282, 8)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(24, 16)
        Me.Label58.TabIndex = 76
        Me.Label58.Text = "ksi"
        '
        'CBX_S2_RBSTEEL
        '
        Me.CBX_S2_RBSTEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S2_RBSTEEL.FormattingEnabled = True
        Me.CBX_S2_RBSTEEL.Location = New System.Drawing.Point(91, 6)
        Me.CBX_S2_RBSTEEL.Name = "CBX_S2_RBSTEEL"
        Me.CBX_S2_RBSTEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S2_RBSTEEL.TabIndex = 78
        '
        'Label59
        '
        Me.Label59.Location = New System.Drawing.Point(184, 5)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(24, 16)
        Me.Label59.TabIndex = 75
        Me.Label59.Text = "fy"
        Me.Label59.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TAB_ConOct
        '
        Me.TAB_ConOct.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_ConOct.Controls.Add(Me.TabControl8)
        Me.TAB_ConOct.Location = New System.Drawing.Point(4, 22)
        Me.TAB_ConOct.Name = "TAB_ConOct"
        Me.TAB_ConOct.Size = New System.Drawing.Size(350, 342)
        Me.TAB_ConOct.TabIndex = 2
        Me.TAB_ConOct.Text = "Concrete Octagon"
        '
        'TabControl8
        '
        Me.TabControl8.Controls.Add(Me.TabPage22)
        Me.TabControl8.Controls.Add(Me.TabPage23)
        Me.TabControl8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl8.Location = New System.Drawing.Point(0, 0)
        Me.TabControl8.Name = "TabControl8"
        Me.TabControl8.SelectedIndex = 0
        Me.TabControl8.Size = New System.Drawing.Size(350, 342)
        Me.TabControl8.TabIndex = 1
        '
        'TabPage22
        '
        Me.TabPage22.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage22.Controls.Add(Me.GroupBox48)
        Me.TabPage22.Controls.Add(Me.GroupBox49)
        Me.TabPage22.Controls.Add(Me.GroupBox50)
        Me.TabPage22.Location = New System.Drawing.Point(4, 22)
        Me.TabPage22.Name = "TabPage22"
        Me.TabPage22.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage22.Size = New System.Drawing.Size(342, 316)
        Me.TabPage22.TabIndex = 0
        Me.TabPage22.Text = "Concrete Section"
        '
        'GroupBox48
        '
        Me.GroupBox48.Controls.Add(Me.PNL_S3EX)
        Me.GroupBox48.Controls.Add(Me.S3externalcasing)
        Me.GroupBox48.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox48.Location = New System.Drawing.Point(3, 145)
        Me.GroupBox48.Name = "GroupBox48"
        Me.GroupBox48.Size = New System.Drawing.Size(336, 114)
        Me.GroupBox48.TabIndex = 112
        Me.GroupBox48.TabStop = False
        Me.GroupBox48.Text = "External Casing"
        '
        'PNL_S3EX
        '
        Me.PNL_S3EX.Controls.Add(Me.TXT_S3_Fyex)
        Me.PNL_S3EX.Controls.Add(Me.Label137)
        Me.PNL_S3EX.Controls.Add(Me.CBX_S3_EXSTEEL)
        Me.PNL_S3EX.Controls.Add(Me.Label181)
        Me.PNL_S3EX.Controls.Add(Me.S3_tfex)
        Me.PNL_S3EX.Controls.Add(Me.Label182)
        Me.PNL_S3EX.Controls.Add(Me.Label183)
        Me.PNL_S3EX.Controls.Add(Me.Label184)
        Me.PNL_S3EX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S3EX.Location = New System.Drawing.Point(3, 44)
        Me.PNL_S3EX.Name = "PNL_S3EX"
        Me.PNL_S3EX.Size = New System.Drawing.Size(330, 67)
        Me.PNL_S3EX.TabIndex = 105
        Me.PNL_S3EX.Visible = False
        '
        'TXT_S3_Fyex
        '
        Me.TXT_S3_Fyex.Enabled = False
        Me.TXT_S3_Fyex.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S3_Fyex.Location = New System.Drawing.Point(219, 10)
        Me.TXT_S3_Fyex.Name = "TXT_S3_Fyex"
        Me.TXT_S3_Fyex.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S3_Fyex.TabIndex = 113
        '
        'Label137
        '
        Me.Label137.Location = New System.Drawing.Point(286, 10)
        Me.Label137.Name = "Label137"
        Me.Label137.Size = New System.Drawing.Size(35, 19)
        Me.Label137.TabIndex = 112
        Me.Label137.Text = "ksi"
        '
        'CBX_S3_EXSTEEL
        '
        Me.CBX_S3_EXSTEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S3_EXSTEEL.FormattingEnabled = True
        Me.CBX_S3_EXSTEEL.Location = New System.Drawing.Point(98, 10)
        Me.CBX_S3_EXSTEEL.Name = "CBX_S3_EXSTEEL"
        Me.CBX_S3_EXSTEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S3_EXSTEEL.TabIndex = 114
        '
        'Label181
        '
        Me.Label181.Location = New System.Drawing.Point(191, 10)
        Me.Label181.Name = "Label181"
        Me.Label181.Size = New System.Drawing.Size(24, 16)
        Me.Label181.TabIndex = 111
        Me.Label181.Text = "fy"
        Me.Label181.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S3_tfex
        '
        Me.S3_tfex.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S3_tfex.Location = New System.Drawing.Point(30, 38)
        Me.S3_tfex.Name = "S3_tfex"
        Me.S3_tfex.Size = New System.Drawing.Size(48, 20)
        Me.S3_tfex.TabIndex = 105
        Me.S3_tfex.Text = "0"
        '
        'Label182
        '
        Me.Label182.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label182.Location = New System.Drawing.Point(5, 39)
        Me.Label182.Name = "Label182"
        Me.Label182.Size = New System.Drawing.Size(24, 16)
        Me.Label182.TabIndex = 104
        Me.Label182.Text = "tf"
        Me.Label182.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label183
        '
        Me.Label183.Location = New System.Drawing.Point(3, 7)
        Me.Label183.Name = "Label183"
        Me.Label183.Size = New System.Drawing.Size(93, 26)
        Me.Label183.TabIndex = 110
        Me.Label183.Text = "Casing Steel mat."
        Me.Label183.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label184
        '
        Me.Label184.Location = New System.Drawing.Point(76, 39)
        Me.Label184.Name = "Label184"
        Me.Label184.Size = New System.Drawing.Size(24, 16)
        Me.Label184.TabIndex = 106
        Me.Label184.Text = "in"
        '
        'S3externalcasing
        '
        Me.S3externalcasing.AutoSize = True
        Me.S3externalcasing.Location = New System.Drawing.Point(11, 20)
        Me.S3externalcasing.Name = "S3externalcasing"
        Me.S3externalcasing.Size = New System.Drawing.Size(99, 17)
        Me.S3externalcasing.TabIndex = 105
        Me.S3externalcasing.Text = "External Casing"
        Me.S3externalcasing.UseVisualStyleBackColor = True
        '
        'GroupBox49
        '
        Me.GroupBox49.Controls.Add(Me.Panel21)
        Me.GroupBox49.Controls.Add(Me.Panel22)
        Me.GroupBox49.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox49.Location = New System.Drawing.Point(3, 62)
        Me.GroupBox49.Name = "GroupBox49"
        Me.GroupBox49.Size = New System.Drawing.Size(336, 83)
        Me.GroupBox49.TabIndex = 111
        Me.GroupBox49.TabStop = False
        Me.GroupBox49.Text = "Dimensions"
        '
        'Panel21
        '
        Me.Panel21.Controls.Add(Me.Label215)
        Me.Panel21.Controls.Add(Me.TextBox13)
        Me.Panel21.Controls.Add(Me.Label216)
        Me.Panel21.Controls.Add(Me.Label217)
        Me.Panel21.Controls.Add(Me.Label218)
        Me.Panel21.Controls.Add(Me.TextBox14)
        Me.Panel21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel21.Location = New System.Drawing.Point(163, 16)
        Me.Panel21.Name = "Panel21"
        Me.Panel21.Size = New System.Drawing.Size(170, 64)
        Me.Panel21.TabIndex = 106
        '
        'Label215
        '
        Me.Label215.Location = New System.Drawing.Point(104, 34)
        Me.Label215.Name = "Label215"
        Me.Label215.Size = New System.Drawing.Size(32, 16)
        Me.Label215.TabIndex = 121
        Me.Label215.Text = "in^4"
        Me.Label215.Visible = False
        '
        'TextBox13
        '
        Me.TextBox13.Location = New System.Drawing.Point(56, 34)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Size = New System.Drawing.Size(48, 20)
        Me.TextBox13.TabIndex = 120
        Me.TextBox13.Text = "0"
        Me.TextBox13.Visible = False
        '
        'Label216
        '
        Me.Label216.Location = New System.Drawing.Point(32, 34)
        Me.Label216.Name = "Label216"
        Me.Label216.Size = New System.Drawing.Size(24, 16)
        Me.Label216.TabIndex = 119
        Me.Label216.Text = "Ixx"
        Me.Label216.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label216.Visible = False
        '
        'Label217
        '
        Me.Label217.Location = New System.Drawing.Point(105, 11)
        Me.Label217.Name = "Label217"
        Me.Label217.Size = New System.Drawing.Size(32, 16)
        Me.Label217.TabIndex = 118
        Me.Label217.Text = "in^2"
        '
        'Label218
        '
        Me.Label218.Location = New System.Drawing.Point(41, 11)
        Me.Label218.Name = "Label218"
        Me.Label218.Size = New System.Drawing.Size(16, 16)
        Me.Label218.TabIndex = 116
        Me.Label218.Text = "A"
        Me.Label218.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox14
        '
        Me.TextBox14.Enabled = False
        Me.TextBox14.Location = New System.Drawing.Point(57, 11)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(48, 20)
        Me.TextBox14.TabIndex = 117
        Me.TextBox14.Text = "0"
        '
        'Panel22
        '
        Me.Panel22.Controls.Add(Me.S3_hc)
        Me.Panel22.Controls.Add(Me.Label219)
        Me.Panel22.Controls.Add(Me.Label220)
        Me.Panel22.Controls.Add(Me.S3_S)
        Me.Panel22.Controls.Add(Me.Label247)
        Me.Panel22.Controls.Add(Me.Label248)
        Me.Panel22.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel22.Location = New System.Drawing.Point(3, 16)
        Me.Panel22.Name = "Panel22"
        Me.Panel22.Size = New System.Drawing.Size(160, 64)
        Me.Panel22.TabIndex = 105
        '
        'S3_hc
        '
        Me.S3_hc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S3_hc.Location = New System.Drawing.Point(53, 36)
        Me.S3_hc.Name = "S3_hc"
        Me.S3_hc.Size = New System.Drawing.Size(48, 20)
    End Sub
End Class
