Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart11()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.RBTN_Results_Sht_Wall.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Sht_Wall.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_Sht_Wall.TabIndex = 0
        Me.RBTN_Results_Sht_Wall.Tag = "4"
        Me.RBTN_Results_Sht_Wall.Text = "Soil Hor."
        Me.TOG_RES_AxialLoadDistribution.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_AxialLoadDistribution.Id = "78b27602-27bf-4e35-b44a-6ff471c09730"
        Me.TOG_RES_AxialLoadDistribution.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TOG_RES_AxialLoadDistribution.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_AxialLoadDistribution.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_AxialLoadDistribution.Location = New System.Drawing.Point(180, 2)
        Me.TOG_RES_AxialLoadDistribution.Name = "TOG_RES_AxialLoadDistribution"
        Me.TOG_RES_AxialLoadDistribution.ScreenTip.Caption = "Axial load distribution"
        Me.TOG_RES_AxialLoadDistribution.ScreenTip.Text = "Displays the axial load along the pile"
        Me.TOG_RES_AxialLoadDistribution.Size = New System.Drawing.Size(104, 24)
        Me.TOG_RES_AxialLoadDistribution.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_RES_AxialLoadDistribution.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_RES_AxialLoadDistribution.TabIndex = 8
        Me.TOG_RES_AxialLoadDistribution.Tag = "3"
        Me.TOG_RES_AxialLoadDistribution.Text = "P - Distribution"
        Me.TOG_RES_Xaxis.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_Xaxis.Id = "1daa3340-a521-426e-909a-2945f158a1e7"
        Me.TOG_RES_Xaxis.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TOG_RES_Xaxis.Location = New System.Drawing.Point(180, 26)
        Me.TOG_RES_Xaxis.Name = "TOG_RES_Xaxis"
        Me.TOG_RES_Xaxis.Pressed = True
        Me.TOG_RES_Xaxis.RadioGroupName = "AXISVIEW"
        Me.TOG_RES_Xaxis.ScreenTip.Caption = "Show results on x axis"
        Me.TOG_RES_Xaxis.ScreenTip.Text = "Shows the calculated results on the x-axis"
        Me.TOG_RES_Xaxis.Size = New System.Drawing.Size(58, 24)
        Me.TOG_RES_Xaxis.TabIndex = 9
        Me.TOG_RES_Xaxis.Tag = "0"
        Me.TOG_RES_Xaxis.Text = "X-Axis"
        Me.TOG_RES_YAXIS.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_YAXIS.Id = "405fb9e8-0fc6-4656-b90e-3f0cd7b99fef"
        Me.TOG_RES_YAXIS.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TOG_RES_YAXIS.Location = New System.Drawing.Point(180, 50)
        Me.TOG_RES_YAXIS.Name = "TOG_RES_YAXIS"
        Me.TOG_RES_YAXIS.RadioGroupName = "AXISVIEW"
        Me.TOG_RES_YAXIS.ScreenTip.Caption = "View results on y-axis"
        Me.TOG_RES_YAXIS.ScreenTip.Text = "Shows the calculated results on the out-of-plane axis"
        Me.TOG_RES_YAXIS.Size = New System.Drawing.Size(58, 24)
        Me.TOG_RES_YAXIS.TabIndex = 10
        Me.TOG_RES_YAXIS.Tag = "1"
        Me.TOG_RES_YAXIS.Text = "Y-Axis"
        Me.TOG_RES_COMBINED.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_RES_COMBINED.Id = "59545632-2236-41fb-8a26-83952dfdf022"
        Me.TOG_RES_COMBINED.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TOG_RES_COMBINED.Location = New System.Drawing.Point(286, 2)
        Me.TOG_RES_COMBINED.Name = "TOG_RES_COMBINED"
        Me.TOG_RES_COMBINED.RadioGroupName = "AXISVIEW"
        Me.TOG_RES_COMBINED.ScreenTip.Caption = "View combined x-y results"
        Me.TOG_RES_COMBINED.ScreenTip.Text = "Shows the calculated results on the combined x-y axis"
        Me.TOG_RES_COMBINED.Size = New System.Drawing.Size(59, 24)
        Me.TOG_RES_COMBINED.TabIndex = 11
        Me.TOG_RES_COMBINED.Tag = "2"
        Me.TOG_RES_COMBINED.Text = "Comb."
        Me.TOG_ShowGlobalAxes.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TOG_ShowGlobalAxes.Id = "445328b7-b248-400d-8e50-4843253cabdc"
        Me.TOG_ShowGlobalAxes.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TOG_ShowGlobalAxes.Location = New System.Drawing.Point(286, 26)
        Me.TOG_ShowGlobalAxes.Name = "TOG_ShowGlobalAxes"
        Me.TOG_ShowGlobalAxes.ScreenTip.Caption = "View results on global axis"
        Me.TOG_ShowGlobalAxes.ScreenTip.Text = "Shows the calculated results on the global axes (not pile local)"
        Me.TOG_ShowGlobalAxes.Size = New System.Drawing.Size(59, 24)
        Me.TOG_ShowGlobalAxes.TabIndex = 12
        Me.TOG_ShowGlobalAxes.Tag = "2"
        Me.TOG_ShowGlobalAxes.Text = "Global"
        Me.RBTN_Results_WavePressures.Id = "af512160-e546-4378-87e5-dde47a53ab87"
        Me.RBTN_Results_WavePressures.InformativenessFixedLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_WavePressures.Location = New System.Drawing.Point(286, 50)
        Me.RBTN_Results_WavePressures.Name = "RBTN_Results_WavePressures"
        Me.RBTN_Results_WavePressures.ScreenTip.Caption = "Net Water Pressure"
        Me.RBTN_Results_WavePressures.ScreenTip.Text = "Shows the net water pressure (may include multiplication by factors) on each wall."
        Me.RBTN_Results_WavePressures.Size = New System.Drawing.Size(54, 24)
        Me.RBTN_Results_WavePressures.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_WavePressures.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_WavePressures.TabIndex = 14
        Me.RBTN_Results_WavePressures.Text = "Wave"
        Me.RBTN_Results_FlowPressures.Id = "031aa6db-70e8-4033-ac83-8d4371acb307"
        Me.RBTN_Results_FlowPressures.InformativenessFixedLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_FlowPressures.Location = New System.Drawing.Point(347, 2)
        Me.RBTN_Results_FlowPressures.Name = "RBTN_Results_FlowPressures"
        Me.RBTN_Results_FlowPressures.ScreenTip.Caption = "Net Water Pressure"
        Me.RBTN_Results_FlowPressures.ScreenTip.Text = "Shows the net water pressure (may include multiplication by factors) on each wall."
        Me.RBTN_Results_FlowPressures.Size = New System.Drawing.Size(50, 24)
        Me.RBTN_Results_FlowPressures.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_FlowPressures.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_FlowPressures.TabIndex = 15
        Me.RBTN_Results_FlowPressures.Text = "Flow"
        Me.RBTN_Results_Uwall.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_Uwall.Id = "2b66bebd-572c-4432-9430-b66c55c6a818"
        Me.RBTN_Results_Uwall.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_Uwall.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Uwall.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_Uwall.Location = New System.Drawing.Point(347, 26)
        Me.RBTN_Results_Uwall.Name = "RBTN_Results_Uwall"
        Me.RBTN_Results_Uwall.ScreenTip.Caption = "Water Pressure on Walls"
        Me.RBTN_Results_Uwall.Size = New System.Drawing.Size(56, 24)
        Me.RBTN_Results_Uwall.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Uwall.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_Uwall.TabIndex = 5
        Me.RBTN_Results_Uwall.Tag = "9"
        Me.RBTN_Results_Uwall.Text = "Water"
        Me.RBTN_Results_EQ.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_EQ.Id = "40a14aec-61c1-43d9-ab23-b56edc1b82a0"
        Me.RBTN_Results_EQ.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_EQ.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_EQ.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_EQ.Location = New System.Drawing.Point(347, 50)
        Me.RBTN_Results_EQ.Name = "RBTN_Results_EQ"
        Me.RBTN_Results_EQ.ScreenTip.Caption = "Seismic Pressures"
        Me.RBTN_Results_EQ.ScreenTip.Text = "Displays the external seismic pressures on each wall."
        Me.RBTN_Results_EQ.Size = New System.Drawing.Size(63, 24)
        Me.RBTN_Results_EQ.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_EQ.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_EQ.TabIndex = 4
        Me.RBTN_Results_EQ.Tag = "8"
        Me.RBTN_Results_EQ.Text = "Seismic"
        Me.RBTN_Results_q.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_Results_q.Id = "76d5a8d8-6d51-4d09-811b-f4785210e182"
        Me.RBTN_Results_q.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_q.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_q.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_q.Location = New System.Drawing.Point(412, 2)
        Me.RBTN_Results_q.Name = "RBTN_Results_q"
        Me.RBTN_Results_q.Size = New System.Drawing.Size(54, 24)
        Me.RBTN_Results_q.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_q.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_q.TabIndex = 3
        Me.RBTN_Results_q.Tag = "7"
        Me.RBTN_Results_q.Text = "Surch"
        Me.RibbonGroup36.Controls.Add(Me.RBTN_Results_Svt_Wall)
        Me.RibbonGroup36.Controls.Add(Me.RBTN_Results_Sve_Wall)
        Me.RibbonGroup36.Controls.Add(Me.RBTN_Results_Wlineload)
        Me.RibbonGroup36.Controls.Add(Me.RBTN_Results_WaterNet)
        Me.RibbonGroup36.Controls.Add(Me.RBTN_Results_iHYD)
        Me.RibbonGroup36.DialogLauncherButtonVisible = False
        Me.RibbonGroup36.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup36.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupInformativenessLevel.Expanded
        Me.RibbonGroup36.Location = New System.Drawing.Point(1643, 1)
        Me.RibbonGroup36.Name = "RibbonGroup36"
        Me.RibbonGroup36.Size = New System.Drawing.Size(141, 94)
        Me.RibbonGroup36.TabIndex = 9
        Me.RibbonGroup36.Text = "Stresses on walls"
        Me.RibbonGroup36.Visible = False
        Me.RBTN_Results_Svt_Wall.Id = "24e77e00-f393-4681-a62b-a88bb3e2153f"
        Me.RBTN_Results_Svt_Wall.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_Svt_Wall.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Svt_Wall.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_Svt_Wall.Location = New System.Drawing.Point(4, 2)
        Me.RBTN_Results_Svt_Wall.Name = "RBTN_Results_Svt_Wall"
        Me.RBTN_Results_Svt_Wall.ScreenTip.Caption = "Total Vertical Stress"
        Me.RBTN_Results_Svt_Wall.ScreenTip.Text = "Shows the total vertical stress next to each wall"
        Me.RBTN_Results_Svt_Wall.Size = New System.Drawing.Size(77, 24)
        Me.RBTN_Results_Svt_Wall.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Svt_Wall.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_Svt_Wall.TabIndex = 1
        Me.RBTN_Results_Svt_Wall.Tag = "5"
        Me.RBTN_Results_Svt_Wall.Text = "Total Vert."
        Me.RBTN_Results_Sve_Wall.Id = "4341f362-4e06-4bae-940b-9b680501704c"
        Me.RBTN_Results_Sve_Wall.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_Sve_Wall.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Sve_Wall.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_Sve_Wall.Location = New System.Drawing.Point(4, 26)
        Me.RBTN_Results_Sve_Wall.Name = "RBTN_Results_Sve_Wall"
        Me.RBTN_Results_Sve_Wall.ScreenTip.Caption = "Effective Vertical"
        Me.RBTN_Results_Sve_Wall.ScreenTip.Text = "Shows the effective vertical stress next to each wall"
        Me.RBTN_Results_Sve_Wall.Size = New System.Drawing.Size(68, 24)
        Me.RBTN_Results_Sve_Wall.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Sve_Wall.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_Sve_Wall.TabIndex = 2
        Me.RBTN_Results_Sve_Wall.Tag = "6"
        Me.RBTN_Results_Sve_Wall.Text = "Eff. Vert."
        Me.RBTN_Results_Wlineload.Id = "6ced0d70-73a7-4116-bb87-be94bdef60a1"
        Me.RBTN_Results_Wlineload.InformativenessFixedLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_Wlineload.Location = New System.Drawing.Point(4, 50)
        Me.RBTN_Results_Wlineload.Name = "RBTN_Results_Wlineload"
        Me.RBTN_Results_Wlineload.Size = New System.Drawing.Size(70, 24)
        Me.RBTN_Results_Wlineload.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_Wlineload.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_Wlineload.TabIndex = 7
        Me.RBTN_Results_Wlineload.Text = "Net Hor."
        Me.RBTN_Results_WaterNet.Id = "34efa830-c570-4061-8e92-fe5676c6365a"
        Me.RBTN_Results_WaterNet.InformativenessFixedLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_WaterNet.Location = New System.Drawing.Point(83, 2)
        Me.RBTN_Results_WaterNet.Name = "RBTN_Results_WaterNet"
        Me.RBTN_Results_WaterNet.ScreenTip.Caption = "Net Water Pressure"
        Me.RBTN_Results_WaterNet.ScreenTip.Text = "Shows the net water pressure (may include multiplication by factors) on each wall."
        Me.RBTN_Results_WaterNet.Size = New System.Drawing.Size(44, 24)
        Me.RBTN_Results_WaterNet.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_WaterNet.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_WaterNet.TabIndex = 6
        Me.RBTN_Results_WaterNet.Text = "Net"
        Me.RBTN_Results_iHYD.Id = "dc694098-d753-42bd-a7c7-e52646260dde"
        Me.RBTN_Results_iHYD.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.RBTN_Results_iHYD.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_iHYD.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_iHYD.Location = New System.Drawing.Point(83, 26)
        Me.RBTN_Results_iHYD.Name = "RBTN_Results_iHYD"
        Me.RBTN_Results_iHYD.ScreenTip.Caption = "Hydraulic Gradient"
        Me.RBTN_Results_iHYD.Size = New System.Drawing.Size(53, 24)
        Me.RBTN_Results_iHYD.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Results_iHYD.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Results_iHYD.TabIndex = 8
        Me.RBTN_Results_iHYD.Tag = "11"
        Me.RBTN_Results_iHYD.Text = "Grad."
        Me.RibbonTabReport.Controls.Add(Me.RibbonGroup44)
        Me.RibbonTabReport.Controls.Add(Me.RibbonGroup45)
        Me.RibbonTabReport.Controls.Add(Me.RibbonGroup46)
        Me.RibbonTabReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabReport.KeyTip = Nothing
        Me.RibbonTabReport.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabReport.Name = "RibbonTabReport"
        Me.RibbonTabReport.Size = New System.Drawing.Size(1580, 99)
        Me.RibbonTabReport.TabIndex = 0
        Me.RibbonTabReport.Text = "Report"
        Me.RibbonGroup44.Controls.Add(Me.SPLT_Reports)
        Me.RibbonGroup44.DialogLauncherButtonVisible = False
        Me.RibbonGroup44.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup44.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup44.Name = "RibbonGroup44"
        Me.RibbonGroup44.Size = New System.Drawing.Size(94, 0)
        Me.RibbonGroup44.TabIndex = 3
        Me.RibbonGroup44.Text = "Report - Print "
        Me.SPLT_Reports.DescriptionText = Nothing
        Me.SPLT_Reports.DropDownScreenTip.Caption = "Report Options"
        Me.SPLT_Reports.DropDownScreenTip.Text = "Edit the sections for printing a full output report."
        Me.SPLT_Reports.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SPLT_Reports.Id = "59b1c548-0af4-441d-a2c3-4e205c257a06"
        Me.SPLT_Reports.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_Reports.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_Reports.Location = New System.Drawing.Point(4, 2)
        Me.SPLT_Reports.Name = "SPLT_Reports"
        Me.SPLT_Reports.Size = New System.Drawing.Size(111, 0)
        Me.SPLT_Reports.TabIndex = 2
        Me.SPLT_Reports.Text = "Reports - Options"
        Me.RibbonGroup45.Controls.Add(Me.RBTN_ShowWarnings)
        Me.RibbonGroup45.Controls.Add(Me.RBTN_ShowSummaryALL)
        Me.RibbonGroup45.Controls.Add(Me.RBTN_ShowSummary)
        Me.RibbonGroup45.DialogLauncherButtonVisible = False
        Me.RibbonGroup45.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup45.Location = New System.Drawing.Point(95, 1)
        Me.RibbonGroup45.Name = "RibbonGroup45"
        Me.RibbonGroup45.Size = New System.Drawing.Size(310, 0)
        Me.RibbonGroup45.TabIndex = 4
        Me.RibbonGroup45.Text = "Preview Summary Reports On Screen"
        Me.RBTN_ShowWarnings.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_ShowWarnings.Id = "13b822bb-24b7-4084-8be0-1503768a9c2c"
        Me.RBTN_ShowWarnings.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_ShowWarnings.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_ShowWarnings.Location = New System.Drawing.Point(55, 2)
        Me.RBTN_ShowWarnings.Name = "RBTN_ShowWarnings"
        Me.RBTN_ShowWarnings.ScreenTip.Caption = "Calculation Warnings"
        Me.RBTN_ShowWarnings.ScreenTip.Text = "Launches a dialog that lists a number of warnings that may indicate critical issue" &
    "s to be addressed."
        Me.RBTN_ShowWarnings.Size = New System.Drawing.Size(124, 0)
        Me.RBTN_ShowWarnings.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_ShowWarnings.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_ShowWarnings.TabIndex = 0
        Me.RBTN_ShowWarnings.Tag = "2"
        Me.RBTN_ShowWarnings.Text = "Calculation Warnings"
        Me.RBTN_ShowWarnings.Visible = False
        Me.RBTN_ShowSummaryALL.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_ShowSummaryALL.Id = "f51deeba-1f9b-4dea-ac64-c4b969d92b5e"
        Me.RBTN_ShowSummaryALL.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_ShowSummaryALL.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_ShowSummaryALL.Location = New System.Drawing.Point(55, 2)
        Me.RBTN_ShowSummaryALL.Name = "RBTN_ShowSummaryALL"
        Me.RBTN_ShowSummaryALL.ScreenTip.Caption = "Calculation Summary All"
        Me.RBTN_ShowSummaryALL.ScreenTip.Text = "Lauches the tables that summarize all analysis results for all design sections."
        Me.RBTN_ShowSummaryALL.Size = New System.Drawing.Size(181, 0)
        Me.RBTN_ShowSummaryALL.TabIndex = 1
        Me.RBTN_ShowSummaryALL.Tag = "2"
        Me.RBTN_ShowSummaryALL.Text = "Calculation Summary for All DS"
        Me.RBTN_ShowSummary.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.RBTN_ShowSummary.Id = "df74718c-88f4-4877-908d-2fa47185f10c"
        Me.RBTN_ShowSummary.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_ShowSummary.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_ShowSummary.Location = New System.Drawing.Point(55, 2)
        Me.RBTN_ShowSummary.Name = "RBTN_ShowSummary"
        Me.RBTN_ShowSummary.ScreenTip.Caption = "Calculation Summary Current"
        Me.RBTN_ShowSummary.ScreenTip.Text = "Lauches the tables that summarize all analysis results for the current design sect" &
    "ion."
        Me.RBTN_ShowSummary.Size = New System.Drawing.Size(198, 0)
        Me.RBTN_ShowSummary.TabIndex = 2
        Me.RBTN_ShowSummary.Tag = "1"
        Me.RBTN_ShowSummary.Text = "Calculation Summary (Current DS)"
        Me.RibbonGroup46.Controls.Add(Me.RBTN_Print_Screen)
        Me.RibbonGroup46.DialogLauncherButtonVisible = False
        Me.RibbonGroup46.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup46.Location = New System.Drawing.Point(405, 1)
        Me.RibbonGroup46.Name = "RibbonGroup46"
        Me.RibbonGroup46.Size = New System.Drawing.Size(85, 0)
        Me.RibbonGroup46.TabIndex = 5
        Me.RibbonGroup46.Text = "Print"
        Me.RBTN_Print_Screen.Id = "561dca34-75e4-4b40-9a26-5551d17ca9b6"
        Me.RBTN_Print_Screen.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Print_Screen.LargeImages.Images"), System.Drawing.Image))})
        Me.RBTN_Print_Screen.Location = New System.Drawing.Point(4, 2)
        Me.RBTN_Print_Screen.Name = "RBTN_Print_Screen"
        Me.RBTN_Print_Screen.Size = New System.Drawing.Size(117, 0)
        Me.RBTN_Print_Screen.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("RBTN_Print_Screen.SmallImages.Images"), System.Drawing.Image))})
        Me.RBTN_Print_Screen.TabIndex = 3
        Me.RBTN_Print_Screen.Tag = "2"
        Me.RBTN_Print_Screen.Text = "Current Stage (Screen)"
        Me.RibbonTabView.Controls.Add(Me.RibbonGroup4)
        Me.RibbonTabView.Controls.Add(Me.RibbonGroup61)
        Me.RibbonTabView.Controls.Add(Me.RibbonGroup62)
        Me.RibbonTabView.Controls.Add(Me.RibbonGroup63)
        Me.RibbonTabView.Controls.Add(Me.RibbonGroup64)
        Me.RibbonTabView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabView.KeyTip = Nothing
        Me.RibbonTabView.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabView.Name = "RibbonTabView"
        Me.RibbonTabView.Size = New System.Drawing.Size(1580, 99)
        Me.RibbonTabView.TabIndex = 0
        Me.RibbonTabView.Text = "View"
        Me.RibbonGroup4.Controls.Add(Me.Panel1)
        Me.RibbonGroup4.Controls.Add(Me.BTN_ShowTransparent)
        Me.RibbonGroup4.DialogLauncherButtonVisible = False
        Me.RibbonGroup4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RibbonGroup4.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup4.Name = "RibbonGroup4"
        Me.RibbonGroup4.Size = New System.Drawing.Size(162, 0)
        Me.RibbonGroup4.TabIndex = 8
        Me.RibbonGroup4.Text = "Transparency"
        Me.Panel1.Controls.Add(Me.Transparent_HScrollBar1)
        Me.Panel1.Location = New System.Drawing.Point(3, 2)
        Me.Panel1.MaximumSize = New System.Drawing.Size(20, 68)
        Me.Panel1.MinimumSize = New System.Drawing.Size(20, 68)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(20, 68)
        Me.Panel1.TabIndex = 5
        Me.Panel1.Text = "Panel1"
        Me.Transparent_HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Transparent_HScrollBar1.LargeChange = 10
        Me.Transparent_HScrollBar1.Location = New System.Drawing.Point(3, 0)
        Me.Transparent_HScrollBar1.Maximum = 255
        Me.Transparent_HScrollBar1.MaximumSize = New System.Drawing.Size(17, 72)
        Me.Transparent_HScrollBar1.Minimum = 0
        Me.Transparent_HScrollBar1.MinimumSize = New System.Drawing.Size(17, 72)
        Me.Transparent_HScrollBar1.Name = "Transparent_HScrollBar1"
        Me.Transparent_HScrollBar1.ScreenTip.Caption = "Transparency Level"
        Me.Transparent_HScrollBar1.ScreenTip.Text = "Select how transparent the model becomes when results are displayed."
        Me.Transparent_HScrollBar1.Size = New System.Drawing.Size(17, 72)
        Me.Transparent_HScrollBar1.SmallChange = 1
        Me.Transparent_HScrollBar1.TabIndex = 4
        Me.Transparent_HScrollBar1.Text = "Transparency"
        Me.Transparent_HScrollBar1.Value = 0
        Me.BTN_ShowTransparent.Id = "6c597712-c7f8-4dd4-8ca7-0cfd63fd72eb"
        Me.BTN_ShowTransparent.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_ShowTransparent.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_ShowTransparent.Location = New System.Drawing.Point(24, 2)
        Me.BTN_ShowTransparent.Name = "BTN_ShowTransparent"
        Me.BTN_ShowTransparent.Pressed = True
        Me.BTN_ShowTransparent.ScreenTip.Caption = "Transparency On/Off"
        Me.BTN_ShowTransparent.ScreenTip.Text = "You may make the model more transparent when results are displayed. This way the " &
    "results standout more clearly."
        Me.BTN_ShowTransparent.Size = New System.Drawing.Size(240, 0)
        Me.BTN_ShowTransparent.TabIndex = 2
        Me.BTN_ShowTransparent.Text = "Make model transparent when results are shown."
        Me.BTN_ShowTransparent.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.RibbonGroup61.Controls.Add(Me.btnGRID)
        Me.RibbonGroup61.Controls.Add(Me.btnAxesOnOff)
        Me.RibbonGroup61.Controls.Add(Me.btnSNAP)
        Me.RibbonGroup61.Controls.Add(Me.btnSnapOption)
        Me.RibbonGroup61.DialogLauncherButtonVisible = False
        Me.RibbonGroup61.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup61.Location = New System.Drawing.Point(163, 1)
        Me.RibbonGroup61.Name = "RibbonGroup61"
        Me.RibbonGroup61.Size = New System.Drawing.Size(194, 0)
        Me.RibbonGroup61.TabIndex = 3
        Me.RibbonGroup61.Text = "Grid/Snap"
        Me.btnGRID.Id = "c7de5ca1-a056-4c33-840e-1bb754d179e3"
        Me.btnGRID.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.btnGRID.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.btnGRID.Location = New System.Drawing.Point(61, 2)
        Me.btnGRID.Name = "btnGRID"
        Me.btnGRID.ScreenTip.Caption = "Grid On/Off"
        Me.btnGRID.ScreenTip.Text = "Show or hide the grid"
        Me.btnGRID.Size = New System.Drawing.Size(28, 0)
        Me.btnGRID.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnGRID.SmallImages.Images"), System.Drawing.Image))})
        Me.btnGRID.TabIndex = 0
        Me.btnGRID.Text = "Grid"
        Me.btnAxesOnOff.Id = "05f526d5-4e9d-4102-9489-b18a388578cd"
        Me.btnAxesOnOff.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.btnAxesOnOff.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.btnAxesOnOff.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnAxesOnOff.LargeImages.Images"), System.Drawing.Image))})
        Me.btnAxesOnOff.Location = New System.Drawing.Point(61, 2)
        Me.btnAxesOnOff.Name = "btnAxesOnOff"
        Me.btnAxesOnOff.Size = New System.Drawing.Size(68, 0)
        Me.btnAxesOnOff.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnAxesOnOff.SmallImages.Images"), System.Drawing.Image))})
        Me.btnAxesOnOff.TabIndex = 1
        Me.btnAxesOnOff.Text = "Axes On/Off"
        Me.RibbonGroup61.SetVerticallyDistributed(Me.btnAxesOnOff, True)
        Me.btnSNAP.Id = "cbf00bce-cea4-4438-be72-fc8a2495fe2c"
        Me.btnSNAP.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.btnSNAP.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.btnSNAP.Location = New System.Drawing.Point(61, 2)
        Me.btnSNAP.Name = "btnSNAP"
        Me.btnSNAP.ScreenTip.Caption = "Snap On/Off"
        Me.btnSNAP.Size = New System.Drawing.Size(70, 0)
        Me.btnSNAP.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnSNAP.SmallImages.Images"), System.Drawing.Image))})
        Me.btnSNAP.TabIndex = 2
        Me.btnSNAP.Text = "Snap On/Off"
        Me.RibbonGroup61.SetVerticallyDistributed(Me.btnSNAP, True)
        Me.btnSnapOption.Id = "fa740513-d54c-4ade-b64e-1d88f7d39eba"
        Me.btnSnapOption.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.btnSnapOption.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.btnSnapOption.Location = New System.Drawing.Point(61, 2)
        Me.btnSnapOption.Name = "btnSnapOption"
        Me.btnSnapOption.ScreenTip.Caption = "Edit Snap"
        Me.btnSnapOption.Size = New System.Drawing.Size(68, 0)
        Me.btnSnapOption.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnSnapOption.SmallImages.Images"), System.Drawing.Image))})
        Me.btnSnapOption.TabIndex = 3
        Me.btnSnapOption.Text = "Snap Option"
        Me.RibbonGroup62.Controls.Add(Me.ToolBarButton45N)
        Me.RibbonGroup62.Controls.Add(Me.ToolBarButton46N)
        Me.RibbonGroup62.Controls.Add(Me.ToolBarButton47N)
        Me.RibbonGroup62.Controls.Add(Me.TOG_Zoom1to1)
        Me.RibbonGroup62.DialogLauncherButtonVisible = False
        Me.RibbonGroup62.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup62.Location = New System.Drawing.Point(357, 1)
        Me.RibbonGroup62.Name = "RibbonGroup62"
        Me.RibbonGroup62.Size = New System.Drawing.Size(62, 0)
        Me.RibbonGroup62.TabIndex = 4
        Me.RibbonGroup62.Text = "Zoom"
        Me.ToolBarButton45N.Id = "10587755-4e57-46c6-8703-002319dd63bb"
        Me.ToolBarButton45N.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.ToolBarButton45N.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton45N.LargeImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton45N.Location = New System.Drawing.Point(26, 2)
        Me.ToolBarButton45N.Name = "ToolBarButton45N"
        Me.ToolBarButton45N.ScreenTip.Caption = "Zoom In"
        Me.ToolBarButton45N.Size = New System.Drawing.Size(9, 0)
        Me.ToolBarButton45N.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton45N.SmallImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton45N.TabIndex = 0
        Me.ToolBarButton46N.Id = "c84f344c-f8cb-49a5-86a9-155538bb42cf"
        Me.ToolBarButton46N.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.ToolBarButton46N.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton46N.LargeImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton46N.Location = New System.Drawing.Point(26, 2)
        Me.ToolBarButton46N.Name = "ToolBarButton46N"
        Me.ToolBarButton46N.ScreenTip.Caption = "Zoom Out"
        Me.ToolBarButton46N.Size = New System.Drawing.Size(9, 0)
        Me.ToolBarButton46N.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton46N.SmallImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton46N.TabIndex = 1
        Me.ToolBarButton47N.Id = "1ac12406-1862-47a0-86b4-44db13cf201f"
        Me.ToolBarButton47N.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.ToolBarButton47N.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton47N.LargeImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton47N.Location = New System.Drawing.Point(26, 2)
        Me.ToolBarButton47N.Name = "ToolBarButton47N"
        Me.ToolBarButton47N.Size = New System.Drawing.Size(9, 0)
        Me.ToolBarButton47N.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton47N.SmallImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton47N.TabIndex = 2
        Me.ToolBarButton47N.Visible = False
        Me.TOG_Zoom1to1.Id = "7aa508a4-844a-4470-ae57-b11cb2f70ebd"
        Me.TOG_Zoom1to1.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImage
        Me.TOG_Zoom1to1.Location = New System.Drawing.Point(26, 2)
        Me.TOG_Zoom1to1.Name = "TOG_Zoom1to1"
        Me.TOG_Zoom1to1.ScreenTip.Caption = "Show Assumptions"
        Me.TOG_Zoom1to1.ScreenTip.Text = "Select to show the basi assumptions used in the model view."
        Me.TOG_Zoom1to1.Size = New System.Drawing.Size(6, 0)
        Me.TOG_Zoom1to1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_Zoom1to1.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_Zoom1to1.TabIndex = 11
        Me.RibbonGroup63.Controls.Add(Me.ToolBarButton46NN)
        Me.RibbonGroup63.Controls.Add(Me.TLB_ShowKaKp)
        Me.RibbonGroup63.Controls.Add(Me.DROP_CF_Table)
        Me.RibbonGroup63.Controls.Add(Me.TOG_ShowAllFactors)
        Me.RibbonGroup63.DialogLauncherButtonVisible = False
        Me.RibbonGroup63.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup63.Location = New System.Drawing.Point(419, 1)
        Me.RibbonGroup63.Name = "RibbonGroup63"
        Me.RibbonGroup63.Size = New System.Drawing.Size(120, 0)
        Me.RibbonGroup63.TabIndex = 5
        Me.RibbonGroup63.Text = "Dimension"
        Me.ToolBarButton46NN.Id = "0c30bc82-4353-4335-9c7c-1615b5ad9a7d"
        Me.ToolBarButton46NN.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.ToolBarButton46NN.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton46NN.LargeImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton46NN.Location = New System.Drawing.Point(10, 2)
        Me.ToolBarButton46NN.Name = "ToolBarButton46NN"
        Me.ToolBarButton46NN.Size = New System.Drawing.Size(9, 0)
        Me.ToolBarButton46NN.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton46NN.SmallImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton46NN.TabIndex = 1
        Me.TLB_ShowKaKp.Id = "bf5476e9-29e2-40d3-b619-ac14a7e86a60"
        Me.TLB_ShowKaKp.InformativenessMaximumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TLB_ShowKaKp.InformativenessMinimumLevel = Elegant.Ui.RibbonGroupButtonInformativenessLevel.SmallImageWithText
        Me.TLB_ShowKaKp.Location = New System.Drawing.Point(10, 2)
        Me.TLB_ShowKaKp.Name = "TLB_ShowKaKp"
        Me.TLB_ShowKaKp.Pressed = True
        Me.TLB_ShowKaKp.ScreenTip.Caption = "Show Hide Ka/Kp Values"
        Me.TLB_ShowKaKp.ScreenTip.Text = "Show or hide the calculated Ka/Kp values for the current stage."
        Me.TLB_ShowKaKp.Size = New System.Drawing.Size(9, 0)
        Me.TLB_ShowKaKp.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TLB_ShowKaKp.SmallImages.Images"), System.Drawing.Image))})
        Me.TLB_ShowKaKp.TabIndex = 4
        Me.DROP_CF_Table.Id = "a7532fb6-49c3-4a88-94cc-49db5985a3f6"
        Me.DROP_CF_Table.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("DROP_CF_Table.LargeImages.Images"), System.Drawing.Image))})
        Me.DROP_CF_Table.Location = New System.Drawing.Point(10, 2)
        Me.DROP_CF_Table.Name = "DROP_CF_Table"
        Me.DROP_CF_Table.Popup = Me.PopupMenu14
        Me.DROP_CF_Table.Size = New System.Drawing.Size(99, 0)
        Me.DROP_CF_Table.TabIndex = 6
        Me.DROP_CF_Table.Text = "Soil table position"
        Me.PopupMenu14.Items.AddRange(New System.Windows.Forms.Control() {Me.TOG_CF_TAB_0, Me.TOG_CF_TAB_1, Me.TOG_CF_TAB_2, Me.TOG_CF_TAB_3, Me.TOG_CF_TAB_MINUS})
        Me.PopupMenu14.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu14.PlacementMode = CType(3, Elegant.Ui.PopupPlacementMode)
        Me.PopupMenu14.Size = New System.Drawing.Size(100, 100)
        Me.TOG_CF_TAB_0.Id = "4b7706f9-08af-4a15-9930-b8f8382a0e97"
        Me.TOG_CF_TAB_0.Location = New System.Drawing.Point(2, 2)
        Me.TOG_CF_TAB_0.Name = "TOG_CF_TAB_0"
        Me.TOG_CF_TAB_0.RadioGroupName = "CF1"
        Me.TOG_CF_TAB_0.Size = New System.Drawing.Size(226, 23)
        Me.TOG_CF_TAB_0.TabIndex = 3
        Me.TOG_CF_TAB_0.Tag = "0"
        Me.TOG_CF_TAB_0.Text = "Table on top left of model"
        Me.TOG_CF_TAB_1.Id = "ebc6e927-3ba8-495f-8e52-4f41d36fd363"
        Me.TOG_CF_TAB_1.Location = New System.Drawing.Point(2, 25)
        Me.TOG_CF_TAB_1.Name = "TOG_CF_TAB_1"
        Me.TOG_CF_TAB_1.RadioGroupName = "CF1"
        Me.TOG_CF_TAB_1.Size = New System.Drawing.Size(226, 23)
        Me.TOG_CF_TAB_1.TabIndex = 4
        Me.TOG_CF_TAB_1.Tag = "1"
        Me.TOG_CF_TAB_1.Text = "Table on top right of model"
        Me.TOG_CF_TAB_2.Id = "1c066fa2-5d1e-498f-8d28-d2d7d04d9fb6"
        Me.TOG_CF_TAB_2.Location = New System.Drawing.Point(2, 48)
        Me.TOG_CF_TAB_2.Name = "TOG_CF_TAB_2"
        Me.TOG_CF_TAB_2.RadioGroupName = "CF1"
        Me.TOG_CF_TAB_2.Size = New System.Drawing.Size(226, 23)
        Me.TOG_CF_TAB_2.TabIndex = 5
        Me.TOG_CF_TAB_2.Tag = "2"
        Me.TOG_CF_TAB_2.Text = "Table on bottom right of model"
        Me.TOG_CF_TAB_3.Id = "5524b23c-4dfa-4d06-80d7-425708c41f78"
        Me.TOG_CF_TAB_3.Location = New System.Drawing.Point(2, 71)
        Me.TOG_CF_TAB_3.Name = "TOG_CF_TAB_3"
        Me.TOG_CF_TAB_3.RadioGroupName = "CF1"
        Me.TOG_CF_TAB_3.Size = New System.Drawing.Size(226, 23)
        Me.TOG_CF_TAB_3.TabIndex = 6
    End Sub

End Class
