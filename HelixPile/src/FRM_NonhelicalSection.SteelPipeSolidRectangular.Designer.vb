Partial Class FRM_NonhelicalSection
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Me.Label120.TabIndex = 117
        Me.Label120.Text = "ksi"
        '
        'CBX_S5STEELREIN
        '
        Me.CBX_S5STEELREIN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S5STEELREIN.FormattingEnabled = True
        Me.CBX_S5STEELREIN.Location = New System.Drawing.Point(97, 15)
        Me.CBX_S5STEELREIN.Name = "CBX_S5STEELREIN"
        Me.CBX_S5STEELREIN.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S5STEELREIN.TabIndex = 119
        '
        'Label121
        '
        Me.Label121.Location = New System.Drawing.Point(194, 15)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(24, 16)
        Me.Label121.TabIndex = 116
        Me.Label121.Text = "fy"
        Me.Label121.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label122
        '
        Me.Label122.Location = New System.Drawing.Point(5, 12)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(93, 26)
        Me.Label122.TabIndex = 115
        Me.Label122.Text = "Reinf. Steel mat."
        Me.Label122.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S5_Nbundle
        '
        Me.S5_Nbundle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.S5_Nbundle.FormattingEnabled = True
        Me.S5_Nbundle.Items.AddRange(New Object() {"1", "2", "3"})
        Me.S5_Nbundle.Location = New System.Drawing.Point(227, 79)
        Me.S5_Nbundle.Name = "S5_Nbundle"
        Me.S5_Nbundle.Size = New System.Drawing.Size(51, 21)
        Me.S5_Nbundle.TabIndex = 107
        '
        'S5_dbar
        '
        Me.S5_dbar.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_dbar.Location = New System.Drawing.Point(229, 133)
        Me.S5_dbar.Name = "S5_dbar"
        Me.S5_dbar.Size = New System.Drawing.Size(48, 20)
        Me.S5_dbar.TabIndex = 105
        Me.S5_dbar.Text = "0"
        '
        'Label123
        '
        Me.Label123.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label123.Location = New System.Drawing.Point(22, 134)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(80, 17)
        Me.Label123.TabIndex = 104
        Me.Label123.Text = "Bar Diameter"
        Me.Label123.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label124
        '
        Me.Label124.Location = New System.Drawing.Point(277, 135)
        Me.Label124.Name = "Label124"
        Me.Label124.Size = New System.Drawing.Size(24, 16)
        Me.Label124.TabIndex = 106
        Me.Label124.Text = "in"
        '
        'S5_Nlong
        '
        Me.S5_Nlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_Nlong.Location = New System.Drawing.Point(229, 106)
        Me.S5_Nlong.Name = "S5_Nlong"
        Me.S5_Nlong.Size = New System.Drawing.Size(48, 20)
        Me.S5_Nlong.TabIndex = 102
        Me.S5_Nlong.Text = "0"
        '
        'Label125
        '
        Me.Label125.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label125.Location = New System.Drawing.Point(14, 106)
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(206, 19)
        Me.Label125.TabIndex = 101
        Me.Label125.Text = "Number of bars/bundles in section"
        Me.Label125.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label126
        '
        Me.Label126.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label126.Location = New System.Drawing.Point(19, 79)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(139, 21)
        Me.Label126.TabIndex = 98
        Me.Label126.Text = "Single Bars Per Bundle"
        Me.Label126.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_S5Rein
        '
        Me.CHK_S5Rein.AutoSize = True
        Me.CHK_S5Rein.Location = New System.Drawing.Point(8, 17)
        Me.CHK_S5Rein.Name = "CHK_S5Rein"
        Me.CHK_S5Rein.Size = New System.Drawing.Size(155, 17)
        Me.CHK_S5Rein.TabIndex = 118
        Me.CHK_S5Rein.Text = "Longitudinal Reinforcement"
        Me.CHK_S5Rein.UseVisualStyleBackColor = True
        '
        'GroupBox31
        '
        Me.GroupBox31.Controls.Add(Me.CHK_S5Grout)
        Me.GroupBox31.Controls.Add(Me.PNL_S5Grout)
        Me.GroupBox31.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox31.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox31.Name = "GroupBox31"
        Me.GroupBox31.Size = New System.Drawing.Size(336, 103)
        Me.GroupBox31.TabIndex = 114
        Me.GroupBox31.TabStop = False
        Me.GroupBox31.Text = "Concrete Grouting Properties"
        '
        'CHK_S5Grout
        '
        Me.CHK_S5Grout.AutoSize = True
        Me.CHK_S5Grout.Location = New System.Drawing.Point(8, 19)
        Me.CHK_S5Grout.Name = "CHK_S5Grout"
        Me.CHK_S5Grout.Size = New System.Drawing.Size(112, 17)
        Me.CHK_S5Grout.TabIndex = 115
        Me.CHK_S5Grout.Text = "Concrete Grouting"
        Me.CHK_S5Grout.UseVisualStyleBackColor = True
        '
        'PNL_S5Grout
        '
        Me.PNL_S5Grout.Controls.Add(Me.S5_Dgrout)
        Me.PNL_S5Grout.Controls.Add(Me.Label127)
        Me.PNL_S5Grout.Controls.Add(Me.Label128)
        Me.PNL_S5Grout.Controls.Add(Me.Label129)
        Me.PNL_S5Grout.Controls.Add(Me.TXT_S5_FcGrout)
        Me.PNL_S5Grout.Controls.Add(Me.Label130)
        Me.PNL_S5Grout.Controls.Add(Me.CBX_S5CONGROUT)
        Me.PNL_S5Grout.Controls.Add(Me.Label131)
        Me.PNL_S5Grout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S5Grout.Location = New System.Drawing.Point(3, 37)
        Me.PNL_S5Grout.Name = "PNL_S5Grout"
        Me.PNL_S5Grout.Size = New System.Drawing.Size(330, 63)
        Me.PNL_S5Grout.TabIndex = 105
        '
        'S5_Dgrout
        '
        Me.S5_Dgrout.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_Dgrout.Location = New System.Drawing.Point(64, 34)
        Me.S5_Dgrout.Name = "S5_Dgrout"
        Me.S5_Dgrout.Size = New System.Drawing.Size(48, 20)
        Me.S5_Dgrout.TabIndex = 116
        Me.S5_Dgrout.Text = "0"
        '
        'Label127
        '
        Me.Label127.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label127.Location = New System.Drawing.Point(13, 34)
        Me.Label127.Name = "Label127"
        Me.Label127.Size = New System.Drawing.Size(49, 18)
        Me.Label127.TabIndex = 115
        Me.Label127.Text = "Dgrout"
        Me.Label127.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label128
        '
        Me.Label128.Location = New System.Drawing.Point(5, 9)
        Me.Label128.Name = "Label128"
        Me.Label128.Size = New System.Drawing.Size(102, 20)
        Me.Label128.TabIndex = 74
        Me.Label128.Text = "Concrete Grout mat."
        Me.Label128.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label129
        '
        Me.Label129.Location = New System.Drawing.Point(117, 37)
        Me.Label129.Name = "Label129"
        Me.Label129.Size = New System.Drawing.Size(24, 16)
        Me.Label129.TabIndex = 117
        Me.Label129.Text = "in"
        '
        'TXT_S5_FcGrout
        '
        Me.TXT_S5_FcGrout.Enabled = False
        Me.TXT_S5_FcGrout.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S5_FcGrout.Location = New System.Drawing.Point(228, 9)
        Me.TXT_S5_FcGrout.Name = "TXT_S5_FcGrout"
        Me.TXT_S5_FcGrout.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S5_FcGrout.TabIndex = 72
        '
        'Label130
        '
        Me.Label130.Location = New System.Drawing.Point(298, 12)
        Me.Label130.Name = "Label130"
        Me.Label130.Size = New System.Drawing.Size(24, 16)
        Me.Label130.TabIndex = 71
        Me.Label130.Text = "ksi"
        '
        'CBX_S5CONGROUT
        '
        Me.CBX_S5CONGROUT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S5CONGROUT.FormattingEnabled = True
        Me.CBX_S5CONGROUT.Location = New System.Drawing.Point(107, 9)
        Me.CBX_S5CONGROUT.Name = "CBX_S5CONGROUT"
        Me.CBX_S5CONGROUT.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S5CONGROUT.TabIndex = 73
        '
        'Label131
        '
        Me.Label131.Location = New System.Drawing.Point(200, 10)
        Me.Label131.Name = "Label131"
        Me.Label131.Size = New System.Drawing.Size(24, 16)
        Me.Label131.TabIndex = 70
        Me.Label131.Text = "fc'"
        Me.Label131.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage12
        '
        Me.TabPage12.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage12.Controls.Add(Me.GroupBox32)
        Me.TabPage12.Location = New System.Drawing.Point(4, 22)
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage12.Size = New System.Drawing.Size(342, 316)
        Me.TabPage12.TabIndex = 3
        Me.TabPage12.Text = "External Casing"
        '
        'GroupBox32
        '
        Me.GroupBox32.Controls.Add(Me.PNL_S5EX)
        Me.GroupBox32.Controls.Add(Me.CHK_S5Ex)
        Me.GroupBox32.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox32.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox32.Name = "GroupBox32"
        Me.GroupBox32.Size = New System.Drawing.Size(336, 110)
        Me.GroupBox32.TabIndex = 116
        Me.GroupBox32.TabStop = False
        Me.GroupBox32.Text = "External Casing"
        '
        'PNL_S5EX
        '
        Me.PNL_S5EX.Controls.Add(Me.S5_Dex)
        Me.PNL_S5EX.Controls.Add(Me.Label132)
        Me.PNL_S5EX.Controls.Add(Me.Label133)
        Me.PNL_S5EX.Controls.Add(Me.TXT_S5_FyEx)
        Me.PNL_S5EX.Controls.Add(Me.Label134)
        Me.PNL_S5EX.Controls.Add(Me.CBX_S5STEELEXCAS)
        Me.PNL_S5EX.Controls.Add(Me.Label135)
        Me.PNL_S5EX.Controls.Add(Me.S5_tfEX)
        Me.PNL_S5EX.Controls.Add(Me.Label136)
        Me.PNL_S5EX.Controls.Add(Me.gg)
        Me.PNL_S5EX.Controls.Add(Me.Label138)
        Me.PNL_S5EX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S5EX.Location = New System.Drawing.Point(3, 42)
        Me.PNL_S5EX.Name = "PNL_S5EX"
        Me.PNL_S5EX.Size = New System.Drawing.Size(330, 65)
        Me.PNL_S5EX.TabIndex = 105
        '
        'S5_Dex
        '
        Me.S5_Dex.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_Dex.Location = New System.Drawing.Point(198, 40)
        Me.S5_Dex.Name = "S5_Dex"
        Me.S5_Dex.Size = New System.Drawing.Size(48, 20)
        Me.S5_Dex.TabIndex = 116
        Me.S5_Dex.Text = "0"
        '
        'Label132
        '
        Me.Label132.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label132.Location = New System.Drawing.Point(167, 42)
        Me.Label132.Name = "Label132"
        Me.Label132.Size = New System.Drawing.Size(33, 16)
        Me.Label132.TabIndex = 115
        Me.Label132.Text = "Dex"
        Me.Label132.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label133
        '
        Me.Label133.Location = New System.Drawing.Point(250, 43)
        Me.Label133.Name = "Label133"
        Me.Label133.Size = New System.Drawing.Size(24, 16)
        Me.Label133.TabIndex = 117
        Me.Label133.Text = "in"
        '
        'TXT_S5_FyEx
        '
        Me.TXT_S5_FyEx.Enabled = False
        Me.TXT_S5_FyEx.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S5_FyEx.Location = New System.Drawing.Point(223, 14)
        Me.TXT_S5_FyEx.Name = "TXT_S5_FyEx"
        Me.TXT_S5_FyEx.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S5_FyEx.TabIndex = 113
        '
        'Label134
        '
        Me.Label134.Location = New System.Drawing.Point(290, 17)
        Me.Label134.Name = "Label134"
        Me.Label134.Size = New System.Drawing.Size(24, 16)
        Me.Label134.TabIndex = 112
        Me.Label134.Text = "ksi"
        '
        'CBX_S5STEELEXCAS
        '
        Me.CBX_S5STEELEXCAS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S5STEELEXCAS.FormattingEnabled = True
        Me.CBX_S5STEELEXCAS.Location = New System.Drawing.Point(98, 14)
        Me.CBX_S5STEELEXCAS.Name = "CBX_S5STEELEXCAS"
        Me.CBX_S5STEELEXCAS.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S5STEELEXCAS.TabIndex = 114
        '
        'Label135
        '
        Me.Label135.Location = New System.Drawing.Point(195, 14)
        Me.Label135.Name = "Label135"
        Me.Label135.Size = New System.Drawing.Size(24, 16)
        Me.Label135.TabIndex = 111
        Me.Label135.Text = "fy"
        Me.Label135.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S5_tfEX
        '
        Me.S5_tfEX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S5_tfEX.Location = New System.Drawing.Point(75, 41)
        Me.S5_tfEX.Name = "S5_tfEX"
        Me.S5_tfEX.Size = New System.Drawing.Size(48, 20)
        Me.S5_tfEX.TabIndex = 105
        Me.S5_tfEX.Text = "0"
        '
        'Label136
        '
        Me.Label136.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label136.Location = New System.Drawing.Point(50, 42)
        Me.Label136.Name = "Label136"
        Me.Label136.Size = New System.Drawing.Size(24, 16)
        Me.Label136.TabIndex = 104
        Me.Label136.Text = "tf"
        Me.Label136.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gg
        '
        Me.gg.Location = New System.Drawing.Point(3, 11)
        Me.gg.Name = "gg"
        Me.gg.Size = New System.Drawing.Size(93, 26)
        Me.gg.TabIndex = 110
        Me.gg.Text = "Casing Steel mat."
        Me.gg.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label138
        '
        Me.Label138.Location = New System.Drawing.Point(127, 44)
        Me.Label138.Name = "Label138"
        Me.Label138.Size = New System.Drawing.Size(24, 16)
        Me.Label138.TabIndex = 106
        Me.Label138.Text = "in"
        '
        'CHK_S5Ex
        '
        Me.CHK_S5Ex.AutoSize = True
        Me.CHK_S5Ex.Location = New System.Drawing.Point(20, 19)
        Me.CHK_S5Ex.Name = "CHK_S5Ex"
        Me.CHK_S5Ex.Size = New System.Drawing.Size(99, 17)
        Me.CHK_S5Ex.TabIndex = 105
        Me.CHK_S5Ex.Text = "External Casing"
        Me.CHK_S5Ex.UseVisualStyleBackColor = True
        '
        'Tab_StRsolid
        '
        Me.Tab_StRsolid.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Tab_StRsolid.Controls.Add(Me.TabControl6)
        Me.Tab_StRsolid.Location = New System.Drawing.Point(4, 22)
        Me.Tab_StRsolid.Name = "Tab_StRsolid"
        Me.Tab_StRsolid.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_StRsolid.Size = New System.Drawing.Size(350, 342)
        Me.Tab_StRsolid.TabIndex = 7
        Me.Tab_StRsolid.Text = "Steel Solid Rectangular"
        '
        'TabControl6
        '
        Me.TabControl6.Controls.Add(Me.TabPage16)
        Me.TabControl6.Controls.Add(Me.TabPage17)
        Me.TabControl6.Controls.Add(Me.TabPage18)
        Me.TabControl6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl6.Location = New System.Drawing.Point(3, 3)
        Me.TabControl6.Name = "TabControl6"
        Me.TabControl6.SelectedIndex = 0
        Me.TabControl6.Size = New System.Drawing.Size(344, 336)
        Me.TabControl6.TabIndex = 3
        '
        'TabPage16
        '
        Me.TabPage16.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage16.Controls.Add(Me.GroupBox38)
        Me.TabPage16.Controls.Add(Me.GroupBox39)
        Me.TabPage16.Location = New System.Drawing.Point(4, 22)
        Me.TabPage16.Name = "TabPage16"
        Me.TabPage16.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage16.Size = New System.Drawing.Size(336, 310)
        Me.TabPage16.TabIndex = 0
        Me.TabPage16.Text = "Steel Section"
        '
        'GroupBox38
        '
        Me.GroupBox38.Controls.Add(Me.Panel35)
        Me.GroupBox38.Controls.Add(Me.Panel36)
        Me.GroupBox38.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox38.Location = New System.Drawing.Point(3, 62)
        Me.GroupBox38.Name = "GroupBox38"
        Me.GroupBox38.Size = New System.Drawing.Size(330, 164)
        Me.GroupBox38.TabIndex = 111
        Me.GroupBox38.TabStop = False
        Me.GroupBox38.Text = "Dimensions"
        '
        'Panel35
        '
        Me.Panel35.Controls.Add(Me.Label175)
        Me.Panel35.Controls.Add(Me.TextBox42)
        Me.Panel35.Controls.Add(Me.Label176)
        Me.Panel35.Controls.Add(Me.Label177)
        Me.Panel35.Controls.Add(Me.Label178)
        Me.Panel35.Controls.Add(Me.TextBox43)
        Me.Panel35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel35.Location = New System.Drawing.Point(186, 16)
        Me.Panel35.Name = "Panel35"
        Me.Panel35.Size = New System.Drawing.Size(141, 145)
        Me.Panel35.TabIndex = 106
        '
        'Label175
        '
        Me.Label175.Location = New System.Drawing.Point(92, 37)
        Me.Label175.Name = "Label175"
        Me.Label175.Size = New System.Drawing.Size(32, 16)
        Me.Label175.TabIndex = 121
        Me.Label175.Text = "in^4"
        '
        'TextBox42
        '
        Me.TextBox42.Location = New System.Drawing.Point(44, 37)
        Me.TextBox42.Name = "TextBox42"
        Me.TextBox42.Size = New System.Drawing.Size(48, 20)
        Me.TextBox42.TabIndex = 120
        Me.TextBox42.Text = "0"
        '
        'Label176
        '
        Me.Label176.Location = New System.Drawing.Point(20, 37)
        Me.Label176.Name = "Label176"
        Me.Label176.Size = New System.Drawing.Size(24, 16)
        Me.Label176.TabIndex = 119
        Me.Label176.Text = "Ixx"
        Me.Label176.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label177
        '
        Me.Label177.Location = New System.Drawing.Point(93, 14)
        Me.Label177.Name = "Label177"
        Me.Label177.Size = New System.Drawing.Size(32, 16)
        Me.Label177.TabIndex = 118
        Me.Label177.Text = "in^2"
        '
        'Label178
        '
        Me.Label178.Location = New System.Drawing.Point(29, 14)
        Me.Label178.Name = "Label178"
        Me.Label178.Size = New System.Drawing.Size(16, 16)
        Me.Label178.TabIndex = 116
        Me.Label178.Text = "A"
        Me.Label178.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox43
        '
        Me.TextBox43.Enabled = False
        Me.TextBox43.Location = New System.Drawing.Point(45, 14)
        Me.TextBox43.Name = "TextBox43"
        Me.TextBox43.Size = New System.Drawing.Size(48, 20)
        Me.TextBox43.TabIndex = 117
        Me.TextBox43.Text = "0"
        '
        'Panel36
        '
        Me.Panel36.Controls.Add(Me.S6_b)
        Me.Panel36.Controls.Add(Me.Label179)
        Me.Panel36.Controls.Add(Me.Label180)
        Me.Panel36.Controls.Add(Me.S6_h)
        Me.Panel36.Controls.Add(Me.Label185)
        Me.Panel36.Controls.Add(Me.Label186)
        Me.Panel36.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel36.Location = New System.Drawing.Point(3, 16)
        Me.Panel36.Name = "Panel36"
        Me.Panel36.Size = New System.Drawing.Size(183, 145)
        Me.Panel36.TabIndex = 105
        '
        'S6_b
        '
        Me.S6_b.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S6_b.Location = New System.Drawing.Point(53, 32)
        Me.S6_b.Name = "S6_b"
        Me.S6_b.Size = New System.Drawing.Size(48, 20)
        Me.S6_b.TabIndex = 108
        Me.S6_b.Text = "0"
        '
        'Label179
        '
        Me.Label179.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label179.Location = New System.Drawing.Point(27, 32)
        Me.Label179.Name = "Label179"
        Me.Label179.Size = New System.Drawing.Size(24, 16)
        Me.Label179.TabIndex = 107
        Me.Label179.Text = "B"
        Me.Label179.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label180
        '
        Me.Label180.Location = New System.Drawing.Point(101, 34)
        Me.Label180.Name = "Label180"
        Me.Label180.Size = New System.Drawing.Size(24, 16)
        Me.Label180.TabIndex = 109
        Me.Label180.Text = "in"
        '
        'S6_h
        '
        Me.S6_h.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S6_h.Location = New System.Drawing.Point(53, 7)
        Me.S6_h.Name = "S6_h"
        Me.S6_h.Size = New System.Drawing.Size(48, 20)
        Me.S6_h.TabIndex = 99
        Me.S6_h.Text = "0"
        '
        'Label185
        '
        Me.Label185.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label185.Location = New System.Drawing.Point(20, 7)
        Me.Label185.Name = "Label185"
        Me.Label185.Size = New System.Drawing.Size(32, 19)
        Me.Label185.TabIndex = 98
        Me.Label185.Text = "H"
        Me.Label185.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label186
        '
        Me.Label186.Location = New System.Drawing.Point(101, 9)
        Me.Label186.Name = "Label186"
        Me.Label186.Size = New System.Drawing.Size(24, 16)
        Me.Label186.TabIndex = 100
        Me.Label186.Text = "in"
        '
        'GroupBox39
        '
        Me.GroupBox39.Controls.Add(Me.Panel37)
        Me.GroupBox39.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox39.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox39.Name = "GroupBox39"
        Me.GroupBox39.Size = New System.Drawing.Size(330, 59)
        Me.GroupBox39.TabIndex = 108
        Me.GroupBox39.TabStop = False
        Me.GroupBox39.Text = "Material Properties"
        '
        'Panel37
        '
        Me.Panel37.Controls.Add(Me.Label187)
        Me.Panel37.Controls.Add(Me.TXT_S6_FyI)
        Me.Panel37.Controls.Add(Me.Label188)
        Me.Panel37.Controls.Add(Me.CBX_S6STEEL)
        Me.Panel37.Controls.Add(Me.Label189)
        Me.Panel37.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel37.Location = New System.Drawing.Point(3, 16)
        Me.Panel37.Name = "Panel37"
        Me.Panel37.Size = New System.Drawing.Size(324, 40)
        Me.Panel37.TabIndex = 105
        '
        'Label187
        '
        Me.Label187.Location = New System.Drawing.Point(7, 10)
        Me.Label187.Name = "Label187"
        Me.Label187.Size = New System.Drawing.Size(81, 16)
        Me.Label187.TabIndex = 74
        Me.Label187.Text = "Steel mat."
        Me.Label187.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S6_FyI
        '
        Me.TXT_S6_FyI.Enabled = False
        Me.TXT_S6_FyI.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S6_FyI.Location = New System.Drawing.Point(211, 9)
        Me.TXT_S6_FyI.Name = "TXT_S6_FyI"
        Me.TXT_S6_FyI.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S6_FyI.TabIndex = 72
        '
        'Label188
        '
        Me.Label188.Location = New System.Drawing.Point(281, 12)
        Me.Label188.Name = "Label188"
        Me.Label188.Size = New System.Drawing.Size(24, 16)
        Me.Label188.TabIndex = 71
        Me.Label188.Text = "ksi"
        '
        'CBX_S6STEEL
        '
        Me.CBX_S6STEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S6STEEL.FormattingEnabled = True
        Me.CBX_S6STEEL.Location = New System.Drawing.Point(90, 10)
        Me.CBX_S6STEEL.Name = "CBX_S6STEEL"
        Me.CBX_S6STEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S6STEEL.TabIndex = 73
        '
        'Label189
        '
        Me.Label189.Location = New System.Drawing.Point(183, 10)
        Me.Label189.Name = "Label189"
        Me.Label189.Size = New System.Drawing.Size(24, 16)
        Me.Label189.TabIndex = 70
        Me.Label189.Text = "fc'"
        Me.Label189.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage17
        '
        Me.TabPage17.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage17.Controls.Add(Me.GroupBox40)
        Me.TabPage17.Controls.Add(Me.GroupBox41)
        Me.TabPage17.Location = New System.Drawing.Point(4, 22)
        Me.TabPage17.Name = "TabPage17"
        Me.TabPage17.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage17.Size = New System.Drawing.Size(336, 310)
        Me.TabPage17.TabIndex = 2
        Me.TabPage17.Text = "Concrete Grouting"
        '
        'GroupBox40
        '
        Me.GroupBox40.Controls.Add(Me.PNL_S6Rein)
        Me.GroupBox40.Controls.Add(Me.CHK_S6Rein)
        Me.GroupBox40.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox40.Location = New System.Drawing.Point(3, 106)
        Me.GroupBox40.Name = "GroupBox40"
        Me.GroupBox40.Size = New System.Drawing.Size(330, 204)
        Me.GroupBox40.TabIndex = 117
        Me.GroupBox40.TabStop = False
        Me.GroupBox40.Text = "Longitudinal Reinforcement"
        '
        'PNL_S6Rein
        '
        Me.PNL_S6Rein.Controls.Add(Me.S6_hc)
        Me.PNL_S6Rein.Controls.Add(Me.Label190)
        Me.PNL_S6Rein.Controls.Add(Me.Label191)
        Me.PNL_S6Rein.Controls.Add(Me.TXT_S6_FyRein)
        Me.PNL_S6Rein.Controls.Add(Me.Label192)
        Me.PNL_S6Rein.Controls.Add(Me.CBX_S6STEELREIN)
        Me.PNL_S6Rein.Controls.Add(Me.Label193)
        Me.PNL_S6Rein.Controls.Add(Me.Label194)
        Me.PNL_S6Rein.Controls.Add(Me.S6_Nbundle)
        Me.PNL_S6Rein.Controls.Add(Me.S6_dbar)
        Me.PNL_S6Rein.Controls.Add(Me.Label195)
        Me.PNL_S6Rein.Controls.Add(Me.Label196)
        Me.PNL_S6Rein.Controls.Add(Me.S6_Nlong)
        Me.PNL_S6Rein.Controls.Add(Me.Label197)
        Me.PNL_S6Rein.Controls.Add(Me.Label198)
        Me.PNL_S6Rein.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S6Rein.Location = New System.Drawing.Point(3, 40)
        Me.PNL_S6Rein.Name = "PNL_S6Rein"
        Me.PNL_S6Rein.Size = New System.Drawing.Size(324, 161)
        Me.PNL_S6Rein.TabIndex = 105
        '
        'S6_hc
        '
        Me.S6_hc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S6_hc.Location = New System.Drawing.Point(53, 46)
        Me.S6_hc.Name = "S6_hc"
        Me.S6_hc.Size = New System.Drawing.Size(48, 20)
        Me.S6_hc.TabIndex = 121
        Me.S6_hc.Text = "0"
        '
        'Label190
        '
        Me.Label190.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label190.Location = New System.Drawing.Point(22, 47)
        Me.Label190.Name = "Label190"
        Me.Label190.Size = New System.Drawing.Size(24, 16)
        Me.Label190.TabIndex = 120
        Me.Label190.Text = "hc"
        Me.Label190.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label191
        '
        Me.Label191.Location = New System.Drawing.Point(104, 48)
        Me.Label191.Name = "Label191"
        Me.Label191.Size = New System.Drawing.Size(24, 16)
        Me.Label191.TabIndex = 122
        Me.Label191.Text = "in"
        '
        'TXT_S6_FyRein
        '
        Me.TXT_S6_FyRein.Enabled = False
        Me.TXT_S6_FyRein.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S6_FyRein.Location = New System.Drawing.Point(222, 15)
        Me.TXT_S6_FyRein.Name = "TXT_S6_FyRein"
        Me.TXT_S6_FyRein.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S6_FyRein.TabIndex = 118
        '
        'Label192
        '
        Me.Label192.Location = New System.Drawing.Point(289, 18)
        Me.Label192.Name = "Label192"
        Me.Label192.Size = New System.Drawing.Size(24, 16)
        Me.Label192.TabIndex = 117
        Me.Label192.Text = "ksi"
        '
        'CBX_S6STEELREIN
        '
        Me.CBX_S6STEELREIN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S6STEELREIN.FormattingEnabled = True
        Me.CBX_S6STEELREIN.Location = New System.Drawing.Point(97, 15)
        Me.CBX_S6STEELREIN.Name = "CBX_S6STEELREIN"
        Me.CBX_S6STEELREIN.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S6STEELREIN.TabIndex = 119
        '
        'Label193
        '
        Me.Label193.Location = New System.Drawing.Point(194, 15)
        Me.Label193.Name = "Label193"
        Me.Label193.Size = New System.Drawing.Size(24, 16)
        Me.Label193.TabIndex = 116
        Me.Label193.Text = "fy"
        Me.Label193.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label194
        '
        Me.Label194.Location = New System.Drawing.Point(5, 12)
        Me.Label194.Name = "Label194"
        Me.Label194.Size = New System.Drawing.Size(93, 26)
        Me.Label194.TabIndex = 115
        Me.Label194.Text = "Reinf. Steel mat."
        Me.Label194.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S6_Nbundle
        '
        Me.S6_Nbundle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.S6_Nbundle.FormattingEnabled = True
        Me.S6_Nbundle.Items.AddRange(New Object() {"1", "2", "3"})
        Me.S6_Nbundle.Location = New System.Drawing.Point(227, 79)
        Me.S6_Nbundle.Name = "S6_Nbundle"
        Me.S6_Nbundle.Size = New System.Drawing.Size(51, 21)
        Me.S6_Nbundle.TabIndex = 107
        '
        'S6_dbar
        '
        Me.S6_dbar.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S6_dbar.Location = New System.Drawing.Point(229, 133)
        Me.S6_dbar.Name = "S6_dbar"
        Me.S6_dbar.Size = New System.Drawing.Size(48, 20)
        Me.S6_dbar.TabIndex = 105
        Me.S6_dbar.Text = "0"
        '
        'Label195
        '
        Me.Label195.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label195.Location = New System.Drawing.Point(22, 134)
        Me.Label195.Name = "Label195"
        Me.Label195.Size = New System.Drawing.Size(80, 17)
        Me.Label195.TabIndex = 104
        Me.Label195.Text = "Bar Diameter"
        Me.Label195.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label196
        '
        Me.Label196.Location = New System.Drawing.Point(277, 135)
        Me.Label196.Name = "Label196"
        Me.Label196.Size = New System.Drawing.Size(24, 16)
        Me.Label196.TabIndex = 106
        Me.Label196.Text = "in"
        '
        'S6_Nlong
        '
        Me.S6_Nlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S6_Nlong.Location = New System.Drawing.Point(229, 106)
        Me.S6_Nlong.Name = "S6_Nlong"
        Me.S6_Nlong.Size = New System.Drawing.Size(48, 20)
        Me.S6_Nlong.TabIndex = 102
        Me.S6_Nlong.Text = "0"
        '
        'Label197
        '
        Me.Label197.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label197.Location = New System.Drawing.Point(14, 106)
        Me.Label197.Name = "Label197"
        Me.Label197.Size = New System.Drawing.Size(206, 19)
        Me.Label197.TabIndex = 101
        Me.Label197.Text = "Number of bars/bundles in section"
        Me.Label197.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label198
        '
        Me.Label198.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label198.Location = New System.Drawing.Point(19, 79)
        Me.Label198.Name = "Label198"
        Me.Label198.Size = New System.Drawing.Size(139, 21)
        Me.Label198.TabIndex = 98
        Me.Label198.Text = "Single Bars Per Bundle"
        Me.Label198.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_S6Rein
        '
        Me.CHK_S6Rein.AutoSize = True
        Me.CHK_S6Rein.Location = New System.Drawing.Point(8, 17)
        Me.CHK_S6Rein.Name = "CHK_S6Rein"
        Me.CHK_S6Rein.Size = New System.Drawing.Size(155, 17)
        Me.CHK_S6Rein.TabIndex = 118
        Me.CHK_S6Rein.Text = "Longitudinal Reinforcement"
        Me.CHK_S6Rein.UseVisualStyleBackColor = True
        '
        'GroupBox41
        '
        Me.GroupBox41.Controls.Add(Me.CHK_S6Grout)
        Me.GroupBox41.Controls.Add(Me.PNL_S6Grout)
        Me.GroupBox41.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox41.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox41.Name = "GroupBox41"
        Me.GroupBox41.Size = New System.Drawing.Size(330, 103)
        Me.GroupBox41.TabIndex = 114
        Me.GroupBox41.TabStop = False
        Me.GroupBox41.Text = "Concrete Grouting Properties"
        '
        'CHK_S6Grout
        '
        Me.CHK_S6Grout.AutoSize = True
        Me.CHK_S6Grout.Location = New System.Drawing.Point(8, 19)
        Me.CHK_S6Grout.Name = "CHK_S6Grout"
        Me.CHK_S6Grout.Size = New System.Drawing.Size(112, 17)
        Me.CHK_S6Grout.TabIndex = 115
        Me.CHK_S6Grout.Text = "Concrete Grouting"
        Me.CHK_S6Grout.UseVisualStyleBackColor = True
        '
        'PNL_S6Grout
        '
        Me.PNL_S6Grout.Controls.Add(Me.S6_Dgrout)
        Me.PNL_S6Grout.Controls.Add(Me.Label199)
        Me.PNL_S6Grout.Controls.Add(Me.Label200)
        Me.PNL_S6Grout.Controls.Add(Me.Label201)
        Me.PNL_S6Grout.Controls.Add(Me.TXT_S6_FcGrout)
        Me.PNL_S6Grout.Controls.Add(Me.Label202)
        Me.PNL_S6Grout.Controls.Add(Me.CBX_S6CONGROUT)
        Me.PNL_S6Grout.Controls.Add(Me.Label203)
        Me.PNL_S6Grout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S6Grout.Location = New System.Drawing.Point(3, 37)
        Me.PNL_S6Grout.Name = "PNL_S6Grout"
        Me.PNL_S6Grout.Size = New System.Drawing.Size(324, 63)
        Me.PNL_S6Grout.TabIndex = 105
        '
        'S6_Dgrout
        '
        Me.S6_Dgrout.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S6_Dgrout.Location = New System.Drawing.Point(64, 34)
        Me.S6_Dgrout.Name = "S6_Dgrout"
        Me.S6_Dgrout.Size = New System.Drawing.Size(48, 20)
        Me.S6_Dgrout.TabIndex = 116
        Me.S6_Dgrout.Text = "0"
        '
        'Label199
        '
        Me.Label199.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label199.Location = New System.Drawing.Point(13, 34)
        Me.Label199.Name = "Label199"
        Me.Label199.Size = New System.Drawing.Size(49, 18)
        Me.Label199.TabIndex = 115
        Me.Label199.Text = "Dgrout"
        Me.Label199.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label200
        '
        Me.Label200.Location = New System.Drawing.Point(5, 9)
        Me.Label200.Name = "Label200"
        Me.Label200.Size = New System.Drawing.Size(102, 20)
        Me.Label200.TabIndex = 74
        Me.Label200.Text = "Concrete Grout mat."
        Me.Label200.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label201
        '
        Me.Label201.Location = New System.Drawing.Point(117, 37)
        Me.Label201.Name = "Label201"
        Me.Label201.Size = New System.Drawing.Size(24, 16)
        Me.Label201.TabIndex = 117
        Me.Label201.Text = "in"
        '
        'TXT_S6_FcGrout
        '
        Me.TXT_S6_FcGrout.Enabled = False
        Me.TXT_S6_FcGrout.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S6_FcGrout.Location = New System.Drawing.Point(228, 9)
        Me.TXT_S6_FcGrout.Name = "TXT_S6_FcGrout"
        Me.TXT_S6_FcGrout.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S6_FcGrout.TabIndex = 72
        '
        'Label202
        '
        Me.Label202.Location = New System.Drawing.Point(298, 12)
        Me.Label202.Name = "Label202"
        Me.Label202.Size = New System.Drawing.Size(24, 16)
        Me.Label202.TabIndex = 71
        Me.Label202.Text = "ksi"
        '
        'CBX_S6CONGROUT
        '
        Me.CBX_S6CONGROUT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S6CONGROUT.FormattingEnabled = True
        Me.CBX_S6CONGROUT.Location = New System.Drawing.Point(107, 9)
        Me.CBX_S6CONGROUT.Name = "CBX_S6CONGROUT"
        Me.CBX_S6CONGROUT.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S6CONGROUT.TabIndex = 73
        '
        'Label203
        '
        Me.Label203.Location = New System.Drawing.Point(200, 10)
        Me.Label203.Name = "Label203"
        Me.Label203.Size = New System.Drawing.Size(24, 16)
        Me.Label203.TabIndex = 70
        Me.Label203.Text = "fc'"
        Me.Label203.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage18
        '
        Me.TabPage18.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage18.Controls.Add(Me.GroupBox42)
        Me.TabPage18.Location = New System.Drawing.Point(4, 22)
        Me.TabPage18.Name = "TabPage18"
        Me.TabPage18.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage18.Size = New System.Drawing.Size(336, 310)
        Me.TabPage18.TabIndex = 3
        Me.TabPage18.Text = "External Casing"
        '
        'GroupBox42
        '
        Me.GroupBox42.Controls.Add(Me.PNL_S6EX)
        Me.GroupBox42.Controls.Add(Me.CHK_S6Ex)
        Me.GroupBox42.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox42.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox42.Name = "GroupBox42"
        Me.GroupBox42.Size = New System.Drawing.Size(330, 110)
        Me.GroupBox42.TabIndex = 116
        Me.GroupBox42.TabStop = False
        Me.GroupBox42.Text = "External Casing"
        '
        'PNL_S6EX
        '
        Me.PNL_S6EX.Controls.Add(Me.S6_Dex)
        Me.PNL_S6EX.Controls.Add(Me.Label204)
        Me.PNL_S6EX.Controls.Add(Me.Label205)
        Me.PNL_S6EX.Controls.Add(Me.TXT_S6_FyEx)
        Me.PNL_S6EX.Controls.Add(Me.Label206)
        Me.PNL_S6EX.Controls.Add(Me.CBX_S6STEELEXCAS)
        Me.PNL_S6EX.Controls.Add(Me.Label207)
        Me.PNL_S6EX.Controls.Add(Me.S6_tfEX)
        Me.PNL_S6EX.Controls.Add(Me.Label208)
        Me.PNL_S6EX.Controls.Add(Me.Label209)
        Me.PNL_S6EX.Controls.Add(Me.Label210)
        Me.PNL_S6EX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S6EX.Location = New System.Drawing.Point(3, 42)
        Me.PNL_S6EX.Name = "PNL_S6EX"
        Me.PNL_S6EX.Size = New System.Drawing.Size(324, 65)
        Me.PNL_S6EX.TabIndex = 105
        '
        'S6_Dex
        '
        Me.S6_Dex.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S6_Dex.Location = New System.Drawing.Point(198, 40)
        Me.S6_Dex.Name = "S6_Dex"
        Me.S6_Dex.Size = New System.Drawing.Size(48, 20)
        Me.S6_Dex.TabIndex = 116
        Me.S6_Dex.Text = "0"
        '
        'Label204
        '
        Me.Label204.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label204.Location = New System.Drawing.Point(167, 42)
        Me.Label204.Name = "Label204"
        Me.Label204.Size = New System.Drawing.Size(33, 16)
        Me.Label204.TabIndex = 115
        Me.Label204.Text = "Dex"
        Me.Label204.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label205
        '
        Me.Label205.Location = New System.Drawing.Point(250, 43)
        Me.Label205.Name = "Label205"
        Me.Label205.Size = New System.Drawing.Size(24, 16)
        Me.Label205.TabIndex = 117
        Me.Label205.Text = "in"
        '
        'TXT_S6_FyEx
        '
        Me.TXT_S6_FyEx.Enabled = False
        Me.TXT_S6_FyEx.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S6_FyEx.Location = New System.Drawing.Point(223, 14)
        Me.TXT_S6_FyEx.Name = "TXT_S6_FyEx"
        Me.TXT_S6_FyEx.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S6_FyEx.TabIndex = 113
        '
        'Label206
        '
        Me.Label206.Location = New System.Drawing.Point(290, 17)
        Me.Label206.Name = "Label206"
        Me.Label206.Size = New System.Drawing.Size(24, 16)
        Me.Label206.TabIndex = 112
        Me.Label206.Text = "ksi"
        '
        'CBX_S6STEELEXCAS
        '
        Me.CBX_S6STEELEXCAS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S6STEELEXCAS.FormattingEnabled = True
        Me.CBX_S6STEELEXCAS.Location = New System.Drawing.Point(98, 14)
        Me.CBX_S6STEELEXCAS.Name = "CBX_S6STEELEXCAS"
        Me.CBX_S6STEELEXCAS.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S6STEELEXCAS.TabIndex = 114
        '
        'Label207
        '
        Me.Label207.Location = New System.Drawing.Point(195, 14)
        Me.Label207.Name = "Label207"
        Me.Label207.Size = New System.Drawing.Size(24, 16)
        Me.Label207.TabIndex = 111
        Me.Label207.Text = "fy"
        Me.Label207.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S6_tfEX
        '
        Me.S6_tfEX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S6_tfEX.Location = New System.Drawing.Point(75, 41)
        Me.S6_tfEX.Name = "S6_tfEX"
        Me.S6_tfEX.Size = New System.Drawing.Size(48, 20)
        Me.S6_tfEX.TabIndex = 105
        Me.S6_tfEX.Text = "0"
        '
        'Label208
        '
        Me.Label208.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label208.Location = New System.Drawing.Point(50, 42)
        Me.Label208.Name = "Label208"
        Me.Label208.Size = New System.Drawing.Size(24, 16)
        Me.Label208.TabIndex = 104
        Me.Label208.Text = "tf"
        Me.Label208.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label209
        '
        Me.Label209.Location = New System.Drawing.Point(3, 11)
        Me.Label209.Name = "Label209"
        Me.Label209.Size = New System.Drawing.Size(93, 26)
        Me.Label209.TabIndex = 110
        Me.Label209.Text = "Casing Steel mat."
        Me.Label209.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label210
        '
        Me.Label210.Location = New System.Drawing.Point(127, 44)
        Me.Label210.Name = "Label210"
        Me.Label210.Size = New System.Drawing.Size(24, 16)
        Me.Label210.TabIndex = 106
        Me.Label210.Text = "in"
        '
        'CHK_S6Ex
        '
        Me.CHK_S6Ex.AutoSize = True
        Me.CHK_S6Ex.Location = New System.Drawing.Point(20, 19)
        Me.CHK_S6Ex.Name = "CHK_S6Ex"
        Me.CHK_S6Ex.Size = New System.Drawing.Size(99, 17)
        Me.CHK_S6Ex.TabIndex = 105
        Me.CHK_S6Ex.Text = "External Casing"
        Me.CHK_S6Ex.UseVisualStyleBackColor = True
        '
        'Tab_StPipe
        '
        Me.Tab_StPipe.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Tab_StPipe.Controls.Add(Me.TabControl2)
        Me.Tab_StPipe.Location = New System.Drawing.Point(4, 22)
        Me.Tab_StPipe.Name = "Tab_StPipe"
        Me.Tab_StPipe.Size = New System.Drawing.Size(350, 342)
        Me.Tab_StPipe.TabIndex = 5
        Me.Tab_StPipe.Text = "Steel Pipe"
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage8)
        Me.TabControl2.Controls.Add(Me.TabPage9)
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl2.Location = New System.Drawing.Point(0, 0)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(350, 342)
        Me.TabControl2.TabIndex = 3
        '
        'TabPage7
        '
        Me.TabPage7.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage7.Controls.Add(Me.GroupBox19)
        Me.TabPage7.Controls.Add(Me.GroupBox23)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(342, 316)
        Me.TabPage7.TabIndex = 0
        Me.TabPage7.Text = "Steel Section"
        '
        'GroupBox19
        '
        Me.GroupBox19.Controls.Add(Me.Panel13)
        Me.GroupBox19.Controls.Add(Me.Panel18)
        Me.GroupBox19.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox19.Location = New System.Drawing.Point(3, 62)
        Me.GroupBox19.Name = "GroupBox19"
        Me.GroupBox19.Size = New System.Drawing.Size(336, 164)
        Me.GroupBox19.TabIndex = 111
        Me.GroupBox19.TabStop = False
        Me.GroupBox19.Text = "Dimensions"
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.Label3)
        Me.Panel13.Controls.Add(Me.TextBox8)
        Me.Panel13.Controls.Add(Me.Label10)
        Me.Panel13.Controls.Add(Me.Label16)
        Me.Panel13.Controls.Add(Me.Label23)
        Me.Panel13.Controls.Add(Me.TextBox9)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel13.Location = New System.Drawing.Point(186, 16)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(147, 145)
        Me.Panel13.TabIndex = 106
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(92, 37)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 16)
        Me.Label3.TabIndex = 121
        Me.Label3.Text = "in^4"
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(44, 37)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(48, 20)
        Me.TextBox8.TabIndex = 120
        Me.TextBox8.Text = "0"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(20, 37)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(24, 16)
        Me.Label10.TabIndex = 119
        Me.Label10.Text = "Ixx"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(93, 14)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(32, 16)
        Me.Label16.TabIndex = 118
        Me.Label16.Text = "in^2"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(29, 14)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(16, 16)
        Me.Label23.TabIndex = 116
        Me.Label23.Text = "A"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox9
        '
        Me.TextBox9.Enabled = False
        Me.TextBox9.Location = New System.Drawing.Point(45, 14)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(48, 20)
        Me.TextBox9.TabIndex = 117
        Me.TextBox9.Text = "0"
        '
        'Panel18
        '
        Me.Panel18.Controls.Add(Me.S7_tp)
        Me.Panel18.Controls.Add(Me.Label68)
        Me.Panel18.Controls.Add(Me.Label70)
        Me.Panel18.Controls.Add(Me.S7_Dpipe)
        Me.Panel18.Controls.Add(Me.Label75)
        Me.Panel18.Controls.Add(Me.Label77)
        Me.Panel18.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel18.Location = New System.Drawing.Point(3, 16)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(183, 145)
        Me.Panel18.TabIndex = 105
        '
        'S7_tp
        '
        Me.S7_tp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S7_tp.Location = New System.Drawing.Point(53, 33)
        Me.S7_tp.Name = "S7_tp"
        Me.S7_tp.Size = New System.Drawing.Size(48, 20)
        Me.S7_tp.TabIndex = 105
        Me.S7_tp.Text = "0"
        '
        'Label68
        '
        Me.Label68.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label68.Location = New System.Drawing.Point(25, 33)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(24, 16)
        Me.Label68.TabIndex = 104
        Me.Label68.Text = "tp"
        Me.Label68.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label70
        '
        Me.Label70.Location = New System.Drawing.Point(101, 35)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(24, 16)
        Me.Label70.TabIndex = 106
        Me.Label70.Text = "in"
        '
        'S7_Dpipe
        '
        Me.S7_Dpipe.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S7_Dpipe.Location = New System.Drawing.Point(53, 7)
        Me.S7_Dpipe.Name = "S7_Dpipe"
        Me.S7_Dpipe.Size = New System.Drawing.Size(48, 20)
        Me.S7_Dpipe.TabIndex = 99
        Me.S7_Dpipe.Text = "0"
        '
        'Label75
        '
        Me.Label75.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label75.Location = New System.Drawing.Point(15, 7)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(32, 19)
        Me.Label75.TabIndex = 98
        Me.Label75.Text = "D"
        Me.Label75.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label77
        '
        Me.Label77.Location = New System.Drawing.Point(101, 9)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(24, 16)
        Me.Label77.TabIndex = 100
        Me.Label77.Text = "in"
        '
        'GroupBox23
        '
        Me.GroupBox23.Controls.Add(Me.Panel19)
        Me.GroupBox23.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox23.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox23.Name = "GroupBox23"
        Me.GroupBox23.Size = New System.Drawing.Size(336, 59)
        Me.GroupBox23.TabIndex = 108
        Me.GroupBox23.TabStop = False
        Me.GroupBox23.Text = "Material Properties"
        '
        'Panel19
        '
        Me.Panel19.Controls.Add(Me.Label78)
        Me.Panel19.Controls.Add(Me.TXT_S7_FyI)
        Me.Panel19.Controls.Add(Me.Label79)
        Me.Panel19.Controls.Add(Me.CBX_S7STEEL)
        Me.Panel19.Controls.Add(Me.Label81)
        Me.Panel19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel19.Location = New System.Drawing.Point(3, 16)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(330, 40)
        Me.Panel19.TabIndex = 105
        '
        'Label78
        '
        Me.Label78.Location = New System.Drawing.Point(7, 10)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(81, 16)
        Me.Label78.TabIndex = 74
        Me.Label78.Text = "Steel mat."
        Me.Label78.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S7_FyI
        '
        Me.TXT_S7_FyI.Enabled = False
        Me.TXT_S7_FyI.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S7_FyI.Location = New System.Drawing.Point(211, 9)
        Me.TXT_S7_FyI.Name = "TXT_S7_FyI"
        Me.TXT_S7_FyI.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S7_FyI.TabIndex = 72
        '
        'Label79
        '
        Me.Label79.Location = New System.Drawing.Point(281, 12)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(24, 16)
        Me.Label79.TabIndex = 71
        Me.Label79.Text = "ksi"
        '
        'CBX_S7STEEL
        '
        Me.CBX_S7STEEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S7STEEL.FormattingEnabled = True
        Me.CBX_S7STEEL.Location = New System.Drawing.Point(90, 10)
        Me.CBX_S7STEEL.Name = "CBX_S7STEEL"
        Me.CBX_S7STEEL.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S7STEEL.TabIndex = 73
        '
        'Label81
        '
        Me.Label81.Location = New System.Drawing.Point(183, 10)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(24, 16)
        Me.Label81.TabIndex = 70
        Me.Label81.Text = "fc'"
        Me.Label81.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage8
        '
        Me.TabPage8.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage8.Controls.Add(Me.GroupBox25)
        Me.TabPage8.Controls.Add(Me.GroupBox26)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(342, 316)
        Me.TabPage8.TabIndex = 2
        Me.TabPage8.Text = "Concrete Grouting"
        '
        'GroupBox25
        '
        Me.GroupBox25.Controls.Add(Me.PNL_S7Rein)
        Me.GroupBox25.Controls.Add(Me.CHK_S7Rein)
        Me.GroupBox25.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox25.Location = New System.Drawing.Point(3, 106)
        Me.GroupBox25.Name = "GroupBox25"
        Me.GroupBox25.Size = New System.Drawing.Size(336, 204)
        Me.GroupBox25.TabIndex = 117
        Me.GroupBox25.TabStop = False
        Me.GroupBox25.Text = "Longitudinal Reinforcement"
        '
        'PNL_S7Rein
        '
        Me.PNL_S7Rein.Controls.Add(Me.S7_hc)
        Me.PNL_S7Rein.Controls.Add(Me.Label83)
        Me.PNL_S7Rein.Controls.Add(Me.Label87)
        Me.PNL_S7Rein.Controls.Add(Me.TXT_S7_FyRein)
        Me.PNL_S7Rein.Controls.Add(Me.Label88)
        Me.PNL_S7Rein.Controls.Add(Me.CBX_S7STEELREIN)
        Me.PNL_S7Rein.Controls.Add(Me.Label89)
        Me.PNL_S7Rein.Controls.Add(Me.Label90)
        Me.PNL_S7Rein.Controls.Add(Me.S7_Nbundle)
        Me.PNL_S7Rein.Controls.Add(Me.S7_dbar)
        Me.PNL_S7Rein.Controls.Add(Me.Label91)
        Me.PNL_S7Rein.Controls.Add(Me.Label92)
        Me.PNL_S7Rein.Controls.Add(Me.S7_Nlong)
        Me.PNL_S7Rein.Controls.Add(Me.Label93)
        Me.PNL_S7Rein.Controls.Add(Me.Label94)
        Me.PNL_S7Rein.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PNL_S7Rein.Location = New System.Drawing.Point(3, 40)
        Me.PNL_S7Rein.Name = "PNL_S7Rein"
        Me.PNL_S7Rein.Size = New System.Drawing.Size(330, 161)
        Me.PNL_S7Rein.TabIndex = 105
        '
        'S7_hc
        '
        Me.S7_hc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S7_hc.Location = New System.Drawing.Point(53, 46)
        Me.S7_hc.Name = "S7_hc"
        Me.S7_hc.Size = New System.Drawing.Size(48, 20)
        Me.S7_hc.TabIndex = 121
        Me.S7_hc.Text = "0"
        '
        'Label83
        '
        Me.Label83.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label83.Location = New System.Drawing.Point(22, 47)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(24, 16)
        Me.Label83.TabIndex = 120
        Me.Label83.Text = "hc"
        Me.Label83.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label87
        '
        Me.Label87.Location = New System.Drawing.Point(104, 48)
        Me.Label87.Name = "Label87"
        Me.Label87.Size = New System.Drawing.Size(24, 16)
        Me.Label87.TabIndex = 122
        Me.Label87.Text = "in"
        '
        'TXT_S7_FyRein
        '
        Me.TXT_S7_FyRein.Enabled = False
        Me.TXT_S7_FyRein.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.TXT_S7_FyRein.Location = New System.Drawing.Point(222, 15)
        Me.TXT_S7_FyRein.Name = "TXT_S7_FyRein"
        Me.TXT_S7_FyRein.Size = New System.Drawing.Size(65, 21)
        Me.TXT_S7_FyRein.TabIndex = 118
        '
        'Label88
        '
        Me.Label88.Location = New System.Drawing.Point(289, 18)
        Me.Label88.Name = "Label88"
        Me.Label88.Size = New System.Drawing.Size(24, 16)
        Me.Label88.TabIndex = 117
        Me.Label88.Text = "ksi"
        '
        'CBX_S7STEELREIN
        '
        Me.CBX_S7STEELREIN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_S7STEELREIN.FormattingEnabled = True
        Me.CBX_S7STEELREIN.Location = New System.Drawing.Point(97, 15)
        Me.CBX_S7STEELREIN.Name = "CBX_S7STEELREIN"
        Me.CBX_S7STEELREIN.Size = New System.Drawing.Size(93, 21)
        Me.CBX_S7STEELREIN.TabIndex = 119
        '
        'Label89
        '
        Me.Label89.Location = New System.Drawing.Point(194, 15)
        Me.Label89.Name = "Label89"
        Me.Label89.Size = New System.Drawing.Size(24, 16)
        Me.Label89.TabIndex = 116
        Me.Label89.Text = "fy"
        Me.Label89.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label90
        '
        Me.Label90.Location = New System.Drawing.Point(5, 12)
        Me.Label90.Name = "Label90"
        Me.Label90.Size = New System.Drawing.Size(93, 26)
        Me.Label90.TabIndex = 115
        Me.Label90.Text = "Reinf. Steel mat."
        Me.Label90.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'S7_Nbundle
        '
        Me.S7_Nbundle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.S7_Nbundle.FormattingEnabled = True
        Me.S7_Nbundle.Items.AddRange(New Object() {"1", "2", "3"})
        Me.S7_Nbundle.Location = New System.Drawing.Point(227, 79)
        Me.S7_Nbundle.Name = "S7_Nbundle"
        Me.S7_Nbundle.Size = New System.Drawing.Size(51, 21)
        Me.S7_Nbundle.TabIndex = 107
        '
        'S7_dbar
        '
        Me.S7_dbar.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S7_dbar.Location = New System.Drawing.Point(229, 133)
        Me.S7_dbar.Name = "S7_dbar"
        Me.S7_dbar.Size = New System.Drawing.Size(48, 20)
        Me.S7_dbar.TabIndex = 105
        Me.S7_dbar.Text = "0"
        '
        'Label91
        '
        Me.Label91.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label91.Location = New System.Drawing.Point(22, 134)
        Me.Label91.Name = "Label91"
        Me.Label91.Size = New System.Drawing.Size(80, 17)
        Me.Label91.TabIndex = 104
        Me.Label91.Text = "Bar Diameter"
        Me.Label91.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label92
        '
        Me.Label92.Location = New System.Drawing.Point(277, 135)
        Me.Label92.Name = "Label92"
        Me.Label92.Size = New System.Drawing.Size(24, 16)
        Me.Label92.TabIndex = 106
        Me.Label92.Text = "in"
        '
        'S7_Nlong
        '
        Me.S7_Nlong.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.S7_Nlong.Location = New System.Drawing.Point(229, 106)
        Me.S7_Nlong.Name = "S7_Nlong"
        Me.S7_Nlong.Size = New System.Drawing.Size(48, 20)
        Me.S7_Nlong.TabIndex = 102
        Me.S7_Nlong.Text = "0"
        '
        'Label93
        '
        Me.Label93.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label93.Location = New System.Drawing.Point(14, 106)
        Me.Label93.Name = "Label93"
        Me.Label93.Size = New System.Drawing.Size(206, 19)
        Me.Label93.TabIndex = 101
        Me.Label93.Text = "Number of bars/bundles in section"
        Me.Label93.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label94
        '
        Me.Label94.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label94.Location = New System.Drawing.Point(19, 79)
        Me.Label94.Name = "Label94"
        Me.Label94.Size = New System.Drawing.Size(139, 21)
        Me.Label94.TabIndex = 98
        Me.Label94.Text = "Single Bars Per Bundle"
        Me.Label94.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_S7Rein
        '
        Me.CHK_S7Rein.AutoSize = True
        Me.CHK_S7Rein.Location = New System.Drawing.Point(8, 17)
        Me.CHK_S7Rein.Name = "CHK_S7Rein"
        Me.CHK_S7Rein.Size = New System.Drawing.Size(155, 17)
        Me.CHK_S7Rein.TabIndex = 118
        Me.CHK_S7Rein.Text = "Longitudinal Reinforcement"
        Me.CHK_S7Rein.UseVisualStyleBackColor = True
        '
        'GroupBox26
        '
        Me.GroupBox26.Controls.Add(Me.CHK_S7Grout)
        Me.GroupBox26.Controls.Add(Me.PNL_S7Grout)
        Me.GroupBox26.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox26.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox26.Name = "GroupBox26"
        Me.GroupBox26.Size = New System.Drawing.Size(336, 103)
        Me.GroupBox26.TabIndex = 114
        Me.GroupBox26.TabStop = False
        Me.GroupBox26.Text = "Concrete Grouting Properties"
        '
        'CHK_S7Grout
        '
        Me.CHK_S7Grout.AutoSize = True
        Me.CHK_S7Grout.Location = New System.Drawing.Point(8, 19)
        Me.CHK_S7Grout.Name = "CHK_S7Grout"
        Me.CHK_S7Grout.Size = New System.Drawing.Size(112, 17)
        Me.CHK_S7Grout.TabIndex = 115
        Me.CHK_S7Grout.Text = "Concrete Grouting"
        Me.CHK_S7Grout.UseVisualStyleBackColor = True
    End Sub

End Class
