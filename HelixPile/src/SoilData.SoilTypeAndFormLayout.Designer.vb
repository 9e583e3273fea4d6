Partial Class SoilData
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart6()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SoilData))
        '
        'TOG_ShowTestData
        '
        Me.TOG_ShowTestData.Text = "Show test data (SPT, CPT, Etc)"
        Me.TOG_ShowTestData.WordWrap = True
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(4, 36)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(95, 16)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "Description"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.CHK_Undrained)
        Me.GroupBox8.Controls.Add(Me.CHK_IsDrained)
        Me.GroupBox8.Location = New System.Drawing.Point(4, 153)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(366, 34)
        Me.GroupBox8.TabIndex = 1
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "3. Default drained-undrained behavior for clays (See Theory Manual)"
        '
        'CHK_Undrained
        '
        Me.CHK_Undrained.Id = "79005346-0186-4b9e-8625-081993951703"
        Me.CHK_Undrained.Location = New System.Drawing.Point(7, 13)
        Me.CHK_Undrained.Name = "CHK_Undrained"
        Me.CHK_Undrained.RadioGroupName = "UNDRAINED"
        Me.CHK_Undrained.Size = New System.Drawing.Size(156, 18)
        Me.CHK_Undrained.TabIndex = 30
        Me.CHK_Undrained.Text = "Undrained"
        '
        'CHK_IsDrained
        '
        Me.CHK_IsDrained.Id = "d9ad902c-ca33-4abe-b0cd-60a5218a9924"
        Me.CHK_IsDrained.Location = New System.Drawing.Point(163, 14)
        Me.CHK_IsDrained.Name = "CHK_IsDrained"
        Me.CHK_IsDrained.RadioGroupName = "UNDRAINED"
        Me.CHK_IsDrained.Size = New System.Drawing.Size(172, 15)
        Me.CHK_IsDrained.TabIndex = 29
        Me.CHK_IsDrained.Text = "Drained"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.CBX_CHARACTER)
        Me.GroupBox7.Controls.Add(Me.CBX_SoilType)
        Me.GroupBox7.Location = New System.Drawing.Point(2, 54)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(263, 68)
        Me.GroupBox7.TabIndex = 0
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "2. Soil Type - Behaviour"
        '
        'CBX_CHARACTER
        '
        Me.CBX_CHARACTER.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_CHARACTER.FormattingEnabled = True
        Me.CBX_CHARACTER.Items.AddRange(New Object() {"Clean fine sands, and slightly silty sands", "Medium sands", "Coarse sands and sands with little gravel"})
        Me.CBX_CHARACTER.Location = New System.Drawing.Point(50, 44)
        Me.CBX_CHARACTER.Name = "CBX_CHARACTER"
        Me.CBX_CHARACTER.Size = New System.Drawing.Size(213, 21)
        Me.CBX_CHARACTER.TabIndex = 2
        Me.CBX_CHARACTER.Visible = False
        '
        'CBX_SoilType
        '
        Me.CBX_SoilType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SoilType.FormattingEnabled = True
        Me.CBX_SoilType.Items.AddRange(New Object() {"Sand", "Clays (drained and undrained)", "Silt", "Gravel", "Intermediate geo-material", "Rock"})
        Me.CBX_SoilType.Location = New System.Drawing.Point(30, 19)
        Me.CBX_SoilType.Name = "CBX_SoilType"
        Me.CBX_SoilType.Size = New System.Drawing.Size(234, 21)
        Me.CBX_SoilType.TabIndex = 1
        '
        'CNTM_PlFromSPT
        '
        Me.CNTM_PlFromSPT.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PL_NSPT1, Me.PL_NSPT2, Me.PL_NSPT3})
        Me.CNTM_PlFromSPT.Name = "CNTM_PlFromSPT"
        Me.CNTM_PlFromSPT.Size = New System.Drawing.Size(394, 70)
        Me.CNTM_PlFromSPT.Tag = "3"
        Me.CNTM_PlFromSPT.Text = "Estimate Pl Chalks-Marls (decomposed) from Nspt"
        '
        'PL_NSPT1
        '
        Me.PL_NSPT1.Name = "PL_NSPT1"
        Me.PL_NSPT1.Size = New System.Drawing.Size(393, 22)
        Me.PL_NSPT1.Tag = "1"
        Me.PL_NSPT1.Text = "Estimate Pl Sands-Gravels from Nspt/20 (MPa)"
        '
        'PL_NSPT2
        '
        Me.PL_NSPT2.Name = "PL_NSPT2"
        Me.PL_NSPT2.Size = New System.Drawing.Size(393, 22)
        Me.PL_NSPT2.Tag = "2"
        Me.PL_NSPT2.Text = "Estimate Pl Silts-Clays from Nspt/15 (MPa)"
        '
        'PL_NSPT3
        '
        Me.PL_NSPT3.Name = "PL_NSPT3"
        Me.PL_NSPT3.Size = New System.Drawing.Size(393, 22)
        Me.PL_NSPT3.Tag = "3"
        Me.PL_NSPT3.Text = "Estimate Pl Chalks-Marls (decomposed) from Nspt/20 (MPa)"
        '
        'PanelOk
        '
        Me.PanelOk.Controls.Add(Me.BTNOk)
        Me.PanelOk.Controls.Add(Me.GroupBox6)
        Me.PanelOk.Controls.Add(Me.Panel7)
        Me.PanelOk.Controls.Add(Me.BTNCancel)
        Me.PanelOk.Controls.Add(Me.BTN_DataBase)
        Me.PanelOk.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelOk.Location = New System.Drawing.Point(0, 727)
        Me.PanelOk.Name = "PanelOk"
        Me.PanelOk.Size = New System.Drawing.Size(977, 33)
        Me.PanelOk.TabIndex = 72
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel7.Location = New System.Drawing.Point(868, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(34, 33)
        Me.Panel7.TabIndex = 69
        '
        'CNTM_Kreese
        '
        Me.CNTM_Kreese.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SubmergedSandloose20PciToolStripMenuItem, Me.SubmergedSandmedium60PciToolStripMenuItem, Me.SubmergedSanddense125PciToolStripMenuItem, Me.SandAboveWaterloose25PciToolStripMenuItem, Me.SandAboveWatermedium90PciToolStripMenuItem, Me.SandAboveWaterdense225PciToolStripMenuItem})
        Me.CNTM_Kreese.Name = "CNTM_Kreese"
        Me.CNTM_Kreese.Size = New System.Drawing.Size(258, 136)
        '
        'SubmergedSandloose20PciToolStripMenuItem
        '
        Me.SubmergedSandloose20PciToolStripMenuItem.Name = "SubmergedSandloose20PciToolStripMenuItem"
        Me.SubmergedSandloose20PciToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.SubmergedSandloose20PciToolStripMenuItem.Tag = "20"
        Me.SubmergedSandloose20PciToolStripMenuItem.Text = "Submerged sand (loose) 20 pci"
        '
        'SubmergedSandmedium60PciToolStripMenuItem
        '
        Me.SubmergedSandmedium60PciToolStripMenuItem.Name = "SubmergedSandmedium60PciToolStripMenuItem"
        Me.SubmergedSandmedium60PciToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.SubmergedSandmedium60PciToolStripMenuItem.Tag = "60"
        Me.SubmergedSandmedium60PciToolStripMenuItem.Text = "Submerged sand (medium) 60 pci"
        '
        'SubmergedSanddense125PciToolStripMenuItem
        '
        Me.SubmergedSanddense125PciToolStripMenuItem.Name = "SubmergedSanddense125PciToolStripMenuItem"
        Me.SubmergedSanddense125PciToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.SubmergedSanddense125PciToolStripMenuItem.Tag = "125"
        Me.SubmergedSanddense125PciToolStripMenuItem.Text = "Submerged sand (dense) 125 pci"
        '
        'SandAboveWaterloose25PciToolStripMenuItem
        '
        Me.SandAboveWaterloose25PciToolStripMenuItem.Name = "SandAboveWaterloose25PciToolStripMenuItem"
        Me.SandAboveWaterloose25PciToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.SandAboveWaterloose25PciToolStripMenuItem.Tag = "25"
        Me.SandAboveWaterloose25PciToolStripMenuItem.Text = "Sand above water (loose) 25 pci"
        '
        'SandAboveWatermedium90PciToolStripMenuItem
        '
        Me.SandAboveWatermedium90PciToolStripMenuItem.Name = "SandAboveWatermedium90PciToolStripMenuItem"
        Me.SandAboveWatermedium90PciToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.SandAboveWatermedium90PciToolStripMenuItem.Tag = "90"
        Me.SandAboveWatermedium90PciToolStripMenuItem.Text = "Sand above water (medium) 90 pci"
        '
        'SandAboveWaterdense225PciToolStripMenuItem
        '
        Me.SandAboveWaterdense225PciToolStripMenuItem.Name = "SandAboveWaterdense225PciToolStripMenuItem"
        Me.SandAboveWaterdense225PciToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.SandAboveWaterdense225PciToolStripMenuItem.Tag = "225"
        Me.SandAboveWaterdense225PciToolStripMenuItem.Text = "Sand above water (dense) 225 pci"
        '
        'CNTM_e50_Clays
        '
        Me.CNTM_e50_Clays.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SoftClays002ToolStripMenuItem, Me.MediumClaysToolStripMenuItem, Me.StiffClays50100KPa1ToolStripMenuItem, Me.StiffClays100200KPa21To42Ksf0005ToolStripMenuItem, Me.StiffClays300400KPa63To84Ksf0004ToolStripMenuItem})
        Me.CNTM_e50_Clays.Name = "CNTM_e50_Clays"
        Me.CNTM_e50_Clays.Size = New System.Drawing.Size(307, 114)
        '
        'SoftClays002ToolStripMenuItem
        '
        Me.SoftClays002ToolStripMenuItem.Name = "SoftClays002ToolStripMenuItem"
        Me.SoftClays002ToolStripMenuItem.Size = New System.Drawing.Size(306, 22)
        Me.SoftClays002ToolStripMenuItem.Tag = "0.02"
        Me.SoftClays002ToolStripMenuItem.Text = "Soft clays:                                                   0.02"
        '
        'MediumClaysToolStripMenuItem
        '
        Me.MediumClaysToolStripMenuItem.Name = "MediumClaysToolStripMenuItem"
        Me.MediumClaysToolStripMenuItem.Size = New System.Drawing.Size(306, 22)
        Me.MediumClaysToolStripMenuItem.Tag = "0.01"
        Me.MediumClaysToolStripMenuItem.Text = "Medium clays:                                           0.01"
        '
        'StiffClays50100KPa1ToolStripMenuItem
        '
        Me.StiffClays50100KPa1ToolStripMenuItem.Name = "StiffClays50100KPa1ToolStripMenuItem"
        Me.StiffClays50100KPa1ToolStripMenuItem.Size = New System.Drawing.Size(306, 22)
        Me.StiffClays50100KPa1ToolStripMenuItem.Tag = "0.007"
        Me.StiffClays50100KPa1ToolStripMenuItem.Text = "Stiff clays 50 - 100 kPa, 1 to 2.1 ksf:        0.007"
        '
        'StiffClays100200KPa21To42Ksf0005ToolStripMenuItem
        '
        Me.StiffClays100200KPa21To42Ksf0005ToolStripMenuItem.Name = "StiffClays100200KPa21To42Ksf0005ToolStripMenuItem"
        Me.StiffClays100200KPa21To42Ksf0005ToolStripMenuItem.Size = New System.Drawing.Size(306, 22)
        Me.StiffClays100200KPa21To42Ksf0005ToolStripMenuItem.Tag = "0.005"
        Me.StiffClays100200KPa21To42Ksf0005ToolStripMenuItem.Text = "Stiff clays 100 - 200 kPa, 2.1 to 4.2 ksf:   0.005"
        '
        'StiffClays300400KPa63To84Ksf0004ToolStripMenuItem
        '
        Me.StiffClays300400KPa63To84Ksf0004ToolStripMenuItem.Name = "StiffClays300400KPa63To84Ksf0004ToolStripMenuItem"
        Me.StiffClays300400KPa63To84Ksf0004ToolStripMenuItem.Size = New System.Drawing.Size(306, 22)
        Me.StiffClays300400KPa63To84Ksf0004ToolStripMenuItem.Tag = "0.004"
        Me.StiffClays300400KPa63To84Ksf0004ToolStripMenuItem.Text = "Stiff clays 300 - 400 kPa, 6.3 to 8.4 ksf:   0.004"
        '
        'CNTM_EST_nOCR
        '
        Me.CNTM_EST_nOCR.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SinfrForUncementedSandsSiltsToolStripMenuItem})
        Me.CNTM_EST_nOCR.Name = "CNTM_EST_nOCR"
        Me.CNTM_EST_nOCR.Size = New System.Drawing.Size(388, 26)
        '
        'SinfrForUncementedSandsSiltsToolStripMenuItem
        '
        Me.SinfrForUncementedSandsSiltsToolStripMenuItem.Name = "SinfrForUncementedSandsSiltsToolStripMenuItem"
        Me.SinfrForUncementedSandsSiltsToolStripMenuItem.Size = New System.Drawing.Size(387, 22)
        Me.SinfrForUncementedSandsSiltsToolStripMenuItem.Text = "1-sin(fr) for uncemented sands silts (Mayne-Kullhawy 1982)"
        '
        'PANEL_MAIN
        '
        Me.PANEL_MAIN.Controls.Add(Me.TabControl1)
        Me.PANEL_MAIN.Controls.Add(Me.GroupBox3)
        Me.PANEL_MAIN.Dock = System.Windows.Forms.DockStyle.Left
        Me.PANEL_MAIN.Location = New System.Drawing.Point(117, 0)
        Me.PANEL_MAIN.Name = "PANEL_MAIN"
        Me.PANEL_MAIN.Size = New System.Drawing.Size(401, 727)
        Me.PANEL_MAIN.TabIndex = 75
        '
        'SoilData
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(977, 760)
        Me.Controls.Add(Me.TabControl2)
        Me.Controls.Add(Me.PANEL_MAIN)
        Me.Controls.Add(Me.EfgGroupBox1)
        Me.Controls.Add(Me.PanelOk)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SoilData"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.Text = "Soil Types"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.CNTM_EST_EXP.ResumeLayout(False)
        Me.CNTM_EST_AlphaV.ResumeLayout(False)
        Me.CNTM_EST_AlphaH.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.GRB_Classification.ResumeLayout(False)
        Me.TBC_Classification.ResumeLayout(False)
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage11.ResumeLayout(False)
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.EfgGroupBox5.ResumeLayout(False)
        Me.EfgGroupBox5.PerformLayout()
        Me.EfgGroupBox4.ResumeLayout(False)
        Me.EfgGroupBox4.PerformLayout()
        Me.EfgGroupBox3.ResumeLayout(False)
        Me.EfgGroupBox3.PerformLayout()
        Me.EfgGroupBox2.ResumeLayout(False)
        Me.EfgGroupBox2.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        CType(Me.TRC_Nspt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TRC_Fr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TRC_Su, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TRC_Gt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TRC_C, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage7.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.CNTM_FRcv_Estimate.ResumeLayout(False)
        Me.CNTM_FRpeak_Estimate.ResumeLayout(False)
        Me.CNTM_Su_Est.ResumeLayout(False)
        Me.CNTM_FrCV_Clay.ResumeLayout(False)
        Me.CNTM_FRpeak_EstClay.ResumeLayout(False)
        Me.CNTM_DR_Estimate.ResumeLayout(False)
        Me.CNTM_Est_Ko.ResumeLayout(False)
        Me.CNTM_EstKp.ResumeLayout(False)
        Me.CNTM_EstKa.ResumeLayout(False)
        Me.CNTM_n60.ResumeLayout(False)
        Me.CNTM_Bond.ResumeLayout(False)
        Me.CNTM_EST_Evc.ResumeLayout(False)
        Me.CNTM_EST_EUR.ResumeLayout(False)
        Me.CNTM_ATM.ResumeLayout(False)
        Me.CNTM_Eu.ResumeLayout(False)
        Me.CNTM_FR_Calc.ResumeLayout(False)
        Me.CNTM_Poisson.ResumeLayout(False)
        Me.CNTM_PoissonClay.ResumeLayout(False)
        Me.CNTM_EST_Kz.ResumeLayout(False)
        Me.CNTM_EST_Kx.ResumeLayout(False)
        Me.CNTM_Gsat.ResumeLayout(False)
        Me.CNTM_Cohesion.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox14.PerformLayout()
        Me.PAN_ROCK2.ResumeLayout(False)
        Me.PAN_ROCK2.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GRBSoilData.ResumeLayout(False)
        Me.GRBSoilData.PerformLayout()
        Me.PAN_CLAY.ResumeLayout(False)
        Me.PAN_CLAY.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.GRB_advancedKp.ResumeLayout(False)
        Me.GRB_Springs.ResumeLayout(False)
        Me.GRB_Springs.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.GRB_SubgradeModulus.ResumeLayout(False)
        Me.GRB_SubgradeModulus.PerformLayout()
        Me.GRB_Softening.ResumeLayout(False)
        Me.GRB_Softening.PerformLayout()
        Me.GRB_Ereload.ResumeLayout(False)
        Me.GRB_Ereload.PerformLayout()
        Me.GRB_Eload.ResumeLayout(False)
        Me.GRB_Eload.PerformLayout()
        Me.PAN_Pref.ResumeLayout(False)
        Me.PAN_Pref.PerformLayout()
        Me.PAN_RatioErock_Side.ResumeLayout(False)
        Me.PAN_RatioErock_Side.PerformLayout()
        Me.GRB_CREEP.ResumeLayout(False)
        Me.GRB_CREEP.PerformLayout()
        Me.GRB_SimpleClay.ResumeLayout(False)
        Me.GRB_SimpleClay.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.TAB_Lateral.ResumeLayout(False)
        Me.GRB_PyModel.ResumeLayout(False)
        Me.GroupBox15.ResumeLayout(False)
        Me.PAN_LAT_RockQu.ResumeLayout(False)
        Me.PAN_LAT_RockQu.PerformLayout()
        Me.PAN_qu_ROCK.ResumeLayout(False)
        Me.PAN_qu_ROCK.PerformLayout()
        Me.PAN_LAT_e50.ResumeLayout(False)
        Me.PAN_LAT_e50.PerformLayout()
        Me.PAN_LAT_Subgrade.ResumeLayout(False)
        Me.PAN_LAT_Subgrade.PerformLayout()
        Me.GRB_PY_RockOptions.ResumeLayout(False)
        Me.GRB_PY_ClayOptions.ResumeLayout(False)
        Me.GRB_PY_SiltOptions.ResumeLayout(False)
        Me.GRB_PY_SandOptions.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GRB_SoilNails2.ResumeLayout(False)
        Me.GRB_SoilNails2.PerformLayout()
        Me.GRB_SoilNails.ResumeLayout(False)
        Me.GRB_SoilNails.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.GRB_ClayAdvanced.ResumeLayout(False)
        Me.GRB_ClayAdvanced.PerformLayout()
        Me.PAN_SuSVE.ResumeLayout(False)
        Me.PAN_SuSVE.PerformLayout()
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.EfgGroupBox8.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.EfgGroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.CNTM_PlFromSPT.ResumeLayout(False)
        Me.PanelOk.ResumeLayout(False)
        Me.CNTM_Kreese.ResumeLayout(False)
        Me.CNTM_e50_Clays.ResumeLayout(False)
        Me.CNTM_EST_nOCR.ResumeLayout(False)
        Me.PANEL_MAIN.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
