Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart10()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.RGB_HelicalResults.Text = "Pile results (GEO)"
        '
        'TOG_ShowCritical
        '
        Me.TOG_ShowCritical.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ShowCritical.Id = "eacaf66f-b131-4c4f-b4f8-d3abb57deff4"
        Me.TOG_ShowCritical.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ShowCritical.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowCritical.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowCritical.Location = New System.Drawing.Point(4, 2)
        Me.TOG_ShowCritical.Name = "TOG_ShowCritical"
        Me.TOG_ShowCritical.Pressed = True
        Me.TOG_ShowCritical.ScreenTip.Caption = "Show the controlling failure mode"
        Me.TOG_ShowCritical.ScreenTip.Text = "Shows the controlling failure mode (geotechnical)"
        Me.TOG_ShowCritical.Size = New System.Drawing.Size(26, 24)
        Me.TOG_ShowCritical.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowCritical.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowCritical.TabIndex = 1
        Me.TOG_ShowCritical.Tag = "4"
        Me.TOG_ShowCritical.Text = "Show critical condition"
        '
        'TOG_ShowCylinder
        '
        Me.TOG_ShowCylinder.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ShowCylinder.Id = "b4ba03de-9f22-4aac-8d6e-f8afd23d5b32"
        Me.TOG_ShowCylinder.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ShowCylinder.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowCylinder.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowCylinder.Location = New System.Drawing.Point(4, 26)
        Me.TOG_ShowCylinder.Name = "TOG_ShowCylinder"
        Me.TOG_ShowCylinder.ScreenTip.Caption = "Show the cylinder failure mode"
        Me.TOG_ShowCylinder.ScreenTip.Text = "Show the cylinder failure mode"
        Me.TOG_ShowCylinder.Size = New System.Drawing.Size(26, 24)
        Me.TOG_ShowCylinder.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowCylinder.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowCylinder.TabIndex = 2
        Me.TOG_ShowCylinder.Tag = "4"
        Me.TOG_ShowCylinder.Text = "Show cylinder failure"
        '
        'TOG_ShowPlateMethod
        '
        Me.TOG_ShowPlateMethod.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ShowPlateMethod.Id = "f4356edc-2a95-445f-bcdf-8d7dd64b854a"
        Me.TOG_ShowPlateMethod.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ShowPlateMethod.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowPlateMethod.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowPlateMethod.Location = New System.Drawing.Point(4, 50)
        Me.TOG_ShowPlateMethod.Name = "TOG_ShowPlateMethod"
        Me.TOG_ShowPlateMethod.ScreenTip.Caption = "Show the individual plate failure mode"
        Me.TOG_ShowPlateMethod.ScreenTip.Text = "Show the individual plate failure mode"
        Me.TOG_ShowPlateMethod.Size = New System.Drawing.Size(26, 24)
        Me.TOG_ShowPlateMethod.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowPlateMethod.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowPlateMethod.TabIndex = 3
        Me.TOG_ShowPlateMethod.Tag = "4"
        Me.TOG_ShowPlateMethod.Text = "Show individual plate method"
        '
        'Separator8
        '
        Me.Separator8.Id = "a55ae6a5-1617-4d5b-9894-3f7ba16db67b"
        Me.Separator8.Location = New System.Drawing.Point(33, 6)
        Me.Separator8.Name = "Separator8"
        Me.Separator8.Size = New System.Drawing.Size(3, 61)
        Me.Separator8.TabIndex = 5
        Me.Separator8.Text = "Separator8"
        '
        'TOG_ShowTension
        '
        Me.TOG_ShowTension.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ShowTension.Id = "213a0e3b-ec42-419e-af13-0cee9ea3e490"
        Me.TOG_ShowTension.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ShowTension.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowTension.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowTension.Location = New System.Drawing.Point(39, 2)
        Me.TOG_ShowTension.Name = "TOG_ShowTension"
        Me.TOG_ShowTension.ScreenTip.Caption = "Show tension capacities"
        Me.TOG_ShowTension.ScreenTip.Text = "Shows the tension capacity failure mode"
        Me.TOG_ShowTension.Size = New System.Drawing.Size(149, 24)
        Me.TOG_ShowTension.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowTension.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowTension.TabIndex = 6
        Me.TOG_ShowTension.Tag = "4"
        Me.TOG_ShowTension.Text = "Show tension condition"
        '
        'TOG_ShowAllGEOcaps
        '
        Me.TOG_ShowAllGEOcaps.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ShowAllGEOcaps.Id = "680609f0-2846-4cef-8df5-fcccb5209319"
        Me.TOG_ShowAllGEOcaps.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ShowAllGEOcaps.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowAllGEOcaps.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowAllGEOcaps.Location = New System.Drawing.Point(39, 26)
        Me.TOG_ShowAllGEOcaps.Name = "TOG_ShowAllGEOcaps"
        Me.TOG_ShowAllGEOcaps.ScreenTip.Caption = "Show geotechnical capacities for all modes"
        Me.TOG_ShowAllGEOcaps.ScreenTip.Text = "Shows the geotechnical capacities for both plate and cylinder modes."
        Me.TOG_ShowAllGEOcaps.Size = New System.Drawing.Size(131, 24)
        Me.TOG_ShowAllGEOcaps.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowAllGEOcaps.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowAllGEOcaps.TabIndex = 18
        Me.TOG_ShowAllGEOcaps.Tag = "4"
        Me.TOG_ShowAllGEOcaps.Text = "Show all failure caps"
        '
        'BTN_StressPoints
        '
        Me.BTN_StressPoints.Id = "e0d7d1f2-4d4e-4c33-8cc8-8ddb2dd653cb"
        Me.BTN_StressPoints.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_StressPoints.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_StressPoints.Location = New System.Drawing.Point(39, 50)
        Me.BTN_StressPoints.Name = "BTN_StressPoints"
        Me.BTN_StressPoints.ScreenTip.Caption = "Show the stress points (nodes) along the pile"
        Me.BTN_StressPoints.ScreenTip.Text = "Show the stress points along the pile"
        Me.BTN_StressPoints.Size = New System.Drawing.Size(91, 24)
        Me.BTN_StressPoints.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_StressPoints.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.BTN_StressPoints.TabIndex = 14
        Me.BTN_StressPoints.Text = "Stress points"
        '
        'RBTN_Results_Axial_Ult
        '
        Me.RBTN_Results_Axial_Ult.Id = "8f5f65b3-5cbb-48c8-8e9a-bff8d846a2d5"
        Me.RBTN_Results_Axial_Ult.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_Axial_Ult.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Axial_Ult.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Axial_Ult.Location = New System.Drawing.Point(190, 2)
        Me.RBTN_Results_Axial_Ult.Name = "RBTN_Results_Axial_Ult"
        Me.RBTN_Results_Axial_Ult.Pressed = True
        Me.RBTN_Results_Axial_Ult.ScreenTip.Caption = "Ultimage geotechnical capacity vs. Elevation"
        Me.RBTN_Results_Axial_Ult.ScreenTip.Text = "Displays the calculated ultimate geotechnical capacity vs. elevation when a depth " &
    "analysis is performed."
        Me.RBTN_Results_Axial_Ult.Size = New System.Drawing.Size(111, 24)
        Me.RBTN_Results_Axial_Ult.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Axial_Ult.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Axial_Ult.TabIndex = 17
        Me.RBTN_Results_Axial_Ult.Tag = "2"
        Me.RBTN_Results_Axial_Ult.Text = "Ult. geotech cap"
        '
        'RBTN_Results_Axial
        '
        Me.RBTN_Results_Axial.Id = "4ecc023b-250e-430f-836c-95a0b3ecd0de"
        Me.RBTN_Results_Axial.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_Axial.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Axial.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Axial.Location = New System.Drawing.Point(190, 26)
        Me.RBTN_Results_Axial.Name = "RBTN_Results_Axial"
        Me.RBTN_Results_Axial.Pressed = True
        Me.RBTN_Results_Axial.ScreenTip.Caption = "Design geotechnical capacity vs. depth"
        Me.RBTN_Results_Axial.ScreenTip.Text = "Displays the design geotechnical capacity vs. depth"
        Me.RBTN_Results_Axial.Size = New System.Drawing.Size(157, 24)
        Me.RBTN_Results_Axial.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Axial.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Axial.TabIndex = 6
        Me.RBTN_Results_Axial.Tag = "2"
        Me.RBTN_Results_Axial.Text = "Geotech capacity vs Elev."
        '
        'RBTN_LoadTestData
        '
        Me.RBTN_LoadTestData.Id = "37246a76-25ce-4b56-966a-3b95eceb771e"
        Me.RBTN_LoadTestData.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_LoadTestData.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_LoadTestData.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_LoadTestData.Location = New System.Drawing.Point(190, 50)
        Me.RBTN_LoadTestData.Name = "RBTN_LoadTestData"
        Me.RBTN_LoadTestData.Pressed = True
        Me.RBTN_LoadTestData.ScreenTip.Caption = "Axial load tests"
        Me.RBTN_LoadTestData.ScreenTip.Text = "Displays the axial load test data when they have been defined."
        Me.RBTN_LoadTestData.Size = New System.Drawing.Size(101, 24)
        Me.RBTN_LoadTestData.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_LoadTestData.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_LoadTestData.TabIndex = 10
        Me.RBTN_LoadTestData.Tag = "2"
        Me.RBTN_LoadTestData.Text = "Load Test data"
        '
        'Separator12
        '
        Me.Separator12.Id = "6a74394d-fa60-428f-8b27-8859077c1725"
        Me.Separator12.Location = New System.Drawing.Point(350, 6)
        Me.Separator12.Name = "Separator12"
        Me.Separator12.Size = New System.Drawing.Size(3, 61)
        Me.Separator12.TabIndex = 8
        Me.Separator12.Text = "Separator12"
        '
        'BTN_PY_SoilSprings
        '
        Me.BTN_PY_SoilSprings.Id = "3b57c95a-7f54-48cf-b295-5d6a875f00b7"
        Me.BTN_PY_SoilSprings.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_PY_SoilSprings.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_PY_SoilSprings.Location = New System.Drawing.Point(356, 2)
        Me.BTN_PY_SoilSprings.Name = "BTN_PY_SoilSprings"
        Me.BTN_PY_SoilSprings.Size = New System.Drawing.Size(106, 24)
        Me.BTN_PY_SoilSprings.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(Nothing, Global.System.Drawing.Image))})
        Me.BTN_PY_SoilSprings.TabIndex = 19
        Me.BTN_PY_SoilSprings.Text = "T-z Soil Springs"
        '
        'RBTN_Results_Settlement2
        '
        Me.RBTN_Results_Settlement2.Id = "9bd35ccb-a04a-4f72-a853-4c2e5bf0dfe9"
        Me.RBTN_Results_Settlement2.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_Settlement2.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Settlement2.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Settlement2.Location = New System.Drawing.Point(356, 26)
        Me.RBTN_Results_Settlement2.Name = "RBTN_Results_Settlement2"
        Me.RBTN_Results_Settlement2.Pressed = True
        Me.RBTN_Results_Settlement2.ScreenTip.Caption = "Axial load vs. pile settlement"
        Me.RBTN_Results_Settlement2.ScreenTip.Text = "Displays the axial load vs. pile head settlement graph when a settlement analysis " &
    "has been performed."
        Me.RBTN_Results_Settlement2.Size = New System.Drawing.Size(126, 24)
        Me.RBTN_Results_Settlement2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Settlement2.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Settlement2.TabIndex = 7
        Me.RBTN_Results_Settlement2.Tag = "2"
        Me.RBTN_Results_Settlement2.Text = "Settlement analysis"
        '
        'BTN_PY_Table
        '
        Me.BTN_PY_Table.Id = "245de3e7-7947-4774-8cdb-4c0833f7c2a6"
        Me.BTN_PY_Table.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_PY_Table.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_PY_Table.Location = New System.Drawing.Point(356, 50)
        Me.BTN_PY_Table.Name = "BTN_PY_Table"
        Me.BTN_PY_Table.Size = New System.Drawing.Size(119, 24)
        Me.BTN_PY_Table.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_PY_Table.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.BTN_PY_Table.TabIndex = 9
        Me.BTN_PY_Table.Text = "Settlement results"
        '
        'Separator13
        '
        Me.Separator13.Id = "d48d6b46-261c-4898-9316-6c1d9a8e5d3e"
        Me.Separator13.Location = New System.Drawing.Point(485, 6)
        Me.Separator13.Name = "Separator13"
        Me.Separator13.Size = New System.Drawing.Size(3, 61)
        Me.Separator13.TabIndex = 11
        Me.Separator13.Text = "Separator13"
        '
        'TOG_ShearStrength
        '
        Me.TOG_ShearStrength.Id = "a3b50d3f-de52-4a1a-8ad9-acd22fa03902"
        Me.TOG_ShearStrength.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ShearStrength.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShearStrength.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShearStrength.Location = New System.Drawing.Point(491, 2)
        Me.TOG_ShearStrength.Name = "TOG_ShearStrength"
        Me.TOG_ShearStrength.Size = New System.Drawing.Size(47, 24)
        Me.TOG_ShearStrength.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShearStrength.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShearStrength.TabIndex = 4
        Me.TOG_ShearStrength.Text = "Side"
        '
        'TOG_SuOrC
        '
        Me.TOG_SuOrC.Id = "fd00aa0d-ea97-4722-b2ae-39e3657614a2"
        Me.TOG_SuOrC.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_SuOrC.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SuOrC.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_SuOrC.Location = New System.Drawing.Point(491, 26)
        Me.TOG_SuOrC.Name = "TOG_SuOrC"
        Me.TOG_SuOrC.Size = New System.Drawing.Size(64, 24)
        Me.TOG_SuOrC.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_SuOrC.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_SuOrC.TabIndex = 21
        Me.TOG_SuOrC.Text = "Su or c'"
        '
        'Separator17
        '
        Me.Separator17.Id = "fbf43b8a-6c68-4376-a233-d10b1b148779"
        Me.Separator17.Location = New System.Drawing.Point(558, 6)
        Me.Separator17.Name = "Separator17"
        Me.Separator17.Size = New System.Drawing.Size(3, 61)
        Me.Separator17.TabIndex = 20
        Me.Separator17.Text = "Separator17"
        '
        'TOG_RES_Torque
        '
        Me.TOG_RES_Torque.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_Torque.Id = "d34a2383-fe01-4e55-8239-ae5f4207237d"
        Me.TOG_RES_Torque.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_Torque.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_Torque.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RES_Torque.Location = New System.Drawing.Point(564, 2)
        Me.TOG_RES_Torque.Name = "TOG_RES_Torque"
        Me.TOG_RES_Torque.Pressed = True
        Me.TOG_RES_Torque.ScreenTip.Caption = "Installation torque vs. depth"
        Me.TOG_RES_Torque.ScreenTip.Text = "Shows the estimated installation torque vs. pile depth when torque calculations h" &
    "ave been performed."
        Me.TOG_RES_Torque.Size = New System.Drawing.Size(122, 24)
        Me.TOG_RES_Torque.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_Torque.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RES_Torque.TabIndex = 13
        Me.TOG_RES_Torque.Tag = "0"
        Me.TOG_RES_Torque.Text = "Installation Torque"
        '
        'TOG_RES_TorqueCAP
        '
        Me.TOG_RES_TorqueCAP.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_TorqueCAP.Id = "96450603-8d88-4db9-8a07-052fca3098d7"
        Me.TOG_RES_TorqueCAP.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RES_TorqueCAP.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_TorqueCAP.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RES_TorqueCAP.Location = New System.Drawing.Point(564, 26)
        Me.TOG_RES_TorqueCAP.Name = "TOG_RES_TorqueCAP"
        Me.TOG_RES_TorqueCAP.Pressed = True
        Me.TOG_RES_TorqueCAP.ScreenTip.Caption = "Torque capacity"
        Me.TOG_RES_TorqueCAP.ScreenTip.Text = "Shows the pile elastic torque capacity."
        Me.TOG_RES_TorqueCAP.Size = New System.Drawing.Size(106, 24)
        Me.TOG_RES_TorqueCAP.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_TorqueCAP.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RES_TorqueCAP.TabIndex = 15
        Me.TOG_RES_TorqueCAP.Tag = "0"
        Me.TOG_RES_TorqueCAP.Text = "Torque capacity"
        '
        'BTN_TorqueTables
        '
        Me.BTN_TorqueTables.Id = "b9362929-cb9d-480b-9a38-e4ec98c1c094"
        Me.BTN_TorqueTables.InformativenessFixedLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.BTN_TorqueTables.Location = New System.Drawing.Point(564, 50)
        Me.BTN_TorqueTables.Name = "BTN_TorqueTables"
        Me.BTN_TorqueTables.ScreenTip.Caption = "Torque vs. depth table"
        Me.BTN_TorqueTables.ScreenTip.Text = "Torque vs. depth table"
        Me.BTN_TorqueTables.Size = New System.Drawing.Size(91, 24)
        Me.BTN_TorqueTables.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_TorqueTables.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.BTN_TorqueTables.TabIndex = 16
        Me.BTN_TorqueTables.Text = "Torque table"
        '
        'RibbonGroup3
        '
        Me.RibbonGroup3.Controls.Add(Me.TOG_RAT_Moment)
        Me.RibbonGroup3.Controls.Add(Me.TOG_RAT_Shear)
        Me.RibbonGroup3.Controls.Add(Me.RBTN_Results_STR)
        Me.RibbonGroup3.Controls.Add(Me.TOG_CAP_STR_ALL)
        Me.RibbonGroup3.Controls.Add(Me.TOG_CAP_STR_ULT)
        Me.RibbonGroup3.Controls.Add(Me.TOG_AxialLoad)
        Me.RibbonGroup3.Controls.Add(Me.TOG_RAT_COMB)
        Me.RibbonGroup3.DialogLauncherButtonVisible = False
        Me.RibbonGroup3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup3.Location = New System.Drawing.Point(911, 1)
        Me.RibbonGroup3.Name = "RibbonGroup3"
        Me.RibbonGroup3.Size = New System.Drawing.Size(261, 94)
        Me.RibbonGroup3.TabIndex = 10
        Me.RibbonGroup3.Text = "Ratios / Capacity"
        '
        'TOG_RAT_Moment
        '
        Me.TOG_RAT_Moment.Id = "afcd04f2-7045-426f-af9d-0f78d8dea7a1"
        Me.TOG_RAT_Moment.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RAT_Moment.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RAT_Moment.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RAT_Moment.Location = New System.Drawing.Point(4, 2)
        Me.TOG_RAT_Moment.Name = "TOG_RAT_Moment"
        Me.TOG_RAT_Moment.ScreenTip.Caption = "Moment Ratio"
        Me.TOG_RAT_Moment.ScreenTip.Text = "Shows the moment capacity ratio on each wall"
        Me.TOG_RAT_Moment.Size = New System.Drawing.Size(49, 24)
        Me.TOG_RAT_Moment.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RAT_Moment.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RAT_Moment.TabIndex = 3
        Me.TOG_RAT_Moment.Tag = "0"
        Me.TOG_RAT_Moment.Text = "RAT."
        Me.TOG_RAT_Moment.Visible = False
        '
        'TOG_RAT_Shear
        '
        Me.TOG_RAT_Shear.Id = "f81722db-f6a1-4644-bc28-81fadb4598f3"
        Me.TOG_RAT_Shear.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RAT_Shear.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RAT_Shear.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RAT_Shear.Location = New System.Drawing.Point(4, 26)
        Me.TOG_RAT_Shear.Name = "TOG_RAT_Shear"
        Me.TOG_RAT_Shear.ScreenTip.Caption = "Shear Ratio"
        Me.TOG_RAT_Shear.ScreenTip.Text = "Shows the shear capacity ratio on each wall"
        Me.TOG_RAT_Shear.Size = New System.Drawing.Size(49, 24)
        Me.TOG_RAT_Shear.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RAT_Shear.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RAT_Shear.TabIndex = 4
        Me.TOG_RAT_Shear.Tag = "1"
        Me.TOG_RAT_Shear.Text = "RAT."
        Me.TOG_RAT_Shear.Visible = False
        '
        'RBTN_Results_STR
        '
        Me.RBTN_Results_STR.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_STR.Id = "9a9cd8fe-65cf-4f79-a730-ab62d54e5f96"
        Me.RBTN_Results_STR.InformativenessFixedLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_STR.Location = New System.Drawing.Point(4, 50)
        Me.RBTN_Results_STR.Name = "RBTN_Results_STR"
        Me.RBTN_Results_STR.ScreenTip.Caption = "Pile Stress Checks"
        Me.RBTN_Results_STR.ScreenTip.Text = "Shows the pile structural and geotechnical checks (load/capacity)"
        Me.RBTN_Results_STR.Size = New System.Drawing.Size(44, 24)
        Me.RBTN_Results_STR.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_STR.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_STR.TabIndex = 6
        Me.RBTN_Results_STR.Text = "STR"
        '
        'TOG_CAP_STR_ALL
        '
        Me.TOG_CAP_STR_ALL.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_CAP_STR_ALL.Id = "fd6027a7-8434-4efb-9de3-000adf5d3adb"
        Me.TOG_CAP_STR_ALL.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_CAP_STR_ALL.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CAP_STR_ALL.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_CAP_STR_ALL.Location = New System.Drawing.Point(55, 2)
        Me.TOG_CAP_STR_ALL.Name = "TOG_CAP_STR_ALL"
        Me.TOG_CAP_STR_ALL.Pressed = True
        Me.TOG_CAP_STR_ALL.ScreenTip.Caption = "Design structural pile capacity"
        Me.TOG_CAP_STR_ALL.ScreenTip.Text = "Shows design structural pile capacity"
        Me.TOG_CAP_STR_ALL.Size = New System.Drawing.Size(128, 24)
        Me.TOG_CAP_STR_ALL.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CAP_STR_ALL.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_CAP_STR_ALL.TabIndex = 5
        Me.TOG_CAP_STR_ALL.Tag = "0"
        Me.TOG_CAP_STR_ALL.Text = "Design STR capacity"
        '
        'TOG_CAP_STR_ULT
        '
        Me.TOG_CAP_STR_ULT.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_CAP_STR_ULT.Id = "11a230a7-b3b4-440d-b15c-ee54b549b0fb"
        Me.TOG_CAP_STR_ULT.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_CAP_STR_ULT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CAP_STR_ULT.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_CAP_STR_ULT.Location = New System.Drawing.Point(55, 26)
        Me.TOG_CAP_STR_ULT.Name = "TOG_CAP_STR_ULT"
        Me.TOG_CAP_STR_ULT.ScreenTip.Caption = "Ultimate structural capacity"
        Me.TOG_CAP_STR_ULT.ScreenTip.Text = "Shows the ultimate structural pile capacity"
        Me.TOG_CAP_STR_ULT.Size = New System.Drawing.Size(136, 24)
        Me.TOG_CAP_STR_ULT.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CAP_STR_ULT.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_CAP_STR_ULT.TabIndex = 12
        Me.TOG_CAP_STR_ULT.Tag = "0"
        Me.TOG_CAP_STR_ULT.Text = "Ultimate STR capacity"
        '
        'TOG_AxialLoad
        '
        Me.TOG_AxialLoad.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_AxialLoad.Id = "17b678a6-ab4e-4a6d-8e58-f93f8195a521"
        Me.TOG_AxialLoad.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_AxialLoad.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_AxialLoad.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_AxialLoad.Location = New System.Drawing.Point(55, 50)
        Me.TOG_AxialLoad.Name = "TOG_AxialLoad"
        Me.TOG_AxialLoad.ScreenTip.Caption = "Axial pile load"
        Me.TOG_AxialLoad.ScreenTip.Text = "Shows the design axial pile load."
        Me.TOG_AxialLoad.Size = New System.Drawing.Size(77, 24)
        Me.TOG_AxialLoad.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_AxialLoad.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_AxialLoad.TabIndex = 13
        Me.TOG_AxialLoad.Tag = "0"
        Me.TOG_AxialLoad.Text = "Axial load"
        '
        'TOG_RAT_COMB
        '
        Me.TOG_RAT_COMB.Id = "23224fbf-fdfb-435b-ae83-aa34eb4809ed"
        Me.TOG_RAT_COMB.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_RAT_COMB.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RAT_COMB.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RAT_COMB.Location = New System.Drawing.Point(193, 2)
        Me.TOG_RAT_COMB.Name = "TOG_RAT_COMB"
        Me.TOG_RAT_COMB.ScreenTip.Caption = "Combined Ratio"
        Me.TOG_RAT_COMB.ScreenTip.Text = "Shows the combined ratio (M+N, buckling if any) shading on the wall"
        Me.TOG_RAT_COMB.Size = New System.Drawing.Size(63, 24)
        Me.TOG_RAT_COMB.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RAT_COMB.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_RAT_COMB.TabIndex = 2
        Me.TOG_RAT_COMB.Text = "COMB."
        '
        'RBTN_Results_Lateral
        '
        Me.RBTN_Results_Lateral.Controls.Add(Me.TOG_ShowMcap)
        Me.RBTN_Results_Lateral.Controls.Add(Me.TOG_ShowVcap)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_Displacement)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_PileM)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_ShearPile)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_Rot)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_Settlement)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_SupportR)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_Sht_Wall)
        Me.RBTN_Results_Lateral.Controls.Add(Me.TOG_RES_AxialLoadDistribution)
        Me.RBTN_Results_Lateral.Controls.Add(Me.TOG_RES_Xaxis)
        Me.RBTN_Results_Lateral.Controls.Add(Me.TOG_RES_YAXIS)
        Me.RBTN_Results_Lateral.Controls.Add(Me.TOG_RES_COMBINED)
        Me.RBTN_Results_Lateral.Controls.Add(Me.TOG_ShowGlobalAxes)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_WavePressures)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_FlowPressures)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_Uwall)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_EQ)
        Me.RBTN_Results_Lateral.Controls.Add(Me.RBTN_Results_q)
        Me.RBTN_Results_Lateral.DialogLauncherButtonVisible = False
        Me.RBTN_Results_Lateral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RBTN_Results_Lateral.Location = New System.Drawing.Point(1172, 1)
        Me.RBTN_Results_Lateral.Name = "RBTN_Results_Lateral"
        Me.RBTN_Results_Lateral.Size = New System.Drawing.Size(471, 94)
        Me.RBTN_Results_Lateral.TabIndex = 8
        Me.RBTN_Results_Lateral.Text = "Lateral analysis"
        '
        'TOG_ShowMcap
        '
        Me.TOG_ShowMcap.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ShowMcap.Id = "ea1233f5-d50f-4d7e-80e7-e4a61e70616e"
        Me.TOG_ShowMcap.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ShowMcap.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowMcap.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowMcap.Location = New System.Drawing.Point(4, 2)
        Me.TOG_ShowMcap.Name = "TOG_ShowMcap"
        Me.TOG_ShowMcap.Pressed = True
        Me.TOG_ShowMcap.ScreenTip.Caption = "Wall Moment Capacity"
        Me.TOG_ShowMcap.ScreenTip.Text = "Shows the wall moment capacity when wall moment is displayed."
        Me.TOG_ShowMcap.Size = New System.Drawing.Size(26, 24)
        Me.TOG_ShowMcap.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowMcap.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowMcap.TabIndex = 5
        Me.TOG_ShowMcap.Tag = "0"
        Me.TOG_ShowMcap.Text = "Cap."
        '
        'TOG_ShowVcap
        '
        Me.TOG_ShowVcap.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ShowVcap.Id = "857a5d7a-de5c-477f-83ef-77924751d857"
        Me.TOG_ShowVcap.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.TOG_ShowVcap.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowVcap.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowVcap.Location = New System.Drawing.Point(4, 26)
        Me.TOG_ShowVcap.Name = "TOG_ShowVcap"
        Me.TOG_ShowVcap.ScreenTip.Caption = "Wall Shear Capacity"
        Me.TOG_ShowVcap.ScreenTip.Text = "Shows the wall shear capacity when wall shear is displayed."
        Me.TOG_ShowVcap.Size = New System.Drawing.Size(26, 24)
        Me.TOG_ShowVcap.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_ShowVcap.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.TOG_ShowVcap.TabIndex = 7
        Me.TOG_ShowVcap.Tag = "1"
        Me.TOG_ShowVcap.Text = "Cap."
        '
        'RBTN_Results_Displacement
        '
        Me.RBTN_Results_Displacement.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_Displacement.Id = "c4ecf1ea-d592-4fdb-a9bc-344efd1c27e0"
        Me.RBTN_Results_Displacement.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_Displacement.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Displacement.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Displacement.Location = New System.Drawing.Point(4, 50)
        Me.RBTN_Results_Displacement.Name = "RBTN_Results_Displacement"
        Me.RBTN_Results_Displacement.ScreenTip.Caption = "Wall Deflections"
        Me.RBTN_Results_Displacement.ScreenTip.Text = "Displays the calculated horizontal displacements for the current stage"
        Me.RBTN_Results_Displacement.Size = New System.Drawing.Size(26, 24)
        Me.RBTN_Results_Displacement.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Displacement.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Displacement.TabIndex = 2
        Me.RBTN_Results_Displacement.Tag = "3"
        Me.RBTN_Results_Displacement.Text = "Dx - Displacement"
        '
        'RBTN_Results_PileM
        '
        Me.RBTN_Results_PileM.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_PileM.Id = "f438dfa8-96cc-496e-aa74-3ed88df003c5"
        Me.RBTN_Results_PileM.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_PileM.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_PileM.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_PileM.Location = New System.Drawing.Point(32, 2)
        Me.RBTN_Results_PileM.Name = "RBTN_Results_PileM"
        Me.RBTN_Results_PileM.ScreenTip.Caption = "Wall Moment"
        Me.RBTN_Results_PileM.ScreenTip.Text = "Shows the calculated wall bending moments."
        Me.RBTN_Results_PileM.Size = New System.Drawing.Size(26, 24)
        Me.RBTN_Results_PileM.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_PileM.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_PileM.TabIndex = 0
        Me.RBTN_Results_PileM.Tag = "0"
        Me.RBTN_Results_PileM.Text = "Pile Moment"
        '
        'RBTN_Results_ShearPile
        '
        Me.RBTN_Results_ShearPile.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_ShearPile.Id = "0f63a0e9-e2de-4b8c-adf8-0aceeb87e412"
        Me.RBTN_Results_ShearPile.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_ShearPile.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_ShearPile.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_ShearPile.Location = New System.Drawing.Point(32, 26)
        Me.RBTN_Results_ShearPile.Name = "RBTN_Results_ShearPile"
        Me.RBTN_Results_ShearPile.ScreenTip.Caption = "Wall Shear"
        Me.RBTN_Results_ShearPile.ScreenTip.Text = "Shows the calculated wall shear forces."
        Me.RBTN_Results_ShearPile.Size = New System.Drawing.Size(76, 24)
        Me.RBTN_Results_ShearPile.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_ShearPile.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_ShearPile.TabIndex = 1
        Me.RBTN_Results_ShearPile.Tag = "1"
        Me.RBTN_Results_ShearPile.Text = "Pile Shear"
        '
        'RBTN_Results_Rot
        '
        Me.RBTN_Results_Rot.Id = "20b46f1a-002a-47dc-bdac-1f63af4f8763"
        Me.RBTN_Results_Rot.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_Rot.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.rot1)})
        Me.RBTN_Results_Rot.Location = New System.Drawing.Point(32, 50)
        Me.RBTN_Results_Rot.Name = "RBTN_Results_Rot"
        Me.RBTN_Results_Rot.ScreenTip.Caption = "Surface Settlements"
        Me.RBTN_Results_Rot.ScreenTip.Text = "Displays the estimate surface settlements on the model."
        Me.RBTN_Results_Rot.Size = New System.Drawing.Size(43, 24)
        Me.RBTN_Results_Rot.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.rot1)})
        Me.RBTN_Results_Rot.TabIndex = 13
        Me.RBTN_Results_Rot.Tag = "3"
        Me.RBTN_Results_Rot.Text = "Rot"
        '
        'RBTN_Results_Settlement
        '
        Me.RBTN_Results_Settlement.Id = "1b251d92-ea19-4c03-9679-bbeaae7275fe"
        Me.RBTN_Results_Settlement.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_Settlement.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Settlement.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Settlement.Location = New System.Drawing.Point(110, 2)
        Me.RBTN_Results_Settlement.Name = "RBTN_Results_Settlement"
        Me.RBTN_Results_Settlement.ScreenTip.Caption = "Surface Settlements"
        Me.RBTN_Results_Settlement.ScreenTip.Text = "Displays the estimate surface settlements on the model."
        Me.RBTN_Results_Settlement.Size = New System.Drawing.Size(38, 24)
        Me.RBTN_Results_Settlement.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Settlement.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Settlement.TabIndex = 5
        Me.RBTN_Results_Settlement.Tag = "3"
        Me.RBTN_Results_Settlement.Text = "Dz"
        '
        'RBTN_Results_SupportR
        '
        Me.RBTN_Results_SupportR.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_SupportR.Id = "67cb30d3-5cb3-43d2-b4b3-1422ab85cb7d"
        Me.RBTN_Results_SupportR.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_SupportR.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_SupportR.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_SupportR.Location = New System.Drawing.Point(110, 26)
        Me.RBTN_Results_SupportR.Name = "RBTN_Results_SupportR"
        Me.RBTN_Results_SupportR.ScreenTip.Caption = "Support Reactions"
        Me.RBTN_Results_SupportR.ScreenTip.Text = "Shows the support reactions on the model."
        Me.RBTN_Results_SupportR.Size = New System.Drawing.Size(63, 24)
        Me.RBTN_Results_SupportR.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_SupportR.SmallImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_SupportR.TabIndex = 3
        Me.RBTN_Results_SupportR.Tag = "2"
        Me.RBTN_Results_SupportR.Text = "Sup. Fx"
        Me.RBTN_Results_SupportR.Visible = False
        '
        'RBTN_Results_Sht_Wall
        '
        Me.RBTN_Results_Sht_Wall.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_Sht_Wall.Id = "c5ea36a0-c527-4cb1-bcbc-a1e77e9a3dbd"
        Me.RBTN_Results_Sht_Wall.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.RBTN_Results_Sht_Wall.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Sht_Wall.LargeImages.Images"), Global.System.Drawing.Image))})
        Me.RBTN_Results_Sht_Wall.Location = New System.Drawing.Point(110, 50)
        Me.RBTN_Results_Sht_Wall.Name = "RBTN_Results_Sht_Wall"
        Me.RBTN_Results_Sht_Wall.ScreenTip.Caption = "Effective Horizontal Soil Pressure"
        Me.RBTN_Results_Sht_Wall.ScreenTip.Text = "Shows the effective horizontal soil pressure on each wall side."
        Me.RBTN_Results_Sht_Wall.Size = New System.Drawing.Size(68, 24)
    End Sub

End Class
