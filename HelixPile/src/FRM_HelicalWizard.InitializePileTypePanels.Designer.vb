Partial Class FRM_HelicalWizard
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_HelicalWizard))
        Me.PictureBox4.Location = New System.Drawing.Point(487, 51)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(57, 356)
        Me.PictureBox4.TabIndex = 3
        Me.PictureBox4.TabStop = False
        '
        'PAN_LBOT
        '
        Me.PAN_LBOT.Controls.Add(Me.TXT_Lbot)
        Me.PAN_LBOT.Controls.Add(Me.LAB_L5)
        Me.PAN_LBOT.Controls.Add(Me.Label26)
        Me.PAN_LBOT.Location = New System.Drawing.Point(256, 292)
        Me.PAN_LBOT.Name = "PAN_LBOT"
        Me.PAN_LBOT.Size = New System.Drawing.Size(124, 75)
        Me.PAN_LBOT.TabIndex = 9
        Me.PAN_LBOT.Visible = False
        '
        'TXT_Lbot
        '
        Me.TXT_Lbot.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Lbot.Location = New System.Drawing.Point(6, 42)
        Me.TXT_Lbot.Name = "TXT_Lbot"
        Me.TXT_Lbot.Size = New System.Drawing.Size(69, 20)
        Me.TXT_Lbot.TabIndex = 34
        Me.TXT_Lbot.Text = "0"
        '
        'LAB_L5
        '
        Me.LAB_L5.Location = New System.Drawing.Point(78, 46)
        Me.LAB_L5.Name = "LAB_L5"
        Me.LAB_L5.Size = New System.Drawing.Size(47, 15)
        Me.LAB_L5.TabIndex = 36
        Me.LAB_L5.Text = "% Lfix"
        Me.LAB_L5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(3, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(121, 40)
        Me.Label26.TabIndex = 35
        Me.Label26.Text = "Distance to cutter plate from bottom"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RB_TYPE_PIPE
        '
        Me.RB_TYPE_PIPE.Checked = True
        Me.RB_TYPE_PIPE.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_TYPE_PIPE.Location = New System.Drawing.Point(100, 3)
        Me.RB_TYPE_PIPE.Name = "RB_TYPE_PIPE"
        Me.RB_TYPE_PIPE.Size = New System.Drawing.Size(80, 42)
        Me.RB_TYPE_PIPE.TabIndex = 5
        Me.RB_TYPE_PIPE.TabStop = True
        Me.RB_TYPE_PIPE.Text = "Pipe shaft"
        Me.RB_TYPE_PIPE.UseVisualStyleBackColor = True
        '
        'RB_SQUARE_GROUTED
        '
        Me.RB_SQUARE_GROUTED.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_SQUARE_GROUTED.Location = New System.Drawing.Point(186, 3)
        Me.RB_SQUARE_GROUTED.Name = "RB_SQUARE_GROUTED"
        Me.RB_SQUARE_GROUTED.Size = New System.Drawing.Size(120, 42)
        Me.RB_SQUARE_GROUTED.TabIndex = 6
        Me.RB_SQUARE_GROUTED.Text = "Square shaft micropile"
        Me.RB_SQUARE_GROUTED.UseVisualStyleBackColor = True
        '
        'RB_PIPE_SQUARE_GROUTED
        '
        Me.RB_PIPE_SQUARE_GROUTED.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PIPE_SQUARE_GROUTED.Location = New System.Drawing.Point(476, 3)
        Me.RB_PIPE_SQUARE_GROUTED.Name = "RB_PIPE_SQUARE_GROUTED"
        Me.RB_PIPE_SQUARE_GROUTED.Size = New System.Drawing.Size(167, 42)
        Me.RB_PIPE_SQUARE_GROUTED.TabIndex = 7
        Me.RB_PIPE_SQUARE_GROUTED.Text = "Pipe grouted shaft with smaller core"
        Me.RB_PIPE_SQUARE_GROUTED.UseVisualStyleBackColor = True
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(210, 51)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(57, 356)
        Me.PictureBox3.TabIndex = 2
        Me.PictureBox3.TabStop = False
        '
        'TAB_PT_NONHELICAL
        '
        Me.TAB_PT_NONHELICAL.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.CHK_FILL_PIPE)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.CHK_IsDrilledInDisp)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_DRIVEN_TIMBER)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox16)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_DRIVEN_RC)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_DRIVEN_TAPERED)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox15)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.CHK_TipIsPlugged)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.CHK_IsCFA)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.GroupBox17)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.Label44)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_CAISSON_RC)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_CAISSON_H)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_MICROPILE)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_DRILL_BELLED)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox9)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox8)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_DRILL_RC)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_DRILL_PIPE)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.Label43)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.Label33)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_DRIVEN_PIPE)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.RB_PT_DRIVEN_H)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox14)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox13)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox12)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox11)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox10)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox7)
        Me.TAB_PT_NONHELICAL.Controls.Add(Me.PictureBox6)
        Me.TAB_PT_NONHELICAL.Location = New System.Drawing.Point(4, 22)
        Me.TAB_PT_NONHELICAL.Name = "TAB_PT_NONHELICAL"
        Me.TAB_PT_NONHELICAL.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_PT_NONHELICAL.Size = New System.Drawing.Size(849, 436)
        Me.TAB_PT_NONHELICAL.TabIndex = 1
        Me.TAB_PT_NONHELICAL.Text = "Common pile types"
        '
        'CHK_FILL_PIPE
        '
        Me.CHK_FILL_PIPE.AutoSize = True
        Me.CHK_FILL_PIPE.Location = New System.Drawing.Point(128, 258)
        Me.CHK_FILL_PIPE.Name = "CHK_FILL_PIPE"
        Me.CHK_FILL_PIPE.Size = New System.Drawing.Size(105, 17)
        Me.CHK_FILL_PIPE.TabIndex = 90
        Me.CHK_FILL_PIPE.Text = "Fill with concrete"
        Me.CHK_FILL_PIPE.UseVisualStyleBackColor = True
        Me.CHK_FILL_PIPE.Visible = False
        '
        'CHK_IsDrilledInDisp
        '
        Me.CHK_IsDrilledInDisp.AutoSize = True
        Me.CHK_IsDrilledInDisp.Location = New System.Drawing.Point(456, 258)
        Me.CHK_IsDrilledInDisp.Name = "CHK_IsDrilledInDisp"
        Me.CHK_IsDrilledInDisp.Size = New System.Drawing.Size(133, 17)
        Me.CHK_IsDrilledInDisp.TabIndex = 89
        Me.CHK_IsDrilledInDisp.Text = "Drilled in Displacement"
        Me.CHK_IsDrilledInDisp.UseVisualStyleBackColor = True
        Me.CHK_IsDrilledInDisp.Visible = False
        '
        'RB_PT_DRIVEN_TIMBER
        '
        Me.RB_PT_DRIVEN_TIMBER.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_DRIVEN_TIMBER.Location = New System.Drawing.Point(211, 36)
        Me.RB_PT_DRIVEN_TIMBER.Name = "RB_PT_DRIVEN_TIMBER"
        Me.RB_PT_DRIVEN_TIMBER.Size = New System.Drawing.Size(72, 31)
        Me.RB_PT_DRIVEN_TIMBER.TabIndex = 88
        Me.RB_PT_DRIVEN_TIMBER.Text = "Timber"
        Me.RB_PT_DRIVEN_TIMBER.UseVisualStyleBackColor = True
        '
        'PictureBox16
        '
        Me.PictureBox16.Image = CType(resources.GetObject("PictureBox16.Image"), System.Drawing.Image)
        Me.PictureBox16.Location = New System.Drawing.Point(217, 73)
        Me.PictureBox16.Name = "PictureBox16"
        Me.PictureBox16.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox16.TabIndex = 87
        Me.PictureBox16.TabStop = False
        '
        'RB_PT_DRIVEN_RC
        '
        Me.RB_PT_DRIVEN_RC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_DRIVEN_RC.Location = New System.Drawing.Point(292, 38)
        Me.RB_PT_DRIVEN_RC.Name = "RB_PT_DRIVEN_RC"
        Me.RB_PT_DRIVEN_RC.Size = New System.Drawing.Size(83, 34)
        Me.RB_PT_DRIVEN_RC.TabIndex = 69
        Me.RB_PT_DRIVEN_RC.Text = "Concrete"
        Me.RB_PT_DRIVEN_RC.UseVisualStyleBackColor = True
        '
        'RB_PT_DRIVEN_TAPERED
        '
        Me.RB_PT_DRIVEN_TAPERED.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_DRIVEN_TAPERED.Location = New System.Drawing.Point(133, 32)
        Me.RB_PT_DRIVEN_TAPERED.Name = "RB_PT_DRIVEN_TAPERED"
        Me.RB_PT_DRIVEN_TAPERED.Size = New System.Drawing.Size(72, 40)
        Me.RB_PT_DRIVEN_TAPERED.TabIndex = 86
        Me.RB_PT_DRIVEN_TAPERED.Text = "Tapered"
        Me.RB_PT_DRIVEN_TAPERED.UseVisualStyleBackColor = True
        '
        'PictureBox15
        '
        Me.PictureBox15.Image = CType(resources.GetObject("PictureBox15.Image"), System.Drawing.Image)
        Me.PictureBox15.Location = New System.Drawing.Point(139, 73)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox15.TabIndex = 85
        Me.PictureBox15.TabStop = False
        '
        'CHK_TipIsPlugged
        '
        Me.CHK_TipIsPlugged.AutoSize = True
        Me.CHK_TipIsPlugged.Location = New System.Drawing.Point(30, 258)
        Me.CHK_TipIsPlugged.Name = "CHK_TipIsPlugged"
        Me.CHK_TipIsPlugged.Size = New System.Drawing.Size(92, 17)
        Me.CHK_TipIsPlugged.TabIndex = 84
        Me.CHK_TipIsPlugged.Text = "Tip is plugged"
        Me.CHK_TipIsPlugged.UseVisualStyleBackColor = True
        Me.CHK_TipIsPlugged.Visible = False
        '
        'CHK_IsCFA
        '
        Me.CHK_IsCFA.AutoSize = True
        Me.CHK_IsCFA.Location = New System.Drawing.Point(385, 258)
        Me.CHK_IsCFA.Name = "CHK_IsCFA"
        Me.CHK_IsCFA.Size = New System.Drawing.Size(65, 17)
        Me.CHK_IsCFA.TabIndex = 83
        Me.CHK_IsCFA.Text = "CFA pile"
        Me.CHK_IsCFA.UseVisualStyleBackColor = True
        Me.CHK_IsCFA.Visible = False
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.PAN_BELLED)
        Me.GroupBox17.Controls.Add(Me.PAN_TAPERED)
        Me.GroupBox17.Controls.Add(Me.PAN_TIMBER_PILE)
        Me.GroupBox17.Controls.Add(Me.Panel_Rebars_Top)
        Me.GroupBox17.Controls.Add(Me.PAN_STEEL_BM)
        Me.GroupBox17.Controls.Add(Me.PAN_Casing)
        Me.GroupBox17.Controls.Add(Me.PAN_Lcasing)
        Me.GroupBox17.Controls.Add(Me.PAN_Conc)
        Me.GroupBox17.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox17.Location = New System.Drawing.Point(3, 279)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(843, 154)
        Me.GroupBox17.TabIndex = 82
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Critical dimensions and properties"
        '
        'PAN_BELLED
        '
        Me.PAN_BELLED.Controls.Add(Me.Label69)
        Me.PAN_BELLED.Controls.Add(Me.TXT_H)
        Me.PAN_BELLED.Controls.Add(Me.LAB_L13)
        Me.PAN_BELLED.Controls.Add(Me.Label66)
        Me.PAN_BELLED.Controls.Add(Me.TXT_Db)
        Me.PAN_BELLED.Controls.Add(Me.LAB_L14)
        Me.PAN_BELLED.Controls.Add(Me.Label72)
        Me.PAN_BELLED.Controls.Add(Me.TXT_Ho)
        Me.PAN_BELLED.Controls.Add(Me.LAB_L12)
        Me.PAN_BELLED.Controls.Add(Me.Label74)
        Me.PAN_BELLED.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_BELLED.Location = New System.Drawing.Point(1232, 16)
        Me.PAN_BELLED.Name = "PAN_BELLED"
        Me.PAN_BELLED.Size = New System.Drawing.Size(162, 135)
        Me.PAN_BELLED.TabIndex = 175
        Me.PAN_BELLED.Visible = False
        '
        'Label69
        '
        Me.Label69.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label69.Location = New System.Drawing.Point(0, 28)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(30, 18)
        Me.Label69.TabIndex = 53
        Me.Label69.Text = "H"
        Me.Label69.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_H
        '
        Me.TXT_H.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_H.Location = New System.Drawing.Point(34, 27)
        Me.TXT_H.Name = "TXT_H"
        Me.TXT_H.Size = New System.Drawing.Size(69, 20)
        Me.TXT_H.TabIndex = 51
        Me.TXT_H.Text = "0"
        '
        'LAB_L13
        '
        Me.LAB_L13.Location = New System.Drawing.Point(106, 31)
        Me.LAB_L13.Name = "LAB_L13"
        Me.LAB_L13.Size = New System.Drawing.Size(47, 15)
        Me.LAB_L13.TabIndex = 52
        Me.LAB_L13.Text = "% Lfix"
        Me.LAB_L13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label66
        '
        Me.Label66.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label66.Location = New System.Drawing.Point(0, 80)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(30, 18)
        Me.Label66.TabIndex = 50
        Me.Label66.Text = "Db"
        Me.Label66.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Db
        '
        Me.TXT_Db.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Db.Location = New System.Drawing.Point(34, 79)
        Me.TXT_Db.Name = "TXT_Db"
        Me.TXT_Db.Size = New System.Drawing.Size(69, 20)
        Me.TXT_Db.TabIndex = 48
        Me.TXT_Db.Text = "0"
        '
        'LAB_L14
        '
        Me.LAB_L14.Location = New System.Drawing.Point(106, 83)
        Me.LAB_L14.Name = "LAB_L14"
        Me.LAB_L14.Size = New System.Drawing.Size(47, 15)
        Me.LAB_L14.TabIndex = 49
        Me.LAB_L14.Text = "% Lfix"
        Me.LAB_L14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label72
        '
        Me.Label72.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label72.Location = New System.Drawing.Point(0, 53)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(30, 18)
        Me.Label72.TabIndex = 47
        Me.Label72.Text = "Ho"
        Me.Label72.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Ho
        '
        Me.TXT_Ho.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Ho.Location = New System.Drawing.Point(34, 52)
        Me.TXT_Ho.Name = "TXT_Ho"
        Me.TXT_Ho.Size = New System.Drawing.Size(69, 20)
        Me.TXT_Ho.TabIndex = 34
        Me.TXT_Ho.Text = "0"
        '
        'LAB_L12
        '
        Me.LAB_L12.Location = New System.Drawing.Point(106, 56)
        Me.LAB_L12.Name = "LAB_L12"
        Me.LAB_L12.Size = New System.Drawing.Size(47, 15)
        Me.LAB_L12.TabIndex = 36
        Me.LAB_L12.Text = "% Lfix"
        Me.LAB_L12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label74
        '
        Me.Label74.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label74.Location = New System.Drawing.Point(16, 1)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(133, 21)
        Me.Label74.TabIndex = 35
        Me.Label74.Text = "Belled Dimensions"
        Me.Label74.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_TAPERED
        '
        Me.PAN_TAPERED.Controls.Add(Me.PAN_CONC_TAP)
        Me.PAN_TAPERED.Controls.Add(Me.Panel7)
        Me.PAN_TAPERED.Controls.Add(Me.Label62)
        Me.PAN_TAPERED.Controls.Add(Me.Dtip)
        Me.PAN_TAPERED.Controls.Add(Me.LAB_DX25)
        Me.PAN_TAPERED.Controls.Add(Me.Label67)
        Me.PAN_TAPERED.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_TAPERED.Location = New System.Drawing.Point(1070, 16)
        Me.PAN_TAPERED.Name = "PAN_TAPERED"
        Me.PAN_TAPERED.Size = New System.Drawing.Size(162, 135)
        Me.PAN_TAPERED.TabIndex = 173
        Me.PAN_TAPERED.Visible = False
        '
        'PAN_CONC_TAP
        '
        Me.PAN_CONC_TAP.Controls.Add(Me.Label64)
        Me.PAN_CONC_TAP.Controls.Add(Me.LAB_Fy5)
        Me.PAN_CONC_TAP.Controls.Add(Me.CBX_Fc2)
        Me.PAN_CONC_TAP.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_CONC_TAP.Location = New System.Drawing.Point(0, 77)
        Me.PAN_CONC_TAP.Name = "PAN_CONC_TAP"
        Me.PAN_CONC_TAP.Size = New System.Drawing.Size(162, 29)
        Me.PAN_CONC_TAP.TabIndex = 168
        '
        'Label64
        '
        Me.Label64.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label64.Location = New System.Drawing.Point(4, 4)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(30, 18)
        Me.Label64.TabIndex = 45
        Me.Label64.Text = "Fc"
        Me.Label64.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fy5
        '
        Me.LAB_Fy5.Location = New System.Drawing.Point(109, 5)
        Me.LAB_Fy5.Name = "LAB_Fy5"
        Me.LAB_Fy5.Size = New System.Drawing.Size(47, 15)
        Me.LAB_Fy5.TabIndex = 44
        Me.LAB_Fy5.Text = "% Lfix"
        Me.LAB_Fy5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CBX_Fc2
        '
        Me.CBX_Fc2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Fc2.FormattingEnabled = True
        Me.CBX_Fc2.Location = New System.Drawing.Point(38, 2)
        Me.CBX_Fc2.Name = "CBX_Fc2"
        Me.CBX_Fc2.Size = New System.Drawing.Size(69, 21)
        Me.CBX_Fc2.TabIndex = 46
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.TXT_Dtap)
        Me.Panel7.Controls.Add(Me.Label58)
        Me.Panel7.Controls.Add(Me.LAB_L11)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(0, 106)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(162, 29)
        Me.Panel7.TabIndex = 167
        '
        'TXT_Dtap
        '
        Me.TXT_Dtap.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Dtap.Location = New System.Drawing.Point(58, 2)
        Me.TXT_Dtap.Name = "TXT_Dtap"
        Me.TXT_Dtap.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Dtap.TabIndex = 102
        Me.TXT_Dtap.Text = "0"
        '
        'Label58
        '
        Me.Label58.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label58.Location = New System.Drawing.Point(9, 5)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(46, 14)
        Me.Label58.TabIndex = 101
        Me.Label58.Text = "Ltap"
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L11
        '
        Me.LAB_L11.Location = New System.Drawing.Point(104, 4)
        Me.LAB_L11.Name = "LAB_L11"
        Me.LAB_L11.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L11.TabIndex = 103
        Me.LAB_L11.Text = "in"
        '
        'Label62
        '
        Me.Label62.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label62.Location = New System.Drawing.Point(3, 23)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(30, 18)
        Me.Label62.TabIndex = 47
        Me.Label62.Text = "D"
        Me.Label62.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Dtip
        '
        Me.Dtip.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Dtip.Location = New System.Drawing.Point(37, 22)
        Me.Dtip.Name = "Dtip"
        Me.Dtip.Size = New System.Drawing.Size(69, 20)
        Me.Dtip.TabIndex = 34
        Me.Dtip.Text = "0"
        '
        'LAB_DX25
        '
        Me.LAB_DX25.Location = New System.Drawing.Point(109, 26)
        Me.LAB_DX25.Name = "LAB_DX25"
        Me.LAB_DX25.Size = New System.Drawing.Size(47, 15)
        Me.LAB_DX25.TabIndex = 36
        Me.LAB_DX25.Text = "% Lfix"
        Me.LAB_DX25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label67
        '
        Me.Label67.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label67.Location = New System.Drawing.Point(16, 1)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(133, 21)
        Me.Label67.TabIndex = 35
        Me.Label67.Text = "Tip diameter"
        Me.Label67.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_TIMBER_PILE
        '
        Me.PAN_TIMBER_PILE.Controls.Add(Me.CBX_TimberMat)
        Me.PAN_TIMBER_PILE.Controls.Add(Me.TXT_TimberD)
        Me.PAN_TIMBER_PILE.Controls.Add(Me.LAB_DX26)
        Me.PAN_TIMBER_PILE.Controls.Add(Me.Label70)
        Me.PAN_TIMBER_PILE.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_TIMBER_PILE.Location = New System.Drawing.Point(914, 16)
        Me.PAN_TIMBER_PILE.Name = "PAN_TIMBER_PILE"
        Me.PAN_TIMBER_PILE.Size = New System.Drawing.Size(156, 135)
        Me.PAN_TIMBER_PILE.TabIndex = 174
        Me.PAN_TIMBER_PILE.Visible = False
        '
        'CBX_TimberMat
        '
        Me.CBX_TimberMat.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_TimberMat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_TimberMat.Location = New System.Drawing.Point(3, 47)
        Me.CBX_TimberMat.Name = "CBX_TimberMat"
        Me.CBX_TimberMat.Size = New System.Drawing.Size(148, 21)
        Me.CBX_TimberMat.TabIndex = 169
        '
        'TXT_TimberD
        '
        Me.TXT_TimberD.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_TimberD.Location = New System.Drawing.Point(8, 22)
        Me.TXT_TimberD.Name = "TXT_TimberD"
        Me.TXT_TimberD.Size = New System.Drawing.Size(69, 20)
        Me.TXT_TimberD.TabIndex = 34
        Me.TXT_TimberD.Text = "0"
        '
        'LAB_DX26
        '
        Me.LAB_DX26.Location = New System.Drawing.Point(81, 26)
        Me.LAB_DX26.Name = "LAB_DX26"
        Me.LAB_DX26.Size = New System.Drawing.Size(47, 15)
        Me.LAB_DX26.TabIndex = 36
        Me.LAB_DX26.Text = "% Lfix"
        Me.LAB_DX26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label70
        '
        Me.Label70.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label70.Location = New System.Drawing.Point(5, 2)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(121, 20)
        Me.Label70.TabIndex = 35
        Me.Label70.Text = "Diameter"
        Me.Label70.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel_Rebars_Top
        '
        Me.Panel_Rebars_Top.Controls.Add(Me.Panel_Clearance)
        Me.Panel_Rebars_Top.Controls.Add(Me.CBX_FyREB)
        Me.Panel_Rebars_Top.Controls.Add(Me.Label57)
        Me.Panel_Rebars_Top.Controls.Add(Me.LAB_Fy4)
        Me.Panel_Rebars_Top.Controls.Add(Me.Lbl_top_rebars)
        Me.Panel_Rebars_Top.Controls.Add(Me.Label63)
        Me.Panel_Rebars_Top.Controls.Add(Me.Panel_Long_Reinf_Properties)
        Me.Panel_Rebars_Top.Controls.Add(Me.CBX_Rtop)
        Me.Panel_Rebars_Top.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel_Rebars_Top.Location = New System.Drawing.Point(771, 16)
        Me.Panel_Rebars_Top.Name = "Panel_Rebars_Top"
        Me.Panel_Rebars_Top.Size = New System.Drawing.Size(143, 135)
        Me.Panel_Rebars_Top.TabIndex = 172
        Me.Panel_Rebars_Top.Visible = False
        '
        'Panel_Clearance
        '
        Me.Panel_Clearance.Controls.Add(Me.TXT_C)
        Me.Panel_Clearance.Controls.Add(Me.Lbl_C)
        Me.Panel_Clearance.Controls.Add(Me.LAB_DX4)
        Me.Panel_Clearance.Location = New System.Drawing.Point(21, 73)
        Me.Panel_Clearance.Name = "Panel_Clearance"
        Me.Panel_Clearance.Size = New System.Drawing.Size(122, 29)
        Me.Panel_Clearance.TabIndex = 166
        '
        'TXT_C
        '
        Me.TXT_C.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_C.Location = New System.Drawing.Point(40, 4)
        Me.TXT_C.Name = "TXT_C"
        Me.TXT_C.Size = New System.Drawing.Size(48, 20)
        Me.TXT_C.TabIndex = 102
        Me.TXT_C.Text = "0"
        '
        'Lbl_C
        '
        Me.Lbl_C.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_C.Location = New System.Drawing.Point(13, 7)
        Me.Lbl_C.Name = "Lbl_C"
        Me.Lbl_C.Size = New System.Drawing.Size(24, 16)
        Me.Lbl_C.TabIndex = 101
        Me.Lbl_C.Text = "C"
        Me.Lbl_C.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX4
        '
        Me.LAB_DX4.Location = New System.Drawing.Point(86, 6)
        Me.LAB_DX4.Name = "LAB_DX4"
        Me.LAB_DX4.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX4.TabIndex = 103
        Me.LAB_DX4.Text = "in"
        '
        'CBX_FyREB
        '
        Me.CBX_FyREB.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_FyREB.FormattingEnabled = True
        Me.CBX_FyREB.Location = New System.Drawing.Point(29, 110)
        Me.CBX_FyREB.Name = "CBX_FyREB"
        Me.CBX_FyREB.Size = New System.Drawing.Size(66, 21)
        Me.CBX_FyREB.TabIndex = 165
        '
        'Label57
        '
        Me.Label57.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label57.Location = New System.Drawing.Point(1, 109)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(26, 20)
        Me.Label57.TabIndex = 164
        Me.Label57.Text = "Fy"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fy4
        '
        Me.LAB_Fy4.Location = New System.Drawing.Point(97, 113)
        Me.LAB_Fy4.Name = "LAB_Fy4"
        Me.LAB_Fy4.Size = New System.Drawing.Size(43, 18)
        Me.LAB_Fy4.TabIndex = 163
        Me.LAB_Fy4.Text = "% Lfix"
        Me.LAB_Fy4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Lbl_top_rebars
        '
        Me.Lbl_top_rebars.Location = New System.Drawing.Point(8, 4)
        Me.Lbl_top_rebars.Name = "Lbl_top_rebars"
        Me.Lbl_top_rebars.Size = New System.Drawing.Size(106, 16)
        Me.Lbl_top_rebars.TabIndex = 128
        Me.Lbl_top_rebars.Text = "Reinforcement"
        '
        'Label63
        '
        Me.Label63.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label63.Location = New System.Drawing.Point(1, 21)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(57, 17)
        Me.Label63.TabIndex = 130
        Me.Label63.Text = "Bars #"
        Me.Label63.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel_Long_Reinf_Properties
        '
        Me.Panel_Long_Reinf_Properties.Controls.Add(Me.Label56)
        Me.Panel_Long_Reinf_Properties.Controls.Add(Me.TXT_NRtop)
        Me.Panel_Long_Reinf_Properties.Location = New System.Drawing.Point(28, 42)
        Me.Panel_Long_Reinf_Properties.Name = "Panel_Long_Reinf_Properties"
        Me.Panel_Long_Reinf_Properties.Size = New System.Drawing.Size(112, 30)
        Me.Panel_Long_Reinf_Properties.TabIndex = 162
        '
        'Label56
        '
        Me.Label56.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label56.Location = New System.Drawing.Point(8, 6)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(24, 16)
        Me.Label56.TabIndex = 141
        Me.Label56.Text = "N"
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_NRtop
        '
        Me.TXT_NRtop.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_NRtop.Location = New System.Drawing.Point(32, 5)
        Me.TXT_NRtop.Name = "TXT_NRtop"
        Me.TXT_NRtop.Size = New System.Drawing.Size(48, 20)
        Me.TXT_NRtop.TabIndex = 129
        Me.TXT_NRtop.Text = "0"
        '
        'CBX_Rtop
        '
        Me.CBX_Rtop.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Rtop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Rtop.Location = New System.Drawing.Point(58, 20)
        Me.CBX_Rtop.Name = "CBX_Rtop"
        Me.CBX_Rtop.Size = New System.Drawing.Size(56, 21)
        Me.CBX_Rtop.TabIndex = 127
        '
        'PAN_STEEL_BM
        '
        Me.PAN_STEEL_BM.Controls.Add(Me.Button2)
        Me.PAN_STEEL_BM.Controls.Add(Me.CBX_STEEL_H_SEC)
        Me.PAN_STEEL_BM.Controls.Add(Me.CBX_STEEL_H_Fy)
        Me.PAN_STEEL_BM.Controls.Add(Me.Label54)
        Me.PAN_STEEL_BM.Controls.Add(Me.LAB_Fy3)
        Me.PAN_STEEL_BM.Controls.Add(Me.Label55)
        Me.PAN_STEEL_BM.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_STEEL_BM.Location = New System.Drawing.Point(640, 16)
        Me.PAN_STEEL_BM.Name = "PAN_STEEL_BM"
        Me.PAN_STEEL_BM.Size = New System.Drawing.Size(131, 135)
        Me.PAN_STEEL_BM.TabIndex = 82
        Me.PAN_STEEL_BM.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(8, 87)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(102, 20)
        Me.Button2.TabIndex = 51
        Me.Button2.Text = "Select Fy"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CBX_STEEL_H_SEC
        '
        Me.CBX_STEEL_H_SEC.FormattingEnabled = True
        Me.CBX_STEEL_H_SEC.Location = New System.Drawing.Point(6, 20)
        Me.CBX_STEEL_H_SEC.Name = "CBX_STEEL_H_SEC"
        Me.CBX_STEEL_H_SEC.Size = New System.Drawing.Size(122, 21)
        Me.CBX_STEEL_H_SEC.TabIndex = 47
        '
        'CBX_STEEL_H_Fy
        '
        Me.CBX_STEEL_H_Fy.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_STEEL_H_Fy.FormattingEnabled = True
        Me.CBX_STEEL_H_Fy.Location = New System.Drawing.Point(8, 59)
        Me.CBX_STEEL_H_Fy.Name = "CBX_STEEL_H_Fy"
        Me.CBX_STEEL_H_Fy.Size = New System.Drawing.Size(66, 21)
        Me.CBX_STEEL_H_Fy.TabIndex = 46
        '
        'Label54
        '
        Me.Label54.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.Location = New System.Drawing.Point(5, 42)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(108, 16)
        Me.Label54.TabIndex = 45
        Me.Label54.Text = "Fy"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_Fy3
        '
        Me.LAB_Fy3.Location = New System.Drawing.Point(79, 62)
        Me.LAB_Fy3.Name = "LAB_Fy3"
        Me.LAB_Fy3.Size = New System.Drawing.Size(47, 15)
        Me.LAB_Fy3.TabIndex = 44
        Me.LAB_Fy3.Text = "% Lfix"
        Me.LAB_Fy3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label55
        '
        Me.Label55.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label55.Location = New System.Drawing.Point(3, 0)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(112, 22)
        Me.Label55.TabIndex = 35
        Me.Label55.Text = "Steel H section"
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_Casing
        '
        Me.PAN_Casing.Controls.Add(Me.LAB_DIP_PILE)
        Me.PAN_Casing.Controls.Add(Me.BTN_ImportDuctilePipe1)
        Me.PAN_Casing.Controls.Add(Me.Button1)
        Me.PAN_Casing.Controls.Add(Me.Label65)
        Me.PAN_Casing.Controls.Add(Me.CBX_PipeSections)
        Me.PAN_Casing.Controls.Add(Me.Label61)
        Me.PAN_Casing.Controls.Add(Me.CBX_FyCasing)
        Me.PAN_Casing.Controls.Add(Me.Label49)
        Me.PAN_Casing.Controls.Add(Me.LAB_Fy1)
        Me.PAN_Casing.Controls.Add(Me.Label47)
        Me.PAN_Casing.Controls.Add(Me.TXT_Tcasing)
        Me.PAN_Casing.Controls.Add(Me.LAB_DX6)
        Me.PAN_Casing.Controls.Add(Me.TXT_Dcasing)
        Me.PAN_Casing.Controls.Add(Me.LAB_DX5)
        Me.PAN_Casing.Controls.Add(Me.Label50)
        Me.PAN_Casing.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_Casing.Location = New System.Drawing.Point(286, 16)
        Me.PAN_Casing.Name = "PAN_Casing"
        Me.PAN_Casing.Size = New System.Drawing.Size(354, 135)
        Me.PAN_Casing.TabIndex = 79
        Me.PAN_Casing.Visible = False
        '
        'LAB_DIP_PILE
        '
        Me.LAB_DIP_PILE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LAB_DIP_PILE.Location = New System.Drawing.Point(213, 39)
        Me.LAB_DIP_PILE.Name = "LAB_DIP_PILE"
        Me.LAB_DIP_PILE.Size = New System.Drawing.Size(138, 20)
        Me.LAB_DIP_PILE.TabIndex = 179
        Me.LAB_DIP_PILE.Text = " "
        '
        'BTN_ImportDuctilePipe1
        '
        Me.BTN_ImportDuctilePipe1.Id = "93c2aa21-ea52-423d-9ae8-ed255c82ea82"
        Me.BTN_ImportDuctilePipe1.Location = New System.Drawing.Point(211, 61)
        Me.BTN_ImportDuctilePipe1.Name = "BTN_ImportDuctilePipe1"
        Me.BTN_ImportDuctilePipe1.Size = New System.Drawing.Size(140, 23)
        Me.BTN_ImportDuctilePipe1.TabIndex = 178
        Me.BTN_ImportDuctilePipe1.Text = "Import Ductile Iron Pipe"
        Me.BTN_ImportDuctilePipe1.WordWrap = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(33, 110)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(102, 20)
        Me.Button1.TabIndex = 50
        Me.Button1.Text = "Select Fy"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label65
        '
        Me.Label65.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label65.Location = New System.Drawing.Point(7, 64)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(79, 18)
        Me.Label65.TabIndex = 49
        Me.Label65.Text = "Sections"
        Me.Label65.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_PipeSections
        '
        Me.CBX_PipeSections.FormattingEnabled = True
        Me.CBX_PipeSections.Location = New System.Drawing.Point(86, 62)
        Me.CBX_PipeSections.Name = "CBX_PipeSections"
        Me.CBX_PipeSections.Size = New System.Drawing.Size(122, 21)
        Me.CBX_PipeSections.TabIndex = 48
        '
        'Label61
        '
        Me.Label61.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label61.Location = New System.Drawing.Point(5, 18)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(79, 18)
        Me.Label61.TabIndex = 44
        Me.Label61.Text = "Diameter"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_FyCasing
        '
        Me.CBX_FyCasing.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_FyCasing.FormattingEnabled = True
        Me.CBX_FyCasing.Location = New System.Drawing.Point(86, 88)
        Me.CBX_FyCasing.Name = "CBX_FyCasing"
        Me.CBX_FyCasing.Size = New System.Drawing.Size(72, 21)
        Me.CBX_FyCasing.TabIndex = 43
        '
        'Label49
        '
        Me.Label49.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(9, 91)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(77, 18)
        Me.Label49.TabIndex = 42
        Me.Label49.Text = "Fy"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fy1
        '
        Me.LAB_Fy1.Location = New System.Drawing.Point(163, 91)
        Me.LAB_Fy1.Name = "LAB_Fy1"
        Me.LAB_Fy1.Size = New System.Drawing.Size(47, 15)
        Me.LAB_Fy1.TabIndex = 41
        Me.LAB_Fy1.Text = "% Lfix"
        Me.LAB_Fy1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label47
        '
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(6, 40)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(79, 18)
        Me.Label47.TabIndex = 39
        Me.Label47.Text = "Thickness"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Tcasing
        '
        Me.TXT_Tcasing.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Tcasing.Location = New System.Drawing.Point(86, 39)
        Me.TXT_Tcasing.Name = "TXT_Tcasing"
        Me.TXT_Tcasing.Size = New System.Drawing.Size(69, 20)
        Me.TXT_Tcasing.TabIndex = 37
        Me.TXT_Tcasing.Text = "0"
        '
        'LAB_DX6
        '
        Me.LAB_DX6.Location = New System.Drawing.Point(157, 43)
        Me.LAB_DX6.Name = "LAB_DX6"
        Me.LAB_DX6.Size = New System.Drawing.Size(47, 15)
        Me.LAB_DX6.TabIndex = 38
        Me.LAB_DX6.Text = "% Lfix"
        Me.LAB_DX6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Dcasing
        '
        Me.TXT_Dcasing.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Dcasing.Location = New System.Drawing.Point(86, 18)
        Me.TXT_Dcasing.Name = "TXT_Dcasing"
        Me.TXT_Dcasing.Size = New System.Drawing.Size(69, 20)
        Me.TXT_Dcasing.TabIndex = 34
        Me.TXT_Dcasing.Text = "0"
        '
        'LAB_DX5
        '
        Me.LAB_DX5.Location = New System.Drawing.Point(157, 22)
        Me.LAB_DX5.Name = "LAB_DX5"
        Me.LAB_DX5.Size = New System.Drawing.Size(47, 15)
        Me.LAB_DX5.TabIndex = 36
        Me.LAB_DX5.Text = "% Lfix"
        Me.LAB_DX5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label50
        '
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(5, 2)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(121, 20)
        Me.Label50.TabIndex = 35
        Me.Label50.Text = "Steel casing O.D." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_Lcasing
        '
        Me.PAN_Lcasing.Controls.Add(Me.TXT_Lcasing)
        Me.PAN_Lcasing.Controls.Add(Me.LAB_L21)
        Me.PAN_Lcasing.Controls.Add(Me.Label46)
        Me.PAN_Lcasing.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_Lcasing.Location = New System.Drawing.Point(155, 16)
        Me.PAN_Lcasing.Name = "PAN_Lcasing"
        Me.PAN_Lcasing.Size = New System.Drawing.Size(131, 135)
        Me.PAN_Lcasing.TabIndex = 80
        Me.PAN_Lcasing.Visible = False
        '
        'TXT_Lcasing
        '
        Me.TXT_Lcasing.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Lcasing.Location = New System.Drawing.Point(6, 36)
        Me.TXT_Lcasing.Name = "TXT_Lcasing"
        Me.TXT_Lcasing.Size = New System.Drawing.Size(69, 20)
        Me.TXT_Lcasing.TabIndex = 34
        Me.TXT_Lcasing.Text = "0"
        '
        'LAB_L21
        '
        Me.LAB_L21.Location = New System.Drawing.Point(78, 40)
        Me.LAB_L21.Name = "LAB_L21"
        Me.LAB_L21.Size = New System.Drawing.Size(47, 15)
        Me.LAB_L21.TabIndex = 36
        Me.LAB_L21.Text = "% Lfix"
        Me.LAB_L21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label46
        '
        Me.Label46.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(3, 0)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(112, 35)
        Me.Label46.TabIndex = 35
        Me.Label46.Text = "Steel casing length Lext"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_Conc
        '
        Me.PAN_Conc.Controls.Add(Me.PAN_Lbond)
        Me.PAN_Conc.Controls.Add(Me.Label59)
        Me.PAN_Conc.Controls.Add(Me.CBX_Fc)
        Me.PAN_Conc.Controls.Add(Me.Label51)
        Me.PAN_Conc.Controls.Add(Me.LAB_Fy2)
        Me.PAN_Conc.Controls.Add(Me.TXT_D)
        Me.PAN_Conc.Controls.Add(Me.LAB_DX10)
        Me.PAN_Conc.Controls.Add(Me.Label48)
        Me.PAN_Conc.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_Conc.Location = New System.Drawing.Point(3, 16)
        Me.PAN_Conc.Name = "PAN_Conc"
        Me.PAN_Conc.Size = New System.Drawing.Size(152, 135)
        Me.PAN_Conc.TabIndex = 81
        Me.PAN_Conc.Visible = False
        '
        'PAN_Lbond
        '
        Me.PAN_Lbond.Controls.Add(Me.TXT_Lfix2)
        Me.PAN_Lbond.Controls.Add(Me.Label60)
        Me.PAN_Lbond.Controls.Add(Me.LAB_L9)
        Me.PAN_Lbond.Location = New System.Drawing.Point(0, 93)
        Me.PAN_Lbond.Name = "PAN_Lbond"
        Me.PAN_Lbond.Size = New System.Drawing.Size(152, 29)
        Me.PAN_Lbond.TabIndex = 167
        Me.PAN_Lbond.Visible = False
        '
        'TXT_Lfix2
        '
        Me.TXT_Lfix2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Lfix2.Location = New System.Drawing.Point(39, 4)
        Me.TXT_Lfix2.Name = "TXT_Lfix2"
        Me.TXT_Lfix2.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Lfix2.TabIndex = 102
        Me.TXT_Lfix2.Text = "0"
        '
        'Label60
        '
        Me.Label60.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label60.Location = New System.Drawing.Point(12, 6)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(24, 16)
        Me.Label60.TabIndex = 101
        Me.Label60.Text = "Lb"
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L9
        '
        Me.LAB_L9.Location = New System.Drawing.Point(85, 6)
        Me.LAB_L9.Name = "LAB_L9"
        Me.LAB_L9.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L9.TabIndex = 103
        Me.LAB_L9.Text = "in"
        '
        'Label59
        '
        Me.Label59.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label59.Location = New System.Drawing.Point(3, 39)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(30, 18)
        Me.Label59.TabIndex = 47
        Me.Label59.Text = "D"
        Me.Label59.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Fc
        '
        Me.CBX_Fc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Fc.FormattingEnabled = True
        Me.CBX_Fc.Location = New System.Drawing.Point(37, 64)
        Me.CBX_Fc.Name = "CBX_Fc"
        Me.CBX_Fc.Size = New System.Drawing.Size(69, 21)
        Me.CBX_Fc.TabIndex = 46
        '
        'Label51
        '
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(3, 66)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(30, 18)
        Me.Label51.TabIndex = 45
        Me.Label51.Text = "Fc"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fy2
        '
        Me.LAB_Fy2.Location = New System.Drawing.Point(108, 67)
        Me.LAB_Fy2.Name = "LAB_Fy2"
        Me.LAB_Fy2.Size = New System.Drawing.Size(47, 15)
        Me.LAB_Fy2.TabIndex = 44
        Me.LAB_Fy2.Text = "% Lfix"
        Me.LAB_Fy2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_D
        '
        Me.TXT_D.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_D.Location = New System.Drawing.Point(37, 38)
        Me.TXT_D.Name = "TXT_D"
        Me.TXT_D.Size = New System.Drawing.Size(69, 20)
        Me.TXT_D.TabIndex = 34
        Me.TXT_D.Text = "0"
        '
        'LAB_DX10
        '
        Me.LAB_DX10.Location = New System.Drawing.Point(109, 42)
        Me.LAB_DX10.Name = "LAB_DX10"
        Me.LAB_DX10.Size = New System.Drawing.Size(47, 15)
        Me.LAB_DX10.TabIndex = 36
        Me.LAB_DX10.Text = "% Lfix"
        Me.LAB_DX10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label48
        '
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(16, 0)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(133, 40)
        Me.Label48.TabIndex = 35
        Me.Label48.Text = "Concrete or grout diameter (or size)"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(725, 13)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(65, 15)
        Me.Label44.TabIndex = 78
        Me.Label44.Text = "Caissons"
        '
        'RB_PT_CAISSON_RC
        '
        Me.RB_PT_CAISSON_RC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_CAISSON_RC.Location = New System.Drawing.Point(762, 36)
        Me.RB_PT_CAISSON_RC.Name = "RB_PT_CAISSON_RC"
        Me.RB_PT_CAISSON_RC.Size = New System.Drawing.Size(72, 35)
        Me.RB_PT_CAISSON_RC.TabIndex = 77
        Me.RB_PT_CAISSON_RC.Text = "Reinf. Concrete"
        Me.RB_PT_CAISSON_RC.UseVisualStyleBackColor = True
        '
        'RB_PT_CAISSON_H
        '
        Me.RB_PT_CAISSON_H.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_CAISSON_H.Location = New System.Drawing.Point(694, 37)
        Me.RB_PT_CAISSON_H.Name = "RB_PT_CAISSON_H"
        Me.RB_PT_CAISSON_H.Size = New System.Drawing.Size(65, 35)
        Me.RB_PT_CAISSON_H.TabIndex = 76
        Me.RB_PT_CAISSON_H.Text = "Steel Core"
        Me.RB_PT_CAISSON_H.UseVisualStyleBackColor = True
        '
        'RB_PT_MICROPILE
        '
        Me.RB_PT_MICROPILE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_MICROPILE.Location = New System.Drawing.Point(600, 35)
        Me.RB_PT_MICROPILE.Name = "RB_PT_MICROPILE"
        Me.RB_PT_MICROPILE.Size = New System.Drawing.Size(83, 35)
        Me.RB_PT_MICROPILE.TabIndex = 75
        Me.RB_PT_MICROPILE.Text = "Micropile"
        Me.RB_PT_MICROPILE.UseVisualStyleBackColor = True
        '
        'RB_PT_DRILL_BELLED
        '
        Me.RB_PT_DRILL_BELLED.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_DRILL_BELLED.Location = New System.Drawing.Point(529, 36)
        Me.RB_PT_DRILL_BELLED.Name = "RB_PT_DRILL_BELLED"
        Me.RB_PT_DRILL_BELLED.Size = New System.Drawing.Size(62, 34)
        Me.RB_PT_DRILL_BELLED.TabIndex = 74
        Me.RB_PT_DRILL_BELLED.Text = "Belled"
        Me.RB_PT_DRILL_BELLED.UseVisualStyleBackColor = True
        '
        'PictureBox9
        '
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        Me.PictureBox9.Location = New System.Drawing.Point(450, 72)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox9.TabIndex = 61
        Me.PictureBox9.TabStop = False
        '
        'PictureBox8
        '
        Me.PictureBox8.Image = CType(resources.GetObject("PictureBox8.Image"), System.Drawing.Image)
        Me.PictureBox8.Location = New System.Drawing.Point(383, 72)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox8.TabIndex = 60
        Me.PictureBox8.TabStop = False
        '
        'RB_PT_DRILL_RC
        '
        Me.RB_PT_DRILL_RC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_DRILL_RC.Location = New System.Drawing.Point(446, 33)
        Me.RB_PT_DRILL_RC.Name = "RB_PT_DRILL_RC"
        Me.RB_PT_DRILL_RC.Size = New System.Drawing.Size(79, 43)
        Me.RB_PT_DRILL_RC.TabIndex = 73
        Me.RB_PT_DRILL_RC.Text = "Reinf. Concrete"
        Me.RB_PT_DRILL_RC.UseVisualStyleBackColor = True
        '
        'RB_PT_DRILL_PIPE
        '
        Me.RB_PT_DRILL_PIPE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_DRILL_PIPE.Location = New System.Drawing.Point(385, 33)
        Me.RB_PT_DRILL_PIPE.Name = "RB_PT_DRILL_PIPE"
        Me.RB_PT_DRILL_PIPE.Size = New System.Drawing.Size(62, 43)
        Me.RB_PT_DRILL_PIPE.TabIndex = 72
        Me.RB_PT_DRILL_PIPE.Text = "Pipe pile"
        Me.RB_PT_DRILL_PIPE.UseVisualStyleBackColor = True
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(410, 13)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(115, 15)
        Me.Label43.TabIndex = 71
        Me.Label43.Text = "Drilled pile types"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(78, 12)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(113, 15)
        Me.Label33.TabIndex = 70
        Me.Label33.Text = "Driven pile types"
        '
        'RB_PT_DRIVEN_PIPE
        '
        Me.RB_PT_DRIVEN_PIPE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_DRIVEN_PIPE.Location = New System.Drawing.Point(68, 30)
        Me.RB_PT_DRIVEN_PIPE.Name = "RB_PT_DRIVEN_PIPE"
        Me.RB_PT_DRIVEN_PIPE.Size = New System.Drawing.Size(64, 43)
        Me.RB_PT_DRIVEN_PIPE.TabIndex = 68
        Me.RB_PT_DRIVEN_PIPE.Text = "Pipe pile"
        Me.RB_PT_DRIVEN_PIPE.UseVisualStyleBackColor = True
        '
        'RB_PT_DRIVEN_H
        '
        Me.RB_PT_DRIVEN_H.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_PT_DRIVEN_H.Location = New System.Drawing.Point(6, 37)
        Me.RB_PT_DRIVEN_H.Name = "RB_PT_DRIVEN_H"
        Me.RB_PT_DRIVEN_H.Size = New System.Drawing.Size(64, 32)
        Me.RB_PT_DRIVEN_H.TabIndex = 67
        Me.RB_PT_DRIVEN_H.Text = "H Pile"
        Me.RB_PT_DRIVEN_H.UseVisualStyleBackColor = True
        '
        'PictureBox14
        '
        Me.PictureBox14.Image = CType(resources.GetObject("PictureBox14.Image"), System.Drawing.Image)
        Me.PictureBox14.Location = New System.Drawing.Point(66, 73)
        Me.PictureBox14.Name = "PictureBox14"
        Me.PictureBox14.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox14.TabIndex = 66
        Me.PictureBox14.TabStop = False
        '
        'PictureBox13
        '
        Me.PictureBox13.Image = CType(resources.GetObject("PictureBox13.Image"), System.Drawing.Image)
        Me.PictureBox13.Location = New System.Drawing.Point(765, 72)
        Me.PictureBox13.Name = "PictureBox13"
        Me.PictureBox13.Size = New System.Drawing.Size(65, 183)
        Me.PictureBox13.TabIndex = 65
        Me.PictureBox13.TabStop = False
        '
        'PictureBox12
        '
        Me.PictureBox12.Image = CType(resources.GetObject("PictureBox12.Image"), System.Drawing.Image)
        Me.PictureBox12.Location = New System.Drawing.Point(694, 72)
        Me.PictureBox12.Name = "PictureBox12"
        Me.PictureBox12.Size = New System.Drawing.Size(65, 183)
        Me.PictureBox12.TabIndex = 64
        Me.PictureBox12.TabStop = False
        '
        'PictureBox11
        '
        Me.PictureBox11.Image = CType(resources.GetObject("PictureBox11.Image"), System.Drawing.Image)
        Me.PictureBox11.Location = New System.Drawing.Point(529, 72)
        Me.PictureBox11.Name = "PictureBox11"
        Me.PictureBox11.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox11.TabIndex = 63
        Me.PictureBox11.TabStop = False
        '
        'PictureBox10
        '
        Me.PictureBox10.Image = CType(resources.GetObject("PictureBox10.Image"), System.Drawing.Image)
        Me.PictureBox10.Location = New System.Drawing.Point(603, 72)
        Me.PictureBox10.Name = "PictureBox10"
        Me.PictureBox10.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox10.TabIndex = 62
        Me.PictureBox10.TabStop = False
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(3, 74)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox7.TabIndex = 59
        Me.PictureBox7.TabStop = False
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(297, 73)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(56, 183)
        Me.PictureBox6.TabIndex = 58
        Me.PictureBox6.TabStop = False
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.RB_TYPE_COMMON)
        Me.GroupBox16.Controls.Add(Me.RB_Type_HelicalPile)
        Me.GroupBox16.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox16.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(857, 45)
        Me.GroupBox16.TabIndex = 44
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "1. Select General Pile Type"
        '
        'RB_TYPE_COMMON
        '
        Me.RB_TYPE_COMMON.AutoSize = True
        Me.RB_TYPE_COMMON.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_TYPE_COMMON.Location = New System.Drawing.Point(190, 21)
        Me.RB_TYPE_COMMON.Name = "RB_TYPE_COMMON"
        Me.RB_TYPE_COMMON.Size = New System.Drawing.Size(457, 20)
        Me.RB_TYPE_COMMON.TabIndex = 43
        Me.RB_TYPE_COMMON.Text = "Common pile types (Driven, drilled, CFA, micropiles. Caissons)"
        Me.RB_TYPE_COMMON.UseVisualStyleBackColor = True
        '
        'RB_Type_HelicalPile
        '
        Me.RB_Type_HelicalPile.AutoSize = True
        Me.RB_Type_HelicalPile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RB_Type_HelicalPile.Location = New System.Drawing.Point(10, 19)
        Me.RB_Type_HelicalPile.Name = "RB_Type_HelicalPile"
        Me.RB_Type_HelicalPile.Size = New System.Drawing.Size(104, 20)
        Me.RB_Type_HelicalPile.TabIndex = 42
        Me.RB_Type_HelicalPile.Text = "Helical pile"
        Me.RB_Type_HelicalPile.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Controls.Add(Me.GroupBox2)

    End Sub

End Class
