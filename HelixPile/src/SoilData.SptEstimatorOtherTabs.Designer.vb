Partial Class SoilData
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SoilData))
        Me.GroupBox17.Controls.Add(Me.TXT_PercentGravel)
        Me.GroupBox17.Controls.Add(Me.Label162)
        Me.GroupBox17.Controls.Add(Me.Label146)
        Me.GroupBox17.Controls.Add(Me.TXT_WellGradedPercent)
        Me.GroupBox17.Controls.Add(Me.Label147)
        Me.GroupBox17.Controls.Add(Me.Label144)
        Me.GroupBox17.Controls.Add(Me.TXT_PercentFines)
        Me.GroupBox17.Controls.Add(Me.Label145)
        Me.GroupBox17.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox17.Location = New System.Drawing.Point(0, 398)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(391, 87)
        Me.GroupBox17.TabIndex = 73
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "5. Gradation (sands, silts, gravels)"
        '
        'Label160
        '
        Me.Label160.Location = New System.Drawing.Point(220, 68)
        Me.Label160.Name = "Label160"
        Me.Label160.Size = New System.Drawing.Size(27, 17)
        Me.Label160.TabIndex = 58
        Me.Label160.Text = "%"
        Me.Label160.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label162
        '
        Me.Label162.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label162.Location = New System.Drawing.Point(53, 66)
        Me.Label162.Name = "Label162"
        Me.Label162.Size = New System.Drawing.Size(113, 20)
        Me.Label162.TabIndex = 56
        Me.Label162.Text = "Percent gravel"
        Me.Label162.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label146
        '
        Me.Label146.Location = New System.Drawing.Point(220, 45)
        Me.Label146.Name = "Label146"
        Me.Label146.Size = New System.Drawing.Size(27, 17)
        Me.Label146.TabIndex = 55
        Me.Label146.Text = "%"
        Me.Label146.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label147
        '
        Me.Label147.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label147.Location = New System.Drawing.Point(6, 41)
        Me.Label147.Name = "Label147"
        Me.Label147.Size = New System.Drawing.Size(160, 22)
        Me.Label147.TabIndex = 53
        Me.Label147.Text = "Well graded 100%, uniform 0%"
        Me.Label147.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label144
        '
        Me.Label144.Location = New System.Drawing.Point(219, 21)
        Me.Label144.Name = "Label144"
        Me.Label144.Size = New System.Drawing.Size(27, 17)
        Me.Label144.TabIndex = 52
        Me.Label144.Text = "%"
        Me.Label144.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label145
        '
        Me.Label145.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label145.Location = New System.Drawing.Point(52, 17)
        Me.Label145.Name = "Label145"
        Me.Label145.Size = New System.Drawing.Size(113, 22)
        Me.Label145.TabIndex = 50
        Me.Label145.Text = "Percent fines"
        Me.Label145.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EfgGroupBox5
        '
        Me.EfgGroupBox5.Controls.Add(Me.GroupBox5)
        Me.EfgGroupBox5.Controls.Add(Me.BTN_EstPlFromSPT)
        Me.EfgGroupBox5.Controls.Add(Me.LAB_FC1)
        Me.EfgGroupBox5.Controls.Add(Me.TXT_PL)
        Me.EfgGroupBox5.Controls.Add(Me.Label98)
        Me.EfgGroupBox5.Controls.Add(Me.Label99)
        Me.EfgGroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox5.Location = New System.Drawing.Point(0, 353)
        Me.EfgGroupBox5.Name = "EfgGroupBox5"
        Me.EfgGroupBox5.Size = New System.Drawing.Size(391, 45)
        Me.EfgGroupBox5.TabIndex = 72
        Me.EfgGroupBox5.TabStop = False
        Me.EfgGroupBox5.Text = "4. Pressuremeter Tests"
        '
        'BTN_EstPlFromSPT
        '
        Me.BTN_EstPlFromSPT.Id = "ba6d345a-3bb9-442a-9869-a4b283839b9f"
        Me.BTN_EstPlFromSPT.Location = New System.Drawing.Point(170, 19)
        Me.BTN_EstPlFromSPT.Name = "BTN_EstPlFromSPT"
        Me.BTN_EstPlFromSPT.Size = New System.Drawing.Size(21, 20)
        Me.BTN_EstPlFromSPT.TabIndex = 56
        Me.BTN_EstPlFromSPT.Text = ">"
        '
        'LAB_FC1
        '
        Me.LAB_FC1.Location = New System.Drawing.Point(116, 21)
        Me.LAB_FC1.Name = "LAB_FC1"
        Me.LAB_FC1.Size = New System.Drawing.Size(51, 18)
        Me.LAB_FC1.TabIndex = 25
        Me.LAB_FC1.Text = "MPa"
        Me.LAB_FC1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label98
        '
        Me.Label98.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label98.Location = New System.Drawing.Point(27, 19)
        Me.Label98.Name = "Label98"
        Me.Label98.Size = New System.Drawing.Size(26, 20)
        Me.Label98.TabIndex = 22
        Me.Label98.Text = "P"
        Me.Label98.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label99
        '
        Me.Label99.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label99.Location = New System.Drawing.Point(51, 28)
        Me.Label99.Name = "Label99"
        Me.Label99.Size = New System.Drawing.Size(24, 16)
        Me.Label99.TabIndex = 24
        Me.Label99.Text = "l"
        '
        'EfgGroupBox4
        '
        Me.EfgGroupBox4.Controls.Add(Me.LAB_S11)
        Me.EfgGroupBox4.Controls.Add(Me.LAB_S10)
        Me.EfgGroupBox4.Controls.Add(Me.BTN_EST_Eqc)
        Me.EfgGroupBox4.Controls.Add(Me.Label29)
        Me.EfgGroupBox4.Controls.Add(Me.TXT_ConeQshaft)
        Me.EfgGroupBox4.Controls.Add(Me.TXT_ConeQtip)
        Me.EfgGroupBox4.Controls.Add(Me.TXT_ConeN)
        Me.EfgGroupBox4.Controls.Add(Me.Label30)
        Me.EfgGroupBox4.Controls.Add(Me.Label31)
        Me.EfgGroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox4.Location = New System.Drawing.Point(0, 201)
        Me.EfgGroupBox4.Name = "EfgGroupBox4"
        Me.EfgGroupBox4.Size = New System.Drawing.Size(391, 85)
        Me.EfgGroupBox4.TabIndex = 72
        Me.EfgGroupBox4.TabStop = False
        Me.EfgGroupBox4.Text = "3. Cone Penetrometer Data"
        '
        'LAB_S11
        '
        Me.LAB_S11.Location = New System.Drawing.Point(292, 28)
        Me.LAB_S11.Name = "LAB_S11"
        Me.LAB_S11.Size = New System.Drawing.Size(40, 17)
        Me.LAB_S11.TabIndex = 20
        Me.LAB_S11.Text = "pcf"
        Me.LAB_S11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_S10
        '
        Me.LAB_S10.Location = New System.Drawing.Point(116, 26)
        Me.LAB_S10.Name = "LAB_S10"
        Me.LAB_S10.Size = New System.Drawing.Size(40, 17)
        Me.LAB_S10.TabIndex = 19
        Me.LAB_S10.Text = "pcf"
        Me.LAB_S10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EfgGroupBox3
        '
        Me.EfgGroupBox3.Controls.Add(Me.TXT_SVtot)
        Me.EfgGroupBox3.Controls.Add(Me.TXT_SVeff)
        Me.EfgGroupBox3.Controls.Add(Me.Label92)
        Me.EfgGroupBox3.Controls.Add(Me.Label84)
        Me.EfgGroupBox3.Controls.Add(Me.TXT_OCR)
        Me.EfgGroupBox3.Controls.Add(Me.Label83)
        Me.EfgGroupBox3.Controls.Add(Me.TXT_D50)
        Me.EfgGroupBox3.Controls.Add(Me.LAB_S6)
        Me.EfgGroupBox3.Controls.Add(Me.Label85)
        Me.EfgGroupBox3.Controls.Add(Me.Label88)
        Me.EfgGroupBox3.Controls.Add(Me.Label87)
        Me.EfgGroupBox3.Controls.Add(Me.Label89)
        Me.EfgGroupBox3.Controls.Add(Me.Label86)
        Me.EfgGroupBox3.Controls.Add(Me.Label82)
        Me.EfgGroupBox3.Controls.Add(Me.LAB_S7)
        Me.EfgGroupBox3.Controls.Add(Me.TXT_PIindex)
        Me.EfgGroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox3.Location = New System.Drawing.Point(0, 100)
        Me.EfgGroupBox3.Name = "EfgGroupBox3"
        Me.EfgGroupBox3.Size = New System.Drawing.Size(391, 101)
        Me.EfgGroupBox3.TabIndex = 72
        Me.EfgGroupBox3.TabStop = False
        Me.EfgGroupBox3.Text = "2. Specimen In-situ stresses and Plasticity Index"
        '
        'Label92
        '
        Me.Label92.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label92.Location = New System.Drawing.Point(25, 76)
        Me.Label92.Name = "Label92"
        Me.Label92.Size = New System.Drawing.Size(40, 16)
        Me.Label92.TabIndex = 27
        Me.Label92.Text = "OCR"
        Me.Label92.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label84
        '
        Me.Label84.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label84.Location = New System.Drawing.Point(32, 22)
        Me.Label84.Name = "Label84"
        Me.Label84.Size = New System.Drawing.Size(16, 16)
        Me.Label84.TabIndex = 12
        Me.Label84.Text = "s"
        '
        'Label83
        '
        Me.Label83.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label83.Location = New System.Drawing.Point(46, 30)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(24, 16)
        Me.Label83.TabIndex = 11
        Me.Label83.Text = "v'"
        '
        'LAB_S6
        '
        Me.LAB_S6.Location = New System.Drawing.Point(116, 25)
        Me.LAB_S6.Name = "LAB_S6"
        Me.LAB_S6.Size = New System.Drawing.Size(40, 17)
        Me.LAB_S6.TabIndex = 14
        Me.LAB_S6.Text = "pcf"
        Me.LAB_S6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label85
        '
        Me.Label85.Location = New System.Drawing.Point(292, 54)
        Me.Label85.Name = "Label85"
        Me.Label85.Size = New System.Drawing.Size(40, 17)
        Me.Label85.TabIndex = 25
        Me.Label85.Text = "mm"
        Me.Label85.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label88
        '
        Me.Label88.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label88.Location = New System.Drawing.Point(222, 59)
        Me.Label88.Name = "Label88"
        Me.Label88.Size = New System.Drawing.Size(24, 16)
        Me.Label88.TabIndex = 22
        Me.Label88.Text = "50"
        '
        'Label87
        '
        Me.Label87.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label87.Location = New System.Drawing.Point(31, 49)
        Me.Label87.Name = "Label87"
        Me.Label87.Size = New System.Drawing.Size(16, 16)
        Me.Label87.TabIndex = 16
        Me.Label87.Text = "s"
        '
        'Label89
        '
        Me.Label89.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label89.Location = New System.Drawing.Point(208, 51)
        Me.Label89.Name = "Label89"
        Me.Label89.Size = New System.Drawing.Size(16, 16)
        Me.Label89.TabIndex = 23
        Me.Label89.Text = "D"
        '
        'Label86
        '
        Me.Label86.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label86.Location = New System.Drawing.Point(45, 57)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(24, 16)
        Me.Label86.TabIndex = 15
        Me.Label86.Text = "v"
        '
        'Label82
        '
        Me.Label82.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label82.Location = New System.Drawing.Point(200, 23)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(40, 16)
        Me.Label82.TabIndex = 20
        Me.Label82.Text = "PI"
        Me.Label82.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_S7
        '
        Me.LAB_S7.Location = New System.Drawing.Point(115, 52)
        Me.LAB_S7.Name = "LAB_S7"
        Me.LAB_S7.Size = New System.Drawing.Size(40, 17)
        Me.LAB_S7.TabIndex = 18
        Me.LAB_S7.Text = "pcf"
        Me.LAB_S7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EfgGroupBox2
        '
        Me.EfgGroupBox2.Controls.Add(Me.Label150)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Nmax)
        Me.EfgGroupBox2.Controls.Add(Me.Label149)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Nmin)
        Me.EfgGroupBox2.Controls.Add(Me.BTN_DR_Estimate)
        Me.EfgGroupBox2.Controls.Add(Me.Label28)
        Me.EfgGroupBox2.Controls.Add(Me.BTN_n60Calculate)
        Me.EfgGroupBox2.Controls.Add(Me.BTN_EST_EsandNSPT)
        Me.EfgGroupBox2.Controls.Add(Me.Label97)
        Me.EfgGroupBox2.Controls.Add(Me.Label81)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_nHammer)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_SPTave)
        Me.EfgGroupBox2.Controls.Add(Me.Label96)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_N60)
        Me.EfgGroupBox2.Controls.Add(Me.Label91)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_DR)
        Me.EfgGroupBox2.Controls.Add(Me.Label90)
        Me.EfgGroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox2.Name = "EfgGroupBox2"
        Me.EfgGroupBox2.Size = New System.Drawing.Size(391, 100)
        Me.EfgGroupBox2.TabIndex = 72
        Me.EfgGroupBox2.TabStop = False
        Me.EfgGroupBox2.Text = "1. Standard Penetration Test Data - Relative Density"
        '
        'Label150
        '
        Me.Label150.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label150.Location = New System.Drawing.Point(257, 23)
        Me.Label150.Name = "Label150"
        Me.Label150.Size = New System.Drawing.Size(59, 17)
        Me.Label150.TabIndex = 59
        Me.Label150.Text = "max. N"
        Me.Label150.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label149
        '
        Me.Label149.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label149.Location = New System.Drawing.Point(131, 23)
        Me.Label149.Name = "Label149"
        Me.Label149.Size = New System.Drawing.Size(59, 17)
        Me.Label149.TabIndex = 57
        Me.Label149.Text = "min. N"
        Me.Label149.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_DR_Estimate
        '
        Me.BTN_DR_Estimate.Id = "0b7ff5d4-f787-4bc2-8688-0d5ddbfe13cd"
        Me.BTN_DR_Estimate.Location = New System.Drawing.Point(136, 76)
        Me.BTN_DR_Estimate.Name = "BTN_DR_Estimate"
        Me.BTN_DR_Estimate.Size = New System.Drawing.Size(21, 20)
        Me.BTN_DR_Estimate.TabIndex = 56
        Me.BTN_DR_Estimate.Text = ">"
        '
        'BTN_n60Calculate
        '
        Me.BTN_n60Calculate.Id = "19722da8-75c5-4384-870f-8ad6abdfb7ff"
        Me.BTN_n60Calculate.Location = New System.Drawing.Point(119, 49)
        Me.BTN_n60Calculate.Name = "BTN_n60Calculate"
        Me.BTN_n60Calculate.Size = New System.Drawing.Size(21, 20)
        Me.BTN_n60Calculate.TabIndex = 55
        Me.BTN_n60Calculate.Text = ">"
        '
        'Label97
        '
        Me.Label97.Location = New System.Drawing.Point(332, 51)
        Me.Label97.Name = "Label97"
        Me.Label97.Size = New System.Drawing.Size(27, 17)
        Me.Label97.TabIndex = 49
        Me.Label97.Text = "%"
        Me.Label97.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label81
        '
        Me.Label81.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label81.Location = New System.Drawing.Point(11, 51)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(48, 16)
        Me.Label81.TabIndex = 3
        Me.Label81.Text = "N60"
        Me.Label81.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label96
        '
        Me.Label96.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label96.Location = New System.Drawing.Point(165, 47)
        Me.Label96.Name = "Label96"
        Me.Label96.Size = New System.Drawing.Size(113, 22)
        Me.Label96.TabIndex = 47
        Me.Label96.Text = "Hammer Efficieny n="
        Me.Label96.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label91
        '
        Me.Label91.Location = New System.Drawing.Point(117, 75)
        Me.Label91.Name = "Label91"
        Me.Label91.Size = New System.Drawing.Size(40, 17)
        Me.Label91.TabIndex = 26
        Me.Label91.Text = "%"
        Me.Label91.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label90
        '
        Me.Label90.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label90.Location = New System.Drawing.Point(19, 78)
        Me.Label90.Name = "Label90"
        Me.Label90.Size = New System.Drawing.Size(40, 16)
        Me.Label90.TabIndex = 22
        Me.Label90.Text = "DR"
        Me.Label90.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage5.Controls.Add(Me.Panel6)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(391, 691)
        Me.TabPage5.TabIndex = 0
        Me.TabPage5.Text = "SPT Estimator"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label18)
        Me.Panel6.Controls.Add(Me.Label71)
        Me.Panel6.Controls.Add(Me.TRC_Nspt)
        Me.Panel6.Controls.Add(Me.Label70)
        Me.Panel6.Controls.Add(Me.Label24)
        Me.Panel6.Controls.Add(Me.CHK_TRE)
        Me.Panel6.Controls.Add(Me.TRC_Fr)
        Me.Panel6.Controls.Add(Me.CHK_TRSU)
        Me.Panel6.Controls.Add(Me.Label27)
        Me.Panel6.Controls.Add(Me.CHK_TRC)
        Me.Panel6.Controls.Add(Me.TRC_Su)
        Me.Panel6.Controls.Add(Me.CHK_TRFR)
        Me.Panel6.Controls.Add(Me.Label56)
        Me.Panel6.Controls.Add(Me.CHK_TRG)
        Me.Panel6.Controls.Add(Me.Label44)
        Me.Panel6.Controls.Add(Me.LAB_GG6)
        Me.Panel6.Controls.Add(Me.Label58)
        Me.Panel6.Controls.Add(Me.LAB_GG5)
        Me.Panel6.Controls.Add(Me.Label59)
        Me.Panel6.Controls.Add(Me.LAB_GG4)
        Me.Panel6.Controls.Add(Me.Label60)
        Me.Panel6.Controls.Add(Me.LAB_GG3)
        Me.Panel6.Controls.Add(Me.Label61)
        Me.Panel6.Controls.Add(Me.LAB_GG2)
        Me.Panel6.Controls.Add(Me.Label62)
        Me.Panel6.Controls.Add(Me.LAB_GG7)
        Me.Panel6.Controls.Add(Me.Label63)
        Me.Panel6.Controls.Add(Me.LAB_GG1)
        Me.Panel6.Controls.Add(Me.Label64)
        Me.Panel6.Controls.Add(Me.LAB_SS3)
        Me.Panel6.Controls.Add(Me.TRC_Gt)
        Me.Panel6.Controls.Add(Me.LAB_SS4)
        Me.Panel6.Controls.Add(Me.Label69)
        Me.Panel6.Controls.Add(Me.LAB_SS1)
        Me.Panel6.Controls.Add(Me.Label68)
        Me.Panel6.Controls.Add(Me.Label79)
        Me.Panel6.Controls.Add(Me.Label67)
        Me.Panel6.Controls.Add(Me.LAB_SS2)
        Me.Panel6.Controls.Add(Me.Label66)
        Me.Panel6.Controls.Add(Me.LAB_CC4)
        Me.Panel6.Controls.Add(Me.Label65)
        Me.Panel6.Controls.Add(Me.LAB_CC3)
        Me.Panel6.Controls.Add(Me.Label75)
        Me.Panel6.Controls.Add(Me.LAB_CC2)
        Me.Panel6.Controls.Add(Me.TRC_C)
        Me.Panel6.Controls.Add(Me.LAB_CC1)
        Me.Panel6.Controls.Add(Me.LAB_CC5)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(3, 3)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(385, 685)
        Me.Panel6.TabIndex = 68
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(8, 12)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(29, 13)
        Me.Label18.TabIndex = 1
        Me.Label18.Text = "Nspt"
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label71.Location = New System.Drawing.Point(13, 293)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(95, 13)
        Me.Label71.TabIndex = 67
        Me.Label71.Text = "Important Note:"
        '
        'TRC_Nspt
        '
        Me.TRC_Nspt.AutoSize = False
        Me.TRC_Nspt.Location = New System.Drawing.Point(37, 8)
        Me.TRC_Nspt.Maximum = 60
        Me.TRC_Nspt.Name = "TRC_Nspt"
        Me.TRC_Nspt.Size = New System.Drawing.Size(292, 30)
        Me.TRC_Nspt.TabIndex = 0
        Me.TRC_Nspt.TickFrequency = 5
        '
        'Label70
        '
        Me.Label70.Location = New System.Drawing.Point(13, 309)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(346, 109)
        Me.Label70.TabIndex = 66
        Me.Label70.Text = resources.GetString("Label70.Text")
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label24.Location = New System.Drawing.Point(6, 115)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(29, 24)
        Me.Label24.TabIndex = 15
        Me.Label24.Text = "F"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_TRE
        '
        Me.CHK_TRE.AutoSize = True
        Me.CHK_TRE.Location = New System.Drawing.Point(39, 270)
        Me.CHK_TRE.Name = "CHK_TRE"
        Me.CHK_TRE.Size = New System.Drawing.Size(109, 17)
        Me.CHK_TRE.TabIndex = 65
        Me.CHK_TRE.Text = "Elasticity modulus"
        Me.CHK_TRE.UseVisualStyleBackColor = True
        '
        'TRC_Fr
        '
        Me.TRC_Fr.AutoSize = False
        Me.TRC_Fr.Location = New System.Drawing.Point(37, 111)
        Me.TRC_Fr.Maximum = 60
        Me.TRC_Fr.Minimum = 20
        Me.TRC_Fr.Name = "TRC_Fr"
        Me.TRC_Fr.Size = New System.Drawing.Size(292, 31)
        Me.TRC_Fr.TabIndex = 16
        Me.TRC_Fr.TickFrequency = 5
        Me.TRC_Fr.Value = 20
        '
        'CHK_TRSU
        '
        Me.CHK_TRSU.AutoSize = True
        Me.CHK_TRSU.Checked = True
        Me.CHK_TRSU.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_TRSU.Location = New System.Drawing.Point(338, 221)
        Me.CHK_TRSU.Name = "CHK_TRSU"
        Me.CHK_TRSU.Size = New System.Drawing.Size(15, 14)
        Me.CHK_TRSU.TabIndex = 64
        Me.CHK_TRSU.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(8, 221)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(29, 16)
        Me.Label27.TabIndex = 23
        Me.Label27.Text = "Su"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_TRC
        '
        Me.CHK_TRC.AutoSize = True
        Me.CHK_TRC.Checked = True
        Me.CHK_TRC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_TRC.Location = New System.Drawing.Point(337, 166)
        Me.CHK_TRC.Name = "CHK_TRC"
        Me.CHK_TRC.Size = New System.Drawing.Size(15, 14)
        Me.CHK_TRC.TabIndex = 63
        Me.CHK_TRC.UseVisualStyleBackColor = True
        '
        'TRC_Su
        '
        Me.TRC_Su.AutoSize = False
        Me.TRC_Su.LargeChange = 500
        Me.TRC_Su.Location = New System.Drawing.Point(37, 215)
        Me.TRC_Su.Maximum = 8000
        Me.TRC_Su.Name = "TRC_Su"
        Me.TRC_Su.Size = New System.Drawing.Size(292, 36)
        Me.TRC_Su.SmallChange = 100
        Me.TRC_Su.TabIndex = 24
        Me.TRC_Su.TickFrequency = 1000
        '
        'CHK_TRFR
        '
        Me.CHK_TRFR.AutoSize = True
        Me.CHK_TRFR.Checked = True
        Me.CHK_TRFR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_TRFR.Location = New System.Drawing.Point(337, 117)
        Me.CHK_TRFR.Name = "CHK_TRFR"
        Me.CHK_TRFR.Size = New System.Drawing.Size(15, 14)
        Me.CHK_TRFR.TabIndex = 62
        Me.CHK_TRFR.UseVisualStyleBackColor = True
        '
        'Label56
        '
        Me.Label56.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label56.Location = New System.Drawing.Point(13, 62)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(16, 16)
        Me.Label56.TabIndex = 25
        Me.Label56.Text = "g"
        '
        'CHK_TRG
        '
        Me.CHK_TRG.AutoSize = True
        Me.CHK_TRG.Checked = True
        Me.CHK_TRG.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_TRG.Location = New System.Drawing.Point(338, 62)
        Me.CHK_TRG.Name = "CHK_TRG"
        Me.CHK_TRG.Size = New System.Drawing.Size(15, 14)
        Me.CHK_TRG.TabIndex = 61
        Me.CHK_TRG.UseVisualStyleBackColor = True
        '
        'Label44
        '
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(21, 72)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(24, 16)
        Me.Label44.TabIndex = 26
        Me.Label44.Text = "t"
        '
        'LAB_GG6
        '
        Me.LAB_GG6.Location = New System.Drawing.Point(264, 89)
        Me.LAB_GG6.Name = "LAB_GG6"
        Me.LAB_GG6.Size = New System.Drawing.Size(31, 20)
        Me.LAB_GG6.TabIndex = 60
        Me.LAB_GG6.Text = "130"
        '
        'Label58
        '
        Me.Label58.Location = New System.Drawing.Point(45, 40)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(18, 20)
        Me.Label58.TabIndex = 28
        Me.Label58.Text = "0"
        '
        'LAB_GG5
        '
        Me.LAB_GG5.Location = New System.Drawing.Point(219, 89)
        Me.LAB_GG5.Name = "LAB_GG5"
        Me.LAB_GG5.Size = New System.Drawing.Size(31, 20)
        Me.LAB_GG5.TabIndex = 59
        Me.LAB_GG5.Text = "120"
        '
        'Label59
        '
        Me.Label59.Location = New System.Drawing.Point(308, 41)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(21, 20)
        Me.Label59.TabIndex = 29
        Me.Label59.Text = "60"
        '
        'LAB_GG4
        '
        Me.LAB_GG4.Location = New System.Drawing.Point(174, 89)
        Me.LAB_GG4.Name = "LAB_GG4"
        Me.LAB_GG4.Size = New System.Drawing.Size(32, 20)
        Me.LAB_GG4.TabIndex = 58
        Me.LAB_GG4.Text = "110"
        '
        'Label60
        '
        Me.Label60.Location = New System.Drawing.Point(86, 40)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(21, 20)
        Me.Label60.TabIndex = 30
        Me.Label60.Text = "10"
        '
        'LAB_GG3
        '
        Me.LAB_GG3.Location = New System.Drawing.Point(129, 89)
        Me.LAB_GG3.Name = "LAB_GG3"
        Me.LAB_GG3.Size = New System.Drawing.Size(39, 20)
        Me.LAB_GG3.TabIndex = 57
        Me.LAB_GG3.Text = "100"
        '
        'Label61
        '
        Me.Label61.Location = New System.Drawing.Point(129, 41)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(21, 20)
        Me.Label61.TabIndex = 31
        Me.Label61.Text = "20"
        '
        'LAB_GG2
        '
        Me.LAB_GG2.Location = New System.Drawing.Point(86, 90)
        Me.LAB_GG2.Name = "LAB_GG2"
        Me.LAB_GG2.Size = New System.Drawing.Size(21, 20)
        Me.LAB_GG2.TabIndex = 56
        Me.LAB_GG2.Text = "90"
        '
        'Label62
        '
        Me.Label62.Location = New System.Drawing.Point(174, 41)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(21, 20)
        Me.Label62.TabIndex = 32
        Me.Label62.Text = "30"
        '
        'LAB_GG7
        '
        Me.LAB_GG7.Location = New System.Drawing.Point(308, 89)
        Me.LAB_GG7.Name = "LAB_GG7"
        Me.LAB_GG7.Size = New System.Drawing.Size(31, 20)
        Me.LAB_GG7.TabIndex = 55
        Me.LAB_GG7.Text = "140"
        '
        'Label63
        '
        Me.Label63.Location = New System.Drawing.Point(219, 41)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(31, 20)
        Me.Label63.TabIndex = 33
        Me.Label63.Text = "40"
        '
        'LAB_GG1
        '
        Me.LAB_GG1.Location = New System.Drawing.Point(41, 88)
        Me.LAB_GG1.Name = "LAB_GG1"
        Me.LAB_GG1.Size = New System.Drawing.Size(35, 20)
        Me.LAB_GG1.TabIndex = 54
        Me.LAB_GG1.Text = "80"
        '
        'Label64
        '
        Me.Label64.Location = New System.Drawing.Point(264, 41)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(31, 20)
        Me.Label64.TabIndex = 34
        Me.Label64.Text = "50"
        '
        'LAB_SS3
        '
        Me.LAB_SS3.Location = New System.Drawing.Point(231, 251)
        Me.LAB_SS3.Name = "LAB_SS3"
        Me.LAB_SS3.Size = New System.Drawing.Size(39, 17)
        Me.LAB_SS3.TabIndex = 53
        Me.LAB_SS3.Text = "6000"
        '
        'TRC_Gt
        '
        Me.TRC_Gt.AutoSize = False
        Me.TRC_Gt.Location = New System.Drawing.Point(37, 57)
        Me.TRC_Gt.Maximum = 140
        Me.TRC_Gt.Minimum = 80
        Me.TRC_Gt.Name = "TRC_Gt"
        Me.TRC_Gt.Size = New System.Drawing.Size(292, 30)
        Me.TRC_Gt.TabIndex = 27
        Me.TRC_Gt.TickFrequency = 10
        Me.TRC_Gt.Value = 80
        '
        'LAB_SS4
        '
        Me.LAB_SS4.Location = New System.Drawing.Point(299, 251)
        Me.LAB_SS4.Name = "LAB_SS4"
        Me.LAB_SS4.Size = New System.Drawing.Size(31, 17)
        Me.LAB_SS4.TabIndex = 51
        Me.LAB_SS4.Text = "8000"
        '
        'Label69
        '
        Me.Label69.Location = New System.Drawing.Point(308, 145)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(21, 20)
        Me.Label69.TabIndex = 35
        Me.Label69.Text = "60"
        '
        'LAB_SS1
        '
        Me.LAB_SS1.Location = New System.Drawing.Point(98, 252)
        Me.LAB_SS1.Name = "LAB_SS1"
        Me.LAB_SS1.Size = New System.Drawing.Size(31, 17)
        Me.LAB_SS1.TabIndex = 50
        Me.LAB_SS1.Text = "2000"
        '
        'Label68
        '
        Me.Label68.Location = New System.Drawing.Point(41, 145)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(21, 20)
        Me.Label68.TabIndex = 36
        Me.Label68.Text = "20"
        '
        'Label79
        '
        Me.Label79.Location = New System.Drawing.Point(41, 251)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(21, 17)
        Me.Label79.TabIndex = 48
        Me.Label79.Text = "0"
        '
        'Label67
        '
        Me.Label67.Location = New System.Drawing.Point(108, 145)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(21, 20)
        Me.Label67.TabIndex = 37
        Me.Label67.Text = "30"
        '
        'LAB_SS2
        '
        Me.LAB_SS2.Location = New System.Drawing.Point(167, 251)
        Me.LAB_SS2.Name = "LAB_SS2"
        Me.LAB_SS2.Size = New System.Drawing.Size(39, 17)
        Me.LAB_SS2.TabIndex = 47
        Me.LAB_SS2.Text = "4000"
        '
        'Label66
        '
        Me.Label66.Location = New System.Drawing.Point(175, 145)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(31, 20)
        Me.Label66.TabIndex = 38
        Me.Label66.Text = "40"
        '
        'LAB_CC4
        '
        Me.LAB_CC4.Location = New System.Drawing.Point(233, 197)
        Me.LAB_CC4.Name = "LAB_CC4"
        Me.LAB_CC4.Size = New System.Drawing.Size(31, 17)
        Me.LAB_CC4.TabIndex = 46
        Me.LAB_CC4.Text = "1500"
        '
        'Label65
        '
        Me.Label65.Location = New System.Drawing.Point(239, 145)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(31, 20)
        Me.Label65.TabIndex = 39
        Me.Label65.Text = "50"
        '
        'LAB_CC3
        '
        Me.LAB_CC3.Location = New System.Drawing.Point(166, 197)
        Me.LAB_CC3.Name = "LAB_CC3"
        Me.LAB_CC3.Size = New System.Drawing.Size(31, 17)
        Me.LAB_CC3.TabIndex = 45
        Me.LAB_CC3.Text = "1000"
        '
        'Label75
        '
        Me.Label75.Font = New System.Drawing.Font("Tahoma", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label75.Location = New System.Drawing.Point(6, 166)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(29, 24)
        Me.Label75.TabIndex = 40
        Me.Label75.Text = "c'"
        Me.Label75.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_CC2
        '
        Me.LAB_CC2.Location = New System.Drawing.Point(108, 197)
        Me.LAB_CC2.Name = "LAB_CC2"
        Me.LAB_CC2.Size = New System.Drawing.Size(42, 17)
        Me.LAB_CC2.TabIndex = 44
        Me.LAB_CC2.Text = "500"
        '
        'TRC_C
        '
        Me.TRC_C.AutoSize = False
        Me.TRC_C.LargeChange = 500
        Me.TRC_C.Location = New System.Drawing.Point(37, 162)
        Me.TRC_C.Maximum = 2000
        Me.TRC_C.Name = "TRC_C"
        Me.TRC_C.Size = New System.Drawing.Size(292, 32)
        Me.TRC_C.SmallChange = 50
        Me.TRC_C.TabIndex = 41
        Me.TRC_C.TickFrequency = 500
        '
        'LAB_CC1
        '
        Me.LAB_CC1.Location = New System.Drawing.Point(41, 197)
        Me.LAB_CC1.Name = "LAB_CC1"
        Me.LAB_CC1.Size = New System.Drawing.Size(21, 17)
        Me.LAB_CC1.TabIndex = 43
        Me.LAB_CC1.Text = "0"
        '
        'LAB_CC5
        '
        Me.LAB_CC5.Location = New System.Drawing.Point(300, 197)
        Me.LAB_CC5.Name = "LAB_CC5"
        Me.LAB_CC5.Size = New System.Drawing.Size(39, 17)
        Me.LAB_CC5.TabIndex = 42
        Me.LAB_CC5.Text = "2000"
        '
        'TabPage7
        '
        Me.TabPage7.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage7.Controls.Add(Me.Panel8)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(391, 691)
        Me.TabPage7.TabIndex = 2
        Me.TabPage7.Text = "Notes"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.TextBox1)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(3, 3)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(385, 685)
        Me.Panel8.TabIndex = 1
        '
        'TextBox1
        '
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(0, 0)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(385, 250)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'TabPage6
        '
        Me.TabPage6.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage6.Controls.Add(Me.GroupBox12)
        Me.TabPage6.Controls.Add(Me.GroupBox11)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(391, 691)
        Me.TabPage6.TabIndex = 4
        Me.TabPage6.Text = "Other"
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.Label130)
        Me.GroupBox12.Controls.Add(Me.Label131)
        Me.GroupBox12.Controls.Add(Me.TXT_LLimit)
        Me.GroupBox12.Controls.Add(Me.Label129)
        Me.GroupBox12.Controls.Add(Me.Label138)
        Me.GroupBox12.Controls.Add(Me.TXT_PLlimit)
        Me.GroupBox12.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox12.Location = New System.Drawing.Point(3, 199)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(385, 89)
        Me.GroupBox12.TabIndex = 74
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "2. Liquid and plastic limits (clays)"
        '
        'Label130
        '
        Me.Label130.Location = New System.Drawing.Point(6, 55)
        Me.Label130.Name = "Label130"
        Me.Label130.Size = New System.Drawing.Size(234, 18)
        Me.Label130.TabIndex = 68
        Me.Label130.Text = "Liquid limit"
        Me.Label130.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label131
        '
        Me.Label131.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label131.Location = New System.Drawing.Point(207, 58)
        Me.Label131.Name = "Label131"
        Me.Label131.Size = New System.Drawing.Size(55, 15)
        Me.Label131.TabIndex = 66
        Me.Label131.Text = "LL"
        Me.Label131.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label129
        '
        Me.Label129.Location = New System.Drawing.Point(6, 26)
        Me.Label129.Name = "Label129"
        Me.Label129.Size = New System.Drawing.Size(234, 18)
        Me.Label129.TabIndex = 65
        Me.Label129.Text = "Plasticity limit"
        Me.Label129.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label138
        '
        Me.Label138.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label138.Location = New System.Drawing.Point(207, 29)
        Me.Label138.Name = "Label138"
        Me.Label138.Size = New System.Drawing.Size(55, 15)
        Me.Label138.TabIndex = 20
        Me.Label138.Text = "PL"
        Me.Label138.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.TXT_gSolids)
        Me.GroupBox11.Controls.Add(Me.Label128)
        Me.GroupBox11.Controls.Add(Me.TXT_eVoid)
        Me.GroupBox11.Controls.Add(Me.Label127)
        Me.GroupBox11.Controls.Add(Me.Button2)
        Me.GroupBox11.Controls.Add(Me.TXT_Ccc)
        Me.GroupBox11.Controls.Add(Me.Label125)
        Me.GroupBox11.Controls.Add(Me.Label126)
        Me.GroupBox11.Controls.Add(Me.Label113)
        Me.GroupBox11.Controls.Add(Me.Label114)
        Me.GroupBox11.Controls.Add(Me.Label120)
        Me.GroupBox11.Controls.Add(Me.Label121)
        Me.GroupBox11.Controls.Add(Me.Label122)
        Me.GroupBox11.Controls.Add(Me.Label123)
        Me.GroupBox11.Controls.Add(Me.Label124)
        Me.GroupBox11.Controls.Add(Me.Label111)
        Me.GroupBox11.Controls.Add(Me.Label112)
        Me.GroupBox11.Controls.Add(Me.Label117)
        Me.GroupBox11.Controls.Add(Me.Label118)
        Me.GroupBox11.Controls.Add(Me.Label115)
        Me.GroupBox11.Controls.Add(Me.Label116)
        Me.GroupBox11.Controls.Add(Me.TXT_Cu)
        Me.GroupBox11.Controls.Add(Me.Label108)
        Me.GroupBox11.Controls.Add(Me.TXT_D10)
        Me.GroupBox11.Controls.Add(Me.Label109)
        Me.GroupBox11.Controls.Add(Me.Label110)
        Me.GroupBox11.Controls.Add(Me.Label105)
        Me.GroupBox11.Controls.Add(Me.TXT_D30)
        Me.GroupBox11.Controls.Add(Me.Label106)
        Me.GroupBox11.Controls.Add(Me.Label107)
        Me.GroupBox11.Controls.Add(Me.Button1)
        Me.GroupBox11.Controls.Add(Me.Label102)
        Me.GroupBox11.Controls.Add(Me.TXT_D60)
        Me.GroupBox11.Controls.Add(Me.Label103)
        Me.GroupBox11.Controls.Add(Me.Label104)
        Me.GroupBox11.Controls.Add(Me.Label119)
        Me.GroupBox11.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox11.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(385, 196)
        Me.GroupBox11.TabIndex = 73
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "1. Granulometry (Particle sizes)"
        '
        'Label128
        '
        Me.Label128.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label128.Location = New System.Drawing.Point(24, 170)
        Me.Label128.Name = "Label128"
        Me.Label128.Size = New System.Drawing.Size(238, 20)
        Me.Label128.TabIndex = 89
        Me.Label128.Text = "Specific gravity of solids g.solids="
        Me.Label128.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label127
        '
        Me.Label127.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label127.Location = New System.Drawing.Point(148, 137)
        Me.Label127.Name = "Label127"
        Me.Label127.Size = New System.Drawing.Size(114, 20)
        Me.Label127.TabIndex = 87
        Me.Label127.Text = "Void ratio e="
        Me.Label127.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button2
        '
        Me.Button2.Id = "29add74f-e01c-4f7d-9378-8ff8303d1fbc"
        Me.Button2.Location = New System.Drawing.Point(319, 73)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(21, 20)
        Me.Button2.TabIndex = 86
        Me.Button2.Text = ">"
        '
        'Label125
        '
        Me.Label125.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label125.Location = New System.Drawing.Point(224, 90)
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(20, 20)
        Me.Label125.TabIndex = 83
        Me.Label125.Text = "D"
        Me.Label125.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label126
        '
        Me.Label126.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label126.Location = New System.Drawing.Point(242, 99)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(24, 14)
        Me.Label126.TabIndex = 84
        Me.Label126.Text = "60"
        '
        'Label113
        '
        Me.Label113.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label113.Location = New System.Drawing.Point(145, 73)
        Me.Label113.Name = "Label113"
        Me.Label113.Size = New System.Drawing.Size(26, 20)
        Me.Label113.TabIndex = 76
        Me.Label113.Text = "C"
        Me.Label113.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label114
        '
        Me.Label114.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label114.Location = New System.Drawing.Point(157, 83)
        Me.Label114.Name = "Label114"
        Me.Label114.Size = New System.Drawing.Size(24, 16)
        Me.Label114.TabIndex = 77
        Me.Label114.Text = "C"
        Me.Label114.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label120
        '
        Me.Label120.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label120.Location = New System.Drawing.Point(180, 89)
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(26, 20)
        Me.Label120.TabIndex = 80
        Me.Label120.Text = "D"
        Me.Label120.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label121
        '
        Me.Label121.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label121.Location = New System.Drawing.Point(204, 98)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(24, 16)
        Me.Label121.TabIndex = 81
        Me.Label121.Text = "10"
        '
        'Label122
        '
        Me.Label122.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label122.Location = New System.Drawing.Point(192, 61)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(26, 20)
        Me.Label122.TabIndex = 78
        Me.Label122.Text = "D"
        Me.Label122.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label123
        '
        Me.Label123.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label123.Location = New System.Drawing.Point(216, 70)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(24, 14)
        Me.Label123.TabIndex = 79
        Me.Label123.Text = "30"
        '
        'Label124
        '
        Me.Label124.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label124.Location = New System.Drawing.Point(162, 76)
        Me.Label124.Name = "Label124"
        Me.Label124.Size = New System.Drawing.Size(104, 20)
        Me.Label124.TabIndex = 82
        Me.Label124.Text = "= -------------- ="
        Me.Label124.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label111
        '
        Me.Label111.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label111.Location = New System.Drawing.Point(163, 21)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(26, 20)
        Me.Label111.TabIndex = 68
        Me.Label111.Text = "C"
        Me.Label111.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label112
        '
        Me.Label112.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label112.Location = New System.Drawing.Point(175, 31)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(24, 16)
        Me.Label112.TabIndex = 70
        Me.Label112.Text = "U"
        Me.Label112.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label117
        '
        Me.Label117.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label117.Location = New System.Drawing.Point(192, 37)
        Me.Label117.Name = "Label117"
        Me.Label117.Size = New System.Drawing.Size(26, 20)
        Me.Label117.TabIndex = 73
        Me.Label117.Text = "D"
        Me.Label117.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label118
        '
        Me.Label118.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label118.Location = New System.Drawing.Point(216, 46)
        Me.Label118.Name = "Label118"
        Me.Label118.Size = New System.Drawing.Size(24, 16)
        Me.Label118.TabIndex = 74
        Me.Label118.Text = "10"
        '
        'Label115
        '
        Me.Label115.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label115.Location = New System.Drawing.Point(192, 8)
        Me.Label115.Name = "Label115"
        Me.Label115.Size = New System.Drawing.Size(26, 20)
        Me.Label115.TabIndex = 71
        Me.Label115.Text = "D"
        Me.Label115.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label116
        '
        Me.Label116.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label116.Location = New System.Drawing.Point(216, 17)
        Me.Label116.Name = "Label116"
        Me.Label116.Size = New System.Drawing.Size(24, 14)
        Me.Label116.TabIndex = 72
        Me.Label116.Text = "60"
        '
        'Label108
        '
        Me.Label108.Location = New System.Drawing.Point(116, 21)
        Me.Label108.Name = "Label108"
        Me.Label108.Size = New System.Drawing.Size(51, 18)
        Me.Label108.TabIndex = 64
        Me.Label108.Text = "mm"
        Me.Label108.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label109
        '
        Me.Label109.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label109.Location = New System.Drawing.Point(21, 19)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(26, 20)
        Me.Label109.TabIndex = 61
        Me.Label109.Text = "D"
        Me.Label109.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label110
        '
        Me.Label110.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label110.Location = New System.Drawing.Point(45, 28)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(24, 16)
        Me.Label110.TabIndex = 63
        Me.Label110.Text = "10"
        '
        'Label105
        '
        Me.Label105.Location = New System.Drawing.Point(116, 47)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(51, 18)
        Me.Label105.TabIndex = 60
        Me.Label105.Text = "mm"
        Me.Label105.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label106
        '
        Me.Label106.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label106.Location = New System.Drawing.Point(21, 45)
        Me.Label106.Name = "Label106"
        Me.Label106.Size = New System.Drawing.Size(26, 20)
        Me.Label106.TabIndex = 57
        Me.Label106.Text = "D"
        Me.Label106.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label107
        '
        Me.Label107.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label107.Location = New System.Drawing.Point(45, 54)
        Me.Label107.Name = "Label107"
        Me.Label107.Size = New System.Drawing.Size(24, 16)
        Me.Label107.TabIndex = 59
        Me.Label107.Text = "30"
        '
        'Button1
        '
        Me.Button1.Id = "ac396caa-1a5c-443f-b4f4-6aea970deb6f"
        Me.Button1.Location = New System.Drawing.Point(319, 25)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(21, 20)
        Me.Button1.TabIndex = 56
        Me.Button1.Text = ">"
        '
        'Label102
        '
        Me.Label102.Location = New System.Drawing.Point(116, 73)
        Me.Label102.Name = "Label102"
        Me.Label102.Size = New System.Drawing.Size(51, 18)
        Me.Label102.TabIndex = 25
        Me.Label102.Text = "mm"
        Me.Label102.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label103
        '
        Me.Label103.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label103.Location = New System.Drawing.Point(21, 71)
        Me.Label103.Name = "Label103"
        Me.Label103.Size = New System.Drawing.Size(26, 20)
        Me.Label103.TabIndex = 22
        Me.Label103.Text = "D"
        Me.Label103.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label104
        '
        Me.Label104.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label104.Location = New System.Drawing.Point(45, 80)
        Me.Label104.Name = "Label104"
        Me.Label104.Size = New System.Drawing.Size(24, 16)
        Me.Label104.TabIndex = 24
        Me.Label104.Text = "60"
        '
        'Label119
        '
        Me.Label119.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label119.Location = New System.Drawing.Point(180, 24)
        Me.Label119.Name = "Label119"
        Me.Label119.Size = New System.Drawing.Size(82, 20)
        Me.Label119.TabIndex = 75
        Me.Label119.Text = "= --------- ="
        Me.Label119.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_New
        '
        Me.BTN_New.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_New.Id = "31fdfe40-e4a9-4038-9379-35a77c7d53a3"
        Me.BTN_New.Location = New System.Drawing.Point(3, 538)
        Me.BTN_New.Name = "BTN_New"
        Me.BTN_New.Size = New System.Drawing.Size(111, 31)
        Me.BTN_New.TabIndex = 10
        Me.BTN_New.Text = "Add New Soil"
        Me.BTN_New.WordWrap = True
        '
        'BTN_Copy
        '
        Me.BTN_Copy.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Copy.Id = "0eb150fc-cc9b-4041-9cd3-7bca55194ad3"
        Me.BTN_Copy.Location = New System.Drawing.Point(3, 600)
        Me.BTN_Copy.Name = "BTN_Copy"
        Me.BTN_Copy.Size = New System.Drawing.Size(111, 31)
        Me.BTN_Copy.TabIndex = 12
        Me.BTN_Copy.Text = "Copy Soil"
        Me.BTN_Copy.WordWrap = True
        '
        'BTN_Paste
        '
        Me.BTN_Paste.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Paste.Id = "8265f778-7c2e-4f6d-86dd-aeb0fb513e38"
        Me.BTN_Paste.Location = New System.Drawing.Point(3, 693)
        Me.BTN_Paste.Name = "BTN_Paste"
        Me.BTN_Paste.Size = New System.Drawing.Size(111, 31)
        Me.BTN_Paste.TabIndex = 13
        Me.BTN_Paste.Text = "Paste Soil"
        Me.BTN_Paste.WordWrap = True
        '
        'BTN_Delete
        '
        Me.BTN_Delete.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Delete.Id = "a1da549f-9fd5-4650-bdeb-8c38d02a887e"
    End Sub

End Class
