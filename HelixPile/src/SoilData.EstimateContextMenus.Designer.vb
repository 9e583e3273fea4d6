Partial Class SoilData
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SoilData))
        Me.BTN_Delete.Location = New System.Drawing.Point(3, 631)
        Me.BTN_Delete.Name = "BTN_Delete"
        Me.BTN_Delete.Size = New System.Drawing.Size(111, 31)
        Me.BTN_Delete.TabIndex = 14
        Me.BTN_Delete.Text = "Delete Selected Soil"
        Me.BTN_Delete.WordWrap = True
        '
        'Button2N
        '
        Me.Button2N.Id = "b3b05034-0614-4285-aaca-4271e3447fe4"
        Me.Button2N.Location = New System.Drawing.Point(296, 15)
        Me.Button2N.Name = "Button2N"
        Me.Button2N.Size = New System.Drawing.Size(21, 20)
        Me.Button2N.TabIndex = 55
        Me.Button2N.Text = ">"
        '
        'Button1N
        '
        Me.Button1N.Id = "221f265a-1d63-420b-9919-463ce226a8a4"
        Me.Button1N.Location = New System.Drawing.Point(130, 15)
        Me.Button1N.Name = "Button1N"
        Me.Button1N.Size = New System.Drawing.Size(21, 20)
        Me.Button1N.TabIndex = 54
        Me.Button1N.Text = ">"
        '
        'BTN_FRpeak_EstimateN
        '
        Me.BTN_FRpeak_EstimateN.Id = "0a6e7f5c-20f5-4159-a0bb-48bf615c4040"
        Me.BTN_FRpeak_EstimateN.Location = New System.Drawing.Point(156, 31)
        Me.BTN_FRpeak_EstimateN.Name = "BTN_FRpeak_EstimateN"
        Me.BTN_FRpeak_EstimateN.Size = New System.Drawing.Size(21, 20)
        Me.BTN_FRpeak_EstimateN.TabIndex = 53
        Me.BTN_FRpeak_EstimateN.Text = ">"
        '
        'BTN_FRcv_EstimateN
        '
        Me.BTN_FRcv_EstimateN.Id = "7fcee4da-235f-4d6e-9e55-e5e9843cb21a"
        Me.BTN_FRcv_EstimateN.Location = New System.Drawing.Point(156, 8)
        Me.BTN_FRcv_EstimateN.Name = "BTN_FRcv_EstimateN"
        Me.BTN_FRcv_EstimateN.Size = New System.Drawing.Size(20, 20)
        Me.BTN_FRcv_EstimateN.TabIndex = 52
        Me.BTN_FRcv_EstimateN.Text = ">"
        '
        'BTN_FRestimaten
        '
        Me.BTN_FRestimaten.Id = "cd01fa4e-f739-4390-a000-1b84959be24e"
        Me.BTN_FRestimaten.Location = New System.Drawing.Point(292, 16)
        Me.BTN_FRestimaten.Name = "BTN_FRestimaten"
        Me.BTN_FRestimaten.Size = New System.Drawing.Size(20, 20)
        Me.BTN_FRestimaten.TabIndex = 51
        Me.BTN_FRestimaten.Text = ">"
        '
        'Button8
        '
        Me.Button8.Id = "f1a3918e-f40e-4a71-8770-d7737f93d3a0"
        Me.Button8.Location = New System.Drawing.Point(74, 103)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(20, 20)
        Me.Button8.TabIndex = 49
        Me.Button8.Text = ">"
        '
        'BTN_Su_Estimate
        '
        Me.BTN_Su_Estimate.Id = "b16068b4-caee-43e0-9698-808a140bd433"
        Me.BTN_Su_Estimate.Location = New System.Drawing.Point(108, 18)
        Me.BTN_Su_Estimate.Name = "BTN_Su_Estimate"
        Me.BTN_Su_Estimate.Size = New System.Drawing.Size(20, 20)
        Me.BTN_Su_Estimate.TabIndex = 48
        Me.BTN_Su_Estimate.Text = ">"
        '
        'BTN_EST_C
        '
        Me.BTN_EST_C.Id = "8bedb38e-e7e5-4df5-860f-edb25da7d75b"
        Me.BTN_EST_C.Location = New System.Drawing.Point(107, 16)
        Me.BTN_EST_C.Name = "BTN_EST_C"
        Me.BTN_EST_C.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_C.TabIndex = 47
        Me.BTN_EST_C.Text = ">"
        '
        'Label77
        '
        Me.Label77.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label77.Location = New System.Drawing.Point(1, 32)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(20, 16)
        Me.Label77.TabIndex = 42
        Me.Label77.Text = "F"
        Me.Label77.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label78
        '
        Me.Label78.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label78.Location = New System.Drawing.Point(13, 34)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(40, 16)
        Me.Label78.TabIndex = 45
        Me.Label78.Text = "peak'"
        Me.Label78.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label80
        '
        Me.Label80.Location = New System.Drawing.Point(93, 32)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(48, 16)
        Me.Label80.TabIndex = 43
        Me.Label80.Text = "degrees"
        Me.Label80.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(23, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 16)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "cv'"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button3
        '
        Me.Button3.Id = "cc5945c7-77ec-4b2a-81de-27001dbe6dd1"
        Me.Button3.Location = New System.Drawing.Point(110, 16)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(20, 20)
        Me.Button3.TabIndex = 39
        Me.Button3.Text = ">"
        '
        'LAB_GammaB
        '
        Me.LAB_GammaB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LAB_GammaB.Location = New System.Drawing.Point(289, 15)
        Me.LAB_GammaB.Name = "LAB_GammaB"
        Me.LAB_GammaB.Size = New System.Drawing.Size(49, 20)
        Me.LAB_GammaB.TabIndex = 37
        Me.LAB_GammaB.Text = "Label95"
        '
        'Label94
        '
        Me.Label94.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label94.Location = New System.Drawing.Point(264, 16)
        Me.Label94.Name = "Label94"
        Me.Label94.Size = New System.Drawing.Size(16, 16)
        Me.Label94.TabIndex = 36
        Me.Label94.Text = "g"
        '
        'Label93
        '
        Me.Label93.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label93.Location = New System.Drawing.Point(275, 19)
        Me.Label93.Name = "Label93"
        Me.Label93.Size = New System.Drawing.Size(24, 16)
        Me.Label93.TabIndex = 35
        Me.Label93.Text = "'="
        '
        'BTN_Est_KoNC
        '
        Me.BTN_Est_KoNC.Id = "bb18a778-2d45-4360-aa75-d1c7f3c53810"
        Me.BTN_Est_KoNC.Location = New System.Drawing.Point(115, 20)
        Me.BTN_Est_KoNC.Name = "BTN_Est_KoNC"
        Me.BTN_Est_KoNC.Size = New System.Drawing.Size(20, 20)
        Me.BTN_Est_KoNC.TabIndex = 49
        Me.BTN_Est_KoNC.Text = ">"
        '
        'BTN_Est_KpP
        '
        Me.BTN_Est_KpP.Id = "05879f55-8f78-4280-b2aa-66e00f8c9f97"
        Me.BTN_Est_KpP.Location = New System.Drawing.Point(265, 40)
        Me.BTN_Est_KpP.Name = "BTN_Est_KpP"
        Me.BTN_Est_KpP.Size = New System.Drawing.Size(20, 20)
        Me.BTN_Est_KpP.TabIndex = 50
        Me.BTN_Est_KpP.Text = ">"
        '
        'BTTN_Est_KpCV
        '
        Me.BTTN_Est_KpCV.Id = "2a3d548e-9e54-4f86-9116-eceac3e30d21"
        Me.BTTN_Est_KpCV.Location = New System.Drawing.Point(114, 41)
        Me.BTTN_Est_KpCV.Name = "BTTN_Est_KpCV"
        Me.BTTN_Est_KpCV.Size = New System.Drawing.Size(20, 20)
        Me.BTTN_Est_KpCV.TabIndex = 48
        Me.BTTN_Est_KpCV.Text = ">"
        '
        'BTN_KaP_Est
        '
        Me.BTN_KaP_Est.Id = "0d7668f3-2acc-4fbd-9e93-7cb04de384a1"
        Me.BTN_KaP_Est.Location = New System.Drawing.Point(265, 14)
        Me.BTN_KaP_Est.Name = "BTN_KaP_Est"
        Me.BTN_KaP_Est.Size = New System.Drawing.Size(20, 20)
        Me.BTN_KaP_Est.TabIndex = 47
        Me.BTN_KaP_Est.Text = ">"
        '
        'BTN_KaCV_Est
        '
        Me.BTN_KaCV_Est.Id = "c0004d3b-1e8b-4c1a-aab1-0e4a9fde30ec"
        Me.BTN_KaCV_Est.Location = New System.Drawing.Point(114, 15)
        Me.BTN_KaCV_Est.Name = "BTN_KaCV_Est"
        Me.BTN_KaCV_Est.Size = New System.Drawing.Size(20, 20)
        Me.BTN_KaCV_Est.TabIndex = 46
        Me.BTN_KaCV_Est.Text = ">"
        '
        'Label95
        '
        Me.Label95.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label95.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label95.Location = New System.Drawing.Point(0, 398)
        Me.Label95.Name = "Label95"
        Me.Label95.Size = New System.Drawing.Size(393, 102)
        Me.Label95.TabIndex = 42
        Me.Label95.Text = resources.GetString("Label95.Text")
        Me.Label95.Visible = False
        '
        'BTN_KUR
        '
        Me.BTN_KUR.Id = "8ef0a238-236c-4ba9-a0fc-9197ea671ea7"
        Me.BTN_KUR.Location = New System.Drawing.Point(299, 17)
        Me.BTN_KUR.Name = "BTN_KUR"
        Me.BTN_KUR.Size = New System.Drawing.Size(20, 20)
        Me.BTN_KUR.TabIndex = 55
        Me.BTN_KUR.Text = ">"
        '
        'BTN_EUR
        '
        Me.BTN_EUR.Id = "c0f1382d-8d82-40e7-b71a-660184144cf0"
        Me.BTN_EUR.Location = New System.Drawing.Point(150, 15)
        Me.BTN_EUR.Name = "BTN_EUR"
        Me.BTN_EUR.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EUR.TabIndex = 56
        Me.BTN_EUR.Text = ">"
        '
        'BTN_ATM
        '
        Me.BTN_ATM.Id = "849df081-1e66-4c42-a04b-2e42401bf0d2"
        Me.BTN_ATM.Location = New System.Drawing.Point(120, 3)
        Me.BTN_ATM.Name = "BTN_ATM"
        Me.BTN_ATM.Size = New System.Drawing.Size(20, 20)
        Me.BTN_ATM.TabIndex = 54
        Me.BTN_ATM.Text = ">"
        '
        'BTN_EST_AlphaHN
        '
        Me.BTN_EST_AlphaHN.Id = "129bea3a-8b10-441c-8e0d-77dcb51cb19f"
        Me.BTN_EST_AlphaHN.Location = New System.Drawing.Point(261, 68)
        Me.BTN_EST_AlphaHN.Name = "BTN_EST_AlphaHN"
        Me.BTN_EST_AlphaHN.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_AlphaHN.TabIndex = 53
        Me.BTN_EST_AlphaHN.Text = ">"
        Me.BTN_EST_AlphaHN.Visible = False
        '
        'BTN_EST_EU
        '
        Me.BTN_EST_EU.Id = "6a9a4a29-e4c6-4f47-aed7-fff553f65755"
        Me.BTN_EST_EU.Location = New System.Drawing.Point(126, 17)
        Me.BTN_EST_EU.Name = "BTN_EST_EU"
        Me.BTN_EST_EU.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_EU.TabIndex = 51
        Me.BTN_EST_EU.Text = ">"
        '
        'BTN_EST_AlphaV
        '
        Me.BTN_EST_AlphaV.Id = "af4af557-87f9-4600-b362-2bc65ad5ab9f"
        Me.BTN_EST_AlphaV.Location = New System.Drawing.Point(148, 69)
        Me.BTN_EST_AlphaV.Name = "BTN_EST_AlphaV"
        Me.BTN_EST_AlphaV.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_AlphaV.TabIndex = 50
        Me.BTN_EST_AlphaV.Text = ">"
        Me.BTN_EST_AlphaV.Visible = False
        '
        'BTN_EST_exp
        '
        Me.BTN_EST_exp.Id = "d86ee304-6401-4979-a681-206d5a980f85"
        Me.BTN_EST_exp.Location = New System.Drawing.Point(148, 43)
        Me.BTN_EST_exp.Name = "BTN_EST_exp"
        Me.BTN_EST_exp.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_exp.TabIndex = 49
        Me.BTN_EST_exp.Text = ">"
        '
        'BTN_EST_EloadMenu
        '
        Me.BTN_EST_EloadMenu.Id = "57a17535-489a-4b78-8ad6-ba70ebfbf3de"
        Me.BTN_EST_EloadMenu.Location = New System.Drawing.Point(148, 18)
        Me.BTN_EST_EloadMenu.Name = "BTN_EST_EloadMenu"
        Me.BTN_EST_EloadMenu.Size = New System.Drawing.Size(20, 20)
        Me.BTN_EST_EloadMenu.TabIndex = 48
        Me.BTN_EST_EloadMenu.Text = ">"
        '
        'CNTM_FRcv_Estimate
        '
        Me.CNTM_FRcv_Estimate.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MN_FRcv1, Me.MN_FRcv2, Me.MN_FRcv3, Me.MN_FRcv4})
        Me.CNTM_FRcv_Estimate.Name = "CNTM_FRcv_Estimate"
        Me.CNTM_FRcv_Estimate.Size = New System.Drawing.Size(206, 92)
        '
        'MN_FRcv1
        '
        Me.MN_FRcv1.Name = "MN_FRcv1"
        Me.MN_FRcv1.Size = New System.Drawing.Size(205, 22)
        Me.MN_FRcv1.Tag = "28"
        Me.MN_FRcv1.Text = "Silty Sand - 28 deg"
        '
        'MN_FRcv2
        '
        Me.MN_FRcv2.Name = "MN_FRcv2"
        Me.MN_FRcv2.Size = New System.Drawing.Size(205, 22)
        Me.MN_FRcv2.Tag = "30"
        Me.MN_FRcv2.Text = "Clean Sand - 30 deg"
        '
        'MN_FRcv3
        '
        Me.MN_FRcv3.Name = "MN_FRcv3"
        Me.MN_FRcv3.Size = New System.Drawing.Size(205, 22)
        Me.MN_FRcv3.Tag = "32"
        Me.MN_FRcv3.Text = "Sand and Gravel - 32 deg"
        '
        'MN_FRcv4
        '
        Me.MN_FRcv4.Name = "MN_FRcv4"
        Me.MN_FRcv4.Size = New System.Drawing.Size(205, 22)
        Me.MN_FRcv4.Tag = "33"
        Me.MN_FRcv4.Text = "Gravel - 33 deg"
        '
        'CNTM_FRpeak_Estimate
        '
        Me.CNTM_FRpeak_Estimate.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MN_FRpeak_Bolton, Me.MN_FRpeak_Schmertmann})
        Me.CNTM_FRpeak_Estimate.Name = "CNTM_FRpeak_Estimate"
        Me.CNTM_FRpeak_Estimate.Size = New System.Drawing.Size(255, 48)
        '
        'MN_FRpeak_Bolton
        '
        Me.MN_FRpeak_Bolton.Name = "MN_FRpeak_Bolton"
        Me.MN_FRpeak_Bolton.Size = New System.Drawing.Size(254, 22)
        Me.MN_FRpeak_Bolton.Text = "Bolton 1986, Granular Soils"
        '
        'MN_FRpeak_Schmertmann
        '
        Me.MN_FRpeak_Schmertmann.Name = "MN_FRpeak_Schmertmann"
        Me.MN_FRpeak_Schmertmann.Size = New System.Drawing.Size(254, 22)
        Me.MN_FRpeak_Schmertmann.Text = "Schmertmann 1977, Granular Soils"
        '
        'CNTM_Su_Est
        '
        Me.CNTM_Su_Est.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MN_Su_Est_Cone15, Me.MN_Su_Est_ConeVar, Me.MN_Su_Est_OCR_PI})
        Me.CNTM_Su_Est.Name = "CNTM_Su_Est"
        Me.CNTM_Su_Est.Size = New System.Drawing.Size(270, 70)
        '
        'MN_Su_Est_Cone15
        '
        Me.MN_Su_Est_Cone15.Name = "MN_Su_Est_Cone15"
        Me.MN_Su_Est_Cone15.Size = New System.Drawing.Size(269, 22)
        Me.MN_Su_Est_Cone15.Text = "CPT Correlation Cone Factor= 15"
        '
        'MN_Su_Est_ConeVar
        '
        Me.MN_Su_Est_ConeVar.Name = "MN_Su_Est_ConeVar"
        Me.MN_Su_Est_ConeVar.Size = New System.Drawing.Size(269, 22)
        Me.MN_Su_Est_ConeVar.Text = "CPT Correlation Variable Cone Factor"
        '
        'MN_Su_Est_OCR_PI
        '
        Me.MN_Su_Est_OCR_PI.Name = "MN_Su_Est_OCR_PI"
        Me.MN_Su_Est_OCR_PI.Size = New System.Drawing.Size(269, 22)
        Me.MN_Su_Est_OCR_PI.Text = "Correlation with OCR and PI"
        '
        'CNTM_FrCV_Clay
        '
        Me.CNTM_FrCV_Clay.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CNTM_FrCV_Clay1})
        Me.CNTM_FrCV_Clay.Name = "CNTM_FrCV_Clay"
        Me.CNTM_FrCV_Clay.Size = New System.Drawing.Size(192, 26)
        '
        'CNTM_FrCV_Clay1
        '
        Me.CNTM_FrCV_Clay1.Name = "CNTM_FrCV_Clay1"
        Me.CNTM_FrCV_Clay1.Size = New System.Drawing.Size(191, 22)
        Me.CNTM_FrCV_Clay1.Text = "vs PI for cohesive soils"
        '
        'CNTM_FRpeak_EstClay
        '
        Me.CNTM_FRpeak_EstClay.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MN_FRpeak_EstClay})
        Me.CNTM_FRpeak_EstClay.Name = "CNTM_FRpeak_EstClay"
        Me.CNTM_FRpeak_EstClay.Size = New System.Drawing.Size(246, 26)
        '
        'MN_FRpeak_EstClay
        '
        Me.MN_FRpeak_EstClay.Name = "MN_FRpeak_EstClay"
        Me.MN_FRpeak_EstClay.Size = New System.Drawing.Size(245, 22)
        Me.MN_FRpeak_EstClay.Text = "FR peak = arctan(tan(FR Cv)/1.5)"
        '
        'CNTM_DR_Estimate
        '
        Me.CNTM_DR_Estimate.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MN_DR_EstN60, Me.MN_DR_EstOCQc, Me.MN_DR_EstNCqc})
        Me.CNTM_DR_Estimate.Name = "CNTM_DR_Estimate"
        Me.CNTM_DR_Estimate.Size = New System.Drawing.Size(268, 70)
        '
        'MN_DR_EstN60
        '
        Me.MN_DR_EstN60.Name = "MN_DR_EstN60"
        Me.MN_DR_EstN60.Size = New System.Drawing.Size(267, 22)
        Me.MN_DR_EstN60.Text = "Dr / N60"
        '
        'MN_DR_EstOCQc
        '
        Me.MN_DR_EstOCQc.Name = "MN_DR_EstOCQc"
        Me.MN_DR_EstOCQc.Size = New System.Drawing.Size(267, 22)
        Me.MN_DR_EstOCQc.Text = "Dr / qc OC Sands, Baldi (1981-1986)"
        '
        'MN_DR_EstNCqc
        '
        Me.MN_DR_EstNCqc.Name = "MN_DR_EstNCqc"
        Me.MN_DR_EstNCqc.Size = New System.Drawing.Size(267, 22)
        Me.MN_DR_EstNCqc.Text = "Dr / qc NC Sands, Jamiolkowski 1988"
        '
        'CNTM_Est_Ko
        '
        Me.CNTM_Est_Ko.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EST_KoJacky})
        Me.CNTM_Est_Ko.Name = "CNTM_Est_Ko"
        Me.CNTM_Est_Ko.Size = New System.Drawing.Size(234, 26)
        '
        'EST_KoJacky
        '
        Me.EST_KoJacky.Name = "EST_KoJacky"
        Me.EST_KoJacky.Size = New System.Drawing.Size(233, 22)
        Me.EST_KoJacky.Text = "KoNC = 1 - sin(FR), Jacky 1949"
        '
        'CNTM_EstKp
        '
        Me.CNTM_EstKp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MN_Kp_Est_Graph, Me.MN_Kp_Est_Rankine, Me.MN_Kp_Est_Caquot})
        Me.CNTM_EstKp.Name = "CNTM_EstKp"
        Me.CNTM_EstKp.Size = New System.Drawing.Size(230, 70)
        '
        'MN_Kp_Est_Graph
        '
        Me.MN_Kp_Est_Graph.Name = "MN_Kp_Est_Graph"
        Me.MN_Kp_Est_Graph.Size = New System.Drawing.Size(229, 22)
        Me.MN_Kp_Est_Graph.Text = "Kp = From Graphs"
        '
        'MN_Kp_Est_Rankine
        '
        Me.MN_Kp_Est_Rankine.Name = "MN_Kp_Est_Rankine"
        Me.MN_Kp_Est_Rankine.Size = New System.Drawing.Size(229, 22)
        Me.MN_Kp_Est_Rankine.Text = "Kp = Rankine Equation (d=0) "
        '
        'MN_Kp_Est_Caquot
        '
        Me.MN_Kp_Est_Caquot.Name = "MN_Kp_Est_Caquot"
        Me.MN_Kp_Est_Caquot.Size = New System.Drawing.Size(229, 22)
        Me.MN_Kp_Est_Caquot.Text = "Kp = Caquot Equation (d=0)"
        '
        'CNTM_EstKa
        '
        Me.CNTM_EstKa.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MN_EstKa_Rankine, Me.MN_EstKa_Graph})
        Me.CNTM_EstKa.Name = "CNTM_EstKa"
        Me.CNTM_EstKa.Size = New System.Drawing.Size(257, 48)
        '
        'MN_EstKa_Rankine
        '
        Me.MN_EstKa_Rankine.Name = "MN_EstKa_Rankine"
        Me.MN_EstKa_Rankine.Size = New System.Drawing.Size(256, 22)
        Me.MN_EstKa_Rankine.Text = "Ka = From Rankine Equation (d=0)"
        '
        'MN_EstKa_Graph
        '
        Me.MN_EstKa_Graph.Name = "MN_EstKa_Graph"
        Me.MN_EstKa_Graph.Size = New System.Drawing.Size(256, 22)
        Me.MN_EstKa_Graph.Text = "Ka = From Graph Correlations"
        '
        'CNTM_n60
        '
        Me.CNTM_n60.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Tool_n60Calc})
        Me.CNTM_n60.Name = "CNTM_Calculate"
        Me.CNTM_n60.Size = New System.Drawing.Size(124, 26)
        '
        'Tool_n60Calc
        '
        Me.Tool_n60Calc.Name = "Tool_n60Calc"
        Me.Tool_n60Calc.Size = New System.Drawing.Size(123, 22)
        Me.Tool_n60Calc.Text = "Calculate"
        '
        'CNTM_Bond
        '
        Me.CNTM_Bond.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FromBustamante, Me.XP94240FrancesoilNailsgravityToolStripMenuItem, Me.FHWA2003PressuremeterToolStripMenuItem, Me.FromGraphsToolStripMenuItem, Me.Q1FASCICULE62FrancePressuremeterToolStripMenuItem, Me.Q2FASCICULE62FrancePressuremeterToolStripMenuItem, Me.Q3FASCICULE62FrancePressuremeterToolStripMenuItem, Me.Q4FASCICULE62FrancePressuremeterToolStripMenuItem})
        Me.CNTM_Bond.Name = "CNTM_Bond"
        Me.CNTM_Bond.Size = New System.Drawing.Size(301, 180)
        '
        'FromBustamante
        '
        Me.FromBustamante.Name = "FromBustamante"
        Me.FromBustamante.Size = New System.Drawing.Size(300, 22)
        Me.FromBustamante.Text = "Bustamante TA95 - Pressuremeter Pl"
        '
        'XP94240FrancesoilNailsgravityToolStripMenuItem
        '
        Me.XP94240FrancesoilNailsgravityToolStripMenuItem.Name = "XP94240FrancesoilNailsgravityToolStripMenuItem"
        Me.XP94240FrancesoilNailsgravityToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.XP94240FrancesoilNailsgravityToolStripMenuItem.Text = "XP 94-240 France (soil nails-gravity)"
        '
        'FHWA2003PressuremeterToolStripMenuItem
        '
        Me.FHWA2003PressuremeterToolStripMenuItem.Name = "FHWA2003PressuremeterToolStripMenuItem"
        Me.FHWA2003PressuremeterToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.FHWA2003PressuremeterToolStripMenuItem.Tag = "0"
        Me.FHWA2003PressuremeterToolStripMenuItem.Text = "FHWA 2003 (Pressuremeter)"
        '
        'FromGraphsToolStripMenuItem
        '
        Me.FromGraphsToolStripMenuItem.Name = "FromGraphsToolStripMenuItem"
        Me.FromGraphsToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.FromGraphsToolStripMenuItem.Tag = "-1"
        Me.FromGraphsToolStripMenuItem.Text = "From Graphs and Pressuremeter Pl"
        '
        'Q1FASCICULE62FrancePressuremeterToolStripMenuItem
        '
        Me.Q1FASCICULE62FrancePressuremeterToolStripMenuItem.Name = "Q1FASCICULE62FrancePressuremeterToolStripMenuItem"
        Me.Q1FASCICULE62FrancePressuremeterToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.Q1FASCICULE62FrancePressuremeterToolStripMenuItem.Tag = "1"
        Me.Q1FASCICULE62FrancePressuremeterToolStripMenuItem.Text = "Q1 - FASCICULE 62, France (Pressuremeter)"
        '
        'Q2FASCICULE62FrancePressuremeterToolStripMenuItem
        '
        Me.Q2FASCICULE62FrancePressuremeterToolStripMenuItem.Name = "Q2FASCICULE62FrancePressuremeterToolStripMenuItem"
        Me.Q2FASCICULE62FrancePressuremeterToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.Q2FASCICULE62FrancePressuremeterToolStripMenuItem.Tag = "2"
        Me.Q2FASCICULE62FrancePressuremeterToolStripMenuItem.Text = "Q2 - FASCICULE 62, France (Pressuremeter)"
        '
        'Q3FASCICULE62FrancePressuremeterToolStripMenuItem
        '
        Me.Q3FASCICULE62FrancePressuremeterToolStripMenuItem.Name = "Q3FASCICULE62FrancePressuremeterToolStripMenuItem"
        Me.Q3FASCICULE62FrancePressuremeterToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.Q3FASCICULE62FrancePressuremeterToolStripMenuItem.Tag = "3"
        Me.Q3FASCICULE62FrancePressuremeterToolStripMenuItem.Text = "Q3 - FASCICULE 62, France (Pressuremeter)"
        '
        'Q4FASCICULE62FrancePressuremeterToolStripMenuItem
        '
        Me.Q4FASCICULE62FrancePressuremeterToolStripMenuItem.Name = "Q4FASCICULE62FrancePressuremeterToolStripMenuItem"
        Me.Q4FASCICULE62FrancePressuremeterToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.Q4FASCICULE62FrancePressuremeterToolStripMenuItem.Tag = "4"
        Me.Q4FASCICULE62FrancePressuremeterToolStripMenuItem.Text = "Q4 - FASCICULE 62, France (Pressuremeter)"
        '
        'CNTM_EST_Evc
        '
        Me.CNTM_EST_Evc.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EFromNsptToolStripMenuItem, Me.EFromQcToolStripMenuItem, Me.E25NsptMPaToolStripMenuItem, Me.EFromDRToolStripMenuItem})
        Me.CNTM_EST_Evc.Name = "CNTM_EST_Evc"
        Me.CNTM_EST_Evc.Size = New System.Drawing.Size(173, 92)
        '
        'EFromNsptToolStripMenuItem
        '
        Me.EFromNsptToolStripMenuItem.Name = "EFromNsptToolStripMenuItem"
        Me.EFromNsptToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.EFromNsptToolStripMenuItem.Text = "From Nspt"
        '
        'EFromQcToolStripMenuItem
        '
        Me.EFromQcToolStripMenuItem.Name = "EFromQcToolStripMenuItem"
        Me.EFromQcToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.EFromQcToolStripMenuItem.Text = "E from qc"
        '
        'E25NsptMPaToolStripMenuItem
        '
        Me.E25NsptMPaToolStripMenuItem.Name = "E25NsptMPaToolStripMenuItem"
        Me.E25NsptMPaToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.E25NsptMPaToolStripMenuItem.Text = "E = 2.5 Nspt (MPa)"
        '
        'EFromDRToolStripMenuItem
        '
        Me.EFromDRToolStripMenuItem.Name = "EFromDRToolStripMenuItem"
        Me.EFromDRToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.EFromDRToolStripMenuItem.Text = "E from DR (Sands)"
        '
        'CNTM_EST_EUR
        '
        Me.CNTM_EST_EUR.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NCEurSandsToolStripMenuItem, Me.OCR_EurSQRT, Me.Eur3XEloadToolStripMenuItem})
        Me.CNTM_EST_EUR.Name = "CNTM_EST_EUR"
        Me.CNTM_EST_EUR.Size = New System.Drawing.Size(334, 70)
        '
        'NCEurSandsToolStripMenuItem
        '
        Me.NCEurSandsToolStripMenuItem.Name = "NCEurSandsToolStripMenuItem"
        Me.NCEurSandsToolStripMenuItem.Size = New System.Drawing.Size(333, 22)
        Me.NCEurSandsToolStripMenuItem.Tag = "1.6"
        Me.NCEurSandsToolStripMenuItem.Text = "NC or Moderately OC Sands = 1.6 x Eload"
        '
        'OCR_EurSQRT
        '
        Me.OCR_EurSQRT.Name = "OCR_EurSQRT"
        Me.OCR_EurSQRT.Size = New System.Drawing.Size(333, 22)
        Me.OCR_EurSQRT.Text = "OC Granural Soils = Square root of (OCR) x Eload "
        '
        'Eur3XEloadToolStripMenuItem
        '
        Me.Eur3XEloadToolStripMenuItem.Name = "Eur3XEloadToolStripMenuItem"
        Me.Eur3XEloadToolStripMenuItem.Size = New System.Drawing.Size(333, 22)
        Me.Eur3XEloadToolStripMenuItem.Tag = "3"
        Me.Eur3XEloadToolStripMenuItem.Text = "Eur = 3 x Eload"
        '
        'CNTM_ATM
        '
        Me.CNTM_ATM.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AtmToolStripMenuItem})
        Me.CNTM_ATM.Name = "CNTM_ATM"
        Me.CNTM_ATM.Size = New System.Drawing.Size(107, 26)
        '
        'AtmToolStripMenuItem
        '
        Me.AtmToolStripMenuItem.Name = "AtmToolStripMenuItem"
        Me.AtmToolStripMenuItem.Size = New System.Drawing.Size(106, 22)
        Me.AtmToolStripMenuItem.Text = "1 Atm"
        '
        'CNTM_Eu
        '
        Me.CNTM_Eu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EuSuWithPIOCRToolStripMenuItem})
        Me.CNTM_Eu.Name = "CNTM_Eu"
        Me.CNTM_Eu.Size = New System.Drawing.Size(195, 26)
        '
        'EuSuWithPIOCRToolStripMenuItem
        '
        Me.EuSuWithPIOCRToolStripMenuItem.Name = "EuSuWithPIOCRToolStripMenuItem"
        Me.EuSuWithPIOCRToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.EuSuWithPIOCRToolStripMenuItem.Text = "Eu/Su with PI and OCR"
        '
        'CNTM_FR_Calc
        '
        Me.CNTM_FR_Calc.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FRFRcvToolStripMenuItem, Me.FRFRcvFRpeakFRcv15ToolStripMenuItem, Me.FRFRcvFRpeakFRcv13ToolStripMenuItem, Me.FR2528NsptlamdaXSigmav05ToolStripMenuItem})
        Me.CNTM_FR_Calc.Name = "CNTM_FR_Calc"
        Me.CNTM_FR_Calc.Size = New System.Drawing.Size(302, 92)
        '
        'FRFRcvToolStripMenuItem
        '
        Me.FRFRcvToolStripMenuItem.Name = "FRFRcvToolStripMenuItem"
        Me.FRFRcvToolStripMenuItem.Size = New System.Drawing.Size(301, 22)
        Me.FRFRcvToolStripMenuItem.Tag = "1.3"
        Me.FRFRcvToolStripMenuItem.Text = "FR' = FRcv - (FRpeak-FRcv)/1.3"
        '
        'FRFRcvFRpeakFRcv15ToolStripMenuItem
        '
        Me.FRFRcvFRpeakFRcv15ToolStripMenuItem.Name = "FRFRcvFRpeakFRcv15ToolStripMenuItem"
        Me.FRFRcvFRpeakFRcv15ToolStripMenuItem.Size = New System.Drawing.Size(301, 22)
        Me.FRFRcvFRpeakFRcv15ToolStripMenuItem.Tag = "1.5"
        Me.FRFRcvFRpeakFRcv15ToolStripMenuItem.Text = "FR' = FRcv - (FRpeak-FRcv)/1.5"
        '
        'FRFRcvFRpeakFRcv13ToolStripMenuItem
        '
        Me.FRFRcvFRpeakFRcv13ToolStripMenuItem.Name = "FRFRcvFRpeakFRcv13ToolStripMenuItem"
        Me.FRFRcvFRpeakFRcv13ToolStripMenuItem.Size = New System.Drawing.Size(301, 22)
        Me.FRFRcvFRpeakFRcv13ToolStripMenuItem.Tag = "1.7"
        Me.FRFRcvFRpeakFRcv13ToolStripMenuItem.Text = "FR' = FRcv - (FRpeak-FRcv)/1.7"
        '
        'FR2528NsptlamdaXSigmav05ToolStripMenuItem
        '
        Me.FR2528NsptlamdaXSigmav05ToolStripMenuItem.Name = "FR2528NsptlamdaXSigmav05ToolStripMenuItem"
        Me.FR2528NsptlamdaXSigmav05ToolStripMenuItem.Size = New System.Drawing.Size(301, 22)
        Me.FR2528NsptlamdaXSigmav05ToolStripMenuItem.Text = "FR' = 25 + 28 [N60 / (lamda x sigma'v)]^0.5"
        '
        'CNTM_Poisson
        '
        Me.CNTM_Poisson.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SandLooseV04ToolStripMenuItem, Me.SandMEDV035ToolStripMenuItem, Me.SandDenseV030ToolStripMenuItem, Me.SiltV0325ToolStripMenuItem})
        Me.CNTM_Poisson.Name = "CNTM_Poisson"
        Me.CNTM_Poisson.Size = New System.Drawing.Size(200, 92)
        '
        'SandLooseV04ToolStripMenuItem
        '
        Me.SandLooseV04ToolStripMenuItem.Name = "SandLooseV04ToolStripMenuItem"
        Me.SandLooseV04ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.SandLooseV04ToolStripMenuItem.Tag = "0.4"
        Me.SandLooseV04ToolStripMenuItem.Text = "Sand - Loose     v=0.40"
        '
        'SandMEDV035ToolStripMenuItem
        '
        Me.SandMEDV035ToolStripMenuItem.Name = "SandMEDV035ToolStripMenuItem"
        Me.SandMEDV035ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.SandMEDV035ToolStripMenuItem.Tag = "0.35"
        Me.SandMEDV035ToolStripMenuItem.Text = "Sand - Medium  v=0.35"
        '
        'SandDenseV030ToolStripMenuItem
        '
        Me.SandDenseV030ToolStripMenuItem.Name = "SandDenseV030ToolStripMenuItem"
        Me.SandDenseV030ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.SandDenseV030ToolStripMenuItem.Tag = "0.3"
        Me.SandDenseV030ToolStripMenuItem.Text = "Sand - Dense    v= 0.30"
        '
        'SiltV0325ToolStripMenuItem
        '
        Me.SiltV0325ToolStripMenuItem.Name = "SiltV0325ToolStripMenuItem"
        Me.SiltV0325ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.SiltV0325ToolStripMenuItem.Tag = "0.325"
        Me.SiltV0325ToolStripMenuItem.Text = "Silt -                    v=0.325"
        '
        'CNTM_PoissonClay
        '
        Me.CNTM_PoissonClay.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClaySoftV04ToolStripMenuItem, Me.ClayMediumV035ToolStripMenuItem, Me.ClayMediumV030ToolStripMenuItem, Me.ClayHardV025ToolStripMenuItem, Me.ClaystiffToolStripMenuItem, Me.ClaySaturatedV05ToolStripMenuItem})
        Me.CNTM_PoissonClay.Name = "CNTM_PoissonClay"
        Me.CNTM_PoissonClay.Size = New System.Drawing.Size(194, 136)
        '
        'ClaySoftV04ToolStripMenuItem
        '
        Me.ClaySoftV04ToolStripMenuItem.Name = "ClaySoftV04ToolStripMenuItem"
        Me.ClaySoftV04ToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ClaySoftV04ToolStripMenuItem.Tag = "0.4"
        Me.ClaySoftV04ToolStripMenuItem.Text = "Clay-Soft          v=0.40"
        '
        'ClayMediumV035ToolStripMenuItem
        '
        Me.ClayMediumV035ToolStripMenuItem.Name = "ClayMediumV035ToolStripMenuItem"
        Me.ClayMediumV035ToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ClayMediumV035ToolStripMenuItem.Tag = "0.35"
        Me.ClayMediumV035ToolStripMenuItem.Text = "Clay-Medium   v=0.35"
        '
        'ClayMediumV030ToolStripMenuItem
        '
        Me.ClayMediumV030ToolStripMenuItem.Name = "ClayMediumV030ToolStripMenuItem"
        Me.ClayMediumV030ToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ClayMediumV030ToolStripMenuItem.Tag = "0.3"
        Me.ClayMediumV030ToolStripMenuItem.Text = "Clay-Medium   v=0.30"
        '
        'ClayHardV025ToolStripMenuItem
        '
        Me.ClayHardV025ToolStripMenuItem.Name = "ClayHardV025ToolStripMenuItem"
        Me.ClayHardV025ToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ClayHardV025ToolStripMenuItem.Tag = "0.25"
        Me.ClayHardV025ToolStripMenuItem.Text = "Clay - Hard       v=0.25"
        '
        'ClaystiffToolStripMenuItem
        '
        Me.ClaystiffToolStripMenuItem.Name = "ClaystiffToolStripMenuItem"
        Me.ClaystiffToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ClaystiffToolStripMenuItem.Tag = "0.2"
        Me.ClaystiffToolStripMenuItem.Text = "Clay-stiff OC    v=0.20"
        '
        'ClaySaturatedV05ToolStripMenuItem
        '
        Me.ClaySaturatedV05ToolStripMenuItem.Name = "ClaySaturatedV05ToolStripMenuItem"
        Me.ClaySaturatedV05ToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ClaySaturatedV05ToolStripMenuItem.Tag = "0.5"
        Me.ClaySaturatedV05ToolStripMenuItem.Text = "Clay -Saturated   v=0.5"
        '
        'CNTM_EST_Kz
        '
        Me.CNTM_EST_Kz.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Gravel001CmsecToolStripMenuItem, Me.SanToolStripMenuItem, Me.FineSand0001CmsecToolStripMenuItem, Me.SiltKz105CmsecToolStripMenuItem, Me.SiltyClayKz107CmsecToolStripMenuItem, Me.ClayKz108CmsecToolStripMenuItem})
        Me.CNTM_EST_Kz.Name = "CNTM_EST_Kx"
        Me.CNTM_EST_Kz.Size = New System.Drawing.Size(229, 136)
        '
        'Gravel001CmsecToolStripMenuItem
        '
        Me.Gravel001CmsecToolStripMenuItem.Name = "Gravel001CmsecToolStripMenuItem"
        Me.Gravel001CmsecToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.Gravel001CmsecToolStripMenuItem.Tag = "0.1"
        Me.Gravel001CmsecToolStripMenuItem.Text = "Gravel  Kz= 0.1 cm/sec"
        '
        'SanToolStripMenuItem
        '
        Me.SanToolStripMenuItem.Name = "SanToolStripMenuItem"
        Me.SanToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.SanToolStripMenuItem.Tag = "0.01"
        Me.SanToolStripMenuItem.Text = "Clean Sand   Kz= 0.01 cm/sec"
        '
        'FineSand0001CmsecToolStripMenuItem
        '
        Me.FineSand0001CmsecToolStripMenuItem.Name = "FineSand0001CmsecToolStripMenuItem"
        Me.FineSand0001CmsecToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.FineSand0001CmsecToolStripMenuItem.Tag = "0.001"
        Me.FineSand0001CmsecToolStripMenuItem.Text = "Fine Sand  Kz = 0.001 cm/sec"
        '
        'SiltKz105CmsecToolStripMenuItem
        '
        Me.SiltKz105CmsecToolStripMenuItem.Name = "SiltKz105CmsecToolStripMenuItem"
        Me.SiltKz105CmsecToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.SiltKz105CmsecToolStripMenuItem.Tag = "0.00001"
        Me.SiltKz105CmsecToolStripMenuItem.Text = "Silt Kz= 10^-5 cm/sec"
        '
        'SiltyClayKz107CmsecToolStripMenuItem
        '
        Me.SiltyClayKz107CmsecToolStripMenuItem.Name = "SiltyClayKz107CmsecToolStripMenuItem"
        Me.SiltyClayKz107CmsecToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.SiltyClayKz107CmsecToolStripMenuItem.Tag = "0.0000001"
        Me.SiltyClayKz107CmsecToolStripMenuItem.Text = "Silty Clay Kz = 10^-7 cm/sec"
        '
        'ClayKz108CmsecToolStripMenuItem
        '
        Me.ClayKz108CmsecToolStripMenuItem.Name = "ClayKz108CmsecToolStripMenuItem"
        Me.ClayKz108CmsecToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.ClayKz108CmsecToolStripMenuItem.Tag = "0.00000001"
        Me.ClayKz108CmsecToolStripMenuItem.Text = "Clay Kz= 10^-8 cm/sec"
        '
        'CNTM_EST_Kx
        '
        Me.CNTM_EST_Kx.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KxKzToolStripMenuItem, Me.Kx3KzToolStripMenuItem})
        Me.CNTM_EST_Kx.Name = "CNTM_EST_Kx"
        Me.CNTM_EST_Kx.Size = New System.Drawing.Size(122, 48)
        '
        'KxKzToolStripMenuItem
        '
        Me.KxKzToolStripMenuItem.Name = "KxKzToolStripMenuItem"
        Me.KxKzToolStripMenuItem.Size = New System.Drawing.Size(121, 22)
        Me.KxKzToolStripMenuItem.Tag = "1"
        Me.KxKzToolStripMenuItem.Text = "Kx = Kz"
        '
        'Kx3KzToolStripMenuItem
        '
        Me.Kx3KzToolStripMenuItem.Name = "Kx3KzToolStripMenuItem"
        Me.Kx3KzToolStripMenuItem.Size = New System.Drawing.Size(121, 22)
        Me.Kx3KzToolStripMenuItem.Tag = "3"
        Me.Kx3KzToolStripMenuItem.Text = "Kx = 3 Kz"
        '
        'CNTM_Gsat
        '
        Me.CNTM_Gsat.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SandStandardOttawaX20GwToolStripMenuItem, Me.SandCleanUniformX20GwToolStripMenuItem, Me.SiltUniformIX20GwToolStripMenuItem, Me.SiltySandWellGradedX21GwToolStripMenuItem, Me.SandCleanFineToCoarseToolStripMenuItem, Me.SandMicaceousX20GwToolStripMenuItem, Me.SiltySandAndGravelX22GwToolStripMenuItem, Me.SiltySandyClayX22GwToolStripMenuItem, Me.ClayX205GwToolStripMenuItem, Me.OrganicSiltX20GwToolStripMenuItem, Me.OrganicClay19GwToolStripMenuItem, Me.PeatX15GwToolStripMenuItem})
        Me.CNTM_Gsat.Name = "CNTM_Gsat"
        Me.CNTM_Gsat.Size = New System.Drawing.Size(270, 268)
        '
        'SandStandardOttawaX20GwToolStripMenuItem
        '
        Me.SandStandardOttawaX20GwToolStripMenuItem.Name = "SandStandardOttawaX20GwToolStripMenuItem"
        Me.SandStandardOttawaX20GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.SandStandardOttawaX20GwToolStripMenuItem.Tag = "1.9"
        Me.SandStandardOttawaX20GwToolStripMenuItem.Text = "Sand - Standard Ottawa   x 1.90 gw"
        '
        'SandCleanUniformX20GwToolStripMenuItem
        '
        Me.SandCleanUniformX20GwToolStripMenuItem.Name = "SandCleanUniformX20GwToolStripMenuItem"
        Me.SandCleanUniformX20GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.SandCleanUniformX20GwToolStripMenuItem.Tag = "1.95"
        Me.SandCleanUniformX20GwToolStripMenuItem.Text = "Sand - Clean Uniform   x 1.95 gw"
        '
        'SiltUniformIX20GwToolStripMenuItem
        '
        Me.SiltUniformIX20GwToolStripMenuItem.Name = "SiltUniformIX20GwToolStripMenuItem"
        Me.SiltUniformIX20GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.SiltUniformIX20GwToolStripMenuItem.Tag = "2"
        Me.SiltUniformIX20GwToolStripMenuItem.Text = "Silt - Inorganic Uniform x 2.0 gw"
        '
        'SiltySandWellGradedX21GwToolStripMenuItem
        '
        Me.SiltySandWellGradedX21GwToolStripMenuItem.Name = "SiltySandWellGradedX21GwToolStripMenuItem"
        Me.SiltySandWellGradedX21GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.SiltySandWellGradedX21GwToolStripMenuItem.Tag = "2.05"
        Me.SiltySandWellGradedX21GwToolStripMenuItem.Text = "Silty Sand - Well graded x.2.05 gw"
        '
        'SandCleanFineToCoarseToolStripMenuItem
        '
        Me.SandCleanFineToCoarseToolStripMenuItem.Name = "SandCleanFineToCoarseToolStripMenuItem"
        Me.SandCleanFineToCoarseToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.SandCleanFineToCoarseToolStripMenuItem.Tag = "2.15"
        Me.SandCleanFineToCoarseToolStripMenuItem.Text = "Sand - Clean fine to coarse x 2.15 gw "
        '
        'SandMicaceousX20GwToolStripMenuItem
        '
        Me.SandMicaceousX20GwToolStripMenuItem.Name = "SandMicaceousX20GwToolStripMenuItem"
        Me.SandMicaceousX20GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.SandMicaceousX20GwToolStripMenuItem.Tag = "2.0"
        Me.SandMicaceousX20GwToolStripMenuItem.Text = "Sand - Micaceous   x 2.0 gw"
        '
        'SiltySandAndGravelX22GwToolStripMenuItem
        '
        Me.SiltySandAndGravelX22GwToolStripMenuItem.Name = "SiltySandAndGravelX22GwToolStripMenuItem"
        Me.SiltySandAndGravelX22GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.SiltySandAndGravelX22GwToolStripMenuItem.Tag = "2.15"
        Me.SiltySandAndGravelX22GwToolStripMenuItem.Text = "Silty Sand and Gravel x 2.15 gw"
        '
        'SiltySandyClayX22GwToolStripMenuItem
        '
        Me.SiltySandyClayX22GwToolStripMenuItem.Name = "SiltySandyClayX22GwToolStripMenuItem"
        Me.SiltySandyClayX22GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.SiltySandyClayX22GwToolStripMenuItem.Tag = "2.15"
        Me.SiltySandyClayX22GwToolStripMenuItem.Text = "Silty - Sandy Clay  x 2.15 gw"
        '
        'ClayX205GwToolStripMenuItem
        '
        Me.ClayX205GwToolStripMenuItem.Name = "ClayX205GwToolStripMenuItem"
        Me.ClayX205GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.ClayX205GwToolStripMenuItem.Tag = "2.0"
        Me.ClayX205GwToolStripMenuItem.Text = "Clay -                     x 2.0 gw"
        '
        'OrganicSiltX20GwToolStripMenuItem
        '
        Me.OrganicSiltX20GwToolStripMenuItem.Name = "OrganicSiltX20GwToolStripMenuItem"
        Me.OrganicSiltX20GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.OrganicSiltX20GwToolStripMenuItem.Tag = "1.95"
        Me.OrganicSiltX20GwToolStripMenuItem.Text = "Organic silt           x 1.95 gw"
        '
        'OrganicClay19GwToolStripMenuItem
        '
        Me.OrganicClay19GwToolStripMenuItem.Name = "OrganicClay19GwToolStripMenuItem"
        Me.OrganicClay19GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.OrganicClay19GwToolStripMenuItem.Tag = "1.9"
        Me.OrganicClay19GwToolStripMenuItem.Text = "Organic Clay            x  1.9 gw"
        '
        'PeatX15GwToolStripMenuItem
        '
        Me.PeatX15GwToolStripMenuItem.Name = "PeatX15GwToolStripMenuItem"
        Me.PeatX15GwToolStripMenuItem.Size = New System.Drawing.Size(269, 22)
        Me.PeatX15GwToolStripMenuItem.Tag = "1.5"
        Me.PeatX15GwToolStripMenuItem.Text = "Peat                         x 1.5 gw"
        '
        'CNTM_Cohesion
        '
        Me.CNTM_Cohesion.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MNU_SetC_0})
        Me.CNTM_Cohesion.Name = "CNTM_Cohesion"
        Me.CNTM_Cohesion.Size = New System.Drawing.Size(270, 26)
        '
        'MNU_SetC_0
        '
        Me.MNU_SetC_0.Name = "MNU_SetC_0"
        Me.MNU_SetC_0.Size = New System.Drawing.Size(269, 22)
        Me.MNU_SetC_0.Tag = "0"
        Me.MNU_SetC_0.Text = "Set effective cohesion to zero (sands)"
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "6d1b89d3-15f7-4be1-a77a-932f220b96ea"
        Me.BTNCancel.Location = New System.Drawing.Point(902, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 33)
        Me.BTNCancel.TabIndex = 68
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "63925767-ffcf-4ddc-b595-cf3710604a2d"
        Me.BTNOk.Location = New System.Drawing.Point(793, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 33)
        Me.BTNOk.TabIndex = 67
        Me.BTNOk.Text = "OK"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TAB_Lateral)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 191)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(401, 536)
        Me.TabControl1.TabIndex = 69
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.Panel4)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(393, 510)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "A. General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.GroupBox10)
        Me.Panel4.Controls.Add(Me.GroupBox14)
        Me.Panel4.Controls.Add(Me.GroupBox2)
        Me.Panel4.Controls.Add(Me.GRBSoilData)
        Me.Panel4.Controls.Add(Me.GroupBox9)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(393, 510)
        Me.Panel4.TabIndex = 6
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Button2N)
        Me.GroupBox10.Controls.Add(Me.Label35)
        Me.GroupBox10.Controls.Add(Me.Button1N)
        Me.GroupBox10.Controls.Add(Me.LAB_K2)
        Me.GroupBox10.Controls.Add(Me.LAB_K1)
        Me.GroupBox10.Controls.Add(Me.TXT_Ky)
        Me.GroupBox10.Controls.Add(Me.Label34)
        Me.GroupBox10.Controls.Add(Me.TXT_kx)
        Me.GroupBox10.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox10.Location = New System.Drawing.Point(0, 455)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(393, 44)
        Me.GroupBox10.TabIndex = 74
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "6. Permeability"
        Me.GroupBox10.Visible = False
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.Button9N)
        Me.GroupBox14.Controls.Add(Me.TXT_REC)
        Me.GroupBox14.Controls.Add(Me.Label16411)
        Me.GroupBox14.Controls.Add(Me.PAN_ROCK2)
        Me.GroupBox14.Controls.Add(Me.Label73)
        Me.GroupBox14.Controls.Add(Me.Label74)
        Me.GroupBox14.Controls.Add(Me.LAB_Bond)
        Me.GroupBox14.Controls.Add(Me.TXT_Bond)
        Me.GroupBox14.Controls.Add(Me.Label16412)
        Me.GroupBox14.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox14.Location = New System.Drawing.Point(0, 235)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(393, 220)
        Me.GroupBox14.TabIndex = 74
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "6. Ultimate bond (grouted piles when bond option is selected)"
        '
        'Button9N
        '
        Me.Button9N.Id = "a93025eb-d8a8-46a4-adc5-612355995b27"
        Me.Button9N.Location = New System.Drawing.Point(245, 23)
        Me.Button9N.Name = "Button9N"
        Me.Button9N.Size = New System.Drawing.Size(20, 20)
        Me.Button9N.TabIndex = 55
        Me.Button9N.Text = ">"
        '
        'TXT_REC
        '
        Me.TXT_REC.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_REC.Location = New System.Drawing.Point(41, 23)
        Me.TXT_REC.Name = "TXT_REC"
        Me.TXT_REC.Size = New System.Drawing.Size(52, 20)
        Me.TXT_REC.TabIndex = 57
        Me.TXT_REC.Text = ".01"
        '
        'Label16411
        '
        Me.Label16411.Location = New System.Drawing.Point(8, 24)
        Me.Label16411.Name = "Label16411"
        Me.Label16411.Size = New System.Drawing.Size(32, 16)
        Me.Label16411.TabIndex = 58
        Me.Label16411.Text = "REC"
        Me.Label16411.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PAN_ROCK2
        '
        Me.PAN_ROCK2.Controls.Add(Me.Label154S)
        Me.PAN_ROCK2.Controls.Add(Me.TXT_RockQt)
        Me.PAN_ROCK2.Controls.Add(Me.Label153S)
        Me.PAN_ROCK2.Controls.Add(Me.LAB_S62)
        Me.PAN_ROCK2.Controls.Add(Me.Label1652e)
        Me.PAN_ROCK2.Controls.Add(Me.TXT_MC)
        Me.PAN_ROCK2.Controls.Add(Me.CBX_ExactRockType)
        Me.PAN_ROCK2.Controls.Add(Me.Label163)
        Me.PAN_ROCK2.Controls.Add(Me.LAB_DX11)
        Me.PAN_ROCK2.Controls.Add(Me.TXT_Joint_Tv)
        Me.PAN_ROCK2.Controls.Add(Me.Label161)
        Me.PAN_ROCK2.Controls.Add(Me.LAB_DX10)
        Me.PAN_ROCK2.Controls.Add(Me.TXT_Joint_Sv)
        Me.PAN_ROCK2.Controls.Add(Me.Label159)
        Me.PAN_ROCK2.Controls.Add(Me.Label158)
        Me.PAN_ROCK2.Controls.Add(Me.CBX_RockQuality)
        Me.PAN_ROCK2.Controls.Add(Me.Label157)
        Me.PAN_ROCK2.Controls.Add(Me.CBX_RockType)
        Me.PAN_ROCK2.Controls.Add(Me.CHK_JointsOpen)
        Me.PAN_ROCK2.Controls.Add(Me.TXT_RockQu)
        Me.PAN_ROCK2.Controls.Add(Me.Label135)
        Me.PAN_ROCK2.Controls.Add(Me.Label136)
        Me.PAN_ROCK2.Controls.Add(Me.TXT_RQD)
        Me.PAN_ROCK2.Controls.Add(Me.LAB_S61)
        Me.PAN_ROCK2.Controls.Add(Me.Label134)
        Me.PAN_ROCK2.Controls.Add(Me.Label164)
        Me.PAN_ROCK2.Location = New System.Drawing.Point(3, 46)
        Me.PAN_ROCK2.Name = "PAN_ROCK2"
        Me.PAN_ROCK2.Size = New System.Drawing.Size(390, 167)
        Me.PAN_ROCK2.TabIndex = 56
        Me.PAN_ROCK2.Visible = False
        '
        'Label154S
        '
        Me.Label154S.Location = New System.Drawing.Point(95, 140)
        Me.Label154S.Name = "Label154S"
        Me.Label154S.Size = New System.Drawing.Size(152, 18)
        Me.Label154S.TabIndex = 94
        Me.Label154S.Text = "Tensile splitting strrength q"
        Me.Label154S.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_RockQt
        '
        Me.TXT_RockQt.BackColor = System.Drawing.Color.White
        Me.TXT_RockQt.Location = New System.Drawing.Point(259, 142)
        Me.TXT_RockQt.Name = "TXT_RockQt"
        Me.TXT_RockQt.Size = New System.Drawing.Size(56, 20)
        Me.TXT_RockQt.TabIndex = 92
        Me.TXT_RockQt.Text = ".01"
        '
        'Label153S
        '
        Me.Label153S.Location = New System.Drawing.Point(237, 146)
        Me.Label153S.Name = "Label153S"
        Me.Label153S.Size = New System.Drawing.Size(24, 16)
        Me.Label153S.TabIndex = 95
        Me.Label153S.Text = "t"
        Me.Label153S.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_S62
        '
        Me.LAB_S62.Location = New System.Drawing.Point(318, 144)
        Me.LAB_S62.Name = "LAB_S62"
        Me.LAB_S62.Size = New System.Drawing.Size(40, 16)
        Me.LAB_S62.TabIndex = 93
        Me.LAB_S62.Text = "psi"
        '
        'Label1652e
        '
        Me.Label1652e.Location = New System.Drawing.Point(329, 3)
        Me.Label1652e.Name = "Label1652e"
        Me.Label1652e.Size = New System.Drawing.Size(32, 18)
        Me.Label1652e.TabIndex = 91
        Me.Label1652e.Text = "%"
        '
        'TXT_MC
        '
        Me.TXT_MC.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_MC.Location = New System.Drawing.Point(277, 2)
        Me.TXT_MC.Name = "TXT_MC"
        Me.TXT_MC.Size = New System.Drawing.Size(49, 20)
        Me.TXT_MC.TabIndex = 89
        Me.TXT_MC.Text = ".01"
        '
        'CBX_ExactRockType
        '
        Me.CBX_ExactRockType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ExactRockType.FormattingEnabled = True
        Me.CBX_ExactRockType.Items.AddRange(New Object() {"Not defined", "Limestone", "Marble", "Mudstone", "Siltstone ", "Shale", "Slate", "Sandstone", "Quartzite", "Andesite", "Dolerite", "Diabase", "Rhyolite", "Amphibole", "Gabbro", "Gneiss", "Granite", "Rorite", "Quarz diorite", "Woodbine shale", "Conglomerate", "Breccia", "Dolomite", "Chalk", "Schist", "Phyllite", "Migmatite", "Basalt", "Dacite", "Tuff", "Obsidian", "Pumice", "Peridotite", "Syenite", "Diorite", "Amphibolite", "Gypsum"})
        Me.CBX_ExactRockType.Location = New System.Drawing.Point(129, 67)
        Me.CBX_ExactRockType.Name = "CBX_ExactRockType"
        Me.CBX_ExactRockType.Size = New System.Drawing.Size(212, 21)
        Me.CBX_ExactRockType.TabIndex = 87
        '
        'Label163
        '
        Me.Label163.Location = New System.Drawing.Point(20, 67)
        Me.Label163.Name = "Label163"
        Me.Label163.Size = New System.Drawing.Size(108, 16)
        Me.Label163.TabIndex = 86
        Me.Label163.Text = "Exact rock type"
        Me.Label163.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX11
        '
        Me.LAB_DX11.Location = New System.Drawing.Point(309, 122)
        Me.LAB_DX11.Name = "LAB_DX11"
        Me.LAB_DX11.Size = New System.Drawing.Size(40, 16)
        Me.LAB_DX11.TabIndex = 85
        Me.LAB_DX11.Text = "psi"
        '
        'Label161
        '
        Me.Label161.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label161.Location = New System.Drawing.Point(169, 118)
        Me.Label161.Name = "Label161"
        Me.Label161.Size = New System.Drawing.Size(89, 20)
        Me.Label161.TabIndex = 83
        Me.Label161.Text = "Joint width"
        Me.Label161.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX10
        '
        Me.LAB_DX10.Location = New System.Drawing.Point(168, 122)
        Me.LAB_DX10.Name = "LAB_DX10"
        Me.LAB_DX10.Size = New System.Drawing.Size(40, 16)
        Me.LAB_DX10.TabIndex = 82
        Me.LAB_DX10.Text = "psi"
        '
        'Label159
        '
        Me.Label159.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label159.Location = New System.Drawing.Point(9, 118)
        Me.Label159.Name = "Label159"
        Me.Label159.Size = New System.Drawing.Size(79, 20)
        Me.Label159.TabIndex = 80
        Me.Label159.Text = "Joint spacing"
        Me.Label159.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label158
        '
        Me.Label158.Location = New System.Drawing.Point(18, 94)
        Me.Label158.Name = "Label158"
        Me.Label158.Size = New System.Drawing.Size(108, 16)
        Me.Label158.TabIndex = 79
        Me.Label158.Text = "Rock quality"
        Me.Label158.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_RockQuality
        '
        Me.CBX_RockQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RockQuality.FormattingEnabled = True
        Me.CBX_RockQuality.Items.AddRange(New Object() {"Excellent", "Very Good", "Good", "Fair", "Poor", "Very Poor"})
        Me.CBX_RockQuality.Location = New System.Drawing.Point(129, 92)
        Me.CBX_RockQuality.Name = "CBX_RockQuality"
        Me.CBX_RockQuality.Size = New System.Drawing.Size(212, 21)
        Me.CBX_RockQuality.TabIndex = 78
        '
        'Label157
        '
        Me.Label157.Location = New System.Drawing.Point(18, 46)
        Me.Label157.Name = "Label157"
        Me.Label157.Size = New System.Drawing.Size(108, 16)
        Me.Label157.TabIndex = 77
        Me.Label157.Text = "Rock Category"
        Me.Label157.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_RockType
        '
        Me.CBX_RockType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RockType.FormattingEnabled = True
        Me.CBX_RockType.Items.AddRange(New Object() {"A: Carbonate rocks with well developed crystal cleavage (e.g. dolosone, limestone, marble)", "B: Lithified argillaeous rocks (mudstone, siltstone, shale, slate)", "C: Arenaceous rocks (sandstone, quartzite)", "D: Fine grained igneous rocks (andesite, dolerite, diabase, rhyolite)", "E: Coarse grained igneous rocks and metamorphic (amphibole, gabbro, gneiss, granite, norite, quarz-diorite)"})
        Me.CBX_RockType.Location = New System.Drawing.Point(129, 44)
        Me.CBX_RockType.Name = "CBX_RockType"
        Me.CBX_RockType.Size = New System.Drawing.Size(212, 21)
        Me.CBX_RockType.TabIndex = 76
        '
        'CHK_JointsOpen
        '
        Me.CHK_JointsOpen.AutoSize = True
        Me.CHK_JointsOpen.Location = New System.Drawing.Point(54, 27)
        Me.CHK_JointsOpen.Name = "CHK_JointsOpen"
        Me.CHK_JointsOpen.Size = New System.Drawing.Size(203, 17)
        Me.CHK_JointsOpen.TabIndex = 75
        Me.CHK_JointsOpen.Text = "Rock joints are open filled with gouge"
        Me.CHK_JointsOpen.UseVisualStyleBackColor = True
        '
        'TXT_RockQu
        '
        Me.TXT_RockQu.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_RockQu.Location = New System.Drawing.Point(144, 3)
        Me.TXT_RockQu.Name = "TXT_RockQu"
        Me.TXT_RockQu.Size = New System.Drawing.Size(56, 20)
        Me.TXT_RockQu.TabIndex = 6
        Me.TXT_RockQu.Text = ".01"
        '
        'Label135
        '
        Me.Label135.Location = New System.Drawing.Point(122, 7)
        Me.Label135.Name = "Label135"
        Me.Label135.Size = New System.Drawing.Size(24, 16)
        Me.Label135.TabIndex = 10
        Me.Label135.Text = "u"
        '
        'Label136
        '
        Me.Label136.Location = New System.Drawing.Point(109, 1)
        Me.Label136.Name = "Label136"
        Me.Label136.Size = New System.Drawing.Size(24, 18)
        Me.Label136.TabIndex = 9
        Me.Label136.Text = "q"
        '
        'TXT_RQD
        '
        Me.TXT_RQD.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_RQD.Location = New System.Drawing.Point(38, 4)
        Me.TXT_RQD.Name = "TXT_RQD"
        Me.TXT_RQD.Size = New System.Drawing.Size(53, 20)
        Me.TXT_RQD.TabIndex = 11
        Me.TXT_RQD.Text = ".01"
        '
        'LAB_S61
        '
        Me.LAB_S61.Location = New System.Drawing.Point(203, 5)
        Me.LAB_S61.Name = "LAB_S61"
        Me.LAB_S61.Size = New System.Drawing.Size(40, 16)
        Me.LAB_S61.TabIndex = 7
        Me.LAB_S61.Text = "psi"
        '
        'Label134
        '
        Me.Label134.Location = New System.Drawing.Point(4, 6)
        Me.Label134.Name = "Label134"
        Me.Label134.Size = New System.Drawing.Size(33, 16)
        Me.Label134.TabIndex = 12
        Me.Label134.Text = "RQD"
        Me.Label134.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label164
        '
        Me.Label164.Location = New System.Drawing.Point(230, 3)
        Me.Label164.Name = "Label164"
        Me.Label164.Size = New System.Drawing.Size(46, 16)
        Me.Label164.TabIndex = 90
        Me.Label164.Text = "MC"
        Me.Label164.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16412
        '
        Me.Label16412.Location = New System.Drawing.Point(94, 25)
        Me.Label16412.Name = "Label16412"
        Me.Label16412.Size = New System.Drawing.Size(44, 18)
        Me.Label16412.TabIndex = 59
        Me.Label16412.Text = "%"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BTN_EST_nOCR)
        Me.GroupBox2.Controls.Add(Me.BTN_Est_KoNC)
        Me.GroupBox2.Controls.Add(Me.Label55)
        Me.GroupBox2.Controls.Add(Me.Label52)
        Me.GroupBox2.Controls.Add(Me.Label53)
        Me.GroupBox2.Controls.Add(Me.TXT_KoNC)
        Me.GroupBox2.Controls.Add(Me.TXT_nOCR)
    End Sub

End Class
