Partial Class FRM_NonhelicalSection
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Me.S3_hc.TabIndex = 102
        Me.S3_hc.Text = "0"
        '
        'Label219
        '
        Me.Label219.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label219.Location = New System.Drawing.Point(28, 37)
        Me.Label219.Name = "Label219"
        Me.Label219.Size = New System.Drawing.Size(24, 16)
        Me.Label219.TabIndex = 101
        Me.Label219.Text = "hc"
        Me.Label219.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label220
        '
        Me.Label220.Location = New System.Drawing.Point(101, 38)
        Me.Label220.Name = "Label220"
        Me.Label220.Size = New System.Drawing.Size(24, 16)
        Me.Label220.TabIndex = 103
        Me.Label220.Text = "in"
        '
        'S3_S
        '
        Me.S3_S.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S3_S.Location = New System.Drawing.Point(54, 7)
        Me.S3_S.Name = "S3_S"
        Me.S3_S.Size = New System.Drawing.Size(48, 20)
        Me.S3_S.TabIndex = 99
        Me.S3_S.Text = "0"
        '
        'Label247
        '
        Me.Label247.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label247.Location = New System.Drawing.Point(29, 8)
        Me.Label247.Name = "Label247"
        Me.Label247.Size = New System.Drawing.Size(24, 16)
        Me.Label247.TabIndex = 98
        Me.Label247.Text = "S"
        Me.Label247.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label248
        '
        Me.Label248.Location = New System.Drawing.Point(102, 9)
        Me.Label248.Name = "Label248"
        Me.Label248.Size = New System.Drawing.Size(24, 16)
        Me.Label248.TabIndex = 100
        Me.Label248.Text = "in"
        '
        'GroupBox50
        '
        Me.GroupBox50.Controls.Add(Me.Panel26)
        Me.GroupBox50.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox50.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox50.Name = "GroupBox50"
        Me.GroupBox50.Size = New System.Drawing.Size(336, 59)
        Me.GroupBox50.TabIndex = 108
        Me.GroupBox50.TabStop = False
        Me.GroupBox50.Text = "Material Properties"
        '
        'Panel26
        '
        Me.Panel26.Controls.Add(Me.Label249)
        Me.Panel26.Controls.Add(Me.TXT_S3_Fc)
        Me.Panel26.Controls.Add(Me.Label250)
        Me.Panel26.Controls.Add(Me.CBX_S3_CONC)
        Me.Panel26.Controls.Add(Me.Label251)
        Me.Panel26.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel26.Location = New System.Drawing.Point(3, 16)
        Me.Panel26.Name = "Panel26"
        Me.Panel26.Size = New System.Drawing.Size(330, 40)
        Me.Panel26.TabIndex = 105
        '
        'Label249
        '
        Me.Label249.Location = New System.Drawing.Point(7, 10)
        Me.Label249.Name = "Label249"
        Me.Label249.Size = New System.Drawing.Size(81, 16)
        Me.Label249.TabIndex = 74
        Me.Label249.Text = "Concrete mat."
        Me.Label249.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S3_Fc
        '
        Me.TXT_S3_Fc.Enabled = False
        Me.TXT_S3_Fc.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S3_Fc.Location = New System.Drawing.Point(211, 9)
        Me.TXT_S3_Fc.Name = "TXT_S3_Fc"
        Me.TXT_S3_Fc.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S3_Fc.TabIndex = 72
        '
        'Label250
        '
        Me.Label250.Location = New System.Drawing.Point(281, 10)
        Me.Label250.Name = "Label250"
        Me.Label250.Size = New System.Drawing.Size(40, 18)
        Me.Label250.TabIndex = 71
        Me.Label250.Text = "ksi"
        '
        'CBX_S3_CONC
        '
        Me.CBX_S3_CONC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S3_CONC.FormattingEnabled = True
        Me.CBX_S3_CONC.Location = New System.Drawing.Point(90, 10)
        Me.CBX_S3_CONC.Name = "CBX_S3_CONC"
        Me.CBX_S3_CONC.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S3_CONC.TabIndex = 73
        '
        'Label251
        '
        Me.Label251.Location = New System.Drawing.Point(183, 10)
        Me.Label251.Name = "Label251"
        Me.Label251.Size = New System.Drawing.Size(24, 16)
        Me.Label251.TabIndex = 70
        Me.Label251.Text = "fc'"
        Me.Label251.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage23
        '
        Me.TabPage23.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage23.Controls.Add(Me.GroupBox51)
        Me.TabPage23.Controls.Add(Me.GroupBox52)
        Me.TabPage23.Controls.Add(Me.GroupBox53)
        Me.TabPage23.Location = New System.Drawing.Point(4, 22)
        Me.TabPage23.Name = "TabPage23"
        Me.TabPage23.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage23.Size = New System.Drawing.Size(342, 316)
        Me.TabPage23.TabIndex = 1
        Me.TabPage23.Text = "Steel Reinforcement"
        '
        'GroupBox51
        '
        Me.GroupBox51.Controls.Add(Me.Panel27)
        Me.GroupBox51.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox51.Location = New System.Drawing.Point(3, 206)
        Me.GroupBox51.Name = "GroupBox51"
        Me.GroupBox51.Size = New System.Drawing.Size(336, 92)
        Me.GroupBox51.TabIndex = 115
        Me.GroupBox51.TabStop = False
        Me.GroupBox51.Text = "Transverse Reinforcement"
        '
        'Panel27
        '
        Me.Panel27.Controls.Add(Me.Label252)
        Me.Panel27.Controls.Add(Me.S3_Dtran)
        Me.Panel27.Controls.Add(Me.Label253)
        Me.Panel27.Controls.Add(Me.Label254)
        Me.Panel27.Controls.Add(Me.S3_Stran)
        Me.Panel27.Controls.Add(Me.Label255)
        Me.Panel27.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel27.Location = New System.Drawing.Point(3, 16)
        Me.Panel27.Name = "Panel27"
        Me.Panel27.Size = New System.Drawing.Size(330, 73)
        Me.Panel27.TabIndex = 105
        '
        'Label252
        '
        Me.Label252.Location = New System.Drawing.Point(225, 13)
        Me.Label252.Name = "Label252"
        Me.Label252.Size = New System.Drawing.Size(24, 16)
        Me.Label252.TabIndex = 107
        Me.Label252.Text = "in"
        '
        'S3_Dtran
        '
        Me.S3_Dtran.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S3_Dtran.Location = New System.Drawing.Point(177, 39)
        Me.S3_Dtran.Name = "S3_Dtran"
        Me.S3_Dtran.Size = New System.Drawing.Size(48, 20)
        Me.S3_Dtran.TabIndex = 105
        Me.S3_Dtran.Text = "0"
        '
        'Label253
        '
        Me.Label253.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label253.Location = New System.Drawing.Point(17, 40)
        Me.Label253.Name = "Label253"
        Me.Label253.Size = New System.Drawing.Size(80, 17)
        Me.Label253.TabIndex = 104
        Me.Label253.Text = "Bar Diameter"
        Me.Label253.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label254
        '
        Me.Label254.Location = New System.Drawing.Point(225, 41)
        Me.Label254.Name = "Label254"
        Me.Label254.Size = New System.Drawing.Size(24, 16)
        Me.Label254.TabIndex = 106
        Me.Label254.Text = "in"
        '
        'S3_Stran
        '
        Me.S3_Stran.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S3_Stran.Location = New System.Drawing.Point(177, 11)
        Me.S3_Stran.Name = "S3_Stran"
        Me.S3_Stran.Size = New System.Drawing.Size(48, 20)
        Me.S3_Stran.TabIndex = 102
        Me.S3_Stran.Text = "0"
        '
        'Label255
        '
        Me.Label255.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label255.Location = New System.Drawing.Point(5, 13)
        Me.Label255.Name = "Label255"
        Me.Label255.Size = New System.Drawing.Size(170, 18)
        Me.Label255.TabIndex = 101
        Me.Label255.Text = "S (Distance between spirals)"
        Me.Label255.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox52
        '
        Me.GroupBox52.Controls.Add(Me.Panel28)
        Me.GroupBox52.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox52.Location = New System.Drawing.Point(3, 64)
        Me.GroupBox52.Name = "GroupBox52"
        Me.GroupBox52.Size = New System.Drawing.Size(336, 142)
        Me.GroupBox52.TabIndex = 114
        Me.GroupBox52.TabStop = False
        Me.GroupBox52.Text = "Longitudinal Reinforcement"
        '
        'Panel28
        '
        Me.Panel28.Controls.Add(Me.CBX_S3_Nbundle)
        Me.Panel28.Controls.Add(Me.S3_Dlong)
        Me.Panel28.Controls.Add(Me.Label256)
        Me.Panel28.Controls.Add(Me.Label257)
        Me.Panel28.Controls.Add(Me.S3_Nlong)
        Me.Panel28.Controls.Add(Me.Label258)
        Me.Panel28.Controls.Add(Me.Label259)
        Me.Panel28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel28.Location = New System.Drawing.Point(3, 16)
        Me.Panel28.Name = "Panel28"
        Me.Panel28.Size = New System.Drawing.Size(330, 123)
        Me.Panel28.TabIndex = 105
        '
        'CBX_S3_Nbundle
        '
        Me.CBX_S3_Nbundle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S3_Nbundle.FormattingEnabled = True
        Me.CBX_S3_Nbundle.Items.AddRange(New Object() {"1", "2", "3"})
        Me.CBX_S3_Nbundle.Location = New System.Drawing.Point(222, 7)
        Me.CBX_S3_Nbundle.Name = "CBX_S3_Nbundle"
        Me.CBX_S3_Nbundle.Size = New System.Drawing.Size(51, 21)
        Me.CBX_S3_Nbundle.TabIndex = 107
        '
        'S3_Dlong
        '
        Me.S3_Dlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S3_Dlong.Location = New System.Drawing.Point(224, 61)
        Me.S3_Dlong.Name = "S3_Dlong"
        Me.S3_Dlong.Size = New System.Drawing.Size(48, 20)
        Me.S3_Dlong.TabIndex = 105
        Me.S3_Dlong.Text = "0"
        '
        'Label256
        '
        Me.Label256.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label256.Location = New System.Drawing.Point(17, 62)
        Me.Label256.Name = "Label256"
        Me.Label256.Size = New System.Drawing.Size(80, 17)
        Me.Label256.TabIndex = 104
        Me.Label256.Text = "Bar Diameter"
        Me.Label256.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label257
        '
        Me.Label257.Location = New System.Drawing.Point(272, 63)
        Me.Label257.Name = "Label257"
        Me.Label257.Size = New System.Drawing.Size(24, 16)
        Me.Label257.TabIndex = 106
        Me.Label257.Text = "in"
        '
        'S3_Nlong
        '
        Me.S3_Nlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S3_Nlong.Location = New System.Drawing.Point(224, 34)
        Me.S3_Nlong.Name = "S3_Nlong"
        Me.S3_Nlong.Size = New System.Drawing.Size(48, 20)
        Me.S3_Nlong.TabIndex = 102
        Me.S3_Nlong.Text = "0"
        '
        'Label258
        '
        Me.Label258.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label258.Location = New System.Drawing.Point(9, 34)
        Me.Label258.Name = "Label258"
        Me.Label258.Size = New System.Drawing.Size(206, 19)
        Me.Label258.TabIndex = 101
        Me.Label258.Text = "Number of bars/bundles in section"
        Me.Label258.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label259
        '
        Me.Label259.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label259.Location = New System.Drawing.Point(8, 7)
        Me.Label259.Name = "Label259"
        Me.Label259.Size = New System.Drawing.Size(139, 21)
        Me.Label259.TabIndex = 98
        Me.Label259.Text = "Single Bars Per Bundle"
        Me.Label259.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox53
        '
        Me.GroupBox53.Controls.Add(Me.Panel38)
        Me.GroupBox53.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox53.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox53.Name = "GroupBox53"
        Me.GroupBox53.Size = New System.Drawing.Size(336, 61)
        Me.GroupBox53.TabIndex = 113
        Me.GroupBox53.TabStop = False
        Me.GroupBox53.Text = "Material Properties"
        '
        'Panel38
        '
        Me.Panel38.Controls.Add(Me.Label260)
        Me.Panel38.Controls.Add(Me.TXT_S3_Fy)
        Me.Panel38.Controls.Add(Me.Label261)
        Me.Panel38.Controls.Add(Me.CBX_S3_RBSTEEL)
        Me.Panel38.Controls.Add(Me.Label262)
        Me.Panel38.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel38.Location = New System.Drawing.Point(3, 16)
        Me.Panel38.Name = "Panel38"
        Me.Panel38.Size = New System.Drawing.Size(330, 42)
        Me.Panel38.TabIndex = 105
        '
        'Label260
        '
        Me.Label260.Location = New System.Drawing.Point(11, 12)
        Me.Label260.Name = "Label260"
        Me.Label260.Size = New System.Drawing.Size(90, 19)
        Me.Label260.TabIndex = 79
        Me.Label260.Text = "Rebar Steel mat."
        Me.Label260.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S3_Fy
        '
        Me.TXT_S3_Fy.Enabled = False
        Me.TXT_S3_Fy.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S3_Fy.Location = New System.Drawing.Point(222, 11)
        Me.TXT_S3_Fy.Name = "TXT_S3_Fy"
        Me.TXT_S3_Fy.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S3_Fy.TabIndex = 77
        '
        'Label261
        '
        Me.Label261.Location = New System.Drawing.Point(292, 14)
        Me.Label261.Name = "Label261"
        Me.Label261.Size = New System.Drawing.Size(24, 16)
        Me.Label261.TabIndex = 76
        Me.Label261.Text = "ksi"
        '
        'CBX_S3_RBSTEEL
        '
        Me.CBX_S3_RBSTEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S3_RBSTEEL.FormattingEnabled = True
        Me.CBX_S3_RBSTEEL.Location = New System.Drawing.Point(101, 12)
        Me.CBX_S3_RBSTEEL.Name = "CBX_S3_RBSTEEL"
        Me.CBX_S3_RBSTEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S3_RBSTEEL.TabIndex = 78
        '
        'Label262
        '
        Me.Label262.Location = New System.Drawing.Point(194, 11)
        Me.Label262.Name = "Label262"
        Me.Label262.Size = New System.Drawing.Size(24, 16)
        Me.Label262.TabIndex = 75
        Me.Label262.Text = "fy"
        Me.Label262.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TAB_StI
        '
        Me.TAB_StI.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_StI.Controls.Add(Me.LAB_Fc7)
        Me.TAB_StI.Location = New System.Drawing.Point(4, 22)
        Me.TAB_StI.Name = "TAB_StI"
        Me.TAB_StI.Size = New System.Drawing.Size(350, 342)
        Me.TAB_StI.TabIndex = 3
        Me.TAB_StI.Text = "Steel I"
        '
        'LAB_Fc7
        '
        Me.LAB_Fc7.Controls.Add(Me.TabPage5)
        Me.LAB_Fc7.Controls.Add(Me.C)
        Me.LAB_Fc7.Controls.Add(Me.TabPage6)
        Me.LAB_Fc7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LAB_Fc7.Location = New System.Drawing.Point(0, 0)
        Me.LAB_Fc7.Name = "LAB_Fc7"
        Me.LAB_Fc7.SelectedIndex = 0
        Me.LAB_Fc7.Size = New System.Drawing.Size(350, 342)
        Me.LAB_Fc7.TabIndex = 2
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage5.Controls.Add(Me.GroupBox20)
        Me.TabPage5.Controls.Add(Me.GroupBox21)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(342, 316)
        Me.TabPage5.TabIndex = 0
        Me.TabPage5.Text = "Steel Section"
        '
        'GroupBox20
        '
        Me.GroupBox20.Controls.Add(Me.Panel14)
        Me.GroupBox20.Controls.Add(Me.Panel16)
        Me.GroupBox20.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox20.Location = New System.Drawing.Point(3, 62)
        Me.GroupBox20.Name = "GroupBox20"
        Me.GroupBox20.Size = New System.Drawing.Size(336, 164)
        Me.GroupBox20.TabIndex = 111
        Me.GroupBox20.TabStop = False
        Me.GroupBox20.Text = "Dimensions"
        '
        'Panel14
        '
        Me.Panel14.Controls.Add(Me.LAB_I2)
        Me.Panel14.Controls.Add(Me.TXT_S4_I)
        Me.Panel14.Controls.Add(Me.Label69)
        Me.Panel14.Controls.Add(Me.LAB_A2)
        Me.Panel14.Controls.Add(Me.Label71)
        Me.Panel14.Controls.Add(Me.TEXT_S4_A)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel14.Location = New System.Drawing.Point(186, 16)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(147, 145)
        Me.Panel14.TabIndex = 106
        '
        'LAB_I2
        '
        Me.LAB_I2.Location = New System.Drawing.Point(92, 37)
        Me.LAB_I2.Name = "LAB_I2"
        Me.LAB_I2.Size = New System.Drawing.Size(32, 16)
        Me.LAB_I2.TabIndex = 121
        Me.LAB_I2.Text = "in^4"
        '
        'TXT_S4_I
        '
        Me.TXT_S4_I.Location = New System.Drawing.Point(44, 37)
        Me.TXT_S4_I.Name = "TXT_S4_I"
        Me.TXT_S4_I.Size = New System.Drawing.Size(48, 20)
        Me.TXT_S4_I.TabIndex = 120
        Me.TXT_S4_I.Text = "0"
        '
        'Label69
        '
        Me.Label69.Location = New System.Drawing.Point(20, 37)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(24, 16)
        Me.Label69.TabIndex = 119
        Me.Label69.Text = "Ixx"
        Me.Label69.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_A2
        '
        Me.LAB_A2.Location = New System.Drawing.Point(93, 14)
        Me.LAB_A2.Name = "LAB_A2"
        Me.LAB_A2.Size = New System.Drawing.Size(32, 16)
        Me.LAB_A2.TabIndex = 118
        Me.LAB_A2.Text = "in^2"
        '
        'Label71
        '
        Me.Label71.Location = New System.Drawing.Point(29, 14)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(16, 16)
        Me.Label71.TabIndex = 116
        Me.Label71.Text = "A"
        Me.Label71.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TEXT_S4_A
        '
        Me.TEXT_S4_A.Enabled = False
        Me.TEXT_S4_A.Location = New System.Drawing.Point(45, 14)
        Me.TEXT_S4_A.Name = "TEXT_S4_A"
        Me.TEXT_S4_A.Size = New System.Drawing.Size(48, 20)
        Me.TEXT_S4_A.TabIndex = 117
        Me.TEXT_S4_A.Text = "0"
        '
        'Panel16
        '
        Me.Panel16.Controls.Add(Me.CHBX_S4StrongAxis)
        Me.Panel16.Controls.Add(Me.S4_tw)
        Me.Panel16.Controls.Add(Me.S4_twok)
        Me.Panel16.Controls.Add(Me.LAB_DX8)
        Me.Panel16.Controls.Add(Me.S4_tf)
        Me.Panel16.Controls.Add(Me.Label74)
        Me.Panel16.Controls.Add(Me.LAB_DX10)
        Me.Panel16.Controls.Add(Me.S4_bf)
        Me.Panel16.Controls.Add(Me.Label76)
        Me.Panel16.Controls.Add(Me.LAB_DX9)
        Me.Panel16.Controls.Add(Me.S4_Hw)
        Me.Panel16.Controls.Add(Me.wdf)
        Me.Panel16.Controls.Add(Me.LAB_DX7)
        Me.Panel16.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel16.Location = New System.Drawing.Point(3, 16)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(183, 145)
        Me.Panel16.TabIndex = 105
        '
        'CHBX_S4StrongAxis
        '
        Me.CHBX_S4StrongAxis.AutoSize = True
        Me.CHBX_S4StrongAxis.Location = New System.Drawing.Point(11, 114)
        Me.CHBX_S4StrongAxis.Name = "CHBX_S4StrongAxis"
        Me.CHBX_S4StrongAxis.Size = New System.Drawing.Size(167, 17)
        Me.CHBX_S4StrongAxis.TabIndex = 110
        Me.CHBX_S4StrongAxis.Text = "Strong/Weak Axis Orientation"
        Me.CHBX_S4StrongAxis.UseVisualStyleBackColor = True
        '
        'S4_tw
        '
        Me.S4_tw.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_tw.Location = New System.Drawing.Point(53, 32)
        Me.S4_tw.Name = "S4_tw"
        Me.S4_tw.Size = New System.Drawing.Size(48, 20)
        Me.S4_tw.TabIndex = 108
        Me.S4_tw.Text = "0"
        '
        'S4_twok
        '
        Me.S4_twok.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.S4_twok.Location = New System.Drawing.Point(27, 32)
        Me.S4_twok.Name = "S4_twok"
        Me.S4_twok.Size = New System.Drawing.Size(24, 16)
        Me.S4_twok.TabIndex = 107
        Me.S4_twok.Text = "tw"
        Me.S4_twok.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX8
        '
        Me.LAB_DX8.Location = New System.Drawing.Point(101, 34)
        Me.LAB_DX8.Name = "LAB_DX8"
        Me.LAB_DX8.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX8.TabIndex = 109
        Me.LAB_DX8.Text = "in"
        '
        'S4_tf
        '
        Me.S4_tf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_tf.Location = New System.Drawing.Point(53, 84)
        Me.S4_tf.Name = "S4_tf"
        Me.S4_tf.Size = New System.Drawing.Size(48, 20)
        Me.S4_tf.TabIndex = 105
        Me.S4_tf.Text = "0"
        '
        'Label74
        '
        Me.Label74.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label74.Location = New System.Drawing.Point(25, 84)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(24, 16)
        Me.Label74.TabIndex = 104
        Me.Label74.Text = "tf"
        Me.Label74.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX10
        '
        Me.LAB_DX10.Location = New System.Drawing.Point(101, 86)
        Me.LAB_DX10.Name = "LAB_DX10"
        Me.LAB_DX10.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX10.TabIndex = 106
        Me.LAB_DX10.Text = "in"
        '
        'S4_bf
        '
        Me.S4_bf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_bf.Location = New System.Drawing.Point(53, 57)
        Me.S4_bf.Name = "S4_bf"
        Me.S4_bf.Size = New System.Drawing.Size(48, 20)
        Me.S4_bf.TabIndex = 102
        Me.S4_bf.Text = "0"
        '
        'Label76
        '
        Me.Label76.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label76.Location = New System.Drawing.Point(26, 58)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(24, 16)
        Me.Label76.TabIndex = 101
        Me.Label76.Text = "bf"
        Me.Label76.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX9
        '
        Me.LAB_DX9.Location = New System.Drawing.Point(101, 59)
        Me.LAB_DX9.Name = "LAB_DX9"
        Me.LAB_DX9.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX9.TabIndex = 103
        Me.LAB_DX9.Text = "in"
        '
        'S4_Hw
        '
        Me.S4_Hw.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_Hw.Location = New System.Drawing.Point(53, 7)
        Me.S4_Hw.Name = "S4_Hw"
        Me.S4_Hw.Size = New System.Drawing.Size(48, 20)
        Me.S4_Hw.TabIndex = 99
        Me.S4_Hw.Text = "0"
        '
        'wdf
        '
        Me.wdf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.wdf.Location = New System.Drawing.Point(20, 7)
        Me.wdf.Name = "wdf"
        Me.wdf.Size = New System.Drawing.Size(32, 19)
        Me.wdf.TabIndex = 98
        Me.wdf.Text = "Hw"
        Me.wdf.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX7
        '
        Me.LAB_DX7.Location = New System.Drawing.Point(101, 9)
        Me.LAB_DX7.Name = "LAB_DX7"
        Me.LAB_DX7.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX7.TabIndex = 100
        Me.LAB_DX7.Text = "in"
        '
        'GroupBox21
        '
        Me.GroupBox21.Controls.Add(Me.Panel17)
        Me.GroupBox21.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox21.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox21.Name = "GroupBox21"
        Me.GroupBox21.Size = New System.Drawing.Size(336, 59)
        Me.GroupBox21.TabIndex = 108
        Me.GroupBox21.TabStop = False
        Me.GroupBox21.Text = "Material Properties"
        '
        'Panel17
        '
        Me.Panel17.Controls.Add(Me.Label80)
        Me.Panel17.Controls.Add(Me.TXT_S4_FyI)
        Me.Panel17.Controls.Add(Me.LAB_Fc4)
        Me.Panel17.Controls.Add(Me.CBX_S4STEEL)
        Me.Panel17.Controls.Add(Me.Label82)
        Me.Panel17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel17.Location = New System.Drawing.Point(3, 16)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(330, 40)
        Me.Panel17.TabIndex = 105
        '
        'Label80
        '
        Me.Label80.Location = New System.Drawing.Point(7, 10)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(81, 16)
        Me.Label80.TabIndex = 74
        Me.Label80.Text = "Steel mat."
        Me.Label80.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S4_FyI
        '
        Me.TXT_S4_FyI.Enabled = False
        Me.TXT_S4_FyI.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S4_FyI.Location = New System.Drawing.Point(211, 9)
        Me.TXT_S4_FyI.Name = "TXT_S4_FyI"
        Me.TXT_S4_FyI.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S4_FyI.TabIndex = 72
        '
        'LAB_Fc4
        '
        Me.LAB_Fc4.Location = New System.Drawing.Point(281, 12)
        Me.LAB_Fc4.Name = "LAB_Fc4"
        Me.LAB_Fc4.Size = New System.Drawing.Size(24, 16)
        Me.LAB_Fc4.TabIndex = 71
        Me.LAB_Fc4.Text = "ksi"
        '
        'CBX_S4STEEL
        '
        Me.CBX_S4STEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S4STEEL.FormattingEnabled = True
        Me.CBX_S4STEEL.Location = New System.Drawing.Point(90, 10)
        Me.CBX_S4STEEL.Name = "CBX_S4STEEL"
        Me.CBX_S4STEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S4STEEL.TabIndex = 73
        '
        'Label82
        '
        Me.Label82.Location = New System.Drawing.Point(183, 10)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(24, 16)
        Me.Label82.TabIndex = 70
        Me.Label82.Text = "fc'"
        Me.Label82.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'C
        '
        Me.C.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.C.Controls.Add(Me.GroupBox22)
        Me.C.Controls.Add(Me.PNL_S4)
        Me.C.Location = New System.Drawing.Point(4, 22)
        Me.C.Name = "C"
        Me.C.Padding = New System.Windows.Forms.Padding(3)
        Me.C.Size = New System.Drawing.Size(342, 316)
        Me.C.TabIndex = 2
        Me.C.Text = "Concrete Grouting"
        '
        'GroupBox22
        '
        Me.GroupBox22.Controls.Add(Me.PNL_S4Rein)
        Me.GroupBox22.Controls.Add(Me.CHK_S4Rein)
        Me.GroupBox22.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox22.Location = New System.Drawing.Point(3, 106)
        Me.GroupBox22.Name = "GroupBox22"
        Me.GroupBox22.Size = New System.Drawing.Size(336, 204)
        Me.GroupBox22.TabIndex = 117
        Me.GroupBox22.TabStop = False
        Me.GroupBox22.Text = "Longitudinal Reinforcement"
        '
        'PNL_S4Rein
        '
        Me.PNL_S4Rein.Controls.Add(Me.S4_hc)
        Me.PNL_S4Rein.Controls.Add(Me.Label22)
        Me.PNL_S4Rein.Controls.Add(Me.LAB_DX12)
        Me.PNL_S4Rein.Controls.Add(Me.TXT_S4_FyRein)
        Me.PNL_S4Rein.Controls.Add(Me.LAB_Fc6)
        Me.PNL_S4Rein.Controls.Add(Me.CBX_S4STEELREIN)
        Me.PNL_S4Rein.Controls.Add(Me.Label66)
        Me.PNL_S4Rein.Controls.Add(Me.Label67)
        Me.PNL_S4Rein.Controls.Add(Me.S4_Nbundle)
        Me.PNL_S4Rein.Controls.Add(Me.S4_dbar)
        Me.PNL_S4Rein.Controls.Add(Me.Label7)
        Me.PNL_S4Rein.Controls.Add(Me.LAB_DX13)
        Me.PNL_S4Rein.Controls.Add(Me.S4_Nlong)
        Me.PNL_S4Rein.Controls.Add(Me.Label12)
        Me.PNL_S4Rein.Controls.Add(Me.Label64)
        Me.PNL_S4Rein.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S4Rein.Location = New System.Drawing.Point(3, 40)
        Me.PNL_S4Rein.Name = "PNL_S4Rein"
        Me.PNL_S4Rein.Size = New System.Drawing.Size(330, 161)
        Me.PNL_S4Rein.TabIndex = 105
        '
        'S4_hc
        '
        Me.S4_hc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_hc.Location = New System.Drawing.Point(53, 46)
        Me.S4_hc.Name = "S4_hc"
        Me.S4_hc.Size = New System.Drawing.Size(48, 20)
        Me.S4_hc.TabIndex = 121
        Me.S4_hc.Text = "0"
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(22, 47)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(24, 16)
        Me.Label22.TabIndex = 120
        Me.Label22.Text = "hc"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX12
        '
        Me.LAB_DX12.Location = New System.Drawing.Point(104, 48)
        Me.LAB_DX12.Name = "LAB_DX12"
        Me.LAB_DX12.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX12.TabIndex = 122
        Me.LAB_DX12.Text = "in"
        '
        'TXT_S4_FyRein
        '
        Me.TXT_S4_FyRein.Enabled = False
        Me.TXT_S4_FyRein.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S4_FyRein.Location = New System.Drawing.Point(222, 15)
        Me.TXT_S4_FyRein.Name = "TXT_S4_FyRein"
        Me.TXT_S4_FyRein.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S4_FyRein.TabIndex = 118
        '
        'LAB_Fc6
        '
        Me.LAB_Fc6.Location = New System.Drawing.Point(289, 18)
        Me.LAB_Fc6.Name = "LAB_Fc6"
        Me.LAB_Fc6.Size = New System.Drawing.Size(24, 16)
        Me.LAB_Fc6.TabIndex = 117
        Me.LAB_Fc6.Text = "ksi"
        '
        'CBX_S4STEELREIN
        '
        Me.CBX_S4STEELREIN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S4STEELREIN.FormattingEnabled = True
        Me.CBX_S4STEELREIN.Location = New System.Drawing.Point(97, 15)
        Me.CBX_S4STEELREIN.Name = "CBX_S4STEELREIN"
        Me.CBX_S4STEELREIN.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S4STEELREIN.TabIndex = 119
        '
        'Label66
        '
        Me.Label66.Location = New System.Drawing.Point(194, 15)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(24, 16)
        Me.Label66.TabIndex = 116
        Me.Label66.Text = "fy"
        Me.Label66.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label67
        '
        Me.Label67.Location = New System.Drawing.Point(5, 12)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(93, 26)
        Me.Label67.TabIndex = 115
        Me.Label67.Text = "Reinf. Steel mat."
        Me.Label67.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S4_Nbundle
        '
        Me.S4_Nbundle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.S4_Nbundle.FormattingEnabled = True
        Me.S4_Nbundle.Items.AddRange(New Object() {"1", "2", "3"})
        Me.S4_Nbundle.Location = New System.Drawing.Point(227, 79)
        Me.S4_Nbundle.Name = "S4_Nbundle"
        Me.S4_Nbundle.Size = New System.Drawing.Size(51, 21)
        Me.S4_Nbundle.TabIndex = 107
        '
        'S4_dbar
        '
        Me.S4_dbar.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_dbar.Location = New System.Drawing.Point(229, 133)
        Me.S4_dbar.Name = "S4_dbar"
        Me.S4_dbar.Size = New System.Drawing.Size(48, 20)
        Me.S4_dbar.TabIndex = 105
        Me.S4_dbar.Text = "0"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(22, 134)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 17)
        Me.Label7.TabIndex = 104
        Me.Label7.Text = "Bar Diameter"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX13
        '
        Me.LAB_DX13.Location = New System.Drawing.Point(277, 135)
        Me.LAB_DX13.Name = "LAB_DX13"
        Me.LAB_DX13.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX13.TabIndex = 106
        Me.LAB_DX13.Text = "in"
        '
        'S4_Nlong
        '
        Me.S4_Nlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_Nlong.Location = New System.Drawing.Point(229, 106)
        Me.S4_Nlong.Name = "S4_Nlong"
        Me.S4_Nlong.Size = New System.Drawing.Size(48, 20)
        Me.S4_Nlong.TabIndex = 102
        Me.S4_Nlong.Text = "0"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(14, 106)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(206, 19)
        Me.Label12.TabIndex = 101
        Me.Label12.Text = "Number of bars/bundles in section"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label64
        '
        Me.Label64.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label64.Location = New System.Drawing.Point(19, 79)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(139, 21)
        Me.Label64.TabIndex = 98
        Me.Label64.Text = "Single Bars Per Bundle"
        Me.Label64.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_S4Rein
        '
        Me.CHK_S4Rein.AutoSize = True
        Me.CHK_S4Rein.Location = New System.Drawing.Point(8, 17)
        Me.CHK_S4Rein.Name = "CHK_S4Rein"
        Me.CHK_S4Rein.Size = New System.Drawing.Size(155, 17)
        Me.CHK_S4Rein.TabIndex = 118
        Me.CHK_S4Rein.Text = "Longitudinal Reinforcement"
        Me.CHK_S4Rein.UseVisualStyleBackColor = True
        '
        'PNL_S4
        '
        Me.PNL_S4.Controls.Add(Me.CHK_S4Grout)
        Me.PNL_S4.Controls.Add(Me.PNL_S4Grout)
        Me.PNL_S4.Dock = System.Windows.Forms.DockStyle.Top
        Me.PNL_S4.Location = New System.Drawing.Point(3, 3)
        Me.PNL_S4.Name = "PNL_S4"
        Me.PNL_S4.Size = New System.Drawing.Size(336, 103)
        Me.PNL_S4.TabIndex = 114
        Me.PNL_S4.TabStop = False
        Me.PNL_S4.Text = "Concrete Grouting Properties"
        '
        'CHK_S4Grout
        '
        Me.CHK_S4Grout.AutoSize = True
        Me.CHK_S4Grout.Location = New System.Drawing.Point(8, 19)
        Me.CHK_S4Grout.Name = "CHK_S4Grout"
        Me.CHK_S4Grout.Size = New System.Drawing.Size(112, 17)
        Me.CHK_S4Grout.TabIndex = 115
        Me.CHK_S4Grout.Text = "Concrete Grouting"
        Me.CHK_S4Grout.UseVisualStyleBackColor = True
        '
        'PNL_S4Grout
        '
        Me.PNL_S4Grout.Controls.Add(Me.S4_Dgrout)
        Me.PNL_S4Grout.Controls.Add(Me.Label2)
        Me.PNL_S4Grout.Controls.Add(Me.Label15)
        Me.PNL_S4Grout.Controls.Add(Me.LAB_DX11)
        Me.PNL_S4Grout.Controls.Add(Me.TXT_S4_FcGrout)
        Me.PNL_S4Grout.Controls.Add(Me.LAB_Fc5)
        Me.PNL_S4Grout.Controls.Add(Me.CBX_S4CONGROUT)
        Me.PNL_S4Grout.Controls.Add(Me.Label18)
        Me.PNL_S4Grout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S4Grout.Location = New System.Drawing.Point(3, 37)
        Me.PNL_S4Grout.Name = "PNL_S4Grout"
        Me.PNL_S4Grout.Size = New System.Drawing.Size(330, 63)
        Me.PNL_S4Grout.TabIndex = 105
        '
        'S4_Dgrout
        '
        Me.S4_Dgrout.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_Dgrout.Location = New System.Drawing.Point(64, 34)
        Me.S4_Dgrout.Name = "S4_Dgrout"
        Me.S4_Dgrout.Size = New System.Drawing.Size(48, 20)
        Me.S4_Dgrout.TabIndex = 116
        Me.S4_Dgrout.Text = "0"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(13, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 18)
        Me.Label2.TabIndex = 115
        Me.Label2.Text = "Dgrout"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(5, 9)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(102, 20)
        Me.Label15.TabIndex = 74
        Me.Label15.Text = "Concrete Grout mat."
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX11
        '
        Me.LAB_DX11.Location = New System.Drawing.Point(117, 37)
        Me.LAB_DX11.Name = "LAB_DX11"
        Me.LAB_DX11.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX11.TabIndex = 117
        Me.LAB_DX11.Text = "in"
        '
        'TXT_S4_FcGrout
        '
        Me.TXT_S4_FcGrout.Enabled = False
        Me.TXT_S4_FcGrout.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S4_FcGrout.Location = New System.Drawing.Point(228, 9)
        Me.TXT_S4_FcGrout.Name = "TXT_S4_FcGrout"
        Me.TXT_S4_FcGrout.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S4_FcGrout.TabIndex = 72
        '
        'LAB_Fc5
        '
        Me.LAB_Fc5.Location = New System.Drawing.Point(298, 12)
        Me.LAB_Fc5.Name = "LAB_Fc5"
        Me.LAB_Fc5.Size = New System.Drawing.Size(24, 16)
        Me.LAB_Fc5.TabIndex = 71
        Me.LAB_Fc5.Text = "ksi"
        '
        'CBX_S4CONGROUT
        '
        Me.CBX_S4CONGROUT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S4CONGROUT.FormattingEnabled = True
        Me.CBX_S4CONGROUT.Location = New System.Drawing.Point(107, 9)
        Me.CBX_S4CONGROUT.Name = "CBX_S4CONGROUT"
        Me.CBX_S4CONGROUT.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S4CONGROUT.TabIndex = 73
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(200, 10)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(24, 16)
        Me.Label18.TabIndex = 70
        Me.Label18.Text = "fc'"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage6
        '
        Me.TabPage6.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage6.Controls.Add(Me.GroupBox24)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(342, 316)
        Me.TabPage6.TabIndex = 3
        Me.TabPage6.Text = "External Casing"
        '
        'GroupBox24
        '
        Me.GroupBox24.Controls.Add(Me.PNL_S4EX)
        Me.GroupBox24.Controls.Add(Me.CHK_S4Ex)
        Me.GroupBox24.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox24.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox24.Name = "GroupBox24"
        Me.GroupBox24.Size = New System.Drawing.Size(336, 110)
        Me.GroupBox24.TabIndex = 116
        Me.GroupBox24.TabStop = False
        Me.GroupBox24.Text = "External Casing"
        '
        'PNL_S4EX
        '
        Me.PNL_S4EX.Controls.Add(Me.S4_Dex)
        Me.PNL_S4EX.Controls.Add(Me.Label26)
        Me.PNL_S4EX.Controls.Add(Me.LAB_DX15)
        Me.PNL_S4EX.Controls.Add(Me.TXT_S4_FyEx)
        Me.PNL_S4EX.Controls.Add(Me.LAB_Fc8)
        Me.PNL_S4EX.Controls.Add(Me.CBX_S4STEELEXCAS)
        Me.PNL_S4EX.Controls.Add(Me.Label84)
        Me.PNL_S4EX.Controls.Add(Me.S4_tfEX)
        Me.PNL_S4EX.Controls.Add(Me.Label85)
        Me.PNL_S4EX.Controls.Add(Me.Label86)
        Me.PNL_S4EX.Controls.Add(Me.LAB_DX14)
        Me.PNL_S4EX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S4EX.Location = New System.Drawing.Point(3, 42)
        Me.PNL_S4EX.Name = "PNL_S4EX"
        Me.PNL_S4EX.Size = New System.Drawing.Size(330, 65)
        Me.PNL_S4EX.TabIndex = 105
        '
        'S4_Dex
        '
        Me.S4_Dex.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_Dex.Location = New System.Drawing.Point(198, 40)
        Me.S4_Dex.Name = "S4_Dex"
        Me.S4_Dex.Size = New System.Drawing.Size(48, 20)
        Me.S4_Dex.TabIndex = 116
        Me.S4_Dex.Text = "0"
        '
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(167, 42)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(33, 16)
        Me.Label26.TabIndex = 115
        Me.Label26.Text = "Dex"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX15
        '
        Me.LAB_DX15.Location = New System.Drawing.Point(250, 43)
        Me.LAB_DX15.Name = "LAB_DX15"
        Me.LAB_DX15.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX15.TabIndex = 117
        Me.LAB_DX15.Text = "in"
        '
        'TXT_S4_FyEx
        '
        Me.TXT_S4_FyEx.Enabled = False
        Me.TXT_S4_FyEx.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S4_FyEx.Location = New System.Drawing.Point(223, 14)
        Me.TXT_S4_FyEx.Name = "TXT_S4_FyEx"
        Me.TXT_S4_FyEx.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S4_FyEx.TabIndex = 113
        '
        'LAB_Fc8
        '
        Me.LAB_Fc8.Location = New System.Drawing.Point(290, 17)
        Me.LAB_Fc8.Name = "LAB_Fc8"
        Me.LAB_Fc8.Size = New System.Drawing.Size(24, 16)
        Me.LAB_Fc8.TabIndex = 112
        Me.LAB_Fc8.Text = "ksi"
        '
        'CBX_S4STEELEXCAS
        '
        Me.CBX_S4STEELEXCAS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S4STEELEXCAS.FormattingEnabled = True
        Me.CBX_S4STEELEXCAS.Location = New System.Drawing.Point(98, 14)
        Me.CBX_S4STEELEXCAS.Name = "CBX_S4STEELEXCAS"
        Me.CBX_S4STEELEXCAS.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S4STEELEXCAS.TabIndex = 114
        '
        'Label84
        '
        Me.Label84.Location = New System.Drawing.Point(195, 14)
        Me.Label84.Name = "Label84"
        Me.Label84.Size = New System.Drawing.Size(24, 16)
        Me.Label84.TabIndex = 111
        Me.Label84.Text = "fy"
        Me.Label84.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S4_tfEX
        '
        Me.S4_tfEX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S4_tfEX.Location = New System.Drawing.Point(75, 41)
        Me.S4_tfEX.Name = "S4_tfEX"
        Me.S4_tfEX.Size = New System.Drawing.Size(48, 20)
        Me.S4_tfEX.TabIndex = 105
        Me.S4_tfEX.Text = "0"
        '
        'Label85
        '
        Me.Label85.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label85.Location = New System.Drawing.Point(50, 42)
        Me.Label85.Name = "Label85"
        Me.Label85.Size = New System.Drawing.Size(24, 16)
        Me.Label85.TabIndex = 104
        Me.Label85.Text = "tf"
        Me.Label85.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label86
        '
        Me.Label86.Location = New System.Drawing.Point(3, 11)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(93, 26)
        Me.Label86.TabIndex = 110
        Me.Label86.Text = "Casing Steel mat."
        Me.Label86.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX14
        '
        Me.LAB_DX14.Location = New System.Drawing.Point(127, 44)
        Me.LAB_DX14.Name = "LAB_DX14"
        Me.LAB_DX14.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX14.TabIndex = 106
        Me.LAB_DX14.Text = "in"
        '
        'CHK_S4Ex
        '
        Me.CHK_S4Ex.AutoSize = True
        Me.CHK_S4Ex.Location = New System.Drawing.Point(20, 19)
        Me.CHK_S4Ex.Name = "CHK_S4Ex"
        Me.CHK_S4Ex.Size = New System.Drawing.Size(99, 17)
        Me.CHK_S4Ex.TabIndex = 105
        Me.CHK_S4Ex.Text = "External Casing"
        Me.CHK_S4Ex.UseVisualStyleBackColor = True
        '
        'TAB_StR
        '
        Me.TAB_StR.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_StR.Controls.Add(Me.TabControl4)
        Me.TAB_StR.Location = New System.Drawing.Point(4, 22)
        Me.TAB_StR.Name = "TAB_StR"
        Me.TAB_StR.Size = New System.Drawing.Size(350, 342)
        Me.TAB_StR.TabIndex = 4
        Me.TAB_StR.Text = "Steel Rectangular"
        '
        'TabControl4
        '
        Me.TabControl4.Controls.Add(Me.TabPage10)
        Me.TabControl4.Controls.Add(Me.TabPage11)
        Me.TabControl4.Controls.Add(Me.TabPage12)
        Me.TabControl4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl4.Location = New System.Drawing.Point(0, 0)
        Me.TabControl4.Name = "TabControl4"
        Me.TabControl4.SelectedIndex = 0
        Me.TabControl4.Size = New System.Drawing.Size(350, 342)
        Me.TabControl4.TabIndex = 3
        '
        'TabPage10
        '
        Me.TabPage10.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage10.Controls.Add(Me.GroupBox28)
        Me.TabPage10.Controls.Add(Me.GroupBox29)
        Me.TabPage10.Location = New System.Drawing.Point(4, 22)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage10.Size = New System.Drawing.Size(342, 316)
        Me.TabPage10.TabIndex = 0
        Me.TabPage10.Text = "Steel Section"
        '
        'GroupBox28
        '
        Me.GroupBox28.Controls.Add(Me.Panel23)
        Me.GroupBox28.Controls.Add(Me.Panel24)
        Me.GroupBox28.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox28.Location = New System.Drawing.Point(3, 62)
        Me.GroupBox28.Name = "GroupBox28"
        Me.GroupBox28.Size = New System.Drawing.Size(336, 164)
        Me.GroupBox28.TabIndex = 111
        Me.GroupBox28.TabStop = False
        Me.GroupBox28.Text = "Dimensions"
        '
        'Panel23
        '
        Me.Panel23.Controls.Add(Me.Label35)
        Me.Panel23.Controls.Add(Me.TextBox10)
        Me.Panel23.Controls.Add(Me.Label65)
        Me.Panel23.Controls.Add(Me.Label72)
        Me.Panel23.Controls.Add(Me.Label73)
        Me.Panel23.Controls.Add(Me.TextBox12)
        Me.Panel23.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel23.Location = New System.Drawing.Point(186, 16)
        Me.Panel23.Name = "Panel23"
        Me.Panel23.Size = New System.Drawing.Size(147, 145)
        Me.Panel23.TabIndex = 106
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(92, 37)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(32, 16)
        Me.Label35.TabIndex = 121
        Me.Label35.Text = "in^4"
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(44, 37)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(48, 20)
        Me.TextBox10.TabIndex = 120
        Me.TextBox10.Text = "0"
        '
        'Label65
        '
        Me.Label65.Location = New System.Drawing.Point(20, 37)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(24, 16)
        Me.Label65.TabIndex = 119
        Me.Label65.Text = "Ixx"
        Me.Label65.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label72
        '
        Me.Label72.Location = New System.Drawing.Point(93, 14)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(32, 16)
        Me.Label72.TabIndex = 118
        Me.Label72.Text = "in^2"
        '
        'Label73
        '
        Me.Label73.Location = New System.Drawing.Point(29, 14)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(16, 16)
        Me.Label73.TabIndex = 116
        Me.Label73.Text = "A"
        Me.Label73.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox12
        '
        Me.TextBox12.Enabled = False
        Me.TextBox12.Location = New System.Drawing.Point(45, 14)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(48, 20)
        Me.TextBox12.TabIndex = 117
        Me.TextBox12.Text = "0"
        '
        'Panel24
        '
        Me.Panel24.Controls.Add(Me.S5_th)
        Me.Panel24.Controls.Add(Me.Label107)
        Me.Panel24.Controls.Add(Me.Label108)
        Me.Panel24.Controls.Add(Me.S5_tb)
        Me.Panel24.Controls.Add(Me.Label109)
        Me.Panel24.Controls.Add(Me.Label110)
        Me.Panel24.Controls.Add(Me.S5_b)
        Me.Panel24.Controls.Add(Me.Label111)
        Me.Panel24.Controls.Add(Me.Label112)
        Me.Panel24.Controls.Add(Me.S5_h)
        Me.Panel24.Controls.Add(Me.Label113)
        Me.Panel24.Controls.Add(Me.Label114)
        Me.Panel24.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel24.Location = New System.Drawing.Point(3, 16)
        Me.Panel24.Name = "Panel24"
        Me.Panel24.Size = New System.Drawing.Size(183, 145)
        Me.Panel24.TabIndex = 105
        '
        'S5_th
        '
        Me.S5_th.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_th.Location = New System.Drawing.Point(53, 32)
        Me.S5_th.Name = "S5_th"
        Me.S5_th.Size = New System.Drawing.Size(48, 20)
        Me.S5_th.TabIndex = 108
        Me.S5_th.Text = "0"
        '
        'Label107
        '
        Me.Label107.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label107.Location = New System.Drawing.Point(27, 32)
        Me.Label107.Name = "Label107"
        Me.Label107.Size = New System.Drawing.Size(24, 16)
        Me.Label107.TabIndex = 107
        Me.Label107.Text = "th"
        Me.Label107.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label108
        '
        Me.Label108.Location = New System.Drawing.Point(101, 34)
        Me.Label108.Name = "Label108"
        Me.Label108.Size = New System.Drawing.Size(24, 16)
        Me.Label108.TabIndex = 109
        Me.Label108.Text = "in"
        '
        'S5_tb
        '
        Me.S5_tb.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_tb.Location = New System.Drawing.Point(53, 84)
        Me.S5_tb.Name = "S5_tb"
        Me.S5_tb.Size = New System.Drawing.Size(48, 20)
        Me.S5_tb.TabIndex = 105
        Me.S5_tb.Text = "0"
        '
        'Label109
        '
        Me.Label109.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label109.Location = New System.Drawing.Point(25, 84)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(24, 16)
        Me.Label109.TabIndex = 104
        Me.Label109.Text = "tb"
        Me.Label109.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label110
        '
        Me.Label110.Location = New System.Drawing.Point(101, 86)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(24, 16)
        Me.Label110.TabIndex = 106
        Me.Label110.Text = "in"
        '
        'S5_b
        '
        Me.S5_b.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_b.Location = New System.Drawing.Point(53, 57)
        Me.S5_b.Name = "S5_b"
        Me.S5_b.Size = New System.Drawing.Size(48, 20)
        Me.S5_b.TabIndex = 102
        Me.S5_b.Text = "0"
        '
        'Label111
        '
        Me.Label111.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label111.Location = New System.Drawing.Point(26, 58)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(24, 16)
        Me.Label111.TabIndex = 101
        Me.Label111.Text = "B"
        Me.Label111.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label112
        '
        Me.Label112.Location = New System.Drawing.Point(101, 59)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(24, 16)
        Me.Label112.TabIndex = 103
        Me.Label112.Text = "in"
        '
        'S5_h
        '
        Me.S5_h.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_h.Location = New System.Drawing.Point(53, 7)
        Me.S5_h.Name = "S5_h"
        Me.S5_h.Size = New System.Drawing.Size(48, 20)
        Me.S5_h.TabIndex = 99
        Me.S5_h.Text = "0"
        '
        'Label113
        '
        Me.Label113.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label113.Location = New System.Drawing.Point(20, 7)
        Me.Label113.Name = "Label113"
        Me.Label113.Size = New System.Drawing.Size(32, 19)
        Me.Label113.TabIndex = 98
        Me.Label113.Text = "H"
        Me.Label113.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label114
        '
        Me.Label114.Location = New System.Drawing.Point(101, 9)
        Me.Label114.Name = "Label114"
        Me.Label114.Size = New System.Drawing.Size(24, 16)
        Me.Label114.TabIndex = 100
        Me.Label114.Text = "in"
        '
        'GroupBox29
        '
        Me.GroupBox29.Controls.Add(Me.Panel25)
        Me.GroupBox29.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox29.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox29.Name = "GroupBox29"
        Me.GroupBox29.Size = New System.Drawing.Size(336, 59)
        Me.GroupBox29.TabIndex = 108
        Me.GroupBox29.TabStop = False
        Me.GroupBox29.Text = "Material Properties"
        '
        'Panel25
        '
        Me.Panel25.Controls.Add(Me.Label115)
        Me.Panel25.Controls.Add(Me.TXT_S5_FyI)
        Me.Panel25.Controls.Add(Me.Label116)
        Me.Panel25.Controls.Add(Me.CBX_S5STEEL)
        Me.Panel25.Controls.Add(Me.Label117)
        Me.Panel25.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel25.Location = New System.Drawing.Point(3, 16)
        Me.Panel25.Name = "Panel25"
        Me.Panel25.Size = New System.Drawing.Size(330, 40)
        Me.Panel25.TabIndex = 105
        '
        'Label115
        '
        Me.Label115.Location = New System.Drawing.Point(7, 10)
        Me.Label115.Name = "Label115"
        Me.Label115.Size = New System.Drawing.Size(81, 16)
        Me.Label115.TabIndex = 74
        Me.Label115.Text = "Steel mat."
        Me.Label115.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S5_FyI
        '
        Me.TXT_S5_FyI.Enabled = False
        Me.TXT_S5_FyI.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S5_FyI.Location = New System.Drawing.Point(211, 9)
        Me.TXT_S5_FyI.Name = "TXT_S5_FyI"
        Me.TXT_S5_FyI.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S5_FyI.TabIndex = 72
        '
        'Label116
        '
        Me.Label116.Location = New System.Drawing.Point(281, 12)
        Me.Label116.Name = "Label116"
        Me.Label116.Size = New System.Drawing.Size(24, 16)
        Me.Label116.TabIndex = 71
        Me.Label116.Text = "ksi"
        '
        'CBX_S5STEEL
        '
        Me.CBX_S5STEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S5STEEL.FormattingEnabled = True
        Me.CBX_S5STEEL.Location = New System.Drawing.Point(90, 10)
        Me.CBX_S5STEEL.Name = "CBX_S5STEEL"
        Me.CBX_S5STEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S5STEEL.TabIndex = 73
        '
        'Label117
        '
        Me.Label117.Location = New System.Drawing.Point(183, 10)
        Me.Label117.Name = "Label117"
        Me.Label117.Size = New System.Drawing.Size(24, 16)
        Me.Label117.TabIndex = 70
        Me.Label117.Text = "fc'"
        Me.Label117.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage11
        '
        Me.TabPage11.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage11.Controls.Add(Me.GroupBox30)
        Me.TabPage11.Controls.Add(Me.GroupBox31)
        Me.TabPage11.Location = New System.Drawing.Point(4, 22)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage11.Size = New System.Drawing.Size(342, 316)
        Me.TabPage11.TabIndex = 2
        Me.TabPage11.Text = "Concrete Grouting"
        '
        'GroupBox30
        '
        Me.GroupBox30.Controls.Add(Me.PNL_S5Rein)
        Me.GroupBox30.Controls.Add(Me.CHK_S5Rein)
        Me.GroupBox30.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox30.Location = New System.Drawing.Point(3, 106)
        Me.GroupBox30.Name = "GroupBox30"
        Me.GroupBox30.Size = New System.Drawing.Size(336, 204)
        Me.GroupBox30.TabIndex = 117
        Me.GroupBox30.TabStop = False
        Me.GroupBox30.Text = "Longitudinal Reinforcement"
        '
        'PNL_S5Rein
        '
        Me.PNL_S5Rein.Controls.Add(Me.S5_hc)
        Me.PNL_S5Rein.Controls.Add(Me.Label118)
        Me.PNL_S5Rein.Controls.Add(Me.Label119)
        Me.PNL_S5Rein.Controls.Add(Me.TXT_S5_FyRein)
        Me.PNL_S5Rein.Controls.Add(Me.Label120)
        Me.PNL_S5Rein.Controls.Add(Me.CBX_S5STEELREIN)
        Me.PNL_S5Rein.Controls.Add(Me.Label121)
        Me.PNL_S5Rein.Controls.Add(Me.Label122)
        Me.PNL_S5Rein.Controls.Add(Me.S5_Nbundle)
        Me.PNL_S5Rein.Controls.Add(Me.S5_dbar)
        Me.PNL_S5Rein.Controls.Add(Me.Label123)
        Me.PNL_S5Rein.Controls.Add(Me.Label124)
        Me.PNL_S5Rein.Controls.Add(Me.S5_Nlong)
        Me.PNL_S5Rein.Controls.Add(Me.Label125)
        Me.PNL_S5Rein.Controls.Add(Me.Label126)
        Me.PNL_S5Rein.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S5Rein.Location = New System.Drawing.Point(3, 40)
        Me.PNL_S5Rein.Name = "PNL_S5Rein"
        Me.PNL_S5Rein.Size = New System.Drawing.Size(330, 161)
        Me.PNL_S5Rein.TabIndex = 105
        '
        'S5_hc
        '
        Me.S5_hc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_hc.Location = New System.Drawing.Point(53, 46)
        Me.S5_hc.Name = "S5_hc"
        Me.S5_hc.Size = New System.Drawing.Size(48, 20)
        Me.S5_hc.TabIndex = 121
        Me.S5_hc.Text = "0"
        '
        'Label118
        '
        Me.Label118.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label118.Location = New System.Drawing.Point(22, 47)
        Me.Label118.Name = "Label118"
        Me.Label118.Size = New System.Drawing.Size(24, 16)
        Me.Label118.TabIndex = 120
        Me.Label118.Text = "hc"
        Me.Label118.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label119
        '
        Me.Label119.Location = New System.Drawing.Point(104, 48)
        Me.Label119.Name = "Label119"
        Me.Label119.Size = New System.Drawing.Size(24, 16)
        Me.Label119.TabIndex = 122
        Me.Label119.Text = "in"
        '
        'TXT_S5_FyRein
        '
        Me.TXT_S5_FyRein.Enabled = False
        Me.TXT_S5_FyRein.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S5_FyRein.Location = New System.Drawing.Point(222, 15)
        Me.TXT_S5_FyRein.Name = "TXT_S5_FyRein"
        Me.TXT_S5_FyRein.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S5_FyRein.TabIndex = 118
        '
        'Label120
        '
        Me.Label120.Location = New System.Drawing.Point(289, 18)
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(24, 16)
    End Sub

End Class
