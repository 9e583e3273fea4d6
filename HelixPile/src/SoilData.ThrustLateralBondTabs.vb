Imports Elegant.Ui

Partial Public Class SoilData
    Inherits System.Windows.Forms.Form

    <DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 173)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(393, 62)
        Me.GroupBox2.TabIndex = 73
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "5. At-rest coefficients"
        Me.BTN_EST_nOCR.Id = "4e3b8333-2322-4014-a652-b038dc6a9ed0"
        Me.BTN_EST_nOCR.Location = New System.Drawing.Point(241, 21)
        Me.BTN_EST_nOCR.Name = "BTN_EST_nOCR"
        Me.BTN_EST_nOCR.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_nOCR.TabIndex = 56
        Me.BTN_EST_nOCR.Text = ">"
        '
        'GRBSoilData
        '
        Me.GRBSoilData.Controls.Add(Me.PAN_CLAY)
        Me.GRBSoilData.Controls.Add(Me.GroupBox13)
        Me.GRBSoilData.Controls.Add(Me.TXT_v)
        Me.GRBSoilData.Controls.Add(Me.Button8)
        Me.GRBSoilData.Controls.Add(Me.Label22)
        Me.GRBSoilData.Controls.Add(Me.Panel9)
        Me.GRBSoilData.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRBSoilData.Location = New System.Drawing.Point(0, 44)
        Me.GRBSoilData.Name = "GRBSoilData"
        Me.GRBSoilData.Size = New System.Drawing.Size(393, 129)
        Me.GRBSoilData.TabIndex = 73
        Me.GRBSoilData.TabStop = False
        Me.GRBSoilData.Text = "5. Strength Parameters and Poisson Ratio"
        '
        'PAN_CLAY
        '
        Me.PAN_CLAY.Controls.Add(Me.BTN_Su_Estimate)
        Me.PAN_CLAY.Controls.Add(Me.Label57)
        Me.PAN_CLAY.Controls.Add(Me.TXT_Su)
        Me.PAN_CLAY.Controls.Add(Me.LAB_c2)
        Me.PAN_CLAY.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_CLAY.Location = New System.Drawing.Point(3, 57)
        Me.PAN_CLAY.Name = "PAN_CLAY"
        Me.PAN_CLAY.Size = New System.Drawing.Size(387, 43)
        Me.PAN_CLAY.TabIndex = 57
        Me.PAN_CLAY.TabStop = False
        Me.PAN_CLAY.Text = "Undrained shear strength"
        Me.PAN_CLAY.Visible = False
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.LAB_SU1)
        Me.GroupBox13.Controls.Add(Me.BTN_FRestimaten)
        Me.GroupBox13.Controls.Add(Me.BTN_EST_C)
        Me.GroupBox13.Controls.Add(Me.Label12)
        Me.GroupBox13.Controls.Add(Me.LAB_C)
        Me.GroupBox13.Controls.Add(Me.TXTfr)
        Me.GroupBox13.Controls.Add(Me.Label54)
        Me.GroupBox13.Controls.Add(Me.Label11)
        Me.GroupBox13.Controls.Add(Me.TXTc)
        Me.GroupBox13.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox13.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(387, 41)
        Me.GroupBox13.TabIndex = 56
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Drained strength properties"
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.BTN_FRpeak_EstimateN)
        Me.Panel9.Controls.Add(Me.BTN_FRcv_EstimateN)
        Me.Panel9.Controls.Add(Me.Label13)
        Me.Panel9.Controls.Add(Me.TXT_FRcv)
        Me.Panel9.Controls.Add(Me.Label77)
        Me.Panel9.Controls.Add(Me.Label78)
        Me.Panel9.Controls.Add(Me.TXT_FRpeak)
        Me.Panel9.Controls.Add(Me.Label80)
        Me.Panel9.Controls.Add(Me.Label14)
        Me.Panel9.Controls.Add(Me.Label1)
        Me.Panel9.Location = New System.Drawing.Point(338, 109)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(197, 64)
        Me.Panel9.TabIndex = 55
        Me.Panel9.Visible = False
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.TXTgt)
        Me.GroupBox9.Controls.Add(Me.Label7)
        Me.GroupBox9.Controls.Add(Me.Button3)
        Me.GroupBox9.Controls.Add(Me.Label4)
        Me.GroupBox9.Controls.Add(Me.LAB_GammaB)
        Me.GroupBox9.Controls.Add(Me.Label93)
        Me.GroupBox9.Controls.Add(Me.Label94)
        Me.GroupBox9.Controls.Add(Me.Label6)
        Me.GroupBox9.Controls.Add(Me.LAB_g1)
        Me.GroupBox9.Controls.Add(Me.LAB_g2)
        Me.GroupBox9.Controls.Add(Me.TXTgd)
        Me.GroupBox9.Controls.Add(Me.Label5)
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox9.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(393, 44)
        Me.GroupBox9.TabIndex = 72
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "4. Unit Weights - Density"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.Panel3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(393, 500)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "B. Thrust"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.GRB_advancedKp)
        Me.Panel3.Controls.Add(Me.Label95)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(393, 500)
        Me.Panel3.TabIndex = 4
        '
        'GRB_advancedKp
        '
        Me.GRB_advancedKp.Controls.Add(Me.GRB_Springs)
        Me.GRB_advancedKp.Controls.Add(Me.BTN_ResetToRankine)
        Me.GRB_advancedKp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_advancedKp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_advancedKp.Location = New System.Drawing.Point(0, 0)
        Me.GRB_advancedKp.Name = "GRB_advancedKp"
        Me.GRB_advancedKp.Size = New System.Drawing.Size(393, 398)
        Me.GRB_advancedKp.TabIndex = 75
        Me.GRB_advancedKp.TabStop = False
        Me.GRB_advancedKp.Text = "Advanced Ka-Kp options"
        '
        'GRB_Springs
        '
        Me.GRB_Springs.Controls.Add(Me.BTN_Est_KpP)
        Me.GRB_Springs.Controls.Add(Me.LAB_KaCV)
        Me.GRB_Springs.Controls.Add(Me.BTTN_Est_KpCV)
        Me.GRB_Springs.Controls.Add(Me.TXT_KaP)
        Me.GRB_Springs.Controls.Add(Me.BTN_KaP_Est)
        Me.GRB_Springs.Controls.Add(Me.LAB_KaP)
        Me.GRB_Springs.Controls.Add(Me.BTN_KaCV_Est)
        Me.GRB_Springs.Controls.Add(Me.LAB_KpP)
        Me.GRB_Springs.Controls.Add(Me.TXT_KpCV)
        Me.GRB_Springs.Controls.Add(Me.CHK_UseParatieResistance)
        Me.GRB_Springs.Controls.Add(Me.TXT_KpP)
        Me.GRB_Springs.Controls.Add(Me.TXT_KaCV)
        Me.GRB_Springs.Controls.Add(Me.LAB_KpCV)
        Me.GRB_Springs.Controls.Add(Me.CHK_Caquot_KeriselKP)
        Me.GRB_Springs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_Springs.Enabled = False
        Me.GRB_Springs.Location = New System.Drawing.Point(3, 38)
        Me.GRB_Springs.Name = "GRB_Springs"
        Me.GRB_Springs.Size = New System.Drawing.Size(387, 357)
        Me.GRB_Springs.TabIndex = 72
        Me.GRB_Springs.TabStop = False
        Me.GRB_Springs.Text = "9 Soil Resistance for BEF Analysis (PARATIE)"
        '
        'BTN_ResetToRankine
        '
        Me.BTN_ResetToRankine.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_ResetToRankine.Id = "3c635920-9d12-435b-a005-6a8379a3f44e"
        Me.BTN_ResetToRankine.Location = New System.Drawing.Point(3, 16)
        Me.BTN_ResetToRankine.Name = "BTN_ResetToRankine"
        Me.BTN_ResetToRankine.Size = New System.Drawing.Size(387, 22)
        Me.BTN_ResetToRankine.TabIndex = 73
        Me.BTN_ResetToRankine.Text = "Reset all Ka and Kp to Rankine"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.Panel2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(393, 510)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "B. Elasto-plastic"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.GRB_SubgradeModulus)
        Me.Panel2.Controls.Add(Me.GRB_Softening)
        Me.Panel2.Controls.Add(Me.GRB_Ereload)
        Me.Panel2.Controls.Add(Me.GRB_Eload)
        Me.Panel2.Controls.Add(Me.GRB_SimpleClay)
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(393, 510)
        Me.Panel2.TabIndex = 5
        '
        'GRB_SubgradeModulus
        '
        Me.GRB_SubgradeModulus.Controls.Add(Me.BTN_KUR)
        Me.GRB_SubgradeModulus.Controls.Add(Me.Label45)
        Me.GRB_SubgradeModulus.Controls.Add(Me.LAB_kc3)
        Me.GRB_SubgradeModulus.Controls.Add(Me.LAB_Kc2)
        Me.GRB_SubgradeModulus.Controls.Add(Me.TXT_f)
        Me.GRB_SubgradeModulus.Controls.Add(Me.Label32)
        Me.GRB_SubgradeModulus.Controls.Add(Me.TXT_Kur)
        Me.GRB_SubgradeModulus.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_SubgradeModulus.Location = New System.Drawing.Point(0, 391)
        Me.GRB_SubgradeModulus.Name = "GRB_SubgradeModulus"
        Me.GRB_SubgradeModulus.Size = New System.Drawing.Size(393, 39)
        Me.GRB_SubgradeModulus.TabIndex = 72
        Me.GRB_SubgradeModulus.TabStop = False
        Me.GRB_SubgradeModulus.Text = "10.3 Subgrade Reaction Modulus Approach"
        '
        'GRB_Softening
        '
        Me.GRB_Softening.Controls.Add(Me.Label156)
        Me.GRB_Softening.Controls.Add(Me.Label155)
        Me.GRB_Softening.Controls.Add(Me.TXT_ResidualStrengthReduce)
        Me.GRB_Softening.Controls.Add(Me.Label152)
        Me.GRB_Softening.Controls.Add(Me.Label153rr)
        Me.GRB_Softening.Controls.Add(Me.Label154rr)
        Me.GRB_Softening.Controls.Add(Me.TXT_Eresidual)
        Me.GRB_Softening.Controls.Add(Me.Label151)
        Me.GRB_Softening.Controls.Add(Me.Label150dd)
        Me.GRB_Softening.Controls.Add(Me.Label149rr)
        Me.GRB_Softening.Controls.Add(Me.TXT_ePeak)
        Me.GRB_Softening.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Softening.Location = New System.Drawing.Point(0, 328)
        Me.GRB_Softening.Name = "GRB_Softening"
        Me.GRB_Softening.Size = New System.Drawing.Size(393, 63)
        Me.GRB_Softening.TabIndex = 74
        Me.GRB_Softening.TabStop = False
        Me.GRB_Softening.Text = "Strain softening options (peak and residual strains/strength)"
        Me.GRB_Softening.Visible = False
        '
        'Label156
        '
        Me.Label156.Location = New System.Drawing.Point(264, 38)
        Me.Label156.Name = "Label156"
        Me.Label156.Size = New System.Drawing.Size(42, 16)
        Me.Label156.TabIndex = 38
        Me.Label156.Text = "%"
        '
        'Label155
        '
        Me.Label155.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label155.Location = New System.Drawing.Point(30, 37)
        Me.Label155.Name = "Label155"
        Me.Label155.Size = New System.Drawing.Size(188, 20)
        Me.Label155.TabIndex = 37
        Me.Label155.Text = "Residual strength reduction"
        Me.Label155.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label152
        '
        Me.Label152.Location = New System.Drawing.Point(268, 17)
        Me.Label152.Name = "Label152"
        Me.Label152.Size = New System.Drawing.Size(42, 16)
        Me.Label152.TabIndex = 35
        Me.Label152.Text = "%"
        '
        'Label153rr
        '
        Me.Label153rr.AutoSize = True
        Me.Label153rr.Location = New System.Drawing.Point(193, 24)
        Me.Label153rr.Name = "Label153rr"
        Me.Label153rr.Size = New System.Drawing.Size(21, 13)
        Me.Label153rr.TabIndex = 34
        Me.Label153rr.Text = "res"
        '
        'Label154rr
        '
        Me.Label154rr.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label154rr.Location = New System.Drawing.Point(169, 15)
        Me.Label154rr.Name = "Label154rr"
        Me.Label154rr.Size = New System.Drawing.Size(24, 20)
        Me.Label154rr.TabIndex = 33
        Me.Label154rr.Text = "e"
        Me.Label154rr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label151
        '
        Me.Label151.Location = New System.Drawing.Point(117, 21)
        Me.Label151.Name = "Label151"
        Me.Label151.Size = New System.Drawing.Size(42, 16)
        Me.Label151.TabIndex = 31
        Me.Label151.Text = "%"
        '
        'Label150dd
        '
        Me.Label150dd.AutoSize = True
        Me.Label150dd.Location = New System.Drawing.Point(36, 26)
        Me.Label150dd.Name = "Label150dd"
        Me.Label150dd.Size = New System.Drawing.Size(31, 13)
        Me.Label150dd.TabIndex = 30
        Me.Label150dd.Text = "peak"
        '
        'Label149rr
        '
        Me.Label149rr.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label149rr.Location = New System.Drawing.Point(12, 15)
        Me.Label149rr.Name = "Label149rr"
        Me.Label149rr.Size = New System.Drawing.Size(24, 20)
        Me.Label149rr.TabIndex = 29
        Me.Label149rr.Text = "e"
        Me.Label149rr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GRB_Ereload
        '
        Me.GRB_Ereload.Controls.Add(Me.BTN_EUR)
        Me.GRB_Ereload.Controls.Add(Me.Label20)
        Me.GRB_Ereload.Controls.Add(Me.Label40)
        Me.GRB_Ereload.Controls.Add(Me.TXT_rEur)
        Me.GRB_Ereload.Controls.Add(Me.TXT_vur)
        Me.GRB_Ereload.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Ereload.Location = New System.Drawing.Point(0, 290)
        Me.GRB_Ereload.Name = "GRB_Ereload"
        Me.GRB_Ereload.Size = New System.Drawing.Size(393, 38)
        Me.GRB_Ereload.TabIndex = 72
        Me.GRB_Ereload.TabStop = False
        Me.GRB_Ereload.Text = "10.2 Reloading Elasticity Modulus"
        '
        'GRB_Eload
        '
        Me.GRB_Eload.Controls.Add(Me.PAN_Pref)
        Me.GRB_Eload.Controls.Add(Me.PAN_RatioErock_Side)
        Me.GRB_Eload.Controls.Add(Me.GRB_CREEP)
        Me.GRB_Eload.Controls.Add(Me.LAB_ELoad)
        Me.GRB_Eload.Controls.Add(Me.BTN_EST_AlphaHN)
        Me.GRB_Eload.Controls.Add(Me.BTN_EST_AlphaV)
        Me.GRB_Eload.Controls.Add(Me.BTN_EST_exp)
        Me.GRB_Eload.Controls.Add(Me.TXT_AlphaV)
        Me.GRB_Eload.Controls.Add(Me.BTN_EST_EloadMenu)
        Me.GRB_Eload.Controls.Add(Me.Label48)
        Me.GRB_Eload.Controls.Add(Me.TXT_Eload)
        Me.GRB_Eload.Controls.Add(Me.Label50)
        Me.GRB_Eload.Controls.Add(Me.Label43)
        Me.GRB_Eload.Controls.Add(Me.TXT_AlphaH)
        Me.GRB_Eload.Controls.Add(Me.TXT_m)
        Me.GRB_Eload.Controls.Add(Me.LAB_S1)
        Me.GRB_Eload.Controls.Add(Me.Label16)
        Me.GRB_Eload.Controls.Add(Me.Label49)
        Me.GRB_Eload.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Eload.Location = New System.Drawing.Point(0, 121)
        Me.GRB_Eload.Name = "GRB_Eload"
        Me.GRB_Eload.Size = New System.Drawing.Size(393, 169)
        Me.GRB_Eload.TabIndex = 73
        Me.GRB_Eload.TabStop = False
        Me.GRB_Eload.Text = "10.1 Loading Elasticity Paramaters"
        '
        'PAN_Pref
        '
        Me.PAN_Pref.Controls.Add(Me.BTN_ATM)
        Me.PAN_Pref.Controls.Add(Me.LAB_S3)
        Me.PAN_Pref.Controls.Add(Me.Label23)
        Me.PAN_Pref.Controls.Add(Me.TXT_Pref)
        Me.PAN_Pref.Location = New System.Drawing.Point(179, 39)
        Me.PAN_Pref.Name = "PAN_Pref"
        Me.PAN_Pref.Size = New System.Drawing.Size(153, 27)
        Me.PAN_Pref.TabIndex = 57
        '
        'PAN_RatioErock_Side
        '
        Me.PAN_RatioErock_Side.Controls.Add(Me.Label148)
        Me.PAN_RatioErock_Side.Controls.Add(Me.TXT_RatioErock_Side)
        Me.PAN_RatioErock_Side.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_RatioErock_Side.Location = New System.Drawing.Point(3, 96)
        Me.PAN_RatioErock_Side.Name = "PAN_RatioErock_Side"
        Me.PAN_RatioErock_Side.Size = New System.Drawing.Size(387, 28)
        Me.PAN_RatioErock_Side.TabIndex = 56
        Me.PAN_RatioErock_Side.Visible = False
        '
        'Label148
        '
        Me.Label148.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label148.Location = New System.Drawing.Point(6, 4)
        Me.Label148.Name = "Label148"
        Me.Label148.Size = New System.Drawing.Size(205, 20)
        Me.Label148.TabIndex = 13
        Me.Label148.Text = "Rocks: Ratio Eside/Eload"
        Me.Label148.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GRB_CREEP
        '
        Me.GRB_CREEP.Controls.Add(Me.TXT_erF)
        Me.GRB_CREEP.Controls.Add(Me.Label133)
        Me.GRB_CREEP.Controls.Add(Me.TXT_rF)
        Me.GRB_CREEP.Controls.Add(Me.Label132)
        Me.GRB_CREEP.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GRB_CREEP.Location = New System.Drawing.Point(3, 124)
        Me.GRB_CREEP.Name = "GRB_CREEP"
        Me.GRB_CREEP.Size = New System.Drawing.Size(387, 42)
        Me.GRB_CREEP.TabIndex = 55
        Me.GRB_CREEP.TabStop = False
        Me.GRB_CREEP.Text = "Linear creep parameters"
        Me.GRB_CREEP.Visible = False
        '
        'Label133
        '
        Me.Label133.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label133.Location = New System.Drawing.Point(177, 19)
        Me.Label133.Name = "Label133"
        Me.Label133.Size = New System.Drawing.Size(35, 17)
        Me.Label133.TabIndex = 18
        Me.Label133.Text = "erF"
        Me.Label133.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label132
        '
        Me.Label132.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label132.Location = New System.Drawing.Point(23, 19)
        Me.Label132.Name = "Label132"
        Me.Label132.Size = New System.Drawing.Size(35, 17)
        Me.Label132.TabIndex = 16
        Me.Label132.Text = "rF"
        Me.Label132.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GRB_SimpleClay
        '
        Me.GRB_SimpleClay.Controls.Add(Me.Label51)
        Me.GRB_SimpleClay.Controls.Add(Me.RB_Clay_Kwu)
        Me.GRB_SimpleClay.Controls.Add(Me.RB_Clay_EU)
        Me.GRB_SimpleClay.Controls.Add(Me.TXT_Eu)
        Me.GRB_SimpleClay.Controls.Add(Me.Label17)
        Me.GRB_SimpleClay.Controls.Add(Me.TXT_Kwu)
        Me.GRB_SimpleClay.Controls.Add(Me.Label33)
        Me.GRB_SimpleClay.Controls.Add(Me.LAB_KC1)
        Me.GRB_SimpleClay.Controls.Add(Me.BTN_EST_EU)
        Me.GRB_SimpleClay.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_SimpleClay.Location = New System.Drawing.Point(0, 60)
        Me.GRB_SimpleClay.Name = "GRB_SimpleClay"
        Me.GRB_SimpleClay.Size = New System.Drawing.Size(393, 61)
        Me.GRB_SimpleClay.TabIndex = 74
        Me.GRB_SimpleClay.TabStop = False
        Me.GRB_SimpleClay.Text = "10.1 Simplified clay model (Undrained analysis and TSP)"
        Me.GRB_SimpleClay.Visible = False
        '
        'Label51
        '
        Me.Label51.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label51.Location = New System.Drawing.Point(3, 42)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(387, 16)
        Me.Label51.TabIndex = 54
        Me.Label51.Text = "Used only when Total Stress Analysis is selected (Undrained only)"
        '
        'RB_Clay_Kwu
        '
        Me.RB_Clay_Kwu.Location = New System.Drawing.Point(163, 17)
        Me.RB_Clay_Kwu.Name = "RB_Clay_Kwu"
        Me.RB_Clay_Kwu.Size = New System.Drawing.Size(19, 20)
        Me.RB_Clay_Kwu.TabIndex = 53
        Me.RB_Clay_Kwu.Tag = "1"
        Me.RB_Clay_Kwu.Text = "Use Kwu"
        '
        'RB_Clay_EU
        '
        Me.RB_Clay_EU.Location = New System.Drawing.Point(21, 15)
        Me.RB_Clay_EU.Name = "RB_Clay_EU"
        Me.RB_Clay_EU.Size = New System.Drawing.Size(17, 20)
        Me.RB_Clay_EU.TabIndex = 52
        Me.RB_Clay_EU.Tag = "0"
        Me.RB_Clay_EU.Text = "Use Eu"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CHK_UseStrainSoftening)
        Me.GroupBox1.Controls.Add(Me.LST_Model)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(393, 60)
        Me.GroupBox1.TabIndex = 72
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "10. Soil Model and Behavior"
        '
        'CHK_UseStrainSoftening
        '
        Me.CHK_UseStrainSoftening.Location = New System.Drawing.Point(220, 21)
        Me.CHK_UseStrainSoftening.Name = "CHK_UseStrainSoftening"
        Me.CHK_UseStrainSoftening.Size = New System.Drawing.Size(138, 33)
        Me.CHK_UseStrainSoftening.TabIndex = 1
        Me.CHK_UseStrainSoftening.Text = "Assume strain softening (adv.)"
        Me.CHK_UseStrainSoftening.UseVisualStyleBackColor = True
        '
        'TAB_Lateral
        '
        Me.TAB_Lateral.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.TAB_Lateral.Controls.Add(Me.GRB_PyModel)
        Me.TAB_Lateral.Location = New System.Drawing.Point(4, 22)
        Me.TAB_Lateral.Name = "TAB_Lateral"
        Me.TAB_Lateral.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_Lateral.Size = New System.Drawing.Size(393, 500)
        Me.TAB_Lateral.TabIndex = 5
        Me.TAB_Lateral.Text = "Lateral"
        '
        'GRB_PyModel
        '
        Me.GRB_PyModel.Controls.Add(Me.GroupBox15)
        Me.GRB_PyModel.Controls.Add(Me.GRB_PY_RockOptions)
        Me.GRB_PyModel.Controls.Add(Me.GRB_PY_ClayOptions)
        Me.GRB_PyModel.Controls.Add(Me.GRB_PY_SiltOptions)
        Me.GRB_PyModel.Controls.Add(Me.GRB_PY_SandOptions)
        Me.GRB_PyModel.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_PyModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRB_PyModel.Location = New System.Drawing.Point(3, 3)
        Me.GRB_PyModel.Name = "GRB_PyModel"
        Me.GRB_PyModel.Size = New System.Drawing.Size(387, 316)
        Me.GRB_PyModel.TabIndex = 0
        Me.GRB_PyModel.TabStop = False
        Me.GRB_PyModel.Text = "Select Model for lateral analysis"
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.PAN_LAT_RockQu)
        Me.GroupBox15.Controls.Add(Me.PAN_LAT_e50)
        Me.GroupBox15.Controls.Add(Me.PAN_LAT_Subgrade)
        Me.GroupBox15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox15.Location = New System.Drawing.Point(3, 188)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(381, 125)
        Me.GroupBox15.TabIndex = 4
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "PY model data"
        '
        'PAN_LAT_RockQu
        '
        Me.PAN_LAT_RockQu.Controls.Add(Me.PAN_qu_ROCK)
        Me.PAN_LAT_RockQu.Controls.Add(Me.CHK_RockUse_c_Friction)
        Me.PAN_LAT_RockQu.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_LAT_RockQu.Location = New System.Drawing.Point(3, 64)
        Me.PAN_LAT_RockQu.Name = "PAN_LAT_RockQu"
        Me.PAN_LAT_RockQu.Size = New System.Drawing.Size(375, 67)
        Me.PAN_LAT_RockQu.TabIndex = 2
        '
        'PAN_qu_ROCK
        '
        Me.PAN_qu_ROCK.Controls.Add(Me.TXT_Krm)
        Me.PAN_qu_ROCK.Controls.Add(Me.Label137)
        Me.PAN_qu_ROCK.Location = New System.Drawing.Point(152, 0)
        Me.PAN_qu_ROCK.Name = "PAN_qu_ROCK"
        Me.PAN_qu_ROCK.Size = New System.Drawing.Size(191, 64)
        Me.PAN_qu_ROCK.TabIndex = 11
        '
        'TXT_Krm
        '
        Me.TXT_Krm.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Krm.Location = New System.Drawing.Point(68, 7)
        Me.TXT_Krm.Name = "TXT_Krm"
        Me.TXT_Krm.Size = New System.Drawing.Size(64, 20)
        Me.TXT_Krm.TabIndex = 13
        Me.TXT_Krm.Text = ".01"
        '
        'Label137
        '
        Me.Label137.Location = New System.Drawing.Point(19, 9)
        Me.Label137.Name = "Label137"
        Me.Label137.Size = New System.Drawing.Size(46, 16)
        Me.Label137.TabIndex = 14
        Me.Label137.Text = "Krm"
        Me.Label137.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_RockUse_c_Friction
        '
        Me.CHK_RockUse_c_Friction.AutoSize = True
        Me.CHK_RockUse_c_Friction.Location = New System.Drawing.Point(8, 5)
        Me.CHK_RockUse_c_Friction.Name = "CHK_RockUse_c_Friction"
        Me.CHK_RockUse_c_Friction.Size = New System.Drawing.Size(102, 17)
        Me.CHK_RockUse_c_Friction.TabIndex = 8
        Me.CHK_RockUse_c_Friction.Text = "Use c-friction"
        Me.CHK_RockUse_c_Friction.UseVisualStyleBackColor = True
        '
        'PAN_LAT_e50
        '
        Me.PAN_LAT_e50.Controls.Add(Me.BTN_EST_e50)
        Me.PAN_LAT_e50.Controls.Add(Me.TXT_e50)
        Me.PAN_LAT_e50.Controls.Add(Me.Label42)
        Me.PAN_LAT_e50.Controls.Add(Me.Label41)
        Me.PAN_LAT_e50.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_LAT_e50.Location = New System.Drawing.Point(3, 39)
        Me.PAN_LAT_e50.Name = "PAN_LAT_e50"
        Me.PAN_LAT_e50.Size = New System.Drawing.Size(375, 25)
        Me.PAN_LAT_e50.TabIndex = 1
        '
        'BTN_EST_e50
        '
        Me.BTN_EST_e50.Id = "730a8fef-2c00-4482-81cb-f5bc0da34aad"
        Me.BTN_EST_e50.Location = New System.Drawing.Point(287, 2)
        Me.BTN_EST_e50.Name = "BTN_EST_e50"
        Me.BTN_EST_e50.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_e50.TabIndex = 50
        Me.BTN_EST_e50.Text = ">"
        '
        'PAN_LAT_Subgrade
        '
        Me.PAN_LAT_Subgrade.Controls.Add(Me.BTN_EST_Kreese)
        Me.PAN_LAT_Subgrade.Controls.Add(Me.TXT_Kreese)
        Me.PAN_LAT_Subgrade.Controls.Add(Me.Label26)
        Me.PAN_LAT_Subgrade.Controls.Add(Me.LAB_f1)
        Me.PAN_LAT_Subgrade.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_LAT_Subgrade.Location = New System.Drawing.Point(3, 16)
        Me.PAN_LAT_Subgrade.Name = "PAN_LAT_Subgrade"
        Me.PAN_LAT_Subgrade.Size = New System.Drawing.Size(375, 23)
        Me.PAN_LAT_Subgrade.TabIndex = 0
        '
        'BTN_EST_Kreese
        '
        Me.BTN_EST_Kreese.Id = "08176d0b-465b-4bde-a7c0-f719aac319a9"
        Me.BTN_EST_Kreese.Location = New System.Drawing.Point(325, 2)
        Me.BTN_EST_Kreese.Name = "BTN_EST_Kreese"
        Me.BTN_EST_Kreese.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_Kreese.TabIndex = 49
        Me.BTN_EST_Kreese.Text = ">"
        '
        'GRB_PY_RockOptions
        '
        Me.GRB_PY_RockOptions.Controls.Add(Me.RB_PYpile_Model_RockWeak)
        Me.GRB_PY_RockOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_PY_RockOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRB_PY_RockOptions.Location = New System.Drawing.Point(3, 151)
        Me.GRB_PY_RockOptions.Name = "GRB_PY_RockOptions"
        Me.GRB_PY_RockOptions.Size = New System.Drawing.Size(381, 37)
        Me.GRB_PY_RockOptions.TabIndex = 3
        Me.GRB_PY_RockOptions.TabStop = False
        Me.GRB_PY_RockOptions.Text = "Available models for rock"
        Me.GRB_PY_RockOptions.Visible = False
        '
        'RB_PYpile_Model_RockWeak
        '
        Me.RB_PYpile_Model_RockWeak.Id = "9c4f8c5c-67c7-403a-aa1a-c5925ff5261a"
        Me.RB_PYpile_Model_RockWeak.Location = New System.Drawing.Point(6, 14)
        Me.RB_PYpile_Model_RockWeak.Name = "RB_PYpile_Model_RockWeak"
        Me.RB_PYpile_Model_RockWeak.RadioGroupName = "PYpile_MODEL"
        Me.RB_PYpile_Model_RockWeak.Size = New System.Drawing.Size(124, 20)
        Me.RB_PYpile_Model_RockWeak.TabIndex = 0
        Me.RB_PYpile_Model_RockWeak.Tag = "5"
        Me.RB_PYpile_Model_RockWeak.Text = "Weak rock"
        '
        'GRB_PY_ClayOptions
        '
        Me.GRB_PY_ClayOptions.Controls.Add(Me.RB_PYpile_Model_ClaySoft)
        Me.GRB_PY_ClayOptions.Controls.Add(Me.RB_PYpile_Model_ClayW)
        Me.GRB_PY_ClayOptions.Controls.Add(Me.RB_PYpile_Model_ClayNW)
        Me.GRB_PY_ClayOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_PY_ClayOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRB_PY_ClayOptions.Location = New System.Drawing.Point(3, 90)
        Me.GRB_PY_ClayOptions.Name = "GRB_PY_ClayOptions"
        Me.GRB_PY_ClayOptions.Size = New System.Drawing.Size(381, 61)
        Me.GRB_PY_ClayOptions.TabIndex = 2
        Me.GRB_PY_ClayOptions.TabStop = False
        Me.GRB_PY_ClayOptions.Text = "Available models for clay"
        Me.GRB_PY_ClayOptions.Visible = False
        '
        'RB_PYpile_Model_ClaySoft
        '
        Me.RB_PYpile_Model_ClaySoft.Id = "661d1da8-e00f-44a5-9959-b3d2b7359863"
        Me.RB_PYpile_Model_ClaySoft.Location = New System.Drawing.Point(6, 34)
        Me.RB_PYpile_Model_ClaySoft.Name = "RB_PYpile_Model_ClaySoft"
        Me.RB_PYpile_Model_ClaySoft.RadioGroupName = "PYpile_MODEL"
        Me.RB_PYpile_Model_ClaySoft.Size = New System.Drawing.Size(164, 20)
        Me.RB_PYpile_Model_ClaySoft.TabIndex = 2
        Me.RB_PYpile_Model_ClaySoft.Tag = "6"
        Me.RB_PYpile_Model_ClaySoft.Text = "Soft clay"
        '
        'RB_PYpile_Model_ClayW
        '
        Me.RB_PYpile_Model_ClayW.Id = "eb6d6166-a74d-4d77-a514-de5bcfee4c3e"
        Me.RB_PYpile_Model_ClayW.Location = New System.Drawing.Point(177, 14)
        Me.RB_PYpile_Model_ClayW.Name = "RB_PYpile_Model_ClayW"
        Me.RB_PYpile_Model_ClayW.RadioGroupName = "PYpile_MODEL"
        Me.RB_PYpile_Model_ClayW.Size = New System.Drawing.Size(164, 20)
        Me.RB_PYpile_Model_ClayW.TabIndex = 1
        Me.RB_PYpile_Model_ClayW.Tag = "4"
        Me.RB_PYpile_Model_ClayW.Text = "Stiff clay with free water"
        '
        'RB_PYpile_Model_ClayNW
        '
        Me.RB_PYpile_Model_ClayNW.Id = "9d9db0c3-ff44-4e60-b741-d7afb9b162d6"
        Me.RB_PYpile_Model_ClayNW.Location = New System.Drawing.Point(6, 14)
        Me.RB_PYpile_Model_ClayNW.Name = "RB_PYpile_Model_ClayNW"
        Me.RB_PYpile_Model_ClayNW.RadioGroupName = "PYpile_MODEL"
        Me.RB_PYpile_Model_ClayNW.Size = New System.Drawing.Size(162, 20)
        Me.RB_PYpile_Model_ClayNW.TabIndex = 0
        Me.RB_PYpile_Model_ClayNW.Tag = "3"
        Me.RB_PYpile_Model_ClayNW.Text = "Stiff clay with no free water"
        '
        'GRB_PY_SiltOptions
        '
        Me.GRB_PY_SiltOptions.Controls.Add(Me.RB_PYpile_Model_SILT)
        Me.GRB_PY_SiltOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_PY_SiltOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRB_PY_SiltOptions.Location = New System.Drawing.Point(3, 53)
        Me.GRB_PY_SiltOptions.Name = "GRB_PY_SiltOptions"
        Me.GRB_PY_SiltOptions.Size = New System.Drawing.Size(381, 37)
        Me.GRB_PY_SiltOptions.TabIndex = 1
        Me.GRB_PY_SiltOptions.TabStop = False
        Me.GRB_PY_SiltOptions.Text = "Available models for silt"
        Me.GRB_PY_SiltOptions.Visible = False
        '
        'RB_PYpile_Model_SILT
        '
        Me.RB_PYpile_Model_SILT.Id = "29550a36-bb31-4df5-bcb1-82d545b82d96"
        Me.RB_PYpile_Model_SILT.Location = New System.Drawing.Point(6, 14)
        Me.RB_PYpile_Model_SILT.Name = "RB_PYpile_Model_SILT"
        Me.RB_PYpile_Model_SILT.RadioGroupName = "PYpile_MODEL"
        Me.RB_PYpile_Model_SILT.Size = New System.Drawing.Size(124, 20)
        Me.RB_PYpile_Model_SILT.TabIndex = 0
        Me.RB_PYpile_Model_SILT.Tag = "2"
        Me.RB_PYpile_Model_SILT.Text = "Silt"
        '
        'GRB_PY_SandOptions
        '
        Me.GRB_PY_SandOptions.Controls.Add(Me.RB_PYpile_Model_Sand_Reese)
        Me.GRB_PY_SandOptions.Controls.Add(Me.RB_PYpile_Model_Sand_API)
        Me.GRB_PY_SandOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_PY_SandOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRB_PY_SandOptions.Location = New System.Drawing.Point(3, 16)
        Me.GRB_PY_SandOptions.Name = "GRB_PY_SandOptions"
        Me.GRB_PY_SandOptions.Size = New System.Drawing.Size(381, 37)
        Me.GRB_PY_SandOptions.TabIndex = 0
        Me.GRB_PY_SandOptions.TabStop = False
        Me.GRB_PY_SandOptions.Text = "Available models for sand"
        Me.GRB_PY_SandOptions.Visible = False
        '
        'RB_PYpile_Model_Sand_Reese
        '
        Me.RB_PYpile_Model_Sand_Reese.Id = "e431e984-eac7-4087-ae7f-e2c8a8a8c5bb"
        Me.RB_PYpile_Model_Sand_Reese.Location = New System.Drawing.Point(177, 14)
        Me.RB_PYpile_Model_Sand_Reese.Name = "RB_PYpile_Model_Sand_Reese"
        Me.RB_PYpile_Model_Sand_Reese.RadioGroupName = "PYpile_MODEL"
        Me.RB_PYpile_Model_Sand_Reese.Size = New System.Drawing.Size(124, 20)
        Me.RB_PYpile_Model_Sand_Reese.TabIndex = 1
        Me.RB_PYpile_Model_Sand_Reese.Tag = "1"
        Me.RB_PYpile_Model_Sand_Reese.Text = "Sand Reese"
        '
        'RB_PYpile_Model_Sand_API
        '
        Me.RB_PYpile_Model_Sand_API.Checked = True
        Me.RB_PYpile_Model_Sand_API.Id = "dda3f30f-1f2f-4792-b061-5bae8417967e"
        Me.RB_PYpile_Model_Sand_API.Location = New System.Drawing.Point(6, 14)
        Me.RB_PYpile_Model_Sand_API.Name = "RB_PYpile_Model_Sand_API"
        Me.RB_PYpile_Model_Sand_API.RadioGroupName = "PYpile_MODEL"
        Me.RB_PYpile_Model_Sand_API.Size = New System.Drawing.Size(124, 20)
        Me.RB_PYpile_Model_Sand_API.TabIndex = 0
        Me.RB_PYpile_Model_Sand_API.Tag = "0"
        Me.RB_PYpile_Model_Sand_API.Text = "Sand API"
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage4.Controls.Add(Me.Panel1)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(393, 500)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "D. Bond"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GRB_SoilNails2)
        Me.Panel1.Controls.Add(Me.GRB_SoilNails)
        Me.Panel1.Controls.Add(Me.Label72)
        Me.Panel1.Controls.Add(Me.Label76)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(393, 500)
        Me.Panel1.TabIndex = 56
        '
        'GRB_SoilNails2
        '
        Me.GRB_SoilNails2.Controls.Add(Me.Button9N2)
        Me.GRB_SoilNails2.Controls.Add(Me.TXT_BondNails)
        Me.GRB_SoilNails2.Controls.Add(Me.Label100)
        Me.GRB_SoilNails2.Controls.Add(Me.Label101)
        Me.GRB_SoilNails2.Controls.Add(Me.LAB_BOND2)
        Me.GRB_SoilNails2.Enabled = False
        Me.GRB_SoilNails2.Location = New System.Drawing.Point(0, 190)
        Me.GRB_SoilNails2.Name = "GRB_SoilNails2"
        Me.GRB_SoilNails2.Size = New System.Drawing.Size(343, 54)
        Me.GRB_SoilNails2.TabIndex = 57
        Me.GRB_SoilNails2.TabStop = False
        Me.GRB_SoilNails2.Text = "Ultimate bond resistance for soil nails"
        Me.GRB_SoilNails2.Visible = False
        '
        'Button9N2
        '
        Me.Button9N2.Id = "02fdc0cf-6618-4f9f-8bb9-84984c4c8e58"
        Me.Button9N2.Location = New System.Drawing.Point(242, 18)
        Me.Button9N2.Name = "Button9N2"
        Me.Button9N2.Size = New System.Drawing.Size(20, 20)
        Me.Button9N2.TabIndex = 60
        Me.Button9N2.Text = ">"
        '
        'Label100
        '
        Me.Label100.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label100.Location = New System.Drawing.Point(41, 14)
        Me.Label100.Name = "Label100"
        Me.Label100.Size = New System.Drawing.Size(54, 17)
        Me.Label100.TabIndex = 58
        Me.Label100.Text = "q"
        Me.Label100.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label101
        '
        Me.Label101.AutoSize = True
        Me.Label101.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label101.Location = New System.Drawing.Point(94, 27)
        Me.Label101.Name = "Label101"
        Me.Label101.Size = New System.Drawing.Size(35, 13)
        Me.Label101.TabIndex = 59
        Me.Label101.Text = "skin.u"
        '
        'LAB_BOND2
        '
        Me.LAB_BOND2.Location = New System.Drawing.Point(190, 21)
        Me.LAB_BOND2.Name = "LAB_BOND2"
        Me.LAB_BOND2.Size = New System.Drawing.Size(49, 18)
        Me.LAB_BOND2.TabIndex = 57
        Me.LAB_BOND2.Text = "psi"
        '
        'GRB_SoilNails
        '
        Me.GRB_SoilNails.Controls.Add(Me.LAB_Kc4)
        Me.GRB_SoilNails.Controls.Add(Me.TXT_KsNails)
        Me.GRB_SoilNails.Controls.Add(Me.Label10)
        Me.GRB_SoilNails.Controls.Add(Me.Label25)
        Me.GRB_SoilNails.Enabled = False
        Me.GRB_SoilNails.Location = New System.Drawing.Point(0, 135)
        Me.GRB_SoilNails.Name = "GRB_SoilNails"
        Me.GRB_SoilNails.Size = New System.Drawing.Size(343, 52)
        Me.GRB_SoilNails.TabIndex = 56
        Me.GRB_SoilNails.TabStop = False
        Me.GRB_SoilNails.Text = "Subgrade modulus for soil nails"
        Me.GRB_SoilNails.Visible = False
        '
        'LAB_Kc4
        '
        Me.LAB_Kc4.Location = New System.Drawing.Point(194, 22)
        Me.LAB_Kc4.Name = "LAB_Kc4"
        Me.LAB_Kc4.Size = New System.Drawing.Size(68, 17)
        Me.LAB_Kc4.TabIndex = 6
        Me.LAB_Kc4.Text = "kcf"
        '
        'TXT_KsNails
        '
        Me.TXT_KsNails.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_KsNails.Location = New System.Drawing.Point(134, 19)
        Me.TXT_KsNails.Name = "TXT_KsNails"
        Me.TXT_KsNails.Size = New System.Drawing.Size(54, 20)
        Me.TXT_KsNails.TabIndex = 5
        Me.TXT_KsNails.Text = ".01"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(111, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(24, 18)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "s"
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(100, 21)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(24, 24)
        Me.Label25.TabIndex = 3
        Me.Label25.Text = "k"
        '
        'TabPage9
        '
        Me.TabPage9.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.TabPage9.Controls.Add(Me.GRB_ClayAdvanced)
        Me.TabPage9.Controls.Add(Me.GroupBox16)
        Me.TabPage9.Controls.Add(Me.Label8)
        Me.TabPage9.Controls.Add(Me.EfgGroupBox8)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New System.Drawing.Size(393, 500)
        Me.TabPage9.TabIndex = 4
        Me.TabPage9.Text = "E. Adv."
        '
        'GRB_ClayAdvanced
        '
        Me.GRB_ClayAdvanced.Controls.Add(Me.PAN_SuSVE)
        Me.GRB_ClayAdvanced.Controls.Add(Me.CHK_UseSuSVE)
        Me.GRB_ClayAdvanced.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_ClayAdvanced.Location = New System.Drawing.Point(0, 196)
        Me.GRB_ClayAdvanced.Name = "GRB_ClayAdvanced"
        Me.GRB_ClayAdvanced.Size = New System.Drawing.Size(393, 88)
        Me.GRB_ClayAdvanced.TabIndex = 79
        Me.GRB_ClayAdvanced.TabStop = False
        Me.GRB_ClayAdvanced.Text = "B. Clay Su start value and vertical effective stress (initial stage)"
        '
        'PAN_SuSVE
        '
        Me.PAN_SuSVE.Controls.Add(Me.TXT_fClaysSuSVE)
        Me.PAN_SuSVE.Controls.Add(Me.Label142)
        Me.PAN_SuSVE.Controls.Add(Me.TXT_SuStart)
        Me.PAN_SuSVE.Controls.Add(Me.Label141)
        Me.PAN_SuSVE.Controls.Add(Me.Label_32B)
        Me.PAN_SuSVE.Controls.Add(Me.Label143)
        Me.PAN_SuSVE.Controls.Add(Me.Label_SuStart)
        Me.PAN_SuSVE.Controls.Add(Me.LAB_C4)
        Me.PAN_SuSVE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_SuSVE.Enabled = False
        Me.PAN_SuSVE.Location = New System.Drawing.Point(3, 33)
        Me.PAN_SuSVE.Name = "PAN_SuSVE"
        Me.PAN_SuSVE.Size = New System.Drawing.Size(387, 52)
        Me.PAN_SuSVE.TabIndex = 1
        '
        'Label142
        '
        Me.Label142.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label142.Location = New System.Drawing.Point(168, 30)
        Me.Label142.Name = "Label142"
        Me.Label142.Size = New System.Drawing.Size(73, 16)
        Me.Label142.TabIndex = 32
        Me.Label142.Text = "m3="
        Me.Label142.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label141
        '
        Me.Label141.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label141.Location = New System.Drawing.Point(3, 29)
        Me.Label141.Name = "Label141"
        Me.Label141.Size = New System.Drawing.Size(83, 16)
        Me.Label141.TabIndex = 30
        Me.Label141.Text = "Su.Start= "
        Me.Label141.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label_32B
        '
        Me.Label_32B.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label_32B.Location = New System.Drawing.Point(127, 3)
        Me.Label_32B.Name = "Label_32B"
        Me.Label_32B.Size = New System.Drawing.Size(16, 16)
        Me.Label_32B.TabIndex = 29
        Me.Label_32B.Text = "s"
        '
        'Label143
        '
        Me.Label143.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label143.Location = New System.Drawing.Point(141, 11)
        Me.Label143.Name = "Label143"
        Me.Label143.Size = New System.Drawing.Size(24, 16)
        Me.Label143.TabIndex = 28
        Me.Label143.Text = "v'"
        '
        'Label_SuStart
        '
        Me.Label_SuStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_SuStart.Location = New System.Drawing.Point(14, 3)
        Me.Label_SuStart.Name = "Label_SuStart"
        Me.Label_SuStart.Size = New System.Drawing.Size(333, 16)
        Me.Label_SuStart.TabIndex = 25
        Me.Label_SuStart.Text = "Su=Su.Start  + m3                  (only for limit-equilibrium)"
        Me.Label_SuStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_C4
        '
        Me.LAB_C4.Location = New System.Drawing.Point(124, 28)
        Me.LAB_C4.Name = "LAB_C4"
        Me.LAB_C4.Size = New System.Drawing.Size(47, 20)
        Me.LAB_C4.TabIndex = 27
        Me.LAB_C4.Text = "psf"
        Me.LAB_C4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHK_UseSuSVE
        '
        Me.CHK_UseSuSVE.AutoSize = True
        Me.CHK_UseSuSVE.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_UseSuSVE.Location = New System.Drawing.Point(3, 16)
        Me.CHK_UseSuSVE.Name = "CHK_UseSuSVE"
        Me.CHK_UseSuSVE.Size = New System.Drawing.Size(387, 17)
        Me.CHK_UseSuSVE.TabIndex = 0
        Me.CHK_UseSuSVE.Text = "Su values calculated from initial effective vertical stress"
        Me.CHK_UseSuSVE.UseVisualStyleBackColor = True
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.TXT_qBearingULT)
        Me.GroupBox16.Controls.Add(Me.Label139)
        Me.GroupBox16.Controls.Add(Me.Label140)
        Me.GroupBox16.Controls.Add(Me.LAB_S12)
        Me.GroupBox16.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox16.Location = New System.Drawing.Point(0, 126)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(393, 70)
        Me.GroupBox16.TabIndex = 77
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "User specified ultimate bearing  pressure"
        '
        'TXT_qBearingULT
        '
        Me.TXT_qBearingULT.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_qBearingULT.Location = New System.Drawing.Point(146, 26)
        Me.TXT_qBearingULT.Name = "TXT_qBearingULT"
        Me.TXT_qBearingULT.Size = New System.Drawing.Size(64, 20)
        Me.TXT_qBearingULT.TabIndex = 11
        Me.TXT_qBearingULT.Text = ".01"
        '
        'Label139
        '
        Me.Label139.Location = New System.Drawing.Point(79, 30)
        Me.Label139.Name = "Label139"
        Me.Label139.Size = New System.Drawing.Size(69, 16)
        Me.Label139.TabIndex = 14
        Me.Label139.Text = "Bearing.ULT"
        '
        'Label140
        '
        Me.Label140.Location = New System.Drawing.Point(68, 24)
        Me.Label140.Name = "Label140"
        Me.Label140.Size = New System.Drawing.Size(24, 18)
        Me.Label140.TabIndex = 13
        Me.Label140.Text = "q"
        '
        'LAB_S12
        '
        Me.LAB_S12.Location = New System.Drawing.Point(213, 28)
        Me.LAB_S12.Name = "LAB_S12"
        Me.LAB_S12.Size = New System.Drawing.Size(40, 16)
        Me.LAB_S12.TabIndex = 12
        Me.LAB_S12.Text = "psi"
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label8.Location = New System.Drawing.Point(0, 63)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(393, 63)
        Me.Label8.TabIndex = 72
        Me.Label8.Text = "Default Behavior of clays is defined in this dialog. Please adjust the Drained an" & _
            "d Undrained behavior for clays in every stage from the Analysis tab."
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EfgGroupBox8
        '
        Me.EfgGroupBox8.Controls.Add(Me.CHKvary)
        Me.EfgGroupBox8.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox8.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox8.Name = "EfgGroupBox8"
        Me.EfgGroupBox8.Size = New System.Drawing.Size(393, 63)
        Me.EfgGroupBox8.TabIndex = 76
        Me.EfgGroupBox8.TabStop = False
        Me.EfgGroupBox8.Text = "Include soil in parameter variation"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.TXT_minKa)
        Me.GroupBox6.Controls.Add(Me.Label15)
        Me.GroupBox6.Controls.Add(Me.TXT_MinSh)
        Me.GroupBox6.Controls.Add(Me.LAB_S5)
        Me.GroupBox6.Controls.Add(Me.Label2)
        Me.GroupBox6.Location = New System.Drawing.Point(22, 47)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(364, 40)
        Me.GroupBox6.TabIndex = 75
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "7. Minimum Pressures for clays (Conventional Calcs)"
        Me.GroupBox6.Visible = False
        '
        'EfgGroupBox1
        '
        Me.EfgGroupBox1.Controls.Add(Me.BTN_New)
        Me.EfgGroupBox1.Controls.Add(Me.BTN_CLONE)
        Me.EfgGroupBox1.Controls.Add(Me.BTN_Copy)
        Me.EfgGroupBox1.Controls.Add(Me.BTN_Delete)
        Me.EfgGroupBox1.Controls.Add(Me.CHK_Auto_KaKP)
        Me.EfgGroupBox1.Controls.Add(Me.SoilsList)
        Me.EfgGroupBox1.Controls.Add(Me.BTN_DeleteALl)
        Me.EfgGroupBox1.Controls.Add(Me.BTN_Paste)
        Me.EfgGroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.EfgGroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox1.Name = "EfgGroupBox1"
        Me.EfgGroupBox1.Size = New System.Drawing.Size(117, 727)
        Me.EfgGroupBox1.TabIndex = 70
        Me.EfgGroupBox1.TabStop = False
        Me.EfgGroupBox1.Text = "Soil Types"
        '
        'BTN_CLONE
        '
        Me.BTN_CLONE.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_CLONE.Id = "dc8bbc22-4c3f-44d2-87d0-4afa221b3081"
        Me.BTN_CLONE.Location = New System.Drawing.Point(3, 569)
        Me.BTN_CLONE.Name = "BTN_CLONE"
        Me.BTN_CLONE.Size = New System.Drawing.Size(111, 31)
        Me.BTN_CLONE.TabIndex = 16
        Me.BTN_CLONE.Text = "Clone Soil"
        Me.BTN_CLONE.WordWrap = True
        '
        'BTN_DeleteALl
        '
        Me.BTN_DeleteALl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_DeleteALl.Id = "03fe20cc-282b-4e8f-b3ea-7db5f1d94dd1"
        Me.BTN_DeleteALl.Location = New System.Drawing.Point(3, 662)
        Me.BTN_DeleteALl.Name = "BTN_DeleteALl"
        Me.BTN_DeleteALl.Size = New System.Drawing.Size(111, 31)
        Me.BTN_DeleteALl.TabIndex = 15
        Me.BTN_DeleteALl.Text = "Delete all soils"
        Me.BTN_DeleteALl.WordWrap = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CBX_KnownSoil)
        Me.GroupBox3.Controls.Add(Me.BTN_PASS)
        Me.GroupBox3.Controls.Add(Me.TOG_ShowTestData)
        Me.GroupBox3.Controls.Add(Me.TXTname)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.TXT_Describe)
        Me.GroupBox3.Controls.Add(Me.GroupBox8)
        Me.GroupBox3.Controls.Add(Me.GroupBox7)
        Me.GroupBox3.Controls.Add(Me.BTNColor)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(401, 191)
        Me.GroupBox3.TabIndex = 71
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "1. Name and Basic Soil Type"
        '
        'CBX_KnownSoil
        '
        Me.CBX_KnownSoil.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_KnownSoil.FormattingEnabled = True
        Me.CBX_KnownSoil.Location = New System.Drawing.Point(31, 122)
        Me.CBX_KnownSoil.Name = "CBX_KnownSoil"
        Me.CBX_KnownSoil.Size = New System.Drawing.Size(235, 21)
        Me.CBX_KnownSoil.TabIndex = 3
        '
        'BTN_PASS
        '
        Me.BTN_PASS.Id = "30153d86-8190-4e20-a614-9ad1b5fdbb10"
        Me.BTN_PASS.Location = New System.Drawing.Point(271, 125)
        Me.BTN_PASS.Name = "BTN_PASS"
        Me.BTN_PASS.Size = New System.Drawing.Size(116, 20)
        Me.BTN_PASS.TabIndex = 53
        Me.BTN_PASS.Text = "Pass parameters"
        '
        'TOG_ShowTestData
        '
        Me.TOG_ShowTestData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TOG_ShowTestData.Id = "2eb0abaf-545f-4056-b655-75cf305d6ef7"
        Me.TOG_ShowTestData.Location = New System.Drawing.Point(272, 38)
        Me.TOG_ShowTestData.Name = "TOG_ShowTestData"
        Me.TOG_ShowTestData.Pressed = True
        Me.TOG_ShowTestData.Size = New System.Drawing.Size(115, 36)
        Me.TOG_ShowTestData.TabIndex = 24
    End Sub
End Class
