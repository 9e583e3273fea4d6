Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart7()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.BTN_SCODES_GEN_ASCE722_LRFD.Text = "ASCE 7-22 SEI LRFD"
        Me.BTN_SCODES_GEN_ASNZ1002.Id = "c5575303-0fd0-486d-8f6d-54e8c41a3ec6"
        Me.BTN_SCODES_GEN_ASNZ1002.Location = New System.Drawing.Point(2, 301)
        Me.BTN_SCODES_GEN_ASNZ1002.Name = "BTN_SCODES_GEN_ASNZ1002"
        Me.BTN_SCODES_GEN_ASNZ1002.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_ASNZ1002.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_ASNZ1002.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_ASNZ1002.TabIndex = 20
        Me.BTN_SCODES_GEN_ASNZ1002.Tag = "39"
        Me.BTN_SCODES_GEN_ASNZ1002.Text = "AS/NZS 1170:2002"
        Me.BTN_ASNZS_1170_NoARR.Id = "266818c5-895b-4107-b1f2-95c111d609ac"
        Me.BTN_ASNZS_1170_NoARR.Location = New System.Drawing.Point(2, 324)
        Me.BTN_ASNZS_1170_NoARR.Name = "BTN_ASNZS_1170_NoARR"
        Me.BTN_ASNZS_1170_NoARR.Size = New System.Drawing.Size(357, 23)
        Me.BTN_ASNZS_1170_NoARR.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_ASNZS_1170_NoARR.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_ASNZS_1170_NoARR.TabIndex = 22
        Me.BTN_ASNZS_1170_NoARR.Tag = "40"
        Me.BTN_ASNZS_1170_NoARR.Text = "AS/NZS 1170:2002 (without risk settings)"
        Me.BTN_SCODES_CALTRANS_2019_FULL.Id = "8d7e37c2-2a13-4f92-995f-404e1c957b0a"
        Me.BTN_SCODES_CALTRANS_2019_FULL.Location = New System.Drawing.Point(2, 347)
        Me.BTN_SCODES_CALTRANS_2019_FULL.Name = "BTN_SCODES_CALTRANS_2019_FULL"
        Me.BTN_SCODES_CALTRANS_2019_FULL.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_CALTRANS_2019_FULL.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_CALTRANS_2019_FULL.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_CALTRANS_2019_FULL.TabIndex = 24
        Me.BTN_SCODES_CALTRANS_2019_FULL.Tag = "41"
        Me.BTN_SCODES_CALTRANS_2019_FULL.Text = "Caltrans LRFD 8th (2019) full combinations"
        Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS.Id = "f9396d4c-8bd0-412c-9f57-22fd7f0ea963"
        Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS.Location = New System.Drawing.Point(2, 370)
        Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS.Name = "BTN_SCODES_CALTRANS_2019_ABUTMENTS"
        Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_CALTRANS_2019_ABUTMENTS.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS.TabIndex = 25
        Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS.Tag = "42"
        Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS.Text = "Caltrans LRFD 8th (2019) for abutments"
        '
        'LABEL_SOILCODE
        '
        Me.LABEL_SOILCODE.AutoSize = False
        Me.LABEL_SOILCODE.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LABEL_SOILCODE.Location = New System.Drawing.Point(0, 37)
        Me.LABEL_SOILCODE.MinimumSize = New System.Drawing.Size(125, 30)
        Me.LABEL_SOILCODE.Name = "LABEL_SOILCODE"
        Me.LABEL_SOILCODE.Size = New System.Drawing.Size(130, 30)
        Me.LABEL_SOILCODE.TabIndex = 5
        Me.LABEL_SOILCODE.Tag = "Approach:  "
        Me.LABEL_SOILCODE.Text = "Approach:  "
        Me.LABEL_SOILCODE.TextAlignment = System.Drawing.ContentAlignment.BottomCenter
        '
        'RibbonDrop_SCODE
        '
        Me.RibbonDrop_SCODE.Id = "fa076cbe-3984-4ead-9698-5de634dc79b4"
        Me.RibbonDrop_SCODE.Location = New System.Drawing.Point(-2, 0)
        Me.RibbonDrop_SCODE.MinimumSize = New System.Drawing.Size(60, 30)
        Me.RibbonDrop_SCODE.Name = "RibbonDrop_SCODE"
        Me.RibbonDrop_SCODE.Popup = Me.PopupMenu2
        Me.RibbonDrop_SCODE.ScreenTip.Caption = "Single Design Approach"
        Me.RibbonDrop_SCODE.ScreenTip.Text = "Select the design approach (such as Eurocode 7) for the current design section"
        Me.RibbonDrop_SCODE.Size = New System.Drawing.Size(82, 30)
        Me.RibbonDrop_SCODE.TabIndex = 0
        Me.RibbonDrop_SCODE.Text = "Single"
        '
        'PopupMenu2
        '
        Me.PopupMenu2.Items.AddRange(New System.Windows.Forms.Control() {Me.RBTM_SCODE_None, Me.BTN_SelectSoilCode})
        Me.PopupMenu2.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu2.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu2.Size = New System.Drawing.Size(100, 100)
        '
        'RBTM_SCODE_None
        '
        Me.RBTM_SCODE_None.Id = "edec8691-3b52-473d-9144-1a804031ebb2"
        Me.RBTM_SCODE_None.Location = New System.Drawing.Point(2, 2)
        Me.RBTM_SCODE_None.Name = "RBTM_SCODE_None"
        Me.RBTM_SCODE_None.Size = New System.Drawing.Size(187, 23)
        Me.RBTM_SCODE_None.TabIndex = 3
        Me.RBTM_SCODE_None.Text = "None"
        '
        'BTN_SelectSoilCode
        '
        Me.BTN_SelectSoilCode.Id = "03c19aa3-0a7a-4875-9118-618c1b624b51"
        Me.BTN_SelectSoilCode.Location = New System.Drawing.Point(2, 25)
        Me.BTN_SelectSoilCode.Name = "BTN_SelectSoilCode"
        Me.BTN_SelectSoilCode.Size = New System.Drawing.Size(187, 23)
        Me.BTN_SelectSoilCode.TabIndex = 4
        Me.BTN_SelectSoilCode.Text = "Select load combination"
        '
        'RibbonGroup19
        '
        Me.RibbonGroup19.Controls.Add(Me.CHK_ExamineCorrosion)
        Me.RibbonGroup19.Controls.Add(Me.PAN_DesignTime)
        Me.RibbonGroup19.Controls.Add(Me.SPLT_EXPOSURE)
        Me.RibbonGroup19.DialogLauncherButtonVisible = False
        Me.RibbonGroup19.Location = New System.Drawing.Point(1024, 1)
        Me.RibbonGroup19.Name = "RibbonGroup19"
        Me.RibbonGroup19.Size = New System.Drawing.Size(244, 94)
        Me.RibbonGroup19.TabIndex = 12
        Me.RibbonGroup19.Text = "Design Life"
        '
        'CHK_ExamineCorrosion
        '
        Me.CHK_ExamineCorrosion.Id = "a101955c-e7d2-4033-b636-6a2bb9d9b200"
        Me.CHK_ExamineCorrosion.Location = New System.Drawing.Point(4, 2)
        Me.CHK_ExamineCorrosion.Name = "CHK_ExamineCorrosion"
        Me.CHK_ExamineCorrosion.Size = New System.Drawing.Size(155, 24)
        Me.CHK_ExamineCorrosion.TabIndex = 0
        Me.CHK_ExamineCorrosion.Text = "Examine corrosion effects"
        '
        'PAN_DesignTime
        '
        Me.PAN_DesignTime.Controls.Add(Me.TXT_DesignTime)
        Me.PAN_DesignTime.Controls.Add(Me.CBX_CORMETHOD)
        Me.PAN_DesignTime.Location = New System.Drawing.Point(3, 26)
        Me.PAN_DesignTime.Name = "PAN_DesignTime"
        Me.PAN_DesignTime.Size = New System.Drawing.Size(179, 48)
        Me.PAN_DesignTime.TabIndex = 1
        Me.PAN_DesignTime.Text = "Panel10"
        Me.PAN_DesignTime.Visible = False
        '
        'TXT_DesignTime
        '
        Me.TXT_DesignTime.Id = "db5f45a5-81bf-4eb3-b9aa-51cfc7fe850d"
        Me.TXT_DesignTime.LabelText = "Design time (years)"
        Me.TXT_DesignTime.Location = New System.Drawing.Point(1, 1)
        Me.TXT_DesignTime.Name = "TXT_DesignTime"
        Me.TXT_DesignTime.Size = New System.Drawing.Size(177, 19)
        Me.TXT_DesignTime.TabIndex = 0
        Me.TXT_DesignTime.Text = "10"
        Me.TXT_DesignTime.TextEditorWidth = 67
        '
        'CBX_CORMETHOD
        '
        Me.CBX_CORMETHOD.Editable = False
        Me.CBX_CORMETHOD.FormattingEnabled = False
        Me.CBX_CORMETHOD.Id = "0fa79888-873a-4967-ba9f-f29455990869"
        Me.CBX_CORMETHOD.Items.AddRange(New Object() {"ICC Method AC355", "AASHTO 2004", "AS 2159-2009"})
        Me.CBX_CORMETHOD.LabelText = "Method"
        Me.CBX_CORMETHOD.Location = New System.Drawing.Point(1, 24)
        Me.CBX_CORMETHOD.Name = "CBX_CORMETHOD"
        Me.CBX_CORMETHOD.Size = New System.Drawing.Size(177, 19)
        Me.CBX_CORMETHOD.TabIndex = 2
        Me.CBX_CORMETHOD.TextEditorWidth = 119
        '
        'SPLT_EXPOSURE
        '
        Me.SPLT_EXPOSURE.DescriptionText = Nothing
        Me.SPLT_EXPOSURE.Id = "85416805-6ae3-4809-8de6-4089c2bf9c00"
        Me.SPLT_EXPOSURE.Location = New System.Drawing.Point(183, 2)
        Me.SPLT_EXPOSURE.Name = "SPLT_EXPOSURE"
        Me.SPLT_EXPOSURE.Popup = Me.PopupMenu16
        Me.SPLT_EXPOSURE.Size = New System.Drawing.Size(56, 72)
        Me.SPLT_EXPOSURE.TabIndex = 2
        Me.SPLT_EXPOSURE.Text = "Exposure:"
        '
        'PopupMenu16
        '
        Me.PopupMenu16.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_EXPOSURE_NON, Me.TOG_EXPOSURE_MILD, Me.TOG_EXPOSURE_MODERATE, Me.TOG_EXPOSURE_SEVERE})
        Me.PopupMenu16.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu16.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu16.Size = New System.Drawing.Size(100, 100)
        '
        'TOG_EXPOSURE_NON
        '
        Me.TOG_EXPOSURE_NON.Id = "cdb69bfe-f95d-4a2c-94de-6c2afc20bf8f"
        Me.TOG_EXPOSURE_NON.Location = New System.Drawing.Point(2, 2)
        Me.TOG_EXPOSURE_NON.Name = "TOG_EXPOSURE_NON"
        Me.TOG_EXPOSURE_NON.RadioGroupName = "EXPOSURE"
        Me.TOG_EXPOSURE_NON.Size = New System.Drawing.Size(133, 23)
        Me.TOG_EXPOSURE_NON.TabIndex = 3
        Me.TOG_EXPOSURE_NON.Tag = "0"
        Me.TOG_EXPOSURE_NON.Text = "Non agressive"
        '
        'TOG_EXPOSURE_MILD
        '
        Me.TOG_EXPOSURE_MILD.Id = "d6cde7ab-ed72-48f8-8889-25ba92621548"
        Me.TOG_EXPOSURE_MILD.Location = New System.Drawing.Point(2, 25)
        Me.TOG_EXPOSURE_MILD.Name = "TOG_EXPOSURE_MILD"
        Me.TOG_EXPOSURE_MILD.RadioGroupName = "EXPOSURE"
        Me.TOG_EXPOSURE_MILD.Size = New System.Drawing.Size(133, 23)
        Me.TOG_EXPOSURE_MILD.TabIndex = 4
        Me.TOG_EXPOSURE_MILD.Tag = "1"
        Me.TOG_EXPOSURE_MILD.Text = "Mild"
        '
        'TOG_EXPOSURE_MODERATE
        '
        Me.TOG_EXPOSURE_MODERATE.Id = "cf2883d8-40ca-4679-abce-8cd5dd04e8b9"
        Me.TOG_EXPOSURE_MODERATE.Location = New System.Drawing.Point(2, 48)
        Me.TOG_EXPOSURE_MODERATE.Name = "TOG_EXPOSURE_MODERATE"
        Me.TOG_EXPOSURE_MODERATE.RadioGroupName = "EXPOSURE"
        Me.TOG_EXPOSURE_MODERATE.Size = New System.Drawing.Size(133, 23)
        Me.TOG_EXPOSURE_MODERATE.TabIndex = 5
        Me.TOG_EXPOSURE_MODERATE.Tag = "2"
        Me.TOG_EXPOSURE_MODERATE.Text = "Moderate"
        '
        'TOG_EXPOSURE_SEVERE
        '
        Me.TOG_EXPOSURE_SEVERE.Id = "4e12174a-3410-4ea6-b830-038c7d4b31fa"
        Me.TOG_EXPOSURE_SEVERE.Location = New System.Drawing.Point(2, 71)
        Me.TOG_EXPOSURE_SEVERE.Name = "TOG_EXPOSURE_SEVERE"
        Me.TOG_EXPOSURE_SEVERE.RadioGroupName = "EXPOSURE"
        Me.TOG_EXPOSURE_SEVERE.Size = New System.Drawing.Size(133, 23)
        Me.TOG_EXPOSURE_SEVERE.TabIndex = 6
        Me.TOG_EXPOSURE_SEVERE.Tag = "3"
        Me.TOG_EXPOSURE_SEVERE.Text = "Severe"
        '
        'RibbonGroupRisk
        '
        Me.RibbonGroupRisk.Controls.Add(Me.BTN_RiskSettings)
        Me.RibbonGroupRisk.Controls.Add(Me.CBX_RiskMethod)
        Me.RibbonGroupRisk.DialogLauncherButtonVisible = False
        Me.RibbonGroupRisk.Location = New System.Drawing.Point(1268, 1)
        Me.RibbonGroupRisk.Name = "RibbonGroupRisk"
        Me.RibbonGroupRisk.Size = New System.Drawing.Size(128, 94)
        Me.RibbonGroupRisk.TabIndex = 13
        Me.RibbonGroupRisk.Text = "Risk Based Methods"
        '
        'BTN_RiskSettings
        '
        Me.BTN_RiskSettings.Id = "f9a6d2a9-7a1d-4942-9b4d-d72211508ff8"
        Me.BTN_RiskSettings.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_RiskSettings.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_RiskSettings.Location = New System.Drawing.Point(4, 2)
        Me.BTN_RiskSettings.Name = "BTN_RiskSettings"
        Me.BTN_RiskSettings.Size = New System.Drawing.Size(116, 24)
        Me.BTN_RiskSettings.TabIndex = 1
        Me.BTN_RiskSettings.Text = "Edit ARR-settings"
        '
        'CBX_RiskMethod
        '
        Me.CBX_RiskMethod.Editable = False
        Me.CBX_RiskMethod.FormattingEnabled = False
        Me.CBX_RiskMethod.Id = "5242cd3a-38ba-46fc-ba44-03355c3271be"
        Me.CBX_RiskMethod.Items.AddRange(New Object() {"Use safety factors", "AS 2159-2009 (Australia)"})
        Me.CBX_RiskMethod.Location = New System.Drawing.Point(4, 26)
        Me.CBX_RiskMethod.Name = "CBX_RiskMethod"
        Me.CBX_RiskMethod.Size = New System.Drawing.Size(119, 24)
        Me.CBX_RiskMethod.TabIndex = 0
        Me.CBX_RiskMethod.Text = "Use safety factors"
        '
        'RibbonTab_PY
        '
        Me.RibbonTab_PY.Controls.Add(Me.RibbonGroup20)
        Me.RibbonTab_PY.Controls.Add(Me.RGB_Settlement)
        Me.RibbonTab_PY.Controls.Add(Me.RibbonGroup22)
        Me.RibbonTab_PY.Controls.Add(Me.RibbonGroup10)
        Me.RibbonTab_PY.Controls.Add(Me.RibbonGroup_Calibrate)
        Me.RibbonTab_PY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTab_PY.KeyTip = Nothing
        Me.RibbonTab_PY.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTab_PY.Name = "RibbonTab_PY"
        Me.RibbonTab_PY.Size = New System.Drawing.Size(1932, 99)
        Me.RibbonTab_PY.TabIndex = 0
        Me.RibbonTab_PY.Text = "Settlement"
        '
        'RibbonGroup20
        '
        Me.RibbonGroup20.Controls.Add(Me.SPLT_SETTLEMENT_METHOD)
        Me.RibbonGroup20.Controls.Add(Me.CHK_PerformSettlement)
        Me.RibbonGroup20.Controls.Add(Me.PAN_SETTLEMENT)
        Me.RibbonGroup20.Controls.Add(Me.CHK_SETTLE_USEOPT)
        Me.RibbonGroup20.DialogLauncherButtonEnabled = False
        Me.RibbonGroup20.DialogLauncherButtonVisible = False
        Me.RibbonGroup20.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup20.Name = "RibbonGroup20"
        Me.RibbonGroup20.Size = New System.Drawing.Size(529, 94)
        Me.RibbonGroup20.TabIndex = 0
        Me.RibbonGroup20.Text = "Settlement analysis"
        '
        'SPLT_SETTLEMENT_METHOD
        '
        Me.SPLT_SETTLEMENT_METHOD.DescriptionText = Nothing
        Me.SPLT_SETTLEMENT_METHOD.Id = "e94b25f1-4d98-469d-8939-c65c29686d9d"
        Me.SPLT_SETTLEMENT_METHOD.Location = New System.Drawing.Point(121, 2)
        Me.SPLT_SETTLEMENT_METHOD.Name = "SPLT_SETTLEMENT_METHOD"
        Me.SPLT_SETTLEMENT_METHOD.Popup = Me.PopupMenu18
        Me.SPLT_SETTLEMENT_METHOD.Size = New System.Drawing.Size(106, 0)
        Me.SPLT_SETTLEMENT_METHOD.TabIndex = 3
        Me.SPLT_SETTLEMENT_METHOD.Text = "Settlement Curves"
        '
        'PopupMenu18
        '
        Me.PopupMenu18.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_SETTLE_DEFAULT, Me.TOG_SETTLE_ONEIL})
        Me.PopupMenu18.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu18.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu18.Size = New System.Drawing.Size(100, 100)
        '
        'TOG_SETTLE_DEFAULT
        '
        Me.TOG_SETTLE_DEFAULT.DescriptionText = "Utilizes Fleming's approach based on E for side resistance. Non-linear base resist" & _
    "ance from expanded elasticity equations by D. Eldelin."
        Me.TOG_SETTLE_DEFAULT.Id = "ca5563ef-3060-44ef-848b-b645bb225cec"
        Me.TOG_SETTLE_DEFAULT.InformativenessMinimumLevel = "Elegant.Ui.PopupMenuButtonInformativenessLevel:LargeWithDescription"
        Me.TOG_SETTLE_DEFAULT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SETTLE_DEFAULT.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_SETTLE_DEFAULT.Location = New System.Drawing.Point(2, 2)
        Me.TOG_SETTLE_DEFAULT.Name = "TOG_SETTLE_DEFAULT"
        Me.TOG_SETTLE_DEFAULT.RadioGroupName = "SETTL1"
        Me.TOG_SETTLE_DEFAULT.Size = New System.Drawing.Size(565, 55)
        Me.TOG_SETTLE_DEFAULT.TabIndex = 3
        Me.TOG_SETTLE_DEFAULT.Tag = "0"
        Me.TOG_SETTLE_DEFAULT.Text = "Default Methods"
        '
        'TOG_SETTLE_ONEIL
        '
        Me.TOG_SETTLE_ONEIL.DescriptionText = "Automatic selection of curves. Applies to all soils except rock. Applicable to dr" & _
    "illed piles, caissons, and CFA. For Gravels Rollins 2005 curves are used per ADOT" & _
    " DS-2 recommendations."
        Me.TOG_SETTLE_ONEIL.Id = "9c5e1a75-d06d-458d-8352-5ef582fd90a1"
        Me.TOG_SETTLE_ONEIL.InformativenessMinimumLevel = "Elegant.Ui.PopupMenuButtonInformativenessLevel:LargeWithDescription"
        Me.TOG_SETTLE_ONEIL.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SETTLE_ONEIL.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_SETTLE_ONEIL.Location = New System.Drawing.Point(2, 57)
        Me.TOG_SETTLE_ONEIL.Name = "TOG_SETTLE_ONEIL"
        Me.TOG_SETTLE_ONEIL.RadioGroupName = "SETTL1"
        Me.TOG_SETTLE_ONEIL.Size = New System.Drawing.Size(565, 55)
        Me.TOG_SETTLE_ONEIL.TabIndex = 4
        Me.TOG_SETTLE_ONEIL.Tag = "1"
        Me.TOG_SETTLE_ONEIL.Text = "FHWA 1999, O'Neil-Reese, Rollins 2005"
        '
        'CHK_PerformSettlement
        '
        Me.CHK_PerformSettlement.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_PerformSettlement.Id = "19240a4b-e2f6-45bc-9008-ba378a93dfb5"
        Me.CHK_PerformSettlement.Location = New System.Drawing.Point(121, 2)
        Me.CHK_PerformSettlement.Name = "CHK_PerformSettlement"
        Me.CHK_PerformSettlement.Size = New System.Drawing.Size(147, 0)
        Me.CHK_PerformSettlement.TabIndex = 0
        Me.CHK_PerformSettlement.Text = "Perform settlement analysis"
        '
        'PAN_SETTLEMENT
        '
        Me.PAN_SETTLEMENT.Controls.Add(Me.CHK_Settlement_IncludeCorrosion)
        Me.PAN_SETTLEMENT.Controls.Add(Me.CHK_DefineCapfromPY)
        Me.PAN_SETTLEMENT.Location = New System.Drawing.Point(120, 2)
        Me.PAN_SETTLEMENT.Name = "PAN_SETTLEMENT"
        Me.PAN_SETTLEMENT.Size = New System.Drawing.Size(287, 47)
        Me.PAN_SETTLEMENT.TabIndex = 1
        Me.PAN_SETTLEMENT.Text = "Panel10"
        Me.PAN_SETTLEMENT.Visible = False
        '
        'CHK_Settlement_IncludeCorrosion
        '
        Me.CHK_Settlement_IncludeCorrosion.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_Settlement_IncludeCorrosion.Id = "2a5f39e7-608e-4aba-8387-f9b2312654dc"
        Me.CHK_Settlement_IncludeCorrosion.Location = New System.Drawing.Point(0, 19)
        Me.CHK_Settlement_IncludeCorrosion.Name = "CHK_Settlement_IncludeCorrosion"
        Me.CHK_Settlement_IncludeCorrosion.Size = New System.Drawing.Size(287, 19)
        Me.CHK_Settlement_IncludeCorrosion.TabIndex = 1
        Me.CHK_Settlement_IncludeCorrosion.Text = "Include corrosion effects in PY response"
        '
        'CHK_DefineCapfromPY
        '
        Me.CHK_DefineCapfromPY.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_DefineCapfromPY.Id = "28f8de37-47a4-4538-9893-eec30b1a5244"
        Me.CHK_DefineCapfromPY.Location = New System.Drawing.Point(0, 0)
        Me.CHK_DefineCapfromPY.Name = "CHK_DefineCapfromPY"
        Me.CHK_DefineCapfromPY.Size = New System.Drawing.Size(287, 19)
        Me.CHK_DefineCapfromPY.TabIndex = 0
        Me.CHK_DefineCapfromPY.Text = "Calculate design capacity from PY response"
        '
        'CHK_SETTLE_USEOPT
        '
        Me.CHK_SETTLE_USEOPT.Id = "1c6a6b8a-18ff-428d-82c1-8478638e87b8"
        Me.CHK_SETTLE_USEOPT.Location = New System.Drawing.Point(121, 49)
        Me.CHK_SETTLE_USEOPT.Name = "CHK_SETTLE_USEOPT"
        Me.CHK_SETTLE_USEOPT.Size = New System.Drawing.Size(149, 0)
        Me.CHK_SETTLE_USEOPT.TabIndex = 2
        Me.CHK_SETTLE_USEOPT.Text = "Use when optimizing length"
        '
        'RGB_Settlement
        '
        Me.RGB_Settlement.Controls.Add(Me.Panel10)
        Me.RGB_Settlement.DialogLauncherButtonEnabled = False
        Me.RGB_Settlement.DialogLauncherButtonVisible = False
        Me.RGB_Settlement.Enabled = False
        Me.RGB_Settlement.Location = New System.Drawing.Point(530, 1)
        Me.RGB_Settlement.Name = "RGB_Settlement"
        Me.RGB_Settlement.Size = New System.Drawing.Size(366, 94)
        Me.RGB_Settlement.TabIndex = 1
        Me.RGB_Settlement.Text = "Settlement Parameters"
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.Label14)
        Me.Panel10.Controls.Add(Me.LAB_DX1)
        Me.Panel10.Controls.Add(Me.Label13)
        Me.Panel10.Controls.Add(Me.TXT_Settlement_Aeff)
        Me.Panel10.Controls.Add(Me.Label12)
        Me.Panel10.Controls.Add(Me.TXT_yMax)
        Me.Panel10.Controls.Add(Me.Label6)
        Me.Panel10.Controls.Add(Me.TXT_Rm)
        Me.Panel10.Location = New System.Drawing.Point(3, 2)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(359, 72)
        Me.Panel10.TabIndex = 0
        Me.Panel10.Text = "Panel10"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(292, 48)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(40, 18)
        Me.Label14.TabIndex = 7
        Me.Label14.Text = "%"
        '
        'LAB_DX1
        '
        Me.LAB_DX1.Location = New System.Drawing.Point(292, 28)
        Me.LAB_DX1.Name = "LAB_DX1"
        Me.LAB_DX1.Size = New System.Drawing.Size(77, 25)
        Me.LAB_DX1.TabIndex = 6
        Me.LAB_DX1.Text = "Label14"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(0, 43)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(237, 25)
        Me.Label13.TabIndex = 5
        Me.Label13.Text = "Effective area percentage factor Aeff"
        Me.Label13.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Settlement_Aeff
        '
        Me.TXT_Settlement_Aeff.Id = "59654229-747c-44c9-8504-c9744993b9dd"
        Me.TXT_Settlement_Aeff.Location = New System.Drawing.Point(246, 46)
        Me.TXT_Settlement_Aeff.Name = "TXT_Settlement_Aeff"
        Me.TXT_Settlement_Aeff.Size = New System.Drawing.Size(44, 19)
        Me.TXT_Settlement_Aeff.TabIndex = 4
        Me.TXT_Settlement_Aeff.Text = "1"
        Me.TXT_Settlement_Aeff.TextEditorWidth = 38
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(0, 23)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(237, 25)
        Me.Label12.TabIndex = 3
        Me.Label12.Text = "Maximum settlement yMax"
        Me.Label12.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_yMax
        '
        Me.TXT_yMax.Id = "e8a3f241-c405-482f-9dc2-6bd8f8f77070"
        Me.TXT_yMax.Location = New System.Drawing.Point(246, 25)
        Me.TXT_yMax.Name = "TXT_yMax"
        Me.TXT_yMax.Size = New System.Drawing.Size(44, 19)
        Me.TXT_yMax.TabIndex = 2
        Me.TXT_yMax.Text = "1"
        Me.TXT_yMax.TextEditorWidth = 38
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(0, 2)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(237, 25)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Inflection factor for shaft response Rm"
        Me.Label6.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Rm
        '
        Me.TXT_Rm.Id = "98885326-4b7a-40a4-bb96-8ab77536fc71"
        Me.TXT_Rm.Location = New System.Drawing.Point(246, 3)
        Me.TXT_Rm.Name = "TXT_Rm"
        Me.TXT_Rm.Size = New System.Drawing.Size(44, 19)
        Me.TXT_Rm.TabIndex = 0
        Me.TXT_Rm.Text = "1"
        Me.TXT_Rm.TextEditorWidth = 38
        '
        'RibbonGroup22
        '
        Me.RibbonGroup22.Controls.Add(Me.BTN_PY_Criteria)
        Me.RibbonGroup22.DialogLauncherButtonEnabled = False
        Me.RibbonGroup22.DialogLauncherButtonVisible = False
        Me.RibbonGroup22.Location = New System.Drawing.Point(896, 1)
        Me.RibbonGroup22.Name = "RibbonGroup22"
        Me.RibbonGroup22.Size = New System.Drawing.Size(141, 94)
        Me.RibbonGroup22.TabIndex = 2
        Me.RibbonGroup22.Text = "Pile acceptance criteria"
        '
        'BTN_PY_Criteria
        '
        Me.BTN_PY_Criteria.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_PY_Criteria.Id = "ce2ba79f-00dd-49ca-bbc4-59cfccb1bfbf"
        Me.BTN_PY_Criteria.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_PY_Criteria.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_PY_Criteria.Location = New System.Drawing.Point(4, 2)
        Me.BTN_PY_Criteria.Name = "BTN_PY_Criteria"
        Me.BTN_PY_Criteria.Size = New System.Drawing.Size(191, 0)
        Me.BTN_PY_Criteria.TabIndex = 60
        Me.BTN_PY_Criteria.Text = "Edit pile settlement acceptance criteria"
        Me.BTN_PY_Criteria.WordWrap = True
        '
        'RibbonGroup10
        '
        Me.RibbonGroup10.Controls.Add(Me.CBX_LoadTest)
        Me.RibbonGroup10.Controls.Add(Me.BTN_LoadTests)
        Me.RibbonGroup10.DialogLauncherButtonVisible = False
        Me.RibbonGroup10.Location = New System.Drawing.Point(1037, 1)
        Me.RibbonGroup10.Name = "RibbonGroup10"
        Me.RibbonGroup10.Size = New System.Drawing.Size(149, 94)
        Me.RibbonGroup10.TabIndex = 10
        Me.RibbonGroup10.Text = "Load  test data"
        '
        'CBX_LoadTest
        '
        Me.CBX_LoadTest.Editable = False
        Me.CBX_LoadTest.FormattingEnabled = False
        Me.CBX_LoadTest.Id = "84f187b3-f91f-4853-959f-474a23782f6d"
        Me.CBX_LoadTest.Location = New System.Drawing.Point(18, 2)
        Me.CBX_LoadTest.Name = "CBX_LoadTest"
        Me.CBX_LoadTest.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_LoadTest.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_LoadTest.Size = New System.Drawing.Size(112, 19)
        Me.CBX_LoadTest.TabIndex = 0
        Me.CBX_LoadTest.TextEditorWidth = 93
        Me.RibbonGroup10.SetVerticallyDistributed(Me.CBX_LoadTest, True)
        '
        'BTN_LoadTests
        '
        Me.BTN_LoadTests.Id = "689ab4ec-3f18-43bf-9652-7c0f2d51d6b5"
        Me.BTN_LoadTests.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_LoadTests.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_LoadTests.Location = New System.Drawing.Point(18, 21)
        Me.BTN_LoadTests.Name = "BTN_LoadTests"
        Me.BTN_LoadTests.Size = New System.Drawing.Size(112, 0)
        Me.BTN_LoadTests.TabIndex = 1
        Me.BTN_LoadTests.Text = "Axial load test records"
        Me.BTN_LoadTests.WordWrap = True
        '
        'RibbonGroup_Calibrate
        '
        Me.RibbonGroup_Calibrate.Controls.Add(Me.SPLT_Calibrate)
        Me.RibbonGroup_Calibrate.DialogLauncherButtonVisible = False
        Me.RibbonGroup_Calibrate.Location = New System.Drawing.Point(1186, 1)
        Me.RibbonGroup_Calibrate.Name = "RibbonGroup_Calibrate"
        Me.RibbonGroup_Calibrate.Size = New System.Drawing.Size(94, 94)
        Me.RibbonGroup_Calibrate.TabIndex = 11
        Me.RibbonGroup_Calibrate.Text = "AI-Calibration"
        '
        'SPLT_Calibrate
        '
        Me.SPLT_Calibrate.DescriptionText = Nothing
        Me.SPLT_Calibrate.Id = "28f22231-f42e-4e66-ae92-d23650ab836b"
        Me.SPLT_Calibrate.Location = New System.Drawing.Point(4, 2)
        Me.SPLT_Calibrate.Name = "SPLT_Calibrate"
        Me.SPLT_Calibrate.Popup = Me.PopupMenu30
        Me.SPLT_Calibrate.Size = New System.Drawing.Size(119, 0)
        Me.SPLT_Calibrate.TabIndex = 0
        Me.SPLT_Calibrate.Text = "Parameter calibration"
        '
        'PopupMenu30
        '
        Me.PopupMenu30.Items.AddRange(New System.Windows.Forms.Control() {Me.Separator28B, Me.Separator28, Me.BTN_ExportDaldaDextoJSON, Me.BTN_Calibrate, Me.Separator29, Me.BTN_ImportMultipleDaldaDexandCalibrate, Me.TOG_JSON_ONLY_CPT, Me.TOG_JSON_ONLY_CPT_SPT, Me.Separator30, Me.BTN_FitBestBoring, Me.BTN_FlattenJSONfiles, Me.BTN_PILOT_FIX_OLD_METRIC})
        Me.PopupMenu30.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu30.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu30.Size = New System.Drawing.Size(100, 100)
        '
        'Separator28B
        '
        Me.Separator28B.Id = "5cfd7375-85d0-4d0d-83b8-0451bb46d690"
        Me.Separator28B.InformativenessFixedLevel = "Elegant.Ui.PopupMenuSeparatorInformativenessLevel:SeparatorWithText"
        Me.Separator28B.Location = New System.Drawing.Point(2, 2)
        Me.Separator28B.Name = "Separator28B"
        Me.Separator28B.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator28B.Size = New System.Drawing.Size(422, 20)
        Me.Separator28B.TabIndex = 3
        Me.Separator28B.Text = "Options for parameter calibration"
        '
        'Separator28
        '
        Me.Separator28.Id = "86ff39ae-e39f-4534-94a3-e582edcbd699"
        Me.Separator28.Location = New System.Drawing.Point(2, 22)
        Me.Separator28.Name = "Separator28"
        Me.Separator28.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator28.Size = New System.Drawing.Size(422, 5)
        Me.Separator28.TabIndex = 14
        Me.Separator28.Text = "Separator28"
        '
        'BTN_ExportDaldaDextoJSON
        '
        Me.BTN_ExportDaldaDextoJSON.Id = "379cc992-aee9-4ce8-b3c9-4b3dc4bfbaa0"
        Me.BTN_ExportDaldaDextoJSON.Location = New System.Drawing.Point(2, 27)
        Me.BTN_ExportDaldaDextoJSON.Name = "BTN_ExportDaldaDextoJSON"
        Me.BTN_ExportDaldaDextoJSON.Size = New System.Drawing.Size(422, 23)
        Me.BTN_ExportDaldaDextoJSON.TabIndex = 6
        Me.BTN_ExportDaldaDextoJSON.Text = "Generate JSON file with calibrations"
        '
        'BTN_Calibrate
        '
        Me.BTN_Calibrate.DescriptionText = "The program will adapt soil parameters to better match the load test results at t" & _
    "he current stage"
        Me.BTN_Calibrate.Id = "73361cca-04c9-4f5f-b7a1-7e0577f99317"
        Me.BTN_Calibrate.InformativenessMinimumLevel = "Elegant.Ui.PopupMenuButtonInformativenessLevel:LargeWithDescription"
        Me.BTN_Calibrate.Location = New System.Drawing.Point(2, 50)
        Me.BTN_Calibrate.Name = "BTN_Calibrate"
        Me.BTN_Calibrate.Size = New System.Drawing.Size(422, 55)
        Me.BTN_Calibrate.TabIndex = 4
        Me.BTN_Calibrate.Text = "Perform calibration on current stage"
        '
        'Separator29
        '
        Me.Separator29.Id = "c9ceeaf5-6730-4636-85f0-62be22d9daf1"
        Me.Separator29.Location = New System.Drawing.Point(2, 105)
        Me.Separator29.Name = "Separator29"
        Me.Separator29.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator29.Size = New System.Drawing.Size(422, 5)
        Me.Separator29.TabIndex = 15
        Me.Separator29.Text = "Separator29"
        '
        'BTN_ImportMultipleDaldaDexandCalibrate
        '
        Me.BTN_ImportMultipleDaldaDexandCalibrate.DescriptionText = "Open multiple files to perform calibration for matching load tests"
        Me.BTN_ImportMultipleDaldaDexandCalibrate.Id = "447338cb-bc15-4d22-ab94-e6b4ee9e7362"
        Me.BTN_ImportMultipleDaldaDexandCalibrate.InformativenessMinimumLevel = "Elegant.Ui.PopupMenuButtonInformativenessLevel:LargeWithDescription"
        Me.BTN_ImportMultipleDaldaDexandCalibrate.Location = New System.Drawing.Point(2, 110)
        Me.BTN_ImportMultipleDaldaDexandCalibrate.Name = "BTN_ImportMultipleDaldaDexandCalibrate"
        Me.BTN_ImportMultipleDaldaDexandCalibrate.Size = New System.Drawing.Size(422, 55)
        Me.BTN_ImportMultipleDaldaDexandCalibrate.TabIndex = 8
        Me.BTN_ImportMultipleDaldaDexandCalibrate.Text = "Open multiple DaldaDex files and calibrate"
        '
        'TOG_JSON_ONLY_CPT
        '
        Me.TOG_JSON_ONLY_CPT.Id = "41a32b73-5915-44eb-9a55-22f0f4c82939"
        Me.TOG_JSON_ONLY_CPT.Location = New System.Drawing.Point(2, 165)
        Me.TOG_JSON_ONLY_CPT.Name = "TOG_JSON_ONLY_CPT"
        Me.TOG_JSON_ONLY_CPT.Size = New System.Drawing.Size(422, 23)
        Me.TOG_JSON_ONLY_CPT.TabIndex = 17
        Me.TOG_JSON_ONLY_CPT.Text = "Import files must have CPT data"
        '
        'TOG_JSON_ONLY_CPT_SPT
        '
        Me.TOG_JSON_ONLY_CPT_SPT.Id = "eae9a74c-569e-47e5-b2d5-56adb65f56a6"
        Me.TOG_JSON_ONLY_CPT_SPT.Location = New System.Drawing.Point(2, 188)
        Me.TOG_JSON_ONLY_CPT_SPT.Name = "TOG_JSON_ONLY_CPT_SPT"
        Me.TOG_JSON_ONLY_CPT_SPT.Size = New System.Drawing.Size(422, 23)
        Me.TOG_JSON_ONLY_CPT_SPT.TabIndex = 19
        Me.TOG_JSON_ONLY_CPT_SPT.Text = "Import files must have CPT or SPT"
        '
        'Separator30
        '
        Me.Separator30.Id = "0027dc95-f6da-46db-933e-97df998fac51"
        Me.Separator30.Location = New System.Drawing.Point(2, 211)
        Me.Separator30.Name = "Separator30"
        Me.Separator30.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator30.Size = New System.Drawing.Size(422, 5)
        Me.Separator30.TabIndex = 16
        Me.Separator30.Text = "Separator30"
        '
        'BTN_FitBestBoring
        '
        Me.BTN_FitBestBoring.DescriptionText = "The program will examine all available borings, SPT and CPT records, and try to pr" & _
    "esent the best conditions for fitting the load test."
        Me.BTN_FitBestBoring.Id = "a797e8d1-dbea-4865-ac5d-872d2ab2588f"
        Me.BTN_FitBestBoring.InformativenessMinimumLevel = "Elegant.Ui.PopupMenuButtonInformativenessLevel:LargeWithDescription"
        Me.BTN_FitBestBoring.Location = New System.Drawing.Point(2, 216)
        Me.BTN_FitBestBoring.Name = "BTN_FitBestBoring"
        Me.BTN_FitBestBoring.Size = New System.Drawing.Size(422, 55)
        Me.BTN_FitBestBoring.TabIndex = 12
        Me.BTN_FitBestBoring.Text = "Find best borings"
        '
        'BTN_FlattenJSONfiles
        '
        Me.BTN_FlattenJSONfiles.Id = "c3928510-eef0-4875-9445-82c8d9056a4e"
        Me.BTN_FlattenJSONfiles.Location = New System.Drawing.Point(2, 271)
        Me.BTN_FlattenJSONfiles.Name = "BTN_FlattenJSONfiles"
        Me.BTN_FlattenJSONfiles.Size = New System.Drawing.Size(422, 23)
        Me.BTN_FlattenJSONfiles.TabIndex = 10
        Me.BTN_FlattenJSONfiles.Text = "Flatten multiple JSON files"
        Me.BTN_FlattenJSONfiles.Visible = False
        '
        'BTN_PILOT_FIX_OLD_METRIC
        '
        Me.BTN_PILOT_FIX_OLD_METRIC.Id = "572cef67-522b-4dae-8f27-4df83f20329a"
        Me.BTN_PILOT_FIX_OLD_METRIC.Location = New System.Drawing.Point(2, 294)
        Me.BTN_PILOT_FIX_OLD_METRIC.Name = "BTN_PILOT_FIX_OLD_METRIC"
        Me.BTN_PILOT_FIX_OLD_METRIC.Size = New System.Drawing.Size(422, 23)
        Me.BTN_PILOT_FIX_OLD_METRIC.TabIndex = 21
        Me.BTN_PILOT_FIX_OLD_METRIC.Text = "Fix metric PILOT files"
        '
        'RTAB_Lateral
        '
        Me.RTAB_Lateral.Controls.Add(Me.RibbonGroup21)
        Me.RTAB_Lateral.Controls.Add(Me.RibbonGroup23)
        Me.RTAB_Lateral.Controls.Add(Me.RibbonGroup24)
        Me.RTAB_Lateral.Controls.Add(Me.RibbonGroup25)
        Me.RTAB_Lateral.Controls.Add(Me.RibbonGroup26)
        Me.RTAB_Lateral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RTAB_Lateral.KeyTip = Nothing
        Me.RTAB_Lateral.Location = New System.Drawing.Point(0, 0)
        Me.RTAB_Lateral.Name = "RTAB_Lateral"
        Me.RTAB_Lateral.Size = New System.Drawing.Size(1932, 99)
        Me.RTAB_Lateral.TabIndex = 0
        Me.RTAB_Lateral.Text = "Lateral"
        '
        'RibbonGroup21
        '
        Me.RibbonGroup21.Controls.Add(Me.BTN_Calc_Lateral)
        Me.RibbonGroup21.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup21.Name = "RibbonGroup21"
        Me.RibbonGroup21.Size = New System.Drawing.Size(93, 0)
        Me.RibbonGroup21.TabIndex = 0
        Me.RibbonGroup21.Text = "Calculate"
        '
        'BTN_Calc_Lateral
        '
        Me.BTN_Calc_Lateral.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Calc_Lateral.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_Calc_Lateral.Id = "c7a37482-fc6a-4a20-9115-42ac56c9216e"
        Me.BTN_Calc_Lateral.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_Calc_Lateral.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Calc_Lateral.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_Calc_Lateral.Location = New System.Drawing.Point(4, 2)
        Me.BTN_Calc_Lateral.Name = "BTN_Calc_Lateral"
        Me.BTN_Calc_Lateral.ScreenTip.Caption = "Calculate Current Design Section "
        Me.BTN_Calc_Lateral.ScreenTip.Text = "You can also press F5"
        Me.BTN_Calc_Lateral.Size = New System.Drawing.Size(137, 0)
        Me.BTN_Calc_Lateral.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Calc_Lateral.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_Calc_Lateral.TabIndex = 1
        Me.BTN_Calc_Lateral.Text = "Analyze lateral loading"
        Me.BTN_Calc_Lateral.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BTN_Calc_Lateral.WordWrap = True
        '
        'RibbonGroup23
        '
        Me.RibbonGroup23.Controls.Add(Me.BTN_LATERAL_ASSUME)
        Me.RibbonGroup23.Controls.Add(Me.BTN_TrapezoidalLoads)
        Me.RibbonGroup23.DialogLauncherButtonVisible = False
        Me.RibbonGroup23.Location = New System.Drawing.Point(94, 1)
        Me.RibbonGroup23.Name = "RibbonGroup23"
        Me.RibbonGroup23.Size = New System.Drawing.Size(212, 0)
        Me.RibbonGroup23.TabIndex = 1
        '
        'BTN_LATERAL_ASSUME
        '
        Me.BTN_LATERAL_ASSUME.Id = "601ddac4-a268-4c00-b43c-cc47962bdeaf"
        Me.BTN_LATERAL_ASSUME.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_LATERAL_ASSUME.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_LATERAL_ASSUME.Location = New System.Drawing.Point(23, 2)
        Me.BTN_LATERAL_ASSUME.Name = "BTN_LATERAL_ASSUME"
        Me.BTN_LATERAL_ASSUME.Size = New System.Drawing.Size(165, 0)
        Me.BTN_LATERAL_ASSUME.TabIndex = 0
        Me.BTN_LATERAL_ASSUME.Text = "Lateral load analysis assumptions"
        '
        'BTN_TrapezoidalLoads
        '
        Me.BTN_TrapezoidalLoads.Id = "393ea19f-5abc-4485-8bc3-91fa9d1eb1a1"
        Me.BTN_TrapezoidalLoads.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_TrapezoidalLoads.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_TrapezoidalLoads.Location = New System.Drawing.Point(23, 2)
        Me.BTN_TrapezoidalLoads.Name = "BTN_TrapezoidalLoads"
        Me.BTN_TrapezoidalLoads.ScreenTip.Caption = "Edit pile loads"
        Me.BTN_TrapezoidalLoads.ScreenTip.Text = "You can define a number of loads on each pile. The loads can be changed at any st" & _
    "age."
        Me.BTN_TrapezoidalLoads.Size = New System.Drawing.Size(135, 0)
        Me.BTN_TrapezoidalLoads.TabIndex = 1
        Me.BTN_TrapezoidalLoads.Text = "Edit / add distributed loads"
        '
        'RibbonGroup24
        '
        Me.RibbonGroup24.Controls.Add(Me.CBX_LAT_FIXITY)
        Me.RibbonGroup24.Controls.Add(Me.CBX_MomentXX)
        Me.RibbonGroup24.Controls.Add(Me.CBX_MomentYY)
        Me.RibbonGroup24.DialogLauncherButtonVisible = False
        Me.RibbonGroup24.Location = New System.Drawing.Point(306, 1)
        Me.RibbonGroup24.Name = "RibbonGroup24"
        Me.RibbonGroup24.Size = New System.Drawing.Size(212, 0)
        Me.RibbonGroup24.TabIndex = 2
        Me.RibbonGroup24.Text = "Analysis"
        '
        'CBX_LAT_FIXITY
        '
        Me.CBX_LAT_FIXITY.Editable = False
        Me.CBX_LAT_FIXITY.FormattingEnabled = False
        Me.CBX_LAT_FIXITY.Id = "8bdb4669-be55-4a50-b212-9705c03845fc"
        Me.CBX_LAT_FIXITY.Items.AddRange(New Object() {"Free to rotate", "Fixed against rotation"})
        Me.CBX_LAT_FIXITY.LabelText = "Pile head is"
        Me.CBX_LAT_FIXITY.Location = New System.Drawing.Point(4, 2)
        Me.CBX_LAT_FIXITY.Name = "CBX_LAT_FIXITY"
        Me.CBX_LAT_FIXITY.Size = New System.Drawing.Size(176, 19)
        Me.CBX_LAT_FIXITY.TabIndex = 1
        '
        'CBX_MomentXX
        '
        Me.CBX_MomentXX.Editable = False
        Me.CBX_MomentXX.FormattingEnabled = False
    End Sub

End Class
