Partial Class FRM_NonhelicalSection
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Me.PNL_S7Grout.Controls.Add(Me.S7_Dgrout)
        Me.PNL_S7Grout.Controls.Add(Me.Label95)
        Me.PNL_S7Grout.Controls.Add(Me.Label96)
        Me.PNL_S7Grout.Controls.Add(Me.Label97)
        Me.PNL_S7Grout.Controls.Add(Me.TXT_S7_FcGrout)
        Me.PNL_S7Grout.Controls.Add(Me.Label98)
        Me.PNL_S7Grout.Controls.Add(Me.CBX_S7CONGROUT)
        Me.PNL_S7Grout.Controls.Add(Me.Label99)
        Me.PNL_S7Grout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S7Grout.Location = New System.Drawing.Point(3, 37)
        Me.PNL_S7Grout.Name = "PNL_S7Grout"
        Me.PNL_S7Grout.Size = New System.Drawing.Size(330, 63)
        Me.PNL_S7Grout.TabIndex = 105
        '
        'S7_Dgrout
        '
        Me.S7_Dgrout.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S7_Dgrout.Location = New System.Drawing.Point(64, 34)
        Me.S7_Dgrout.Name = "S7_Dgrout"
        Me.S7_Dgrout.Size = New System.Drawing.Size(48, 20)
        Me.S7_Dgrout.TabIndex = 116
        Me.S7_Dgrout.Text = "0"
        '
        'Label95
        '
        Me.Label95.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label95.Location = New System.Drawing.Point(13, 34)
        Me.Label95.Name = "Label95"
        Me.Label95.Size = New System.Drawing.Size(49, 18)
        Me.Label95.TabIndex = 115
        Me.Label95.Text = "Dgrout"
        Me.Label95.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label96
        '
        Me.Label96.Location = New System.Drawing.Point(5, 9)
        Me.Label96.Name = "Label96"
        Me.Label96.Size = New System.Drawing.Size(102, 20)
        Me.Label96.TabIndex = 74
        Me.Label96.Text = "Concrete Grout mat."
        Me.Label96.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label97
        '
        Me.Label97.Location = New System.Drawing.Point(117, 37)
        Me.Label97.Name = "Label97"
        Me.Label97.Size = New System.Drawing.Size(24, 16)
        Me.Label97.TabIndex = 117
        Me.Label97.Text = "in"
        '
        'TXT_S7_FcGrout
        '
        Me.TXT_S7_FcGrout.Enabled = False
        Me.TXT_S7_FcGrout.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S7_FcGrout.Location = New System.Drawing.Point(228, 9)
        Me.TXT_S7_FcGrout.Name = "TXT_S7_FcGrout"
        Me.TXT_S7_FcGrout.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S7_FcGrout.TabIndex = 72
        '
        'Label98
        '
        Me.Label98.Location = New System.Drawing.Point(298, 12)
        Me.Label98.Name = "Label98"
        Me.Label98.Size = New System.Drawing.Size(24, 16)
        Me.Label98.TabIndex = 71
        Me.Label98.Text = "ksi"
        '
        'CBX_S7CONGROUT
        '
        Me.CBX_S7CONGROUT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S7CONGROUT.FormattingEnabled = True
        Me.CBX_S7CONGROUT.Location = New System.Drawing.Point(107, 9)
        Me.CBX_S7CONGROUT.Name = "CBX_S7CONGROUT"
        Me.CBX_S7CONGROUT.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S7CONGROUT.TabIndex = 73
        '
        'Label99
        '
        Me.Label99.Location = New System.Drawing.Point(200, 10)
        Me.Label99.Name = "Label99"
        Me.Label99.Size = New System.Drawing.Size(24, 16)
        Me.Label99.TabIndex = 70
        Me.Label99.Text = "fc'"
        Me.Label99.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage9
        '
        Me.TabPage9.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage9.Controls.Add(Me.GroupBox27)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage9.Size = New System.Drawing.Size(342, 316)
        Me.TabPage9.TabIndex = 3
        Me.TabPage9.Text = "External Casing"
        '
        'GroupBox27
        '
        Me.GroupBox27.Controls.Add(Me.PNL_S7EX)
        Me.GroupBox27.Controls.Add(Me.CHK_S7Ex)
        Me.GroupBox27.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox27.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox27.Name = "GroupBox27"
        Me.GroupBox27.Size = New System.Drawing.Size(336, 110)
        Me.GroupBox27.TabIndex = 116
        Me.GroupBox27.TabStop = False
        Me.GroupBox27.Text = "External Casing"
        '
        'PNL_S7EX
        '
        Me.PNL_S7EX.Controls.Add(Me.S7_Dex)
        Me.PNL_S7EX.Controls.Add(Me.Label100)
        Me.PNL_S7EX.Controls.Add(Me.Label101)
        Me.PNL_S7EX.Controls.Add(Me.TXT_S7_FyEx)
        Me.PNL_S7EX.Controls.Add(Me.Label102)
        Me.PNL_S7EX.Controls.Add(Me.CBX_S7STEELEXCAS)
        Me.PNL_S7EX.Controls.Add(Me.Label103)
        Me.PNL_S7EX.Controls.Add(Me.S7_tfEX)
        Me.PNL_S7EX.Controls.Add(Me.Label104)
        Me.PNL_S7EX.Controls.Add(Me.Label105)
        Me.PNL_S7EX.Controls.Add(Me.Label106)
        Me.PNL_S7EX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S7EX.Location = New System.Drawing.Point(3, 42)
        Me.PNL_S7EX.Name = "PNL_S7EX"
        Me.PNL_S7EX.Size = New System.Drawing.Size(330, 65)
        Me.PNL_S7EX.TabIndex = 105
        '
        'S7_Dex
        '
        Me.S7_Dex.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S7_Dex.Location = New System.Drawing.Point(198, 40)
        Me.S7_Dex.Name = "S7_Dex"
        Me.S7_Dex.Size = New System.Drawing.Size(48, 20)
        Me.S7_Dex.TabIndex = 116
        Me.S7_Dex.Text = "0"
        '
        'Label100
        '
        Me.Label100.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label100.Location = New System.Drawing.Point(167, 42)
        Me.Label100.Name = "Label100"
        Me.Label100.Size = New System.Drawing.Size(33, 16)
        Me.Label100.TabIndex = 115
        Me.Label100.Text = "Dex"
        Me.Label100.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label101
        '
        Me.Label101.Location = New System.Drawing.Point(250, 43)
        Me.Label101.Name = "Label101"
        Me.Label101.Size = New System.Drawing.Size(24, 16)
        Me.Label101.TabIndex = 117
        Me.Label101.Text = "in"
        '
        'TXT_S7_FyEx
        '
        Me.TXT_S7_FyEx.Enabled = False
        Me.TXT_S7_FyEx.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S7_FyEx.Location = New System.Drawing.Point(223, 14)
        Me.TXT_S7_FyEx.Name = "TXT_S7_FyEx"
        Me.TXT_S7_FyEx.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S7_FyEx.TabIndex = 113
        '
        'Label102
        '
        Me.Label102.Location = New System.Drawing.Point(290, 17)
        Me.Label102.Name = "Label102"
        Me.Label102.Size = New System.Drawing.Size(24, 16)
        Me.Label102.TabIndex = 112
        Me.Label102.Text = "ksi"
        '
        'CBX_S7STEELEXCAS
        '
        Me.CBX_S7STEELEXCAS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S7STEELEXCAS.FormattingEnabled = True
        Me.CBX_S7STEELEXCAS.Location = New System.Drawing.Point(98, 14)
        Me.CBX_S7STEELEXCAS.Name = "CBX_S7STEELEXCAS"
        Me.CBX_S7STEELEXCAS.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S7STEELEXCAS.TabIndex = 114
        '
        'Label103
        '
        Me.Label103.Location = New System.Drawing.Point(195, 14)
        Me.Label103.Name = "Label103"
        Me.Label103.Size = New System.Drawing.Size(24, 16)
        Me.Label103.TabIndex = 111
        Me.Label103.Text = "fy"
        Me.Label103.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S7_tfEX
        '
        Me.S7_tfEX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S7_tfEX.Location = New System.Drawing.Point(75, 41)
        Me.S7_tfEX.Name = "S7_tfEX"
        Me.S7_tfEX.Size = New System.Drawing.Size(48, 20)
        Me.S7_tfEX.TabIndex = 105
        Me.S7_tfEX.Text = "0"
        '
        'Label104
        '
        Me.Label104.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label104.Location = New System.Drawing.Point(50, 42)
        Me.Label104.Name = "Label104"
        Me.Label104.Size = New System.Drawing.Size(24, 16)
        Me.Label104.TabIndex = 104
        Me.Label104.Text = "tf"
        Me.Label104.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label105
        '
        Me.Label105.Location = New System.Drawing.Point(3, 11)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(93, 26)
        Me.Label105.TabIndex = 110
        Me.Label105.Text = "Casing Steel mat."
        Me.Label105.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label106
        '
        Me.Label106.Location = New System.Drawing.Point(127, 44)
        Me.Label106.Name = "Label106"
        Me.Label106.Size = New System.Drawing.Size(24, 16)
        Me.Label106.TabIndex = 106
        Me.Label106.Text = "in"
        '
        'CHK_S7Ex
        '
        Me.CHK_S7Ex.AutoSize = True
        Me.CHK_S7Ex.Location = New System.Drawing.Point(20, 19)
        Me.CHK_S7Ex.Name = "CHK_S7Ex"
        Me.CHK_S7Ex.Size = New System.Drawing.Size(99, 17)
        Me.CHK_S7Ex.TabIndex = 105
        Me.CHK_S7Ex.Text = "External Casing"
        Me.CHK_S7Ex.UseVisualStyleBackColor = True
        '
        'TAB_StCirc
        '
        Me.TAB_StCirc.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_StCirc.Controls.Add(Me.TabControl7)
        Me.TAB_StCirc.Location = New System.Drawing.Point(4, 22)
        Me.TAB_StCirc.Name = "TAB_StCirc"
        Me.TAB_StCirc.Size = New System.Drawing.Size(350, 342)
        Me.TAB_StCirc.TabIndex = 6
        Me.TAB_StCirc.Text = "Steel Solid Circula"
        '
        'TabControl7
        '
        Me.TabControl7.Controls.Add(Me.TabPage19)
        Me.TabControl7.Controls.Add(Me.TabPage20)
        Me.TabControl7.Controls.Add(Me.TabPage21)
        Me.TabControl7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl7.Location = New System.Drawing.Point(0, 0)
        Me.TabControl7.Name = "TabControl7"
        Me.TabControl7.SelectedIndex = 0
        Me.TabControl7.Size = New System.Drawing.Size(350, 342)
        Me.TabControl7.TabIndex = 3
        '
        'TabPage19
        '
        Me.TabPage19.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage19.Controls.Add(Me.GroupBox43)
        Me.TabPage19.Controls.Add(Me.GroupBox44)
        Me.TabPage19.Location = New System.Drawing.Point(4, 22)
        Me.TabPage19.Name = "TabPage19"
        Me.TabPage19.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage19.Size = New System.Drawing.Size(342, 316)
        Me.TabPage19.TabIndex = 0
        Me.TabPage19.Text = "Steel Section"
        '
        'GroupBox43
        '
        Me.GroupBox43.Controls.Add(Me.Panel41)
        Me.GroupBox43.Controls.Add(Me.Panel42)
        Me.GroupBox43.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox43.Location = New System.Drawing.Point(3, 62)
        Me.GroupBox43.Name = "GroupBox43"
        Me.GroupBox43.Size = New System.Drawing.Size(336, 164)
        Me.GroupBox43.TabIndex = 111
        Me.GroupBox43.TabStop = False
        Me.GroupBox43.Text = "Dimensions"
        '
        'Panel41
        '
        Me.Panel41.Controls.Add(Me.Label211)
        Me.Panel41.Controls.Add(Me.TextBox54)
        Me.Panel41.Controls.Add(Me.Label212)
        Me.Panel41.Controls.Add(Me.Label213)
        Me.Panel41.Controls.Add(Me.Label214)
        Me.Panel41.Controls.Add(Me.TextBox55)
        Me.Panel41.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel41.Location = New System.Drawing.Point(186, 16)
        Me.Panel41.Name = "Panel41"
        Me.Panel41.Size = New System.Drawing.Size(147, 145)
        Me.Panel41.TabIndex = 106
        '
        'Label211
        '
        Me.Label211.Location = New System.Drawing.Point(92, 37)
        Me.Label211.Name = "Label211"
        Me.Label211.Size = New System.Drawing.Size(32, 16)
        Me.Label211.TabIndex = 121
        Me.Label211.Text = "in^4"
        '
        'TextBox54
        '
        Me.TextBox54.Location = New System.Drawing.Point(44, 37)
        Me.TextBox54.Name = "TextBox54"
        Me.TextBox54.Size = New System.Drawing.Size(48, 20)
        Me.TextBox54.TabIndex = 120
        Me.TextBox54.Text = "0"
        '
        'Label212
        '
        Me.Label212.Location = New System.Drawing.Point(20, 37)
        Me.Label212.Name = "Label212"
        Me.Label212.Size = New System.Drawing.Size(24, 16)
        Me.Label212.TabIndex = 119
        Me.Label212.Text = "Ixx"
        Me.Label212.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label213
        '
        Me.Label213.Location = New System.Drawing.Point(93, 14)
        Me.Label213.Name = "Label213"
        Me.Label213.Size = New System.Drawing.Size(32, 16)
        Me.Label213.TabIndex = 118
        Me.Label213.Text = "in^2"
        '
        'Label214
        '
        Me.Label214.Location = New System.Drawing.Point(29, 14)
        Me.Label214.Name = "Label214"
        Me.Label214.Size = New System.Drawing.Size(16, 16)
        Me.Label214.TabIndex = 116
        Me.Label214.Text = "A"
        Me.Label214.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox55
        '
        Me.TextBox55.Enabled = False
        Me.TextBox55.Location = New System.Drawing.Point(45, 14)
        Me.TextBox55.Name = "TextBox55"
        Me.TextBox55.Size = New System.Drawing.Size(48, 20)
        Me.TextBox55.TabIndex = 117
        Me.TextBox55.Text = "0"
        '
        'Panel42
        '
        Me.Panel42.Controls.Add(Me.S8_D)
        Me.Panel42.Controls.Add(Me.Label221)
        Me.Panel42.Controls.Add(Me.Label222)
        Me.Panel42.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel42.Location = New System.Drawing.Point(3, 16)
        Me.Panel42.Name = "Panel42"
        Me.Panel42.Size = New System.Drawing.Size(183, 145)
        Me.Panel42.TabIndex = 105
        '
        'S8_D
        '
        Me.S8_D.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S8_D.Location = New System.Drawing.Point(53, 7)
        Me.S8_D.Name = "S8_D"
        Me.S8_D.Size = New System.Drawing.Size(48, 20)
        Me.S8_D.TabIndex = 99
        Me.S8_D.Text = "0"
        '
        'Label221
        '
        Me.Label221.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label221.Location = New System.Drawing.Point(20, 7)
        Me.Label221.Name = "Label221"
        Me.Label221.Size = New System.Drawing.Size(32, 19)
        Me.Label221.TabIndex = 98
        Me.Label221.Text = "D"
        Me.Label221.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label222
        '
        Me.Label222.Location = New System.Drawing.Point(101, 9)
        Me.Label222.Name = "Label222"
        Me.Label222.Size = New System.Drawing.Size(24, 16)
        Me.Label222.TabIndex = 100
        Me.Label222.Text = "in"
        '
        'GroupBox44
        '
        Me.GroupBox44.Controls.Add(Me.Panel43)
        Me.GroupBox44.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox44.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox44.Name = "GroupBox44"
        Me.GroupBox44.Size = New System.Drawing.Size(336, 59)
        Me.GroupBox44.TabIndex = 108
        Me.GroupBox44.TabStop = False
        Me.GroupBox44.Text = "Material Properties"
        '
        'Panel43
        '
        Me.Panel43.Controls.Add(Me.Label223)
        Me.Panel43.Controls.Add(Me.TXT_S8_FyI)
        Me.Panel43.Controls.Add(Me.Label224)
        Me.Panel43.Controls.Add(Me.CBX_S8STEEL)
        Me.Panel43.Controls.Add(Me.Label225)
        Me.Panel43.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel43.Location = New System.Drawing.Point(3, 16)
        Me.Panel43.Name = "Panel43"
        Me.Panel43.Size = New System.Drawing.Size(330, 40)
        Me.Panel43.TabIndex = 105
        '
        'Label223
        '
        Me.Label223.Location = New System.Drawing.Point(7, 10)
        Me.Label223.Name = "Label223"
        Me.Label223.Size = New System.Drawing.Size(81, 16)
        Me.Label223.TabIndex = 74
        Me.Label223.Text = "Steel mat."
        Me.Label223.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S8_FyI
        '
        Me.TXT_S8_FyI.Enabled = False
        Me.TXT_S8_FyI.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S8_FyI.Location = New System.Drawing.Point(211, 9)
        Me.TXT_S8_FyI.Name = "TXT_S8_FyI"
        Me.TXT_S8_FyI.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S8_FyI.TabIndex = 72
        '
        'Label224
        '
        Me.Label224.Location = New System.Drawing.Point(281, 12)
        Me.Label224.Name = "Label224"
        Me.Label224.Size = New System.Drawing.Size(24, 16)
        Me.Label224.TabIndex = 71
        Me.Label224.Text = "ksi"
        '
        'CBX_S8STEEL
        '
        Me.CBX_S8STEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S8STEEL.FormattingEnabled = True
        Me.CBX_S8STEEL.Location = New System.Drawing.Point(90, 10)
        Me.CBX_S8STEEL.Name = "CBX_S8STEEL"
        Me.CBX_S8STEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S8STEEL.TabIndex = 73
        '
        'Label225
        '
        Me.Label225.Location = New System.Drawing.Point(183, 10)
        Me.Label225.Name = "Label225"
        Me.Label225.Size = New System.Drawing.Size(24, 16)
        Me.Label225.TabIndex = 70
        Me.Label225.Text = "fc'"
        Me.Label225.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage20
        '
        Me.TabPage20.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage20.Controls.Add(Me.GroupBox45)
        Me.TabPage20.Controls.Add(Me.GroupBox46)
        Me.TabPage20.Location = New System.Drawing.Point(4, 22)
        Me.TabPage20.Name = "TabPage20"
        Me.TabPage20.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage20.Size = New System.Drawing.Size(342, 316)
        Me.TabPage20.TabIndex = 2
        Me.TabPage20.Text = "Concrete Grouting"
        '
        'GroupBox45
        '
        Me.GroupBox45.Controls.Add(Me.PNL_S8Rein)
        Me.GroupBox45.Controls.Add(Me.CHK_S8Rein)
        Me.GroupBox45.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox45.Location = New System.Drawing.Point(3, 106)
        Me.GroupBox45.Name = "GroupBox45"
        Me.GroupBox45.Size = New System.Drawing.Size(336, 204)
        Me.GroupBox45.TabIndex = 117
        Me.GroupBox45.TabStop = False
        Me.GroupBox45.Text = "Longitudinal Reinforcement"
        '
        'PNL_S8Rein
        '
        Me.PNL_S8Rein.Controls.Add(Me.S8_hc)
        Me.PNL_S8Rein.Controls.Add(Me.Label226)
        Me.PNL_S8Rein.Controls.Add(Me.Label227)
        Me.PNL_S8Rein.Controls.Add(Me.TXT_S8_FyRein)
        Me.PNL_S8Rein.Controls.Add(Me.Label228)
        Me.PNL_S8Rein.Controls.Add(Me.CBX_S8STEELREIN)
        Me.PNL_S8Rein.Controls.Add(Me.Label229)
        Me.PNL_S8Rein.Controls.Add(Me.Label230)
        Me.PNL_S8Rein.Controls.Add(Me.S8_Nbundle)
        Me.PNL_S8Rein.Controls.Add(Me.S8_dbar)
        Me.PNL_S8Rein.Controls.Add(Me.Label231)
        Me.PNL_S8Rein.Controls.Add(Me.Label232)
        Me.PNL_S8Rein.Controls.Add(Me.S8_Nlong)
        Me.PNL_S8Rein.Controls.Add(Me.Label233)
        Me.PNL_S8Rein.Controls.Add(Me.Label234)
        Me.PNL_S8Rein.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S8Rein.Location = New System.Drawing.Point(3, 40)
        Me.PNL_S8Rein.Name = "PNL_S8Rein"
        Me.PNL_S8Rein.Size = New System.Drawing.Size(330, 161)
        Me.PNL_S8Rein.TabIndex = 105
        '
        'S8_hc
        '
        Me.S8_hc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S8_hc.Location = New System.Drawing.Point(53, 46)
        Me.S8_hc.Name = "S8_hc"
        Me.S8_hc.Size = New System.Drawing.Size(48, 20)
        Me.S8_hc.TabIndex = 121
        Me.S8_hc.Text = "0"
        '
        'Label226
        '
        Me.Label226.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label226.Location = New System.Drawing.Point(22, 47)
        Me.Label226.Name = "Label226"
        Me.Label226.Size = New System.Drawing.Size(24, 16)
        Me.Label226.TabIndex = 120
        Me.Label226.Text = "hc"
        Me.Label226.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label227
        '
        Me.Label227.Location = New System.Drawing.Point(104, 48)
        Me.Label227.Name = "Label227"
        Me.Label227.Size = New System.Drawing.Size(24, 16)
        Me.Label227.TabIndex = 122
        Me.Label227.Text = "in"
        '
        'TXT_S8_FyRein
        '
        Me.TXT_S8_FyRein.Enabled = False
        Me.TXT_S8_FyRein.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S8_FyRein.Location = New System.Drawing.Point(222, 15)
        Me.TXT_S8_FyRein.Name = "TXT_S8_FyRein"
        Me.TXT_S8_FyRein.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S8_FyRein.TabIndex = 118
        '
        'Label228
        '
        Me.Label228.Location = New System.Drawing.Point(289, 18)
        Me.Label228.Name = "Label228"
        Me.Label228.Size = New System.Drawing.Size(24, 16)
        Me.Label228.TabIndex = 117
        Me.Label228.Text = "ksi"
        '
        'CBX_S8STEELREIN
        '
        Me.CBX_S8STEELREIN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S8STEELREIN.FormattingEnabled = True
        Me.CBX_S8STEELREIN.Location = New System.Drawing.Point(97, 15)
        Me.CBX_S8STEELREIN.Name = "CBX_S8STEELREIN"
        Me.CBX_S8STEELREIN.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S8STEELREIN.TabIndex = 119
        '
        'Label229
        '
        Me.Label229.Location = New System.Drawing.Point(194, 15)
        Me.Label229.Name = "Label229"
        Me.Label229.Size = New System.Drawing.Size(24, 16)
        Me.Label229.TabIndex = 116
        Me.Label229.Text = "fy"
        Me.Label229.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label230
        '
        Me.Label230.Location = New System.Drawing.Point(5, 12)
        Me.Label230.Name = "Label230"
        Me.Label230.Size = New System.Drawing.Size(93, 26)
        Me.Label230.TabIndex = 115
        Me.Label230.Text = "Reinf. Steel mat."
        Me.Label230.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S8_Nbundle
        '
        Me.S8_Nbundle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.S8_Nbundle.FormattingEnabled = True
        Me.S8_Nbundle.Items.AddRange(New Object() {"1", "2", "3"})
        Me.S8_Nbundle.Location = New System.Drawing.Point(227, 79)
        Me.S8_Nbundle.Name = "S8_Nbundle"
        Me.S8_Nbundle.Size = New System.Drawing.Size(51, 21)
        Me.S8_Nbundle.TabIndex = 107
        '
        'S8_dbar
        '
        Me.S8_dbar.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S8_dbar.Location = New System.Drawing.Point(229, 133)
        Me.S8_dbar.Name = "S8_dbar"
        Me.S8_dbar.Size = New System.Drawing.Size(48, 20)
        Me.S8_dbar.TabIndex = 105
        Me.S8_dbar.Text = "0"
        '
        'Label231
        '
        Me.Label231.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label231.Location = New System.Drawing.Point(22, 134)
        Me.Label231.Name = "Label231"
        Me.Label231.Size = New System.Drawing.Size(80, 17)
        Me.Label231.TabIndex = 104
        Me.Label231.Text = "Bar Diameter"
        Me.Label231.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label232
        '
        Me.Label232.Location = New System.Drawing.Point(277, 135)
        Me.Label232.Name = "Label232"
        Me.Label232.Size = New System.Drawing.Size(24, 16)
        Me.Label232.TabIndex = 106
        Me.Label232.Text = "in"
        '
        'S8_Nlong
        '
        Me.S8_Nlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S8_Nlong.Location = New System.Drawing.Point(229, 106)
        Me.S8_Nlong.Name = "S8_Nlong"
        Me.S8_Nlong.Size = New System.Drawing.Size(48, 20)
        Me.S8_Nlong.TabIndex = 102
        Me.S8_Nlong.Text = "0"
        '
        'Label233
        '
        Me.Label233.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label233.Location = New System.Drawing.Point(14, 106)
        Me.Label233.Name = "Label233"
        Me.Label233.Size = New System.Drawing.Size(206, 19)
        Me.Label233.TabIndex = 101
        Me.Label233.Text = "Number of bars/bundles in section"
        Me.Label233.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label234
        '
        Me.Label234.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label234.Location = New System.Drawing.Point(19, 79)
        Me.Label234.Name = "Label234"
        Me.Label234.Size = New System.Drawing.Size(139, 21)
        Me.Label234.TabIndex = 98
        Me.Label234.Text = "Single Bars Per Bundle"
        Me.Label234.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_S8Rein
        '
        Me.CHK_S8Rein.AutoSize = True
        Me.CHK_S8Rein.Location = New System.Drawing.Point(8, 17)
        Me.CHK_S8Rein.Name = "CHK_S8Rein"
        Me.CHK_S8Rein.Size = New System.Drawing.Size(155, 17)
        Me.CHK_S8Rein.TabIndex = 118
        Me.CHK_S8Rein.Text = "Longitudinal Reinforcement"
        Me.CHK_S8Rein.UseVisualStyleBackColor = True
        '
        'GroupBox46
        '
        Me.GroupBox46.Controls.Add(Me.CHK_S8Grout)
        Me.GroupBox46.Controls.Add(Me.PNL_S8Grout)
        Me.GroupBox46.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox46.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox46.Name = "GroupBox46"
        Me.GroupBox46.Size = New System.Drawing.Size(336, 103)
        Me.GroupBox46.TabIndex = 114
        Me.GroupBox46.TabStop = False
        Me.GroupBox46.Text = "Concrete Grouting Properties"
        '
        'CHK_S8Grout
        '
        Me.CHK_S8Grout.AutoSize = True
        Me.CHK_S8Grout.Location = New System.Drawing.Point(8, 19)
        Me.CHK_S8Grout.Name = "CHK_S8Grout"
        Me.CHK_S8Grout.Size = New System.Drawing.Size(112, 17)
        Me.CHK_S8Grout.TabIndex = 115
        Me.CHK_S8Grout.Text = "Concrete Grouting"
        Me.CHK_S8Grout.UseVisualStyleBackColor = True
        '
        'PNL_S8Grout
        '
        Me.PNL_S8Grout.Controls.Add(Me.S8_Dgrout)
        Me.PNL_S8Grout.Controls.Add(Me.Label235)
        Me.PNL_S8Grout.Controls.Add(Me.Label236)
        Me.PNL_S8Grout.Controls.Add(Me.Label237)
        Me.PNL_S8Grout.Controls.Add(Me.TXT_S8_FcGrout)
        Me.PNL_S8Grout.Controls.Add(Me.Label238)
        Me.PNL_S8Grout.Controls.Add(Me.CBX_S8CONGROUT)
        Me.PNL_S8Grout.Controls.Add(Me.Label239)
        Me.PNL_S8Grout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S8Grout.Location = New System.Drawing.Point(3, 37)
        Me.PNL_S8Grout.Name = "PNL_S8Grout"
        Me.PNL_S8Grout.Size = New System.Drawing.Size(330, 63)
        Me.PNL_S8Grout.TabIndex = 105
        '
        'S8_Dgrout
        '
        Me.S8_Dgrout.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S8_Dgrout.Location = New System.Drawing.Point(64, 34)
        Me.S8_Dgrout.Name = "S8_Dgrout"
        Me.S8_Dgrout.Size = New System.Drawing.Size(48, 20)
        Me.S8_Dgrout.TabIndex = 116
        Me.S8_Dgrout.Text = "0"
        '
        'Label235
        '
        Me.Label235.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label235.Location = New System.Drawing.Point(13, 34)
        Me.Label235.Name = "Label235"
        Me.Label235.Size = New System.Drawing.Size(49, 18)
        Me.Label235.TabIndex = 115
        Me.Label235.Text = "Dgrout"
        Me.Label235.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label236
        '
        Me.Label236.Location = New System.Drawing.Point(5, 9)
        Me.Label236.Name = "Label236"
        Me.Label236.Size = New System.Drawing.Size(102, 20)
        Me.Label236.TabIndex = 74
        Me.Label236.Text = "Concrete Grout mat."
        Me.Label236.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label237
        '
        Me.Label237.Location = New System.Drawing.Point(117, 37)
        Me.Label237.Name = "Label237"
        Me.Label237.Size = New System.Drawing.Size(24, 16)
        Me.Label237.TabIndex = 117
        Me.Label237.Text = "in"
        '
        'TXT_S8_FcGrout
        '
        Me.TXT_S8_FcGrout.Enabled = False
        Me.TXT_S8_FcGrout.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S8_FcGrout.Location = New System.Drawing.Point(228, 9)
        Me.TXT_S8_FcGrout.Name = "TXT_S8_FcGrout"
        Me.TXT_S8_FcGrout.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S8_FcGrout.TabIndex = 72
        '
        'Label238
        '
        Me.Label238.Location = New System.Drawing.Point(298, 12)
        Me.Label238.Name = "Label238"
        Me.Label238.Size = New System.Drawing.Size(24, 16)
        Me.Label238.TabIndex = 71
        Me.Label238.Text = "ksi"
        '
        'CBX_S8CONGROUT
        '
        Me.CBX_S8CONGROUT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S8CONGROUT.FormattingEnabled = True
        Me.CBX_S8CONGROUT.Location = New System.Drawing.Point(107, 9)
        Me.CBX_S8CONGROUT.Name = "CBX_S8CONGROUT"
        Me.CBX_S8CONGROUT.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S8CONGROUT.TabIndex = 73
        '
        'Label239
        '
        Me.Label239.Location = New System.Drawing.Point(200, 10)
        Me.Label239.Name = "Label239"
        Me.Label239.Size = New System.Drawing.Size(24, 16)
        Me.Label239.TabIndex = 70
        Me.Label239.Text = "fc'"
        Me.Label239.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage21
        '
        Me.TabPage21.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage21.Controls.Add(Me.GroupBox47)
        Me.TabPage21.Location = New System.Drawing.Point(4, 22)
        Me.TabPage21.Name = "TabPage21"
        Me.TabPage21.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage21.Size = New System.Drawing.Size(342, 316)
        Me.TabPage21.TabIndex = 3
        Me.TabPage21.Text = "External Casing"
        '
        'GroupBox47
        '
        Me.GroupBox47.Controls.Add(Me.PNL_S8EX)
        Me.GroupBox47.Controls.Add(Me.CHK_S8Ex)
        Me.GroupBox47.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox47.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox47.Name = "GroupBox47"
        Me.GroupBox47.Size = New System.Drawing.Size(336, 110)
        Me.GroupBox47.TabIndex = 116
        Me.GroupBox47.TabStop = False
        Me.GroupBox47.Text = "External Casing"
        '
        'PNL_S8EX
        '
        Me.PNL_S8EX.Controls.Add(Me.S8_Dex)
        Me.PNL_S8EX.Controls.Add(Me.Label240)
        Me.PNL_S8EX.Controls.Add(Me.Label241)
        Me.PNL_S8EX.Controls.Add(Me.TXT_S8_FyEx)
        Me.PNL_S8EX.Controls.Add(Me.Label242)
        Me.PNL_S8EX.Controls.Add(Me.CBX_S8STEELEXCAS)
        Me.PNL_S8EX.Controls.Add(Me.Label243)
        Me.PNL_S8EX.Controls.Add(Me.S8_tfEX)
        Me.PNL_S8EX.Controls.Add(Me.Label244)
        Me.PNL_S8EX.Controls.Add(Me.Label245)
        Me.PNL_S8EX.Controls.Add(Me.Label246)
        Me.PNL_S8EX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S8EX.Location = New System.Drawing.Point(3, 42)
        Me.PNL_S8EX.Name = "PNL_S8EX"
        Me.PNL_S8EX.Size = New System.Drawing.Size(330, 65)
        Me.PNL_S8EX.TabIndex = 105
        '
        'S8_Dex
        '
        Me.S8_Dex.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S8_Dex.Location = New System.Drawing.Point(198, 40)
        Me.S8_Dex.Name = "S8_Dex"
        Me.S8_Dex.Size = New System.Drawing.Size(48, 20)
        Me.S8_Dex.TabIndex = 116
        Me.S8_Dex.Text = "0"
        '
        'Label240
        '
        Me.Label240.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label240.Location = New System.Drawing.Point(167, 42)
        Me.Label240.Name = "Label240"
        Me.Label240.Size = New System.Drawing.Size(33, 16)
        Me.Label240.TabIndex = 115
        Me.Label240.Text = "Dex"
        Me.Label240.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label241
        '
        Me.Label241.Location = New System.Drawing.Point(250, 43)
        Me.Label241.Name = "Label241"
        Me.Label241.Size = New System.Drawing.Size(24, 16)
        Me.Label241.TabIndex = 117
        Me.Label241.Text = "in"
        '
        'TXT_S8_FyEx
        '
        Me.TXT_S8_FyEx.Enabled = False
        Me.TXT_S8_FyEx.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S8_FyEx.Location = New System.Drawing.Point(223, 14)
        Me.TXT_S8_FyEx.Name = "TXT_S8_FyEx"
        Me.TXT_S8_FyEx.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S8_FyEx.TabIndex = 113
        '
        'Label242
        '
        Me.Label242.Location = New System.Drawing.Point(290, 17)
        Me.Label242.Name = "Label242"
        Me.Label242.Size = New System.Drawing.Size(24, 16)
        Me.Label242.TabIndex = 112
        Me.Label242.Text = "ksi"
        '
        'CBX_S8STEELEXCAS
        '
        Me.CBX_S8STEELEXCAS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S8STEELEXCAS.FormattingEnabled = True
        Me.CBX_S8STEELEXCAS.Location = New System.Drawing.Point(98, 14)
        Me.CBX_S8STEELEXCAS.Name = "CBX_S8STEELEXCAS"
        Me.CBX_S8STEELEXCAS.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S8STEELEXCAS.TabIndex = 114
        '
        'Label243
        '
        Me.Label243.Location = New System.Drawing.Point(195, 14)
        Me.Label243.Name = "Label243"
        Me.Label243.Size = New System.Drawing.Size(24, 16)
        Me.Label243.TabIndex = 111
        Me.Label243.Text = "fy"
        Me.Label243.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S8_tfEX
        '
        Me.S8_tfEX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S8_tfEX.Location = New System.Drawing.Point(75, 41)
        Me.S8_tfEX.Name = "S8_tfEX"
        Me.S8_tfEX.Size = New System.Drawing.Size(48, 20)
        Me.S8_tfEX.TabIndex = 105
        Me.S8_tfEX.Text = "0"
        '
        'Label244
        '
        Me.Label244.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label244.Location = New System.Drawing.Point(50, 42)
        Me.Label244.Name = "Label244"
        Me.Label244.Size = New System.Drawing.Size(24, 16)
        Me.Label244.TabIndex = 104
        Me.Label244.Text = "tf"
        Me.Label244.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label245
        '
        Me.Label245.Location = New System.Drawing.Point(3, 11)
        Me.Label245.Name = "Label245"
        Me.Label245.Size = New System.Drawing.Size(93, 26)
        Me.Label245.TabIndex = 110
        Me.Label245.Text = "Casing Steel mat."
        Me.Label245.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label246
        '
        Me.Label246.Location = New System.Drawing.Point(127, 44)
        Me.Label246.Name = "Label246"
        Me.Label246.Size = New System.Drawing.Size(24, 16)
        Me.Label246.TabIndex = 106
        Me.Label246.Text = "in"
        '
        'CHK_S8Ex
        '
        Me.CHK_S8Ex.AutoSize = True
        Me.CHK_S8Ex.Location = New System.Drawing.Point(20, 19)
        Me.CHK_S8Ex.Name = "CHK_S8Ex"
        Me.CHK_S8Ex.Size = New System.Drawing.Size(99, 17)
        Me.CHK_S8Ex.TabIndex = 105
        Me.CHK_S8Ex.Text = "External Casing"
        Me.CHK_S8Ex.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel4)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(358, 75)
        Me.GroupBox1.TabIndex = 109
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Section Type"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.TXT_SectionName)
        Me.Panel4.Controls.Add(Me.Label62)
        Me.Panel4.Controls.Add(Me.Label24)
        Me.Panel4.Controls.Add(Me.Combo_SectionType)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(3, 16)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(352, 56)
        Me.Panel4.TabIndex = 105
        '
        'TXT_SectionName
        '
        Me.TXT_SectionName.Location = New System.Drawing.Point(118, 5)
        Me.TXT_SectionName.Name = "TXT_SectionName"
        Me.TXT_SectionName.Size = New System.Drawing.Size(194, 20)
        Me.TXT_SectionName.TabIndex = 118
        '
        'Label62
        '
        Me.Label62.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label62.Location = New System.Drawing.Point(48, 7)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(42, 18)
        Me.Label62.TabIndex = 117
        Me.Label62.Text = "Name"
        Me.Label62.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(34, 32)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(81, 16)
        Me.Label24.TabIndex = 74
        Me.Label24.Text = "Section Type :"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Combo_SectionType
        '
        Me.Combo_SectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo_SectionType.FormattingEnabled = True
        Me.Combo_SectionType.Items.AddRange(New Object() {"Concrete Circular", "Concrete Rectangular", "Concrete Octagon", "Steel I beam", "Steel Tubular Rectangular Beam", "Steel Solid Rectangular Beam", "Steel Pipe ", "Steel Solid Circular Beam"})
        Me.Combo_SectionType.Location = New System.Drawing.Point(116, 30)
        Me.Combo_SectionType.Name = "Combo_SectionType"
        Me.Combo_SectionType.Size = New System.Drawing.Size(196, 21)
        Me.Combo_SectionType.TabIndex = 73
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 16)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(315, 33)
        Me.Panel2.TabIndex = 105
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(183, 6)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(24, 16)
        Me.Label9.TabIndex = 70
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(90, 5)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(93, 21)
        Me.ComboBox2.TabIndex = 73
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(281, 7)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(24, 16)
        Me.Label8.TabIndex = 71
        '
        'ComboBox1
        '
        Me.ComboBox1.Enabled = False
        Me.ComboBox1.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.ComboBox1.Location = New System.Drawing.Point(211, 4)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(65, 21)
        Me.ComboBox1.TabIndex = 72
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(2, 7)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 17)
        Me.Label4.TabIndex = 74
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage24
        '
        Me.TabPage24.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage24.Controls.Add(Me.GroupBox54)
        Me.TabPage24.Location = New System.Drawing.Point(4, 22)
        Me.TabPage24.Name = "TabPage24"
        Me.TabPage24.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage24.Size = New System.Drawing.Size(336, 310)
        Me.TabPage24.TabIndex = 2
        Me.TabPage24.Text = "Steel Sections"
        '
        'GroupBox54
        '
        Me.GroupBox54.Controls.Add(Me.CHK_HasSteelSections)
        Me.GroupBox54.Controls.Add(Me.BTN_AddSteelSection)
        Me.GroupBox54.Controls.Add(Me.BTN_EraseAllSteelSections)
        Me.GroupBox54.Controls.Add(Me.DGR_SteelBeams)
        Me.GroupBox54.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox54.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox54.Name = "GroupBox54"
        Me.GroupBox54.Size = New System.Drawing.Size(330, 304)
        Me.GroupBox54.TabIndex = 172
        Me.GroupBox54.TabStop = False
        Me.GroupBox54.Text = "Positioned bars"
        '
        'CHK_HasSteelSections
        '
        Me.CHK_HasSteelSections.Location = New System.Drawing.Point(208, 150)
        Me.CHK_HasSteelSections.Name = "CHK_HasSteelSections"
        Me.CHK_HasSteelSections.Size = New System.Drawing.Size(116, 54)
        Me.CHK_HasSteelSections.TabIndex = 173
        Me.CHK_HasSteelSections.Text = "Section has steel sections"
        Me.CHK_HasSteelSections.UseVisualStyleBackColor = True
        '
        'BTN_AddSteelSection
        '
        Me.BTN_AddSteelSection.Id = "b8b18124-f028-4be1-a406-f539db90e3d1"
        Me.BTN_AddSteelSection.Location = New System.Drawing.Point(200, 78)
        Me.BTN_AddSteelSection.Name = "BTN_AddSteelSection"
        Me.BTN_AddSteelSection.Size = New System.Drawing.Size(127, 46)
        Me.BTN_AddSteelSection.TabIndex = 172
        Me.BTN_AddSteelSection.Text = "Add steel section"
        Me.BTN_AddSteelSection.WordWrap = True
        '
        'BTN_EraseAllSteelSections
        '
        Me.BTN_EraseAllSteelSections.Id = "8d63aa71-157c-4f82-8748-0b6974c54137"
        Me.BTN_EraseAllSteelSections.Location = New System.Drawing.Point(200, 18)
        Me.BTN_EraseAllSteelSections.Name = "BTN_EraseAllSteelSections"
        Me.BTN_EraseAllSteelSections.Size = New System.Drawing.Size(127, 46)
        Me.BTN_EraseAllSteelSections.TabIndex = 171
        Me.BTN_EraseAllSteelSections.Text = "Erase all steel sections"
        Me.BTN_EraseAllSteelSections.WordWrap = True
        '
        'DGR_SteelBeams
        '
        Me.DGR_SteelBeams.AllowUserToAddRows = False
        Me.DGR_SteelBeams.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR_SteelBeams.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewButtonColumn1})
        Me.DGR_SteelBeams.Dock = System.Windows.Forms.DockStyle.Left
        Me.DGR_SteelBeams.Location = New System.Drawing.Point(3, 16)
        Me.DGR_SteelBeams.Name = "DGR_SteelBeams"
        Me.DGR_SteelBeams.Size = New System.Drawing.Size(194, 285)
        Me.DGR_SteelBeams.TabIndex = 169
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewButtonColumn1
        '
        Me.DataGridViewButtonColumn1.HeaderText = "Edit"
        Me.DataGridViewButtonColumn1.Name = "DataGridViewButtonColumn1"
        '
        'TabPage25
        '
        Me.TabPage25.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage25.Controls.Add(Me.BTN_)
        Me.TabPage25.Controls.Add(Me.DGV_User)
        Me.TabPage25.Location = New System.Drawing.Point(4, 22)
        Me.TabPage25.Name = "TabPage25"
        Me.TabPage25.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage25.Size = New System.Drawing.Size(336, 310)
        Me.TabPage25.TabIndex = 3
        Me.TabPage25.Text = "User Defined Reinforcement"
        '
        'BTN_
        '
        Me.BTN_.Id = "02e1e24a-93f2-41d4-b015-dc51ff7c4101"
        Me.BTN_.Location = New System.Drawing.Point(208, 11)
        Me.BTN_.Name = "BTN_"
        Me.BTN_.Size = New System.Drawing.Size(112, 46)
        Me.BTN_.TabIndex = 173
        Me.BTN_.Text = "Erase all user bars"
        Me.BTN_.WordWrap = True
        '
        'DGV_User
        '
        Me.DGV_User.AllowUserToAddRows = False
        Me.DGV_User.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_User.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_Name, Me.COL_Edit})
        Me.DGV_User.Dock = System.Windows.Forms.DockStyle.Left
        Me.DGV_User.Location = New System.Drawing.Point(3, 3)
        Me.DGV_User.Name = "DGV_User"
        Me.DGV_User.Size = New System.Drawing.Size(202, 304)
        Me.DGV_User.TabIndex = 172
        '
        'COL_Name
        '
        Me.COL_Name.HeaderText = "Name"
        Me.COL_Name.Name = "COL_Name"
        Me.COL_Name.ReadOnly = True
        '
        'COL_Edit
        '
        Me.COL_Edit.HeaderText = "Edit"
        Me.COL_Edit.Name = "COL_Edit"
        '
        'GRB_UserRebars
        '
        Me.GRB_UserRebars.Controls.Add(Me.PAN_UserRebars)
        Me.GRB_UserRebars.Controls.Add(Me.CHK_UseCustomReinforcement)
        Me.GRB_UserRebars.Controls.Add(Me.TXT_Detect)
        Me.GRB_UserRebars.Controls.Add(Me.LAB_Y)
        Me.GRB_UserRebars.Controls.Add(Me.LAB_X)
        Me.GRB_UserRebars.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GRB_UserRebars.Location = New System.Drawing.Point(3, 373)
        Me.GRB_UserRebars.Name = "GRB_UserRebars"
        Me.GRB_UserRebars.Size = New System.Drawing.Size(427, 89)
        Me.GRB_UserRebars.TabIndex = 79
        Me.GRB_UserRebars.TabStop = False
        Me.GRB_UserRebars.Text = "Options"
        '
        'PAN_UserRebars
        '
        Me.PAN_UserRebars.Controls.Add(Me.Label139)
        Me.PAN_UserRebars.Controls.Add(Me.TOG_Add_Single)
        Me.PAN_UserRebars.Controls.Add(Me.TOG_Add_Line)
        Me.PAN_UserRebars.Controls.Add(Me.TOG_Add_Circular)
        Me.PAN_UserRebars.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_UserRebars.Location = New System.Drawing.Point(3, 42)
        Me.PAN_UserRebars.Name = "PAN_UserRebars"
        Me.PAN_UserRebars.Size = New System.Drawing.Size(421, 24)
        Me.PAN_UserRebars.TabIndex = 169
        Me.PAN_UserRebars.Visible = False
        '
        'Label139
        '
        Me.Label139.Location = New System.Drawing.Point(3, 3)
        Me.Label139.Name = "Label139"
        Me.Label139.Size = New System.Drawing.Size(167, 19)
        Me.Label139.TabIndex = 6
        Me.Label139.Text = "Draw reinforcement tools"
        Me.Label139.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TOG_Add_Single
        '
        Me.TOG_Add_Single.Id = "5af5aa48-deae-4048-ad4a-6ac78539c312"
        Me.TOG_Add_Single.Location = New System.Drawing.Point(250, 3)
        Me.TOG_Add_Single.Name = "TOG_Add_Single"
        Me.TOG_Add_Single.Size = New System.Drawing.Size(29, 18)
        Me.TOG_Add_Single.TabIndex = 3
        Me.TOG_Add_Single.Text = "S"
        '
        'TOG_Add_Line
        '
        Me.TOG_Add_Line.Id = "9fe3e898-9e89-4a74-aad3-ca6bac71a97c"
        Me.TOG_Add_Line.Location = New System.Drawing.Point(173, 3)
        Me.TOG_Add_Line.Name = "TOG_Add_Line"
        Me.TOG_Add_Line.Size = New System.Drawing.Size(73, 18)
        Me.TOG_Add_Line.TabIndex = 4
        Me.TOG_Add_Line.Text = "Line"
        '
        'TOG_Add_Circular
        '
        Me.TOG_Add_Circular.Id = "6e50742e-5f4c-4725-8f2e-3f545f9a9cba"
        Me.TOG_Add_Circular.Location = New System.Drawing.Point(285, 3)
        Me.TOG_Add_Circular.Name = "TOG_Add_Circular"
        Me.TOG_Add_Circular.Size = New System.Drawing.Size(29, 18)
        Me.TOG_Add_Circular.TabIndex = 5
        Me.TOG_Add_Circular.Text = "O"
        '
        'CHK_UseCustomReinforcement
        '
        Me.CHK_UseCustomReinforcement.AutoSize = True
        Me.CHK_UseCustomReinforcement.Location = New System.Drawing.Point(146, 12)
        Me.CHK_UseCustomReinforcement.Name = "CHK_UseCustomReinforcement"
        Me.CHK_UseCustomReinforcement.Size = New System.Drawing.Size(173, 17)
        Me.CHK_UseCustomReinforcement.TabIndex = 168
        Me.CHK_UseCustomReinforcement.Text = "Use user defined reinforcement"
        Me.CHK_UseCustomReinforcement.UseVisualStyleBackColor = True
        '
        'TXT_Detect
        '
        Me.TXT_Detect.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TXT_Detect.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TXT_Detect.Enabled = False
        Me.TXT_Detect.Location = New System.Drawing.Point(3, 66)
        Me.TXT_Detect.Name = "TXT_Detect"
        Me.TXT_Detect.Size = New System.Drawing.Size(421, 20)
        Me.TXT_Detect.TabIndex = 2
        '
        'LAB_Y
        '
        Me.LAB_Y.AutoSize = True
        Me.LAB_Y.Location = New System.Drawing.Point(74, 12)
        Me.LAB_Y.Name = "LAB_Y"
        Me.LAB_Y.Size = New System.Drawing.Size(15, 13)
        Me.LAB_Y.TabIndex = 1
        Me.LAB_Y.Text = "y:"
        '
        'LAB_X
        '
        Me.LAB_X.AutoSize = True
        Me.LAB_X.Location = New System.Drawing.Point(7, 14)
        Me.LAB_X.Name = "LAB_X"
        Me.LAB_X.Size = New System.Drawing.Size(15, 13)
        Me.LAB_X.TabIndex = 0
        Me.LAB_X.Text = "x:"
        '
        'FRM_NonhelicalSection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(932, 512)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FRM_NonhelicalSection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "FRM__ConcreteCircularSection"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.Tab_Sections.ResumeLayout(False)
        Me.TAB_ConCirc.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.Panel_Circ.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.GroupBox14.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.TAB_ConRec.ResumeLayout(False)
        Me.TabControl3.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.PNL_S2EX.ResumeLayout(False)
        Me.PNL_S2EX.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        Me.Panel12.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox16.ResumeLayout(False)
        Me.Panel47.ResumeLayout(False)
        Me.Panel47.PerformLayout()
        Me.Panel48.ResumeLayout(False)
        Me.Panel48.PerformLayout()
        Me.Panel45.ResumeLayout(False)
        Me.Panel45.PerformLayout()
        Me.Panel46.ResumeLayout(False)
        Me.Panel46.PerformLayout()
        Me.Panel40.ResumeLayout(False)
        Me.Panel40.PerformLayout()
        Me.Panel44.ResumeLayout(False)
        Me.Panel44.PerformLayout()
        Me.Panel20.ResumeLayout(False)
        Me.Panel20.PerformLayout()
        Me.Panel39.ResumeLayout(False)
        Me.Panel39.PerformLayout()
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.GroupBox18.ResumeLayout(False)
        Me.Panel15.ResumeLayout(False)
        Me.TAB_ConOct.ResumeLayout(False)
        Me.TabControl8.ResumeLayout(False)
        Me.TabPage22.ResumeLayout(False)
        Me.GroupBox48.ResumeLayout(False)
        Me.GroupBox48.PerformLayout()
        Me.PNL_S3EX.ResumeLayout(False)
        Me.PNL_S3EX.PerformLayout()
        Me.GroupBox49.ResumeLayout(False)
        Me.Panel21.ResumeLayout(False)
        Me.Panel21.PerformLayout()
        Me.Panel22.ResumeLayout(False)
        Me.Panel22.PerformLayout()
        Me.GroupBox50.ResumeLayout(False)
        Me.Panel26.ResumeLayout(False)
        Me.TabPage23.ResumeLayout(False)
        Me.GroupBox51.ResumeLayout(False)
        Me.Panel27.ResumeLayout(False)
        Me.Panel27.PerformLayout()
        Me.GroupBox52.ResumeLayout(False)
        Me.Panel28.ResumeLayout(False)
        Me.Panel28.PerformLayout()
        Me.GroupBox53.ResumeLayout(False)
        Me.Panel38.ResumeLayout(False)
        Me.TAB_StI.ResumeLayout(False)
        Me.LAB_Fc7.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox20.ResumeLayout(False)
        Me.Panel14.ResumeLayout(False)
        Me.Panel14.PerformLayout()
        Me.Panel16.ResumeLayout(False)
        Me.Panel16.PerformLayout()
        Me.GroupBox21.ResumeLayout(False)
        Me.Panel17.ResumeLayout(False)
        Me.C.ResumeLayout(False)
        Me.GroupBox22.ResumeLayout(False)
        Me.GroupBox22.PerformLayout()
        Me.PNL_S4Rein.ResumeLayout(False)
        Me.PNL_S4Rein.PerformLayout()
        Me.PNL_S4.ResumeLayout(False)
        Me.PNL_S4.PerformLayout()
        Me.PNL_S4Grout.ResumeLayout(False)
        Me.PNL_S4Grout.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.GroupBox24.ResumeLayout(False)
        Me.GroupBox24.PerformLayout()
        Me.PNL_S4EX.ResumeLayout(False)
        Me.PNL_S4EX.PerformLayout()
        Me.TAB_StR.ResumeLayout(False)
        Me.TabControl4.ResumeLayout(False)
        Me.TabPage10.ResumeLayout(False)
        Me.GroupBox28.ResumeLayout(False)
        Me.Panel23.ResumeLayout(False)
        Me.Panel23.PerformLayout()
        Me.Panel24.ResumeLayout(False)
        Me.Panel24.PerformLayout()
        Me.GroupBox29.ResumeLayout(False)
        Me.Panel25.ResumeLayout(False)
        Me.TabPage11.ResumeLayout(False)
        Me.GroupBox30.ResumeLayout(False)
        Me.GroupBox30.PerformLayout()
        Me.PNL_S5Rein.ResumeLayout(False)
        Me.PNL_S5Rein.PerformLayout()
        Me.GroupBox31.ResumeLayout(False)
        Me.GroupBox31.PerformLayout()
        Me.PNL_S5Grout.ResumeLayout(False)
        Me.PNL_S5Grout.PerformLayout()
        Me.TabPage12.ResumeLayout(False)
        Me.GroupBox32.ResumeLayout(False)
        Me.GroupBox32.PerformLayout()
        Me.PNL_S5EX.ResumeLayout(False)
        Me.PNL_S5EX.PerformLayout()
        Me.Tab_StRsolid.ResumeLayout(False)
        Me.TabControl6.ResumeLayout(False)
        Me.TabPage16.ResumeLayout(False)
        Me.GroupBox38.ResumeLayout(False)
        Me.Panel35.ResumeLayout(False)
        Me.Panel35.PerformLayout()
        Me.Panel36.ResumeLayout(False)
        Me.Panel36.PerformLayout()
        Me.GroupBox39.ResumeLayout(False)
        Me.Panel37.ResumeLayout(False)
        Me.TabPage17.ResumeLayout(False)
        Me.GroupBox40.ResumeLayout(False)
        Me.GroupBox40.PerformLayout()
        Me.PNL_S6Rein.ResumeLayout(False)
        Me.PNL_S6Rein.PerformLayout()
        Me.GroupBox41.ResumeLayout(False)
        Me.GroupBox41.PerformLayout()
        Me.PNL_S6Grout.ResumeLayout(False)
        Me.PNL_S6Grout.PerformLayout()
        Me.TabPage18.ResumeLayout(False)
        Me.GroupBox42.ResumeLayout(False)
        Me.GroupBox42.PerformLayout()
        Me.PNL_S6EX.ResumeLayout(False)
        Me.PNL_S6EX.PerformLayout()
        Me.Tab_StPipe.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.GroupBox19.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        Me.Panel13.PerformLayout()
        Me.Panel18.ResumeLayout(False)
        Me.Panel18.PerformLayout()
        Me.GroupBox23.ResumeLayout(False)
        Me.Panel19.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.GroupBox25.ResumeLayout(False)
        Me.GroupBox25.PerformLayout()
        Me.PNL_S7Rein.ResumeLayout(False)
        Me.PNL_S7Rein.PerformLayout()
        Me.GroupBox26.ResumeLayout(False)
        Me.GroupBox26.PerformLayout()
        Me.PNL_S7Grout.ResumeLayout(False)
        Me.PNL_S7Grout.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.GroupBox27.ResumeLayout(False)
        Me.GroupBox27.PerformLayout()
        Me.PNL_S7EX.ResumeLayout(False)
        Me.PNL_S7EX.PerformLayout()
        Me.TAB_StCirc.ResumeLayout(False)
        Me.TabControl7.ResumeLayout(False)
        Me.TabPage19.ResumeLayout(False)
        Me.GroupBox43.ResumeLayout(False)
        Me.Panel41.ResumeLayout(False)
        Me.Panel41.PerformLayout()
        Me.Panel42.ResumeLayout(False)
        Me.Panel42.PerformLayout()
        Me.GroupBox44.ResumeLayout(False)
        Me.Panel43.ResumeLayout(False)
        Me.TabPage20.ResumeLayout(False)
        Me.GroupBox45.ResumeLayout(False)
        Me.GroupBox45.PerformLayout()
        Me.PNL_S8Rein.ResumeLayout(False)
        Me.PNL_S8Rein.PerformLayout()
        Me.GroupBox46.ResumeLayout(False)
        Me.GroupBox46.PerformLayout()
        Me.PNL_S8Grout.ResumeLayout(False)
        Me.PNL_S8Grout.PerformLayout()
        Me.TabPage21.ResumeLayout(False)
        Me.GroupBox47.ResumeLayout(False)
        Me.GroupBox47.PerformLayout()
        Me.PNL_S8EX.ResumeLayout(False)
        Me.PNL_S8EX.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.TabPage24.ResumeLayout(False)
        Me.GroupBox54.ResumeLayout(False)
        CType(Me.DGR_SteelBeams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage25.ResumeLayout(False)
        CType(Me.DGV_User, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_UserRebars.ResumeLayout(False)
        Me.GRB_UserRebars.PerformLayout()
        Me.PAN_UserRebars.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


End Class
