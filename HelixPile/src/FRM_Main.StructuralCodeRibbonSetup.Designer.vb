Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart6()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.BTN_STRC_US_LRFD.Id = "6439c5fa-95d3-42fb-960d-876c8139fe3a"
        Me.BTN_STRC_US_LRFD.Location = New System.Drawing.Point(2, 25)
        Me.BTN_STRC_US_LRFD.Name = "BTN_STRC_US_LRFD"
        Me.BTN_STRC_US_LRFD.Size = New System.Drawing.Size(229, 23)
        Me.BTN_STRC_US_LRFD.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_STRC_US_LRFD.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_STRC_US_LRFD.TabIndex = 6
        Me.BTN_STRC_US_LRFD.Tag = "2"
        Me.BTN_STRC_US_LRFD.Text = "USA LRFD (with global FS)"
        '
        'BTN_STRC_US_AASHTO
        '
        Me.BTN_STRC_US_AASHTO.Id = "a6949554-ab59-45d6-a8bf-99ee6efba814"
        Me.BTN_STRC_US_AASHTO.Location = New System.Drawing.Point(2, 48)
        Me.BTN_STRC_US_AASHTO.Name = "BTN_STRC_US_AASHTO"
        Me.BTN_STRC_US_AASHTO.Size = New System.Drawing.Size(229, 23)
        Me.BTN_STRC_US_AASHTO.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_STRC_US_AASHTO.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_STRC_US_AASHTO.TabIndex = 7
        Me.BTN_STRC_US_AASHTO.Tag = "4"
        Me.BTN_STRC_US_AASHTO.Text = "AASHTO (US) LRFD Settings"
        '
        'Separator2
        '
        Me.Separator2.Id = "43ec2f35-e3c3-448c-a20f-4e1b564cae17"
        Me.Separator2.Location = New System.Drawing.Point(2, 71)
        Me.Separator2.Name = "Separator2"
        Me.Separator2.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator2.Size = New System.Drawing.Size(229, 5)
        Me.Separator2.TabIndex = 10
        Me.Separator2.Text = "Separator2"
        '
        'BTN_STRC_EUR
        '
        Me.BTN_STRC_EUR.Id = "8e3f608c-eeb5-46c7-a285-9169c8893b05"
        Me.BTN_STRC_EUR.Location = New System.Drawing.Point(2, 76)
        Me.BTN_STRC_EUR.Name = "BTN_STRC_EUR"
        Me.BTN_STRC_EUR.Size = New System.Drawing.Size(229, 23)
        Me.BTN_STRC_EUR.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_STRC_EUR.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_STRC_EUR.TabIndex = 3
        Me.BTN_STRC_EUR.Tag = "0"
        Me.BTN_STRC_EUR.Text = "Use Eurocode 2, 3 Settings"
        '
        'BTN_STRC_EUR_ALLOW
        '
        Me.BTN_STRC_EUR_ALLOW.Id = "5d5dc48b-335f-4ce5-9db5-08f7d7a32360"
        Me.BTN_STRC_EUR_ALLOW.Location = New System.Drawing.Point(2, 99)
        Me.BTN_STRC_EUR_ALLOW.Name = "BTN_STRC_EUR_ALLOW"
        Me.BTN_STRC_EUR_ALLOW.Size = New System.Drawing.Size(229, 23)
        Me.BTN_STRC_EUR_ALLOW.TabIndex = 4
        Me.BTN_STRC_EUR_ALLOW.Tag = "5"
        Me.BTN_STRC_EUR_ALLOW.Text = "EC2, 3 FS= 1.5"
        '
        'Separator3
        '
        Me.Separator3.Id = "c3535577-77aa-4811-845f-cfaf1818603a"
        Me.Separator3.Location = New System.Drawing.Point(2, 122)
        Me.Separator3.Name = "Separator3"
        Me.Separator3.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator3.Size = New System.Drawing.Size(229, 5)
        Me.Separator3.TabIndex = 11
        Me.Separator3.Text = "Separator3"
        '
        'BTN_STRC_AS_2159
        '
        Me.BTN_STRC_AS_2159.Id = "74fc43bc-2824-4880-9991-d06d1bb5ce37"
        Me.BTN_STRC_AS_2159.Location = New System.Drawing.Point(2, 127)
        Me.BTN_STRC_AS_2159.Name = "BTN_STRC_AS_2159"
        Me.BTN_STRC_AS_2159.Size = New System.Drawing.Size(229, 23)
        Me.BTN_STRC_AS_2159.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_STRC_AS_2159.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_STRC_AS_2159.TabIndex = 13
        Me.BTN_STRC_AS_2159.Tag = "16"
        Me.BTN_STRC_AS_2159.Text = "AS 2159-2009 (Australia)"
        '
        'BTN_STRC_ITA
        '
        Me.BTN_STRC_ITA.Id = "3c8e49da-a991-4fd9-820e-a3c184f5b50d"
        Me.BTN_STRC_ITA.Location = New System.Drawing.Point(2, 150)
        Me.BTN_STRC_ITA.Name = "BTN_STRC_ITA"
        Me.BTN_STRC_ITA.Size = New System.Drawing.Size(229, 23)
        Me.BTN_STRC_ITA.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_STRC_ITA.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_STRC_ITA.TabIndex = 9
        Me.BTN_STRC_ITA.Tag = "3"
        Me.BTN_STRC_ITA.Text = "Italian DM08 Settings"
        '
        'RibbonDrop_SteelCode_Allow
        '
        Me.RibbonDrop_SteelCode_Allow.Enabled = False
        Me.RibbonDrop_SteelCode_Allow.Id = "777ce1ad-140c-4947-b3a0-a4f64cf4c36f"
        Me.RibbonDrop_SteelCode_Allow.InformativenessFixedLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:LargeImageWithText"
        Me.RibbonDrop_SteelCode_Allow.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:LargeImageWithText"
        Me.RibbonDrop_SteelCode_Allow.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RibbonDrop_SteelCode_Allow.LargeImages.Images"), System.Drawing.Image))})
        Me.RibbonDrop_SteelCode_Allow.Location = New System.Drawing.Point(60, 2)
        Me.RibbonDrop_SteelCode_Allow.Name = "RibbonDrop_SteelCode_Allow"
        Me.RibbonDrop_SteelCode_Allow.Popup = Me.PopupMenu7
        Me.RibbonDrop_SteelCode_Allow.ScreenTip.Caption = "Steel Design Code"
        Me.RibbonDrop_SteelCode_Allow.ScreenTip.Text = "Select the structural design code for analyzing steel members"
        Me.RibbonDrop_SteelCode_Allow.Size = New System.Drawing.Size(75, 72)
        Me.RibbonDrop_SteelCode_Allow.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RibbonDrop_SteelCode_Allow.SmallImages.Images"), System.Drawing.Image))})
        Me.RibbonDrop_SteelCode_Allow.TabIndex = 0
        Me.RibbonDrop_SteelCode_Allow.Tag = "Steel-Design: "
        Me.RibbonDrop_SteelCode_Allow.Text = "Steel-Design:"
        Me.RibbonDrop_SteelCode_Allow.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'PopupMenu7
        '
        Me.PopupMenu7.Items.AddRange(New System.Windows.Forms.Control() {Me.RBTM_ALL_ASD9, Me.RBTM_ALL_LRFD13th, Me.RBTM_ALLother_LRFD2nd, Me.Separator4, Me.RBTM_ALLother_AASHTO_ULT00, Me.RBTM_ALLother_AASHTO_ASD, Me.Separator5, Me.RBTM_ALL_NTC_2008, Me.Separator7, Me.RBTM_ALL_EC3_2007, Me.RBTM_ALL_BS_Steel, Me.RBTM_ALLother_EC3_1993, Me.RBTM_ALL_Italian_UNI})
        Me.PopupMenu7.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu7.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu7.Size = New System.Drawing.Size(100, 100)
        '
        'RBTM_ALL_ASD9
        '
        Me.RBTM_ALL_ASD9.Id = "9b632c58-c375-4b96-98e4-ceaf3d2b31db"
        Me.RBTM_ALL_ASD9.Location = New System.Drawing.Point(2, 2)
        Me.RBTM_ALL_ASD9.Name = "RBTM_ALL_ASD9"
        Me.RBTM_ALL_ASD9.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALL_ASD9.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_ALL_ASD9.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_ALL_ASD9.TabIndex = 5
        Me.RBTM_ALL_ASD9.Text = "AISC ASD9th (USA)"
        '
        'RBTM_ALL_LRFD13th
        '
        Me.RBTM_ALL_LRFD13th.Id = "58a495e0-f19d-43fa-9c5e-d1ee4cc742b3"
        Me.RBTM_ALL_LRFD13th.Location = New System.Drawing.Point(2, 25)
        Me.RBTM_ALL_LRFD13th.Name = "RBTM_ALL_LRFD13th"
        Me.RBTM_ALL_LRFD13th.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALL_LRFD13th.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_ALL_LRFD13th.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_ALL_LRFD13th.TabIndex = 6
        Me.RBTM_ALL_LRFD13th.Text = "LRFD -13th 2008 (USA)"
        '
        'RBTM_ALLother_LRFD2nd
        '
        Me.RBTM_ALLother_LRFD2nd.Id = "202f148a-7d9a-4a46-b8b7-9310c1bdb37f"
        Me.RBTM_ALLother_LRFD2nd.Location = New System.Drawing.Point(2, 48)
        Me.RBTM_ALLother_LRFD2nd.Name = "RBTM_ALLother_LRFD2nd"
        Me.RBTM_ALLother_LRFD2nd.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALLother_LRFD2nd.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_ALLother_LRFD2nd.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_ALLother_LRFD2nd.TabIndex = 10
        Me.RBTM_ALLother_LRFD2nd.Text = "LRFD 2nd, 2003 (USA)"
        Me.RBTM_ALLother_LRFD2nd.Visible = False
        '
        'Separator4
        '
        Me.Separator4.Id = "3a904b58-319a-42ee-a59c-0eef2ae10743"
        Me.Separator4.Location = New System.Drawing.Point(2, 71)
        Me.Separator4.Name = "Separator4"
        Me.Separator4.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator4.Size = New System.Drawing.Size(230, 5)
        Me.Separator4.TabIndex = 13
        Me.Separator4.Text = "Separator4"
        '
        'RBTM_ALLother_AASHTO_ULT00
        '
        Me.RBTM_ALLother_AASHTO_ULT00.Id = "9ae3e92b-8de4-4988-be2c-a7c20af6e5ab"
        Me.RBTM_ALLother_AASHTO_ULT00.Location = New System.Drawing.Point(2, 76)
        Me.RBTM_ALLother_AASHTO_ULT00.Name = "RBTM_ALLother_AASHTO_ULT00"
        Me.RBTM_ALLother_AASHTO_ULT00.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALLother_AASHTO_ULT00.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_ALLother_AASHTO_ULT00.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_ALLother_AASHTO_ULT00.TabIndex = 11
        Me.RBTM_ALLother_AASHTO_ULT00.Text = "AASHTO 2000 Strength (USA)"
        '
        'RBTM_ALLother_AASHTO_ASD
        '
        Me.RBTM_ALLother_AASHTO_ASD.Id = "bcc7f161-a4ed-4df2-ba5b-90a890196d77"
        Me.RBTM_ALLother_AASHTO_ASD.Location = New System.Drawing.Point(2, 99)
        Me.RBTM_ALLother_AASHTO_ASD.Name = "RBTM_ALLother_AASHTO_ASD"
        Me.RBTM_ALLother_AASHTO_ASD.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALLother_AASHTO_ASD.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_ALLother_AASHTO_ASD.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_ALLother_AASHTO_ASD.TabIndex = 12
        Me.RBTM_ALLother_AASHTO_ASD.Text = "AASHTO ASD, 2000 (USA)"
        '
        'Separator5
        '
        Me.Separator5.Id = "7497d5bd-e74c-45ad-a18a-a80737ccdff9"
        Me.Separator5.Location = New System.Drawing.Point(2, 122)
        Me.Separator5.Name = "Separator5"
        Me.Separator5.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator5.Size = New System.Drawing.Size(230, 5)
        Me.Separator5.TabIndex = 14
        Me.Separator5.Text = "Separator5"
        '
        'RBTM_ALL_NTC_2008
        '
        Me.RBTM_ALL_NTC_2008.Id = "f295d290-dcd3-4ea1-a79f-da990e548fdf"
        Me.RBTM_ALL_NTC_2008.Location = New System.Drawing.Point(2, 127)
        Me.RBTM_ALL_NTC_2008.Name = "RBTM_ALL_NTC_2008"
        Me.RBTM_ALL_NTC_2008.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALL_NTC_2008.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_ALL_NTC_2008.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_ALL_NTC_2008.TabIndex = 4
        Me.RBTM_ALL_NTC_2008.Text = "NTC 2008 (Italy)"
        '
        'Separator7
        '
        Me.Separator7.Id = "82829b93-7c8d-4e5f-b2bb-6fde7d009bbd"
        Me.Separator7.Location = New System.Drawing.Point(2, 150)
        Me.Separator7.Name = "Separator7"
        Me.Separator7.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator7.Size = New System.Drawing.Size(230, 5)
        Me.Separator7.TabIndex = 15
        Me.Separator7.Text = "Separator7"
        '
        'RBTM_ALL_EC3_2007
        '
        Me.RBTM_ALL_EC3_2007.Id = "53d014ac-7b4c-4552-aff1-7434368d71f0"
        Me.RBTM_ALL_EC3_2007.Location = New System.Drawing.Point(2, 155)
        Me.RBTM_ALL_EC3_2007.Name = "RBTM_ALL_EC3_2007"
        Me.RBTM_ALL_EC3_2007.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALL_EC3_2007.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_ALL_EC3_2007.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_ALL_EC3_2007.TabIndex = 3
        Me.RBTM_ALL_EC3_2007.Text = "EC3 05 (EN 1993:2005)"
        '
        'RBTM_ALL_BS_Steel
        '
        Me.RBTM_ALL_BS_Steel.Id = "05130fec-b104-4aca-ae8f-7143fb1b726c"
        Me.RBTM_ALL_BS_Steel.Location = New System.Drawing.Point(2, 178)
        Me.RBTM_ALL_BS_Steel.Name = "RBTM_ALL_BS_Steel"
        Me.RBTM_ALL_BS_Steel.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALL_BS_Steel.TabIndex = 9
        Me.RBTM_ALL_BS_Steel.Text = "BS 5950, 1990 (UK)"
        Me.RBTM_ALL_BS_Steel.Visible = False
        '
        'RBTM_ALLother_EC3_1993
        '
        Me.RBTM_ALLother_EC3_1993.Id = "44670db2-c94a-474d-bd39-7fa4d23a4840"
        Me.RBTM_ALLother_EC3_1993.Location = New System.Drawing.Point(2, 201)
        Me.RBTM_ALLother_EC3_1993.Name = "RBTM_ALLother_EC3_1993"
        Me.RBTM_ALLother_EC3_1993.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALLother_EC3_1993.TabIndex = 7
        Me.RBTM_ALLother_EC3_1993.Text = "EC3-1992"
        Me.RBTM_ALLother_EC3_1993.Visible = False
        '
        'RBTM_ALL_Italian_UNI
        '
        Me.RBTM_ALL_Italian_UNI.Id = "f85bd558-afbf-49ae-8b9b-ee05a6ed326b"
        Me.RBTM_ALL_Italian_UNI.Location = New System.Drawing.Point(2, 224)
        Me.RBTM_ALL_Italian_UNI.Name = "RBTM_ALL_Italian_UNI"
        Me.RBTM_ALL_Italian_UNI.Size = New System.Drawing.Size(230, 23)
        Me.RBTM_ALL_Italian_UNI.TabIndex = 8
        Me.RBTM_ALL_Italian_UNI.Text = "CNR UNI  10011, Italian SLU 1988"
        Me.RBTM_ALL_Italian_UNI.Visible = False
        '
        'SPLT_TimberOpts
        '
        Me.SPLT_TimberOpts.DescriptionText = Nothing
        Me.SPLT_TimberOpts.Id = "f0f7fc7b-05c3-451f-8af4-6569505889ed"
        Me.SPLT_TimberOpts.Location = New System.Drawing.Point(137, 2)
        Me.SPLT_TimberOpts.Name = "SPLT_TimberOpts"
        Me.SPLT_TimberOpts.Popup = Me.PopupMenu25
        Me.SPLT_TimberOpts.Size = New System.Drawing.Size(83, 72)
        Me.SPLT_TimberOpts.TabIndex = 10
        Me.SPLT_TimberOpts.Text = "Timber Design Options"
        '
        'PopupMenu25
        '
        Me.PopupMenu25.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_Timber_WetFactor})
        Me.PopupMenu25.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu25.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu25.Size = New System.Drawing.Size(100, 100)
        '
        'TOG_Timber_WetFactor
        '
        Me.TOG_Timber_WetFactor.Id = "39b85a91-7605-4289-a43e-4dd9b86a0665"
        Me.TOG_Timber_WetFactor.Location = New System.Drawing.Point(2, 2)
        Me.TOG_Timber_WetFactor.Name = "TOG_Timber_WetFactor"
        Me.TOG_Timber_WetFactor.Size = New System.Drawing.Size(245, 23)
        Me.TOG_Timber_WetFactor.TabIndex = 3
        Me.TOG_Timber_WetFactor.Text = "Consider wet factor for timber piles"
        '
        'BTN_StartSettings
        '
        Me.BTN_StartSettings.Id = "db3f9fa2-1f88-4e66-8ff5-40336e1f0f1d"
        Me.BTN_StartSettings.InformativenessFixedLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:LargeImageWithText"
        Me.BTN_StartSettings.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_StartSettings.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_StartSettings.Location = New System.Drawing.Point(222, 2)
        Me.BTN_StartSettings.Name = "BTN_StartSettings"
        Me.BTN_StartSettings.Size = New System.Drawing.Size(46, 72)
        Me.BTN_StartSettings.TabIndex = 7
        Me.BTN_StartSettings.Text = "General Settings"
        '
        'RDROP_STR_Standard
        '
        Me.RDROP_STR_Standard.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RDROP_STR_Standard.Id = "4b817962-604f-4f8b-aa20-bdcf43e36330"
        Me.RDROP_STR_Standard.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:LargeImageWithText"
        Me.RDROP_STR_Standard.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RDROP_STR_Standard.LargeImages.Images"), System.Drawing.Image))})
        Me.RDROP_STR_Standard.Location = New System.Drawing.Point(270, 2)
        Me.RDROP_STR_Standard.Name = "RDROP_STR_Standard"
        Me.RDROP_STR_Standard.Popup = Me.PopupMenu15
        Me.RDROP_STR_Standard.ScreenTip.Caption = "Member Designations"
        Me.RDROP_STR_Standard.ScreenTip.Text = "Select if you want to use Metric or Imperial steel and reinforcement member."
        Me.RDROP_STR_Standard.Size = New System.Drawing.Size(61, 72)
        Me.RDROP_STR_Standard.TabIndex = 9
        Me.RDROP_STR_Standard.Tag = "Members: "
        Me.RDROP_STR_Standard.Text = "Members: "
        '
        'PopupMenu15
        '
        Me.PopupMenu15.Items.AddRange(New System.Windows.Forms.Control() {Me.RBTM_STR_Standard_0, Me.RBTM_STR_Standard_1, Me.RBTM_STR_Standard_1_CAN, Me.RBTM_STR_Standard_2, Me.RBTM_STR_Standard_3, Me.RBTM_STR_Standard_4, Me.RBTM_STR_Standard_5})
        Me.PopupMenu15.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu15.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu15.Size = New System.Drawing.Size(100, 100)
        '
        'RBTM_STR_Standard_0
        '
        Me.RBTM_STR_Standard_0.Id = "a9f90c54-c73c-44e5-b1d7-6b8ad80bd868"
        Me.RBTM_STR_Standard_0.Location = New System.Drawing.Point(2, 2)
        Me.RBTM_STR_Standard_0.Name = "RBTM_STR_Standard_0"
        Me.RBTM_STR_Standard_0.Size = New System.Drawing.Size(181, 23)
        Me.RBTM_STR_Standard_0.TabIndex = 3
        Me.RBTM_STR_Standard_0.Text = "All sections"
        '
        'RBTM_STR_Standard_1
        '
        Me.RBTM_STR_Standard_1.Id = "4b5230f0-d1f7-4bb8-ba53-5054a97a8d13"
        Me.RBTM_STR_Standard_1.Location = New System.Drawing.Point(2, 25)
        Me.RBTM_STR_Standard_1.Name = "RBTM_STR_Standard_1"
        Me.RBTM_STR_Standard_1.Size = New System.Drawing.Size(181, 23)
        Me.RBTM_STR_Standard_1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_STR_Standard_1.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_STR_Standard_1.TabIndex = 4
        Me.RBTM_STR_Standard_1.Text = "US Sizes (Steel-Rebar)"
        '
        'RBTM_STR_Standard_1_CAN
        '
        Me.RBTM_STR_Standard_1_CAN.Id = "cc9cadd8-6b42-4fbb-9bfc-dfbf36128f86"
        Me.RBTM_STR_Standard_1_CAN.Location = New System.Drawing.Point(2, 48)
        Me.RBTM_STR_Standard_1_CAN.Name = "RBTM_STR_Standard_1_CAN"
        Me.RBTM_STR_Standard_1_CAN.Size = New System.Drawing.Size(181, 23)
        Me.RBTM_STR_Standard_1_CAN.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_STR_Standard_1_CAN.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_STR_Standard_1_CAN.TabIndex = 10
        Me.RBTM_STR_Standard_1_CAN.Tag = "1"
        Me.RBTM_STR_Standard_1_CAN.Text = "Canadian members"
        '
        'RBTM_STR_Standard_2
        '
        Me.RBTM_STR_Standard_2.Id = "e4690cd1-7f55-44ff-aae3-48cd87c67e77"
        Me.RBTM_STR_Standard_2.Location = New System.Drawing.Point(2, 71)
        Me.RBTM_STR_Standard_2.Name = "RBTM_STR_Standard_2"
        Me.RBTM_STR_Standard_2.Size = New System.Drawing.Size(181, 23)
        Me.RBTM_STR_Standard_2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_STR_Standard_2.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_STR_Standard_2.TabIndex = 5
        Me.RBTM_STR_Standard_2.Text = "EUR Sizes (Steel-Rebar)"
        '
        'RBTM_STR_Standard_3
        '
        Me.RBTM_STR_Standard_3.Id = "1812b6c4-6808-4c85-b125-c843b85357a9"
        Me.RBTM_STR_Standard_3.Location = New System.Drawing.Point(2, 94)
        Me.RBTM_STR_Standard_3.Name = "RBTM_STR_Standard_3"
        Me.RBTM_STR_Standard_3.Size = New System.Drawing.Size(181, 23)
        Me.RBTM_STR_Standard_3.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_STR_Standard_3.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_STR_Standard_3.TabIndex = 6
        Me.RBTM_STR_Standard_3.Text = "Universal Beam System"
        '
        'RBTM_STR_Standard_4
        '
        Me.RBTM_STR_Standard_4.Id = "b4e4b580-261b-4598-9940-474a8d39a2ca"
        Me.RBTM_STR_Standard_4.Location = New System.Drawing.Point(2, 117)
        Me.RBTM_STR_Standard_4.Name = "RBTM_STR_Standard_4"
        Me.RBTM_STR_Standard_4.Size = New System.Drawing.Size(181, 23)
        Me.RBTM_STR_Standard_4.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_STR_Standard_4.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_STR_Standard_4.TabIndex = 7
        Me.RBTM_STR_Standard_4.Text = "South Korean"
        '
        'RBTM_STR_Standard_5
        '
        Me.RBTM_STR_Standard_5.Id = "8050a8f0-16e5-42dc-b973-da3d563d8f75"
        Me.RBTM_STR_Standard_5.Location = New System.Drawing.Point(2, 140)
        Me.RBTM_STR_Standard_5.Name = "RBTM_STR_Standard_5"
        Me.RBTM_STR_Standard_5.Size = New System.Drawing.Size(181, 23)
        Me.RBTM_STR_Standard_5.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTM_STR_Standard_5.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTM_STR_Standard_5.TabIndex = 8
        Me.RBTM_STR_Standard_5.Text = "Chinese Standards"
        '
        'RibbonGroup5
        '
        Me.RibbonGroup5.Controls.Add(Me.TXT_FS_Shaft)
        Me.RibbonGroup5.Controls.Add(Me.TXT_FS_Bearing)
        Me.RibbonGroup5.Controls.Add(Me.Separator70)
        Me.RibbonGroup5.Controls.Add(Me.CHK_Use_Custom_FS_TBSTR)
        Me.RibbonGroup5.Controls.Add(Me.TXT_Tieback_FS_STR)
        Me.RibbonGroup5.DialogLauncherButtonVisible = False
        Me.RibbonGroup5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup5.Location = New System.Drawing.Point(337, 1)
        Me.RibbonGroup5.Name = "RibbonGroup5"
        Me.RibbonGroup5.Size = New System.Drawing.Size(260, 94)
        Me.RibbonGroup5.TabIndex = 5
        Me.RibbonGroup5.Text = "Safety factors"
        '
        'TXT_FS_Shaft
        '
        Me.TXT_FS_Shaft.Enabled = False
        Me.TXT_FS_Shaft.Id = "e2ec715d-c707-43e4-b52d-6c9e05f81698"
        Me.TXT_FS_Shaft.InformativenessMinimumLevel = "Elegant.Ui.TextBoxInformativenessLevel:TextBoxWithImageAndLabel"
        Me.TXT_FS_Shaft.LabelText = "Safety Factor Shaft"
        Me.TXT_FS_Shaft.Location = New System.Drawing.Point(4, 2)
        Me.TXT_FS_Shaft.MinimumSize = New System.Drawing.Size(130, 22)
        Me.TXT_FS_Shaft.Name = "TXT_FS_Shaft"
        Me.TXT_FS_Shaft.ScreenTip.Caption = "Geotechnical Safety Factor on Tiebacks"
        Me.TXT_FS_Shaft.ScreenTip.Text = "This factor is used to divide the ultimate pullout resistance of tiebacks and thi" &
    "s way get the permissible anchor load. Please see the theory manual."
        Me.TXT_FS_Shaft.Size = New System.Drawing.Size(159, 24)
        Me.TXT_FS_Shaft.TabIndex = 2
        Me.TXT_FS_Shaft.Text = "1"
        Me.TXT_FS_Shaft.TextEditorWidth = 52
        '
        'TXT_FS_Bearing
        '
        Me.TXT_FS_Bearing.Enabled = False
        Me.TXT_FS_Bearing.Id = "82856d21-203c-47af-867c-e53ea0583cf1"
        Me.TXT_FS_Bearing.InformativenessMinimumLevel = "Elegant.Ui.TextBoxInformativenessLevel:TextBoxWithImageAndLabel"
        Me.TXT_FS_Bearing.LabelText = "Safety Factor Bearing"
        Me.TXT_FS_Bearing.Location = New System.Drawing.Point(4, 26)
        Me.TXT_FS_Bearing.MinimumSize = New System.Drawing.Size(130, 22)
        Me.TXT_FS_Bearing.Name = "TXT_FS_Bearing"
        Me.TXT_FS_Bearing.ScreenTip.Caption = "Geotechnical Safety Factor on Tiebacks"
        Me.TXT_FS_Bearing.ScreenTip.Text = "This factor is used to divide the ultimate pullout resistance of tiebacks and thi" &
    "s way get the permissible anchor load. Please see the theory manual."
        Me.TXT_FS_Bearing.Size = New System.Drawing.Size(159, 24)
        Me.TXT_FS_Bearing.TabIndex = 6
        Me.TXT_FS_Bearing.Text = "1"
        Me.TXT_FS_Bearing.TextEditorWidth = 39
        '
        'Separator70
        '
        Me.Separator70.Id = "cf6f3643-8196-4088-b7fb-67fa027a665a"
        Me.Separator70.Location = New System.Drawing.Point(166, 6)
        Me.Separator70.Name = "Separator70"
        Me.Separator70.Size = New System.Drawing.Size(3, 61)
        Me.Separator70.TabIndex = 3
        Me.Separator70.Text = "Separator70"
        '
        'CHK_Use_Custom_FS_TBSTR
        '
        Me.CHK_Use_Custom_FS_TBSTR.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.CHK_Use_Custom_FS_TBSTR.Id = "9d78cbbf-73f7-4146-b2bf-3912d0cc50e5"
        Me.CHK_Use_Custom_FS_TBSTR.Location = New System.Drawing.Point(172, 2)
        Me.CHK_Use_Custom_FS_TBSTR.Name = "CHK_Use_Custom_FS_TBSTR"
        Me.CHK_Use_Custom_FS_TBSTR.ScreenTip.Caption = "Tieback Pullout Resistance"
        Me.CHK_Use_Custom_FS_TBSTR.ScreenTip.Text = "Select this option to use one factor to divide the ultimate pullout resistance of " &
    "all tiebacks and calculate the permissible anchor load. Please see the theory ma" &
    "nual"
        Me.CHK_Use_Custom_FS_TBSTR.Size = New System.Drawing.Size(82, 24)
        Me.CHK_Use_Custom_FS_TBSTR.TabIndex = 7
        Me.CHK_Use_Custom_FS_TBSTR.Text = "Custom STR"
        '
        'TXT_Tieback_FS_STR
        '
        Me.TXT_Tieback_FS_STR.Enabled = False
        Me.TXT_Tieback_FS_STR.Id = "b9bd29fc-aeab-4394-87a9-816da3326833"
        Me.TXT_Tieback_FS_STR.LabelText = "STR.des"
        Me.TXT_Tieback_FS_STR.Location = New System.Drawing.Point(172, 26)
        Me.TXT_Tieback_FS_STR.Name = "TXT_Tieback_FS_STR"
        Me.TXT_Tieback_FS_STR.ScreenTip.Caption = "Steel design material factor"
        Me.TXT_Tieback_FS_STR.ScreenTip.Text = resources.GetString("TXT_Tieback_FS_STR.ScreenTip.Text")
        Me.TXT_Tieback_FS_STR.Size = New System.Drawing.Size(83, 24)
        Me.TXT_Tieback_FS_STR.TabIndex = 5
        Me.TXT_Tieback_FS_STR.Text = "0.6"
        Me.TXT_Tieback_FS_STR.TextEditorWidth = 33
        '
        'RibbonGroup55
        '
        Me.RibbonGroup55.Controls.Add(Me.TOG_UseMobAxialSTR)
        Me.RibbonGroup55.Controls.Add(Me.CHK_Use_WallFS)
        Me.RibbonGroup55.Controls.Add(Me.RTXT_Wall_STR_FS)
        Me.RibbonGroup55.Controls.Add(Me.CBX_PileSTRmethod)
        Me.RibbonGroup55.DialogLauncherButtonVisible = False
        Me.RibbonGroup55.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup55.Location = New System.Drawing.Point(597, 1)
        Me.RibbonGroup55.Name = "RibbonGroup55"
        Me.RibbonGroup55.Size = New System.Drawing.Size(290, 94)
        Me.RibbonGroup55.TabIndex = 7
        Me.RibbonGroup55.Text = "Structural factors"
        '
        'TOG_UseMobAxialSTR
        '
        Me.TOG_UseMobAxialSTR.Id = "963f6ab4-b8bb-4100-9e5c-3f177084acd9"
        Me.TOG_UseMobAxialSTR.Location = New System.Drawing.Point(4, 2)
        Me.TOG_UseMobAxialSTR.Name = "TOG_UseMobAxialSTR"
        Me.TOG_UseMobAxialSTR.Size = New System.Drawing.Size(81, 72)
        Me.TOG_UseMobAxialSTR.TabIndex = 11
        Me.TOG_UseMobAxialSTR.Text = "Use mob. axial for STR checks"
        '
        'CHK_Use_WallFS
        '
        Me.CHK_Use_WallFS.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.CHK_Use_WallFS.Id = "5f2a729f-2830-40a7-aff2-1bbb595be38f"
        Me.CHK_Use_WallFS.Location = New System.Drawing.Point(87, 2)
        Me.CHK_Use_WallFS.Name = "CHK_Use_WallFS"
        Me.CHK_Use_WallFS.ScreenTip.Caption = "Divide Wall Ultimate Capacity"
        Me.CHK_Use_WallFS.ScreenTip.Text = resources.GetString("CHK_Use_WallFS.ScreenTip.Text")
        Me.CHK_Use_WallFS.Size = New System.Drawing.Size(198, 24)
        Me.CHK_Use_WallFS.TabIndex = 0
        Me.CHK_Use_WallFS.Text = "Adjust ultimate STR capacity by FS"
        '
        'RTXT_Wall_STR_FS
        '
        Me.RTXT_Wall_STR_FS.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RTXT_Wall_STR_FS.Id = "db15b13d-e839-454d-a5ee-4d80207f7525"
        Me.RTXT_Wall_STR_FS.LabelText = "Safety Factor"
        Me.RTXT_Wall_STR_FS.Location = New System.Drawing.Point(87, 26)
        Me.RTXT_Wall_STR_FS.Name = "RTXT_Wall_STR_FS"
        Me.RTXT_Wall_STR_FS.ScreenTip.Caption = "Wall STR Safety Factor"
        Me.RTXT_Wall_STR_FS.ScreenTip.Text = resources.GetString("RTXT_Wall_STR_FS.ScreenTip.Text")
        Me.RTXT_Wall_STR_FS.Size = New System.Drawing.Size(124, 24)
        Me.RTXT_Wall_STR_FS.TabIndex = 2
        Me.RTXT_Wall_STR_FS.Text = "1"
        Me.RTXT_Wall_STR_FS.TextEditorWidth = 48
        '
        'CBX_PileSTRmethod
        '
        Me.CBX_PileSTRmethod.Editable = False
        Me.CBX_PileSTRmethod.FormattingEnabled = False
        Me.CBX_PileSTRmethod.Id = "fe8873c5-864c-4dab-b8c2-17ce463aaeff"
        Me.CBX_PileSTRmethod.LabelText = "Method"
        Me.CBX_PileSTRmethod.Location = New System.Drawing.Point(87, 50)
        Me.CBX_PileSTRmethod.Name = "CBX_PileSTRmethod"
        Me.CBX_PileSTRmethod.Size = New System.Drawing.Size(198, 24)
        Me.CBX_PileSTRmethod.TabIndex = 3
        Me.CBX_PileSTRmethod.TextEditorWidth = 134
        '
        'RibbonGroup29
        '
        Me.RibbonGroup29.Controls.Add(Me.Panel2)
        Me.RibbonGroup29.DialogLauncherButtonVisible = False
        Me.RibbonGroup29.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupInformativenessLevel:Expanded"
        Me.RibbonGroup29.Location = New System.Drawing.Point(887, 1)
        Me.RibbonGroup29.Name = "RibbonGroup29"
        Me.RibbonGroup29.Size = New System.Drawing.Size(137, 94)
        Me.RibbonGroup29.TabIndex = 11
        Me.RibbonGroup29.Text = "Load combinations"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.RBTN_SCODES_EDIT)
        Me.Panel2.Controls.Add(Me.LABEL_SOILCODE)
        Me.Panel2.Controls.Add(Me.RibbonDrop_SCODE)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(3, 2)
        Me.Panel2.MaximumSize = New System.Drawing.Size(130, 67)
        Me.Panel2.MinimumSize = New System.Drawing.Size(130, 67)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(130, 67)
        Me.Panel2.TabIndex = 9
        Me.Panel2.Text = "Panel2"
        '
        'RBTN_SCODES_EDIT
        '
        Me.RBTN_SCODES_EDIT.DescriptionText = Nothing
        Me.RBTN_SCODES_EDIT.DropDownScreenTip.Caption = "Multiple Design Approach Cases"
        Me.RBTN_SCODES_EDIT.DropDownScreenTip.Text = "Generate multiple design approach cases or edit user defined cases."
        Me.RBTN_SCODES_EDIT.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_SCODES_EDIT.Id = "b2800f3c-32c0-4866-8f82-fb09846d97de"
        Me.RBTN_SCODES_EDIT.Location = New System.Drawing.Point(64, 0)
        Me.RBTN_SCODES_EDIT.MaximumSize = New System.Drawing.Size(65, 30)
        Me.RBTN_SCODES_EDIT.MinimumSize = New System.Drawing.Size(65, 30)
        Me.RBTN_SCODES_EDIT.Name = "RBTN_SCODES_EDIT"
        Me.RBTN_SCODES_EDIT.Popup = Me.PopupMenu3
        Me.RBTN_SCODES_EDIT.Size = New System.Drawing.Size(65, 30)
        Me.RBTN_SCODES_EDIT.TabIndex = 6
        Me.RBTN_SCODES_EDIT.Text = "Mult."
        '
        'PopupMenu3
        '
        Me.PopupMenu3.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_SCODES_GEN_AASHTO_9th, Me.BTN_SCODES_GEN_AASHTO_8th, Me.BTN_SCODES_GEN_AASHTO2012, Me.BTN_SCODES_GEN_AASHTO2010, Me.BTN_CAN_2018, Me.BTN_CAN_2018_CRANES, Me.BTN_SCODES_GEN_EUR07, Me.BTN_SCODES_GEN_DM08, Me.BTN_SCODES_GEN_DIN, Me.BTN_SCODES_GEN_GR, Me.BTN_SCODES_GEN_XP94, Me.BTN_SCODES_GEN_ASCE722_ASD, Me.BTN_SCODES_GEN_ASCE722_LRFD, Me.BTN_SCODES_GEN_ASNZ1002, Me.BTN_ASNZS_1170_NoARR, Me.BTN_SCODES_CALTRANS_2019_FULL, Me.BTN_SCODES_CALTRANS_2019_ABUTMENTS})
        Me.PopupMenu3.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu3.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.PopupMenu3.Size = New System.Drawing.Size(100, 100)
        '
        'BTN_SCODES_GEN_AASHTO_9th
        '
        Me.BTN_SCODES_GEN_AASHTO_9th.Id = "f36be497-089d-47c6-8f8f-fe4952a7725a"
        Me.BTN_SCODES_GEN_AASHTO_9th.Location = New System.Drawing.Point(2, 2)
        Me.BTN_SCODES_GEN_AASHTO_9th.Name = "BTN_SCODES_GEN_AASHTO_9th"
        Me.BTN_SCODES_GEN_AASHTO_9th.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_AASHTO_9th.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_AASHTO_9th.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_AASHTO_9th.TabIndex = 12
        Me.BTN_SCODES_GEN_AASHTO_9th.Tag = "18"
        Me.BTN_SCODES_GEN_AASHTO_9th.Text = "Generate all AASHTO LRFD 9th load combinations (USA)"
        '
        'BTN_SCODES_GEN_AASHTO_8th
        '
        Me.BTN_SCODES_GEN_AASHTO_8th.Id = "d655c236-6b75-4ec8-84c8-af85bb762bf5"
        Me.BTN_SCODES_GEN_AASHTO_8th.Location = New System.Drawing.Point(2, 25)
        Me.BTN_SCODES_GEN_AASHTO_8th.Name = "BTN_SCODES_GEN_AASHTO_8th"
        Me.BTN_SCODES_GEN_AASHTO_8th.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_AASHTO_8th.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_AASHTO_8th.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_AASHTO_8th.TabIndex = 11
        Me.BTN_SCODES_GEN_AASHTO_8th.Tag = "20"
        Me.BTN_SCODES_GEN_AASHTO_8th.Text = "Generate all AASHTO LRFD 8th load combinations (USA)"
        '
        'BTN_SCODES_GEN_AASHTO2012
        '
        Me.BTN_SCODES_GEN_AASHTO2012.Id = "af9f5db2-f8cc-4ba3-8b2e-4a56564a88bc"
        Me.BTN_SCODES_GEN_AASHTO2012.Location = New System.Drawing.Point(2, 48)
        Me.BTN_SCODES_GEN_AASHTO2012.Name = "BTN_SCODES_GEN_AASHTO2012"
        Me.BTN_SCODES_GEN_AASHTO2012.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_AASHTO2012.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_AASHTO2012.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_AASHTO2012.TabIndex = 10
        Me.BTN_SCODES_GEN_AASHTO2012.Tag = "19"
        Me.BTN_SCODES_GEN_AASHTO2012.Text = "Generate all AASHTO LRFD 6th load combinations (USA)"
        '
        'BTN_SCODES_GEN_AASHTO2010
        '
        Me.BTN_SCODES_GEN_AASHTO2010.Id = "15ac4541-08ef-41dc-9506-f773f5293213"
        Me.BTN_SCODES_GEN_AASHTO2010.Location = New System.Drawing.Point(2, 71)
        Me.BTN_SCODES_GEN_AASHTO2010.Name = "BTN_SCODES_GEN_AASHTO2010"
        Me.BTN_SCODES_GEN_AASHTO2010.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_AASHTO2010.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_AASHTO2010.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_AASHTO2010.TabIndex = 3
        Me.BTN_SCODES_GEN_AASHTO2010.Tag = "7"
        Me.BTN_SCODES_GEN_AASHTO2010.Text = "Generate all AASHTO LRFD 5th load combinations (USA)"
        '
        'BTN_CAN_2018
        '
        Me.BTN_CAN_2018.Id = "335ac1f6-a9d2-44cc-9aa3-8d73c1992106"
        Me.BTN_CAN_2018.Location = New System.Drawing.Point(2, 94)
        Me.BTN_CAN_2018.Name = "BTN_CAN_2018"
        Me.BTN_CAN_2018.Size = New System.Drawing.Size(357, 23)
        Me.BTN_CAN_2018.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_CAN_2018.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_CAN_2018.TabIndex = 14
        Me.BTN_CAN_2018.Tag = "21"
        Me.BTN_CAN_2018.Text = "Canadian Building Code 2018 (without crane loads)"
        '
        'BTN_CAN_2018_CRANES
        '
        Me.BTN_CAN_2018_CRANES.Id = "e501dbde-ecae-47b5-8c39-c8b9b81dc6bd"
        Me.BTN_CAN_2018_CRANES.Location = New System.Drawing.Point(2, 117)
        Me.BTN_CAN_2018_CRANES.Name = "BTN_CAN_2018_CRANES"
        Me.BTN_CAN_2018_CRANES.Size = New System.Drawing.Size(357, 23)
        Me.BTN_CAN_2018_CRANES.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_CAN_2018_CRANES.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_CAN_2018_CRANES.TabIndex = 15
        Me.BTN_CAN_2018_CRANES.Tag = "22"
        Me.BTN_CAN_2018_CRANES.Text = "Canadian Building Code 2018 with Crane Loads"
        '
        'BTN_SCODES_GEN_EUR07
        '
        Me.BTN_SCODES_GEN_EUR07.Id = "1c91a31c-854f-41cc-8780-d4580233908f"
        Me.BTN_SCODES_GEN_EUR07.Location = New System.Drawing.Point(2, 140)
        Me.BTN_SCODES_GEN_EUR07.Name = "BTN_SCODES_GEN_EUR07"
        Me.BTN_SCODES_GEN_EUR07.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_EUR07.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_EUR07.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_EUR07.TabIndex = 4
        Me.BTN_SCODES_GEN_EUR07.Tag = "2"
        Me.BTN_SCODES_GEN_EUR07.Text = "Generate all Eurocode cases (EUR07)"
        '
        'BTN_SCODES_GEN_DM08
        '
        Me.BTN_SCODES_GEN_DM08.Id = "6e693788-31d3-488f-bb00-432c6a272aca"
        Me.BTN_SCODES_GEN_DM08.Location = New System.Drawing.Point(2, 163)
        Me.BTN_SCODES_GEN_DM08.Name = "BTN_SCODES_GEN_DM08"
        Me.BTN_SCODES_GEN_DM08.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_DM08.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_DM08.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_DM08.TabIndex = 5
        Me.BTN_SCODES_GEN_DM08.Tag = "3"
        Me.BTN_SCODES_GEN_DM08.Text = "General all DM08 cases (Italia)"
        '
        'BTN_SCODES_GEN_DIN
        '
        Me.BTN_SCODES_GEN_DIN.Id = "5228a456-4ad6-43a3-a4f8-6db7c01742f6"
        Me.BTN_SCODES_GEN_DIN.Location = New System.Drawing.Point(2, 186)
        Me.BTN_SCODES_GEN_DIN.Name = "BTN_SCODES_GEN_DIN"
        Me.BTN_SCODES_GEN_DIN.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_DIN.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_DIN.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_DIN.TabIndex = 6
        Me.BTN_SCODES_GEN_DIN.Tag = "6"
        Me.BTN_SCODES_GEN_DIN.Text = "Generate all DIN-1054 cases (2005 Germany)"
        '
        'BTN_SCODES_GEN_GR
        '
        Me.BTN_SCODES_GEN_GR.Id = "2b067555-44cb-4c54-8a85-2b6adc648755"
        Me.BTN_SCODES_GEN_GR.Location = New System.Drawing.Point(2, 209)
        Me.BTN_SCODES_GEN_GR.Name = "BTN_SCODES_GEN_GR"
        Me.BTN_SCODES_GEN_GR.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_GR.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_GR.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_GR.TabIndex = 7
        Me.BTN_SCODES_GEN_GR.Tag = "4"
        Me.BTN_SCODES_GEN_GR.Text = "General all EC7 cases (Greece)"
        '
        'BTN_SCODES_GEN_XP94
        '
        Me.BTN_SCODES_GEN_XP94.Id = "b7d625c7-cc6a-4550-98d2-6c84be73fa30"
        Me.BTN_SCODES_GEN_XP94.Location = New System.Drawing.Point(2, 232)
        Me.BTN_SCODES_GEN_XP94.Name = "BTN_SCODES_GEN_XP94"
        Me.BTN_SCODES_GEN_XP94.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_XP94.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_XP94.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_XP94.TabIndex = 8
        Me.BTN_SCODES_GEN_XP94.Tag = "5"
        Me.BTN_SCODES_GEN_XP94.Text = "Generate all XP94 cases (France - Soil nail walls)"
        '
        'BTN_SCODES_GEN_ASCE722_ASD
        '
        Me.BTN_SCODES_GEN_ASCE722_ASD.Id = "cc2ae6dc-10c5-4f2a-9e48-e531c3980d5b"
        Me.BTN_SCODES_GEN_ASCE722_ASD.Location = New System.Drawing.Point(2, 255)
        Me.BTN_SCODES_GEN_ASCE722_ASD.Name = "BTN_SCODES_GEN_ASCE722_ASD"
        Me.BTN_SCODES_GEN_ASCE722_ASD.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_ASCE722_ASD.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_ASCE722_ASD.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_ASCE722_ASD.TabIndex = 17
        Me.BTN_SCODES_GEN_ASCE722_ASD.Tag = "34"
        Me.BTN_SCODES_GEN_ASCE722_ASD.Text = "ASCE 7-22 SEI ASD"
        '
        'BTN_SCODES_GEN_ASCE722_LRFD
        '
        Me.BTN_SCODES_GEN_ASCE722_LRFD.Id = "8b31170a-653a-4fcb-b0ba-5af3c5b2160f"
        Me.BTN_SCODES_GEN_ASCE722_LRFD.Location = New System.Drawing.Point(2, 278)
        Me.BTN_SCODES_GEN_ASCE722_LRFD.Name = "BTN_SCODES_GEN_ASCE722_LRFD"
        Me.BTN_SCODES_GEN_ASCE722_LRFD.Size = New System.Drawing.Size(357, 23)
        Me.BTN_SCODES_GEN_ASCE722_LRFD.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SCODES_GEN_ASCE722_LRFD.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SCODES_GEN_ASCE722_LRFD.TabIndex = 18
        Me.BTN_SCODES_GEN_ASCE722_LRFD.Tag = "32"
    End Sub

End Class
