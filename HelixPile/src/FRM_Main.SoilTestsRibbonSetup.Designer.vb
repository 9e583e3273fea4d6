Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Me.TOG_CPT_u2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CPT_u2.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_CPT_u2.TabIndex = 2
        Me.TOG_CPT_u2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TOG_CPT_fs.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TOG_CPT_fs.ForeColor = System.Drawing.Color.Red
        Me.TOG_CPT_fs.Id = "85b44250-47ed-4b41-b60d-a48abb425856"
        Me.TOG_CPT_fs.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImage"
        Me.TOG_CPT_fs.Location = New System.Drawing.Point(18, 2)
        Me.TOG_CPT_fs.Name = "TOG_CPT_fs"
        Me.TOG_CPT_fs.Pressed = True
        Me.TOG_CPT_fs.Size = New System.Drawing.Size(6, 0)
        Me.TOG_CPT_fs.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_CPT_fs.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_CPT_fs.TabIndex = 1
        Me.TOG_CPT_fs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_CPT.DescriptionText = Nothing
        Me.BTN_CPT.Id = "0107a45c-b302-4151-8af1-4d526bac7f5b"
        Me.BTN_CPT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_CPT.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_CPT.Location = New System.Drawing.Point(18, 2)
        Me.BTN_CPT.Name = "BTN_CPT"
        Me.BTN_CPT.Size = New System.Drawing.Size(100, 0)
        Me.BTN_CPT.TabIndex = 2
        Me.BTN_CPT.Text = "CPT logs - import"
        Me.Separator18.Id = "6b3368f1-5e69-4fd7-9eb6-6b3f0d0a1449"
        Me.Separator18.Location = New System.Drawing.Point(19, 6)
        Me.Separator18.Name = "Separator18"
        Me.Separator18.Size = New System.Drawing.Size(3, 61)
        Me.Separator18.TabIndex = 6
        Me.Separator18.Text = "Separator18"
        Me.CBX_CPTs.Editable = False
        Me.CBX_CPTs.FormattingEnabled = False
        Me.CBX_CPTs.Id = "76963121-d9be-4d3e-9b09-24883b54cadf"
        Me.CBX_CPTs.Location = New System.Drawing.Point(120, 2)
        Me.CBX_CPTs.Name = "CBX_CPTs"
        Me.CBX_CPTs.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_CPTs.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_CPTs.Size = New System.Drawing.Size(186, 19)
        Me.CBX_CPTs.TabIndex = 3
        Me.CBX_CPTs.TextEditorWidth = 167
        Me.Panel17.Controls.Add(Me.DRP_CPT_OPTS)
        Me.Panel17.Controls.Add(Me.BTN_CPT_TipAdvanced)
        Me.Panel17.Location = New System.Drawing.Point(119, 21)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(187, 48)
        Me.Panel17.TabIndex = 4
        Me.Panel17.Text = "Panel17"
        Me.DRP_CPT_OPTS.Dock = System.Windows.Forms.DockStyle.Top
        Me.DRP_CPT_OPTS.Id = "39e18216-c5e0-4784-9e8a-bf8b05f89f55"
        Me.DRP_CPT_OPTS.Location = New System.Drawing.Point(0, 0)
        Me.DRP_CPT_OPTS.Name = "DRP_CPT_OPTS"
        Me.DRP_CPT_OPTS.Popup = Me.PopupMenu32
        Me.DRP_CPT_OPTS.Size = New System.Drawing.Size(187, 0)
        Me.DRP_CPT_OPTS.TabIndex = 10
        Me.DRP_CPT_OPTS.Text = "CPT analysis options"
        Me.PopupMenu32.Items.AddRange(New System.Windows.Forms.Control() {Me.CHK_CPT_EstTipProp, Me.TOG_CPT_IgnoreSamplePoints})
        Me.PopupMenu32.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu32.PlacementMode = Elegant.Ui.PopupPlacementMode.ImmediateSubItemFacedAbove
        Me.PopupMenu32.Size = New System.Drawing.Size(100, 100)
        Me.CHK_CPT_EstTipProp.Id = "46a397b2-36e0-4f05-b947-b3d34109203a"
        Me.CHK_CPT_EstTipProp.Location = New System.Drawing.Point(2, 2)
        Me.CHK_CPT_EstTipProp.Name = "CHK_CPT_EstTipProp"
        Me.CHK_CPT_EstTipProp.Size = New System.Drawing.Size(233, 23)
        Me.CHK_CPT_EstTipProp.TabIndex = 3
        Me.CHK_CPT_EstTipProp.Text = "Estimate tip soil properties"
        Me.TOG_CPT_IgnoreSamplePoints.Id = "2e019022-39bb-4186-a73d-38474e1613fd"
        Me.TOG_CPT_IgnoreSamplePoints.Location = New System.Drawing.Point(2, 25)
        Me.TOG_CPT_IgnoreSamplePoints.Name = "TOG_CPT_IgnoreSamplePoints"
        Me.TOG_CPT_IgnoreSamplePoints.Size = New System.Drawing.Size(233, 23)
        Me.TOG_CPT_IgnoreSamplePoints.TabIndex = 4
        Me.TOG_CPT_IgnoreSamplePoints.Text = "Use soil layers for strength points"
        Me.BTN_CPT_TipAdvanced.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_CPT_TipAdvanced.Id = "e62d3f17-b9e5-4e1b-bedc-89177bf43327"
        Me.BTN_CPT_TipAdvanced.Location = New System.Drawing.Point(0, 29)
        Me.BTN_CPT_TipAdvanced.Name = "BTN_CPT_TipAdvanced"
        Me.BTN_CPT_TipAdvanced.Size = New System.Drawing.Size(187, 19)
        Me.BTN_CPT_TipAdvanced.TabIndex = 9
        Me.BTN_CPT_TipAdvanced.Text = "Advanced tip options"
        Me.Separator19.Id = "4b51b29a-78fc-4bab-bc49-12da0e90dd8c"
        Me.Separator19.Location = New System.Drawing.Point(309, 6)
        Me.Separator19.Name = "Separator19"
        Me.Separator19.Size = New System.Drawing.Size(3, 61)
        Me.Separator19.TabIndex = 7
        Me.Separator19.Text = "Separator19"
        Me.CBX_CPT_SideMethod.Editable = False
        Me.CBX_CPT_SideMethod.FormattingEnabled = False
        Me.CBX_CPT_SideMethod.Id = "9bcc52c5-4a83-46fe-9903-400a8c492795"
        Me.CBX_CPT_SideMethod.Items.AddRange(New Object() {"Est. soil properties", "LPC method (driven)", "FHWA GEC8 (CFA-DD piles)", "EC7 Part 2 Methods", "LCPC 1982 (all pile types)", "Eslami-Fellenius 1997", "TRM Ductile driven 2022", "German Phale 2012"})
        Me.CBX_CPT_SideMethod.LabelText = "Side methods"
        Me.CBX_CPT_SideMethod.Location = New System.Drawing.Point(315, 2)
        Me.CBX_CPT_SideMethod.Name = "CBX_CPT_SideMethod"
        Me.CBX_CPT_SideMethod.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_CPT_SideMethod.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_CPT_SideMethod.Size = New System.Drawing.Size(252, 19)
        Me.CBX_CPT_SideMethod.TabIndex = 4
        Me.CBX_CPT_SideMethod.TextEditorWidth = 166
        Me.CBX_CPT_TipMethod.Editable = False
        Me.CBX_CPT_TipMethod.FormattingEnabled = False
        Me.CBX_CPT_TipMethod.Id = "a6627c39-ff5d-44d2-841a-1131e5928b91"
        Me.CBX_CPT_TipMethod.Items.AddRange(New Object() {"Est. soil properties", "LPC method (driven)", "FHWA GEC8 (CFA-DD piles)", "EC7 Part 2 Methods", "LCPC 1982 (all pile types)", "Eslami-Fellenius 1997", "TRM Ductile driven 2022", "German Phale 2012"})
        Me.CBX_CPT_TipMethod.LabelText = "Tip methods"
        Me.CBX_CPT_TipMethod.Location = New System.Drawing.Point(315, 21)
        Me.CBX_CPT_TipMethod.Name = "CBX_CPT_TipMethod"
        Me.CBX_CPT_TipMethod.Size = New System.Drawing.Size(246, 19)
        Me.CBX_CPT_TipMethod.TabIndex = 9
        Me.CBX_CPT_TipMethod.TextEditorWidth = 166
        Me.Panel18.Controls.Add(Me.Label17)
        Me.Panel18.Controls.Add(Me.TXT_CPT_fs_PercentToUpper)
        Me.Panel18.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel18.Location = New System.Drawing.Point(314, 40)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(187, 24)
        Me.Panel18.TabIndex = 7
        Me.Panel18.Text = "Panel10"
        Me.Label17.AutoSize = False
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label17.Location = New System.Drawing.Point(1, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(139, 24)
        Me.Label17.TabIndex = 61
        Me.Label17.Text = "% Closer to upper limit"
        Me.Label17.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        Me.TXT_CPT_fs_PercentToUpper.Dock = System.Windows.Forms.DockStyle.Right
        Me.TXT_CPT_fs_PercentToUpper.Id = "e5927afb-377b-4f0d-8dbf-4c4fca75c75f"
        Me.TXT_CPT_fs_PercentToUpper.Location = New System.Drawing.Point(140, 0)
        Me.TXT_CPT_fs_PercentToUpper.Name = "TXT_CPT_fs_PercentToUpper"
        Me.TXT_CPT_fs_PercentToUpper.Size = New System.Drawing.Size(47, 19)
        Me.TXT_CPT_fs_PercentToUpper.TabIndex = 60
        Me.TXT_CPT_fs_PercentToUpper.Text = "1"
        Me.RibbonGroup7.Controls.Add(Me.CBX_SPTS)
        Me.RibbonGroup7.Controls.Add(Me.Separator10)
        Me.RibbonGroup7.Controls.Add(Me.SPLT_SPT)
        Me.RibbonGroup7.Controls.Add(Me.Separator16)
        Me.RibbonGroup7.Controls.Add(Me.CBX_SPT_Friction)
        Me.RibbonGroup7.Controls.Add(Me.Panel14)
        Me.RibbonGroup7.DialogLauncherButtonVisible = False
        Me.RibbonGroup7.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupInformativenessLevel:Expanded"
        Me.RibbonGroup7.Location = New System.Drawing.Point(588, 1)
        Me.RibbonGroup7.Name = "RibbonGroup7"
        Me.RibbonGroup7.Size = New System.Drawing.Size(648, 94)
        Me.RibbonGroup7.TabIndex = 9
        Me.RibbonGroup7.Text = "SPT Records"
        Me.CBX_SPTS.Editable = False
        Me.CBX_SPTS.FormattingEnabled = False
        Me.CBX_SPTS.Id = "c7bca87d-4b7d-42b0-82cb-835ddb67fd65"
        Me.CBX_SPTS.Location = New System.Drawing.Point(4, 2)
        Me.CBX_SPTS.Name = "CBX_SPTS"
        Me.CBX_SPTS.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_SPTS.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_SPTS.Size = New System.Drawing.Size(112, 19)
        Me.CBX_SPTS.TabIndex = 0
        Me.CBX_SPTS.TextEditorWidth = 93
        Me.RibbonGroup7.SetVerticallyDistributed(Me.CBX_SPTS, True)
        Me.Separator10.Id = "28f8253d-4b32-4f09-b78f-c9193746f105"
        Me.Separator10.Location = New System.Drawing.Point(119, 6)
        Me.Separator10.Name = "Separator10"
        Me.Separator10.Size = New System.Drawing.Size(3, 61)
        Me.Separator10.TabIndex = 5
        Me.Separator10.Text = "Separator10"
        Me.SPLT_SPT.DescriptionText = Nothing
        Me.SPLT_SPT.Id = "adf497df-6cd2-4357-ab44-9c8e5a368e25"
        Me.SPLT_SPT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_SPT.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_SPT.Location = New System.Drawing.Point(118, 74)
        Me.SPLT_SPT.Name = "SPLT_SPT"
        Me.SPLT_SPT.Popup = Me.PopupMenu11
        Me.SPLT_SPT.Size = New System.Drawing.Size(84, 0)
        Me.SPLT_SPT.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_SPT.SmallImages.Images"), System.Drawing.Image))})
        Me.SPLT_SPT.TabIndex = 6
        Me.SPLT_SPT.Text = "SPT Records"
        Me.PopupMenu11.Items.AddRange(New System.Windows.Forms.Control() {Me.BTN_SPT_Clone_DS, Me.Button1})
        Me.PopupMenu11.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu11.PlacementMode = Elegant.Ui.PopupPlacementMode.ImmediateSubItemFacedAbove
        Me.PopupMenu11.Size = New System.Drawing.Size(100, 100)
        Me.BTN_SPT_Clone_DS.DescriptionText = "Command will clone current design section and examine all SPT records with curren" & _
    "t settins"
        Me.BTN_SPT_Clone_DS.Id = "b21f40fc-41b8-4010-8eaf-de0cc33b095d"
        Me.BTN_SPT_Clone_DS.InformativenessMinimumLevel = "Elegant.Ui.PopupMenuButtonInformativenessLevel:LargeWithDescription"
        Me.BTN_SPT_Clone_DS.Location = New System.Drawing.Point(2, 2)
        Me.BTN_SPT_Clone_DS.Name = "BTN_SPT_Clone_DS"
        Me.BTN_SPT_Clone_DS.Size = New System.Drawing.Size(310, 55)
        Me.BTN_SPT_Clone_DS.TabIndex = 3
        Me.BTN_SPT_Clone_DS.Text = "Generate design sections from SPT"
        Me.Button1.DescriptionText = "Control options for calculating the bearing capacity from SPT values"
        Me.Button1.Id = "e4c785c9-a326-4301-b27b-38f1c8ffc543"
        Me.Button1.InformativenessMinimumLevel = "Elegant.Ui.PopupMenuButtonInformativenessLevel:LargeWithDescription"
        Me.Button1.Location = New System.Drawing.Point(2, 57)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(310, 55)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Bearing analysis parameters"
        Me.Separator16.Id = "ce237d6f-caae-4506-97ae-242ee2c8950d"
        Me.Separator16.Location = New System.Drawing.Point(205, 6)
        Me.Separator16.Name = "Separator16"
        Me.Separator16.Size = New System.Drawing.Size(3, 61)
        Me.Separator16.TabIndex = 7
        Me.Separator16.Text = "Separator16"
        Me.CBX_SPT_Friction.Editable = False
        Me.CBX_SPT_Friction.FormattingEnabled = False
        Me.CBX_SPT_Friction.Id = "3974aa4e-9c0e-4408-97f0-e227acb0fa09"
        Me.CBX_SPT_Friction.Items.AddRange(New Object() {"From soil type defined properties", "SPT record  (Perko)", "SPT record (triaxial compression friction)", "SPT record Kullhawy-Chen 2007 (GEC10)", "SPT record Peck", "SPT record - Pilot Database Benchmark"})
        Me.CBX_SPT_Friction.LabelText = "Friction angle"
        Me.CBX_SPT_Friction.Location = New System.Drawing.Point(211, 2)
        Me.CBX_SPT_Friction.Name = "CBX_SPT_Friction"
        Me.CBX_SPT_Friction.Size = New System.Drawing.Size(437, 19)
        Me.CBX_SPT_Friction.TabIndex = 8
        Me.CBX_SPT_Friction.TextEditorWidth = 352
        Me.Panel14.Controls.Add(Me.CBX_SoilEst_RQD)
        Me.Panel14.Controls.Add(Me.CHK_Est_OCR_Ko_SPT)
        Me.Panel14.Controls.Add(Me.CHK_EST_SU_From_SPT)
        Me.Panel14.Controls.Add(Me.CHK_EST_Esoil_From_SPT)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel14.Location = New System.Drawing.Point(210, 21)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(455, 41)
        Me.Panel14.TabIndex = 10
        Me.Panel14.Text = "Panel14"
        Me.CBX_SoilEst_RQD.Editable = False
        Me.CBX_SoilEst_RQD.FormattingEnabled = False
        Me.CBX_SoilEst_RQD.Id = "56552670-0baf-42a9-8c6f-0e222db53463"
        Me.CBX_SoilEst_RQD.Items.AddRange(New Object() {"Use rock defined data", "Low values from record", "Exact value from record"})
        Me.CBX_SoilEst_RQD.LabelText = "RQD"
        Me.CBX_SoilEst_RQD.Location = New System.Drawing.Point(264, 20)
        Me.CBX_SoilEst_RQD.Name = "CBX_SoilEst_RQD"
        Me.CBX_SoilEst_RQD.Size = New System.Drawing.Size(183, 19)
        Me.CBX_SoilEst_RQD.TabIndex = 12
        Me.CHK_Est_OCR_Ko_SPT.Id = "93277eca-095d-4853-9f52-979ab93d43a5"
        Me.CHK_Est_OCR_Ko_SPT.Location = New System.Drawing.Point(0, 21)
        Me.CHK_Est_OCR_Ko_SPT.Name = "CHK_Est_OCR_Ko_SPT"
        Me.CHK_Est_OCR_Ko_SPT.Size = New System.Drawing.Size(253, 22)
        Me.CHK_Est_OCR_Ko_SPT.TabIndex = 11
        Me.CHK_Est_OCR_Ko_SPT.Text = "Estimate OCR-Ko (sands, silts, gravels)"
        Me.CHK_EST_SU_From_SPT.Id = "19112b4d-b996-4fd6-bbfc-a8098e05200c"
        Me.CHK_EST_SU_From_SPT.Location = New System.Drawing.Point(227, -1)
        Me.CHK_EST_SU_From_SPT.Name = "CHK_EST_SU_From_SPT"
        Me.CHK_EST_SU_From_SPT.Size = New System.Drawing.Size(227, 22)
        Me.CHK_EST_SU_From_SPT.TabIndex = 10
        Me.CHK_EST_SU_From_SPT.Text = "Estimate Su (clays only)"
        Me.CHK_EST_Esoil_From_SPT.Id = "435369aa-13ab-4301-91d6-50f81e442cd4"
        Me.CHK_EST_Esoil_From_SPT.Location = New System.Drawing.Point(1, 0)
        Me.CHK_EST_Esoil_From_SPT.Name = "CHK_EST_Esoil_From_SPT"
        Me.CHK_EST_Esoil_From_SPT.Size = New System.Drawing.Size(224, 22)
        Me.CHK_EST_Esoil_From_SPT.TabIndex = 9
        Me.CHK_EST_Esoil_From_SPT.Text = "Estimate soil Elasticity"
        Me.RibbonGroup39.Controls.Add(Me.CBX_DCP_Index)
        Me.RibbonGroup39.Controls.Add(Me.SPLT_DCP)
        Me.RibbonGroup39.DialogLauncherButtonEnabled = False
        Me.RibbonGroup39.DialogLauncherButtonVisible = False
        Me.RibbonGroup39.Location = New System.Drawing.Point(1236, 1)
        Me.RibbonGroup39.Name = "RibbonGroup39"
        Me.RibbonGroup39.Size = New System.Drawing.Size(179, 94)
        Me.RibbonGroup39.TabIndex = 11
        Me.RibbonGroup39.Text = "DCP (DHP)"
        Me.CBX_DCP_Index.Editable = False
        Me.CBX_DCP_Index.FormattingEnabled = False
        Me.CBX_DCP_Index.Id = "5570f728-ecbe-4e60-beb0-584c7577bf32"
        Me.CBX_DCP_Index.Location = New System.Drawing.Point(33, 2)
        Me.CBX_DCP_Index.Name = "CBX_DCP_Index"
        Me.CBX_DCP_Index.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_DCP_Index.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_DCP_Index.Size = New System.Drawing.Size(112, 19)
        Me.CBX_DCP_Index.TabIndex = 1
        Me.CBX_DCP_Index.TextEditorWidth = 93
        Me.SPLT_DCP.DescriptionText = Nothing
        Me.SPLT_DCP.Id = "ed04166f-9680-4c55-b234-8b91040731b3"
        Me.SPLT_DCP.Location = New System.Drawing.Point(33, 21)
        Me.SPLT_DCP.Name = "SPLT_DCP"
        Me.SPLT_DCP.Size = New System.Drawing.Size(85, 0)
        Me.SPLT_DCP.TabIndex = 2
        Me.SPLT_DCP.Text = "DCP Records"
        Me.RibbonGroup12.Controls.Add(Me.SPLT_Materials)
        Me.RibbonGroup12.DialogLauncherButtonVisible = False
        Me.RibbonGroup12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonGroup12.Location = New System.Drawing.Point(1415, 1)
        Me.RibbonGroup12.Name = "RibbonGroup12"
        Me.RibbonGroup12.Size = New System.Drawing.Size(122, 94)
        Me.RibbonGroup12.TabIndex = 8
        Me.RibbonGroup12.Text = "Structural Materials"
        Me.SPLT_Materials.DescriptionText = Nothing
        Me.SPLT_Materials.Id = "8e6652a1-0048-4e42-8ed4-1ba831a22f43"
        Me.SPLT_Materials.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_Materials.LargeImages.Images"), System.Drawing.Image))})
        Me.SPLT_Materials.Location = New System.Drawing.Point(5, 2)
        Me.SPLT_Materials.Name = "SPLT_Materials"
        Me.SPLT_Materials.Popup = Me.PopupMenu1
        Me.SPLT_Materials.Size = New System.Drawing.Size(110, 0)
        Me.SPLT_Materials.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("SPLT_Materials.SmallImages.Images"), System.Drawing.Image))})
        Me.SPLT_Materials.TabIndex = 3
        Me.SPLT_Materials.Text = "Structural Materials"
        Me.PopupMenu1.Items.AddRange(New System.Windows.Forms.Control() {Me.btnMaterialConcrete, Me.btnSteel})
        Me.PopupMenu1.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu1.PlacementMode = Elegant.Ui.PopupPlacementMode.ImmediateSubItemFacedAbove
        Me.PopupMenu1.Size = New System.Drawing.Size(100, 100)
        Me.btnMaterialConcrete.Id = "24424bca-b55d-4d5d-83fd-93cebcf4a234"
        Me.btnMaterialConcrete.Location = New System.Drawing.Point(2, 2)
        Me.btnMaterialConcrete.Name = "btnMaterialConcrete"
        Me.btnMaterialConcrete.Size = New System.Drawing.Size(158, 23)
        Me.btnMaterialConcrete.TabIndex = 3
        Me.btnMaterialConcrete.Text = "Concrete materials"
        Me.btnSteel.Id = "53671637-9b87-4b53-ac76-dacfdad643c8"
        Me.btnSteel.Location = New System.Drawing.Point(2, 25)
        Me.btnSteel.Name = "btnSteel"
        Me.btnSteel.Size = New System.Drawing.Size(158, 23)
        Me.btnSteel.TabIndex = 4
        Me.btnSteel.Text = "Steel materials"
        Me.RibbonTabPage_Analysis.Controls.Add(Me.RibbonGroup13)
        Me.RibbonTabPage_Analysis.Controls.Add(Me.RibbonGroup15)
        Me.RibbonTabPage_Analysis.Controls.Add(Me.RibbonGroup17)
        Me.RibbonTabPage_Analysis.Controls.Add(Me.RibbonGroup18)
        Me.RibbonTabPage_Analysis.Controls.Add(Me.RibbonGroup34_lims)
        Me.RibbonTabPage_Analysis.Controls.Add(Me.RibbonGroup_Ddrag)
        Me.RibbonTabPage_Analysis.Controls.Add(Me.RibbonGroup38)
        Me.RibbonTabPage_Analysis.Controls.Add(Me.RibbonGroupDCP)
        Me.RibbonTabPage_Analysis.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonTabPage_Analysis.KeyTip = Nothing
        Me.RibbonTabPage_Analysis.Location = New System.Drawing.Point(0, 0)
        Me.RibbonTabPage_Analysis.Name = "RibbonTabPage_Analysis"
        Me.RibbonTabPage_Analysis.Size = New System.Drawing.Size(1932, 99)
        Me.RibbonTabPage_Analysis.TabIndex = 0
        Me.RibbonTabPage_Analysis.Text = "Analysis"
        Me.RibbonGroup13.Controls.Add(Me.CBX_BearingCapacityEQ)
        Me.RibbonGroup13.Controls.Add(Me.CBX_BearingFormula)
        Me.RibbonGroup13.Controls.Add(Me.SPLT_DISTURBANCE)
        Me.RibbonGroup13.DialogLauncherButtonVisible = False
        Me.RibbonGroup13.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupInformativenessLevel:Expanded"
        Me.RibbonGroup13.Location = New System.Drawing.Point(1, 1)
        Me.RibbonGroup13.Name = "RibbonGroup13"
        Me.RibbonGroup13.Size = New System.Drawing.Size(189, 94)
        Me.RibbonGroup13.TabIndex = 11
        Me.RibbonGroup13.Text = "Bearing Capacity Method"
        Me.CBX_BearingCapacityEQ.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_BearingCapacityEQ.Editable = False
        Me.CBX_BearingCapacityEQ.FormattingEnabled = False
        Me.CBX_BearingCapacityEQ.Id = "d3afb394-8351-486a-9c08-7440fa886ce9"
        Me.CBX_BearingCapacityEQ.InformativenessMinimumLevel = "Elegant.Ui.ComboBoxInformativenessLevel:ComboBoxWithImageAndLabel"
        Me.CBX_BearingCapacityEQ.Items.AddRange(New Object() {"Vesic 1974", "Meyerhof/Hansen", "SPT values (must assign SPT record)", "CPT log (must assign CPT log and method)", "Eurocode 7", "Spangler-Handy", "Brinch-Hansen", "Texas Cone SPT (SPT must be Texas cone)", "Salman 2024 rock from Qu (Vesic otherwise)", "TRM-DCP method for Ductile Driven Piles", "Indian code IS 2911 (2010)", "RIL 230/070 254/2016 (Finland)"})
        Me.CBX_BearingCapacityEQ.LabelText = "Method"
        Me.CBX_BearingCapacityEQ.Location = New System.Drawing.Point(6, 2)
        Me.CBX_BearingCapacityEQ.Name = "CBX_BearingCapacityEQ"
        Me.CBX_BearingCapacityEQ.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_BearingCapacityEQ.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_BearingCapacityEQ.Size = New System.Drawing.Size(169, 19)
        Me.CBX_BearingCapacityEQ.TabIndex = 0
        Me.CBX_BearingCapacityEQ.TextEditorWidth = 111
        Me.RibbonGroup13.SetVerticallyDistributed(Me.CBX_BearingCapacityEQ, True)
        Me.CBX_BearingFormula.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_BearingFormula.Editable = False
        Me.CBX_BearingFormula.FormattingEnabled = False
        Me.CBX_BearingFormula.Id = "e0fc5031-f130-4410-9ae3-1c5e72b017a5"
        Me.CBX_BearingFormula.InformativenessMaximumLevel = "Elegant.Ui.ComboBoxInformativenessLevel:ComboBoxWithLabel"
        Me.CBX_BearingFormula.InformativenessMinimumLevel = "Elegant.Ui.ComboBoxInformativenessLevel:ComboBoxWithLabel"
        Me.CBX_BearingFormula.Items.AddRange(New Object() {"General: Nc c' + (Nq-1) sv + Ng g  D", "Helicap: Nc c' + Nq sv", "HeliCap: Nc c' + Nq sv (when PHI>0) ", "FHWA GEC8-CFA piles: Nc* c' + Nq sv", "FHWA GEC10-Drilled piles: Nc* + Nq sv", "AASHTO Driven: Norlund aT sands", "User defined values from Adv. soil tab", "FHWA 1999: Drilled piles O'Neil-Reese", "General with shape and depth factors", "CALTRANS LRFD 8th (2019) drilled piles", "IS 2911 (2010 Indian Code)", "RIL 230/070 254/2016 (Finland)", "Helical Manual (Perko depth-shape factors)"})
        Me.CBX_BearingFormula.LabelText = "Equation"
        Me.CBX_BearingFormula.Location = New System.Drawing.Point(6, 21)
        Me.CBX_BearingFormula.Name = "CBX_BearingFormula"
        Me.CBX_BearingFormula.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_BearingFormula.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_BearingFormula.Size = New System.Drawing.Size(175, 19)
        Me.CBX_BearingFormula.TabIndex = 54
        Me.CBX_BearingFormula.TextEditorWidth = 111
        Me.RibbonGroup13.SetVerticallyDistributed(Me.CBX_BearingFormula, True)
        Me.SPLT_DISTURBANCE.DescriptionText = Nothing
        Me.SPLT_DISTURBANCE.Id = "631937d3-b5ba-424e-ab1b-6a2e318d3cf8"
        Me.SPLT_DISTURBANCE.InformativenessMaximumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.SPLT_DISTURBANCE.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupButtonInformativenessLevel:SmallImageWithText"
        Me.SPLT_DISTURBANCE.Location = New System.Drawing.Point(6, 40)
        Me.SPLT_DISTURBANCE.Name = "SPLT_DISTURBANCE"
        Me.SPLT_DISTURBANCE.Popup = Me.PopupMenu31
        Me.SPLT_DISTURBANCE.Size = New System.Drawing.Size(133, 0)
        Me.SPLT_DISTURBANCE.TabIndex = 53
        Me.SPLT_DISTURBANCE.Text = "Disturbance and factors"
        Me.PopupMenu31.Items.AddRange(New System.Windows.Forms.Control() {Me.Separator28HH, Me.TOG_ConsideDisturbance, Me.BTN_DistrurbFactors2, Me.Separator28NH, Me.TOG_tipBearingFactors, Me.BTN_TipResponseFactors})
        Me.PopupMenu31.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu31.PlacementMode = Elegant.Ui.PopupPlacementMode.ImmediateSubItemFacedAbove
        Me.PopupMenu31.Size = New System.Drawing.Size(100, 100)
        Me.Separator28HH.Id = "fd5f7f13-e1a8-4819-b16f-d1b24f38af39"
        Me.Separator28HH.InformativenessFixedLevel = "Elegant.Ui.PopupMenuSeparatorInformativenessLevel:SeparatorWithText"
        Me.Separator28HH.Location = New System.Drawing.Point(2, 2)
        Me.Separator28HH.Name = "Separator28HH"
        Me.Separator28HH.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator28HH.Size = New System.Drawing.Size(288, 20)
        Me.Separator28HH.TabIndex = 3
        Me.Separator28HH.Text = "Factors for helical plates"
        Me.TOG_ConsideDisturbance.Id = "1f879e93-8f84-4da7-b4c3-9d9be4ad7176"
        Me.TOG_ConsideDisturbance.Location = New System.Drawing.Point(2, 22)
        Me.TOG_ConsideDisturbance.Name = "TOG_ConsideDisturbance"
        Me.TOG_ConsideDisturbance.Size = New System.Drawing.Size(288, 23)
        Me.TOG_ConsideDisturbance.TabIndex = 4
        Me.TOG_ConsideDisturbance.Text = "Consider disturbance"
        Me.BTN_DistrurbFactors2.Id = "9d3ba1b7-3a54-4690-8744-5e2c4e63e0c9"
        Me.BTN_DistrurbFactors2.Location = New System.Drawing.Point(2, 45)
        Me.BTN_DistrurbFactors2.Name = "BTN_DistrurbFactors2"
        Me.BTN_DistrurbFactors2.Size = New System.Drawing.Size(288, 23)
        Me.BTN_DistrurbFactors2.TabIndex = 5
        Me.BTN_DistrurbFactors2.Text = "Edit helical plate disturbance factors"
        Me.Separator28NH.Id = "7598e0cb-ba28-4a3b-96e6-39b0b892f136"
        Me.Separator28NH.InformativenessFixedLevel = "Elegant.Ui.PopupMenuSeparatorInformativenessLevel:SeparatorWithText"
        Me.Separator28NH.Location = New System.Drawing.Point(2, 68)
        Me.Separator28NH.Name = "Separator28NH"
        Me.Separator28NH.Orientation = Elegant.Ui.SeparatorOrientation.Horizontal
        Me.Separator28NH.Size = New System.Drawing.Size(288, 20)
        Me.Separator28NH.TabIndex = 7
        Me.Separator28NH.Text = "Factors for non-helical piles"
        Me.TOG_tipBearingFactors.Id = "d5f861b2-7341-42b1-b098-99864ec44098"
        Me.TOG_tipBearingFactors.Location = New System.Drawing.Point(2, 88)
        Me.TOG_tipBearingFactors.Name = "TOG_tipBearingFactors"
        Me.TOG_tipBearingFactors.Size = New System.Drawing.Size(288, 23)
        Me.TOG_tipBearingFactors.TabIndex = 8
        Me.TOG_tipBearingFactors.Text = "Use custom bearing response adjustments"
        Me.BTN_TipResponseFactors.Id = "ed178ba5-1235-446f-a118-e4759018c7b0"
        Me.BTN_TipResponseFactors.Location = New System.Drawing.Point(2, 111)
        Me.BTN_TipResponseFactors.Name = "BTN_TipResponseFactors"
        Me.BTN_TipResponseFactors.Size = New System.Drawing.Size(288, 23)
        Me.BTN_TipResponseFactors.TabIndex = 10
        Me.BTN_TipResponseFactors.Text = "Edit tip response factors (capacity-stiffness)"
        Me.RibbonGroup15.Controls.Add(Me.CHK_IncludeShaftResistance)
        Me.RibbonGroup15.Controls.Add(Me.Panel12)
        Me.RibbonGroup15.Controls.Add(Me.Separator15)
        Me.RibbonGroup15.Controls.Add(Me.CHK_ADD_MULTIPLIERS)
        Me.RibbonGroup15.Controls.Add(Me.PANEL_SHAFT_MULTIPLIERS)
        Me.RibbonGroup15.DialogLauncherButtonVisible = False
        Me.RibbonGroup15.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupInformativenessLevel:Expanded"
        Me.RibbonGroup15.Location = New System.Drawing.Point(190, 1)
        Me.RibbonGroup15.Name = "RibbonGroup15"
        Me.RibbonGroup15.Size = New System.Drawing.Size(403, 94)
        Me.RibbonGroup15.TabIndex = 12
        Me.RibbonGroup15.Text = "Shaft resistance"
        Me.CHK_IncludeShaftResistance.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_IncludeShaftResistance.Id = "d1d83f06-b047-4043-9dde-bacbc5705b48"
        Me.CHK_IncludeShaftResistance.Location = New System.Drawing.Point(4, 2)
        Me.CHK_IncludeShaftResistance.Name = "CHK_IncludeShaftResistance"
        Me.CHK_IncludeShaftResistance.Size = New System.Drawing.Size(132, 0)
        Me.CHK_IncludeShaftResistance.TabIndex = 1
        Me.CHK_IncludeShaftResistance.Text = "Include shaft resistance"
        Me.Panel12.Controls.Add(Me.Panel9)
        Me.Panel12.Controls.Add(Me.Panel7)
        Me.Panel12.Location = New System.Drawing.Point(3, 2)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(210, 48)
        Me.Panel12.TabIndex = 5
        Me.Panel12.Text = "Panel12"
        Me.Panel9.Controls.Add(Me.Label10)
        Me.Panel9.Controls.Add(Me.Label11)
        Me.Panel9.Controls.Add(Me.TXT_DFRC)
        Me.Panel9.Controls.Add(Me.Label3)
        Me.Panel9.Location = New System.Drawing.Point(4, 2)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(188, 24)
        Me.Panel9.TabIndex = 3
        Me.Panel9.Text = "Panel9"
        Me.Label10.Location = New System.Drawing.Point(29, 5)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(68, 25)
        Me.Label10.TabIndex = 58
        Me.Label10.Text = "on concrete"
        Me.Label11.Font = New System.Drawing.Font("Symbol", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label11.Location = New System.Drawing.Point(14, 2)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(34, 30)
        Me.Label11.TabIndex = 57
        Me.Label11.Text = "d"
        Me.TXT_DFRC.Id = "bc80b3f5-c654-44e2-abe0-c7c9086d87bc"
        Me.TXT_DFRC.Location = New System.Drawing.Point(98, 2)
        Me.TXT_DFRC.Name = "TXT_DFRC"
        Me.TXT_DFRC.Size = New System.Drawing.Size(47, 19)
        Me.TXT_DFRC.TabIndex = 54
        Me.TXT_DFRC.Text = "1"
        Me.Label3.Location = New System.Drawing.Point(152, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 25)
        Me.Label3.TabIndex = 53
        Me.Label3.Text = "%"
        Me.Panel7.Controls.Add(Me.TXT_DFRP)
        Me.Panel7.Controls.Add(Me.Label9)
        Me.Panel7.Controls.Add(Me.Label7)
        Me.Panel7.Controls.Add(Me.Label4)
        Me.Panel7.Location = New System.Drawing.Point(4, 27)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(188, 24)
        Me.Panel7.TabIndex = 2
        Me.Panel7.Text = "Panel7"
        Me.TXT_DFRP.Id = "3ac4d8b2-97b1-479c-aa85-be396a04a4ff"
        Me.TXT_DFRP.Location = New System.Drawing.Point(98, 2)
        Me.TXT_DFRP.Name = "TXT_DFRP"
        Me.TXT_DFRP.Size = New System.Drawing.Size(47, 19)
        Me.TXT_DFRP.TabIndex = 50
        Me.TXT_DFRP.Text = "1"
        Me.Label9.Location = New System.Drawing.Point(52, 7)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(76, 25)
        Me.Label9.TabIndex = 56
        Me.Label9.Text = "on steel"
        Me.Label7.Font = New System.Drawing.Font("Symbol", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label7.Location = New System.Drawing.Point(37, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(34, 30)
        Me.Label7.TabIndex = 55
        Me.Label7.Text = "d"
        Me.Label4.Location = New System.Drawing.Point(150, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 25)
        Me.Label4.TabIndex = 54
        Me.Label4.Text = "%"
        Me.Separator15.Id = "730b6a9c-6810-4a7a-b550-c64be64cd254"
        Me.Separator15.Location = New System.Drawing.Point(215, 6)
        Me.Separator15.Name = "Separator15"
        Me.Separator15.Size = New System.Drawing.Size(3, 61)
        Me.Separator15.TabIndex = 4
        Me.Separator15.Text = "Separator15"
        Me.CHK_ADD_MULTIPLIERS.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_ADD_MULTIPLIERS.Id = "338ad2c0-0d4c-402c-9e41-8c09d1828449"
        Me.CHK_ADD_MULTIPLIERS.Location = New System.Drawing.Point(214, 74)
        Me.CHK_ADD_MULTIPLIERS.Name = "CHK_ADD_MULTIPLIERS"
        Me.CHK_ADD_MULTIPLIERS.Size = New System.Drawing.Size(135, 0)
        Me.CHK_ADD_MULTIPLIERS.TabIndex = 6
        Me.CHK_ADD_MULTIPLIERS.Text = "Use additional multipliers"
        Me.PANEL_SHAFT_MULTIPLIERS.Controls.Add(Me.Panel15)
        Me.PANEL_SHAFT_MULTIPLIERS.Controls.Add(Me.Panel16)
        Me.PANEL_SHAFT_MULTIPLIERS.Location = New System.Drawing.Point(350, 2)
        Me.PANEL_SHAFT_MULTIPLIERS.Name = "PANEL_SHAFT_MULTIPLIERS"
        Me.PANEL_SHAFT_MULTIPLIERS.Size = New System.Drawing.Size(179, 48)
        Me.PANEL_SHAFT_MULTIPLIERS.TabIndex = 7
        Me.PANEL_SHAFT_MULTIPLIERS.Text = "Panel14"
        Me.Panel15.Controls.Add(Me.Label15)
        Me.Panel15.Controls.Add(Me.Label16)
        Me.Panel15.Controls.Add(Me.TXT_MULT_Friction)
        Me.Panel15.Location = New System.Drawing.Point(4, 2)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(164, 24)
        Me.Panel15.TabIndex = 3
        Me.Panel15.Text = "Panel15"
        Me.Label15.Location = New System.Drawing.Point(29, 5)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(68, 25)
        Me.Label15.TabIndex = 58
        Me.Label15.Text = "on friction K"
        Me.Label16.Font = New System.Drawing.Font("Symbol", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label16.Location = New System.Drawing.Point(14, 2)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(34, 30)
        Me.Label16.TabIndex = 57
        Me.Label16.Text = "a"
        Me.TXT_MULT_Friction.Id = "e092ff6a-0c1d-4de6-bbff-ddbf23d91642"
        Me.TXT_MULT_Friction.Location = New System.Drawing.Point(98, 2)
        Me.TXT_MULT_Friction.Name = "TXT_MULT_Friction"
        Me.TXT_MULT_Friction.Size = New System.Drawing.Size(47, 19)
        Me.TXT_MULT_Friction.TabIndex = 54
        Me.TXT_MULT_Friction.Text = "1"
        Me.Panel16.Controls.Add(Me.TXT_MULT_COHESION)
        Me.Panel16.Controls.Add(Me.Label18)
        Me.Panel16.Controls.Add(Me.Label19)
        Me.Panel16.Location = New System.Drawing.Point(4, 27)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(164, 24)
        Me.Panel16.TabIndex = 2
        Me.Panel16.Text = "Panel16"
        Me.TXT_MULT_COHESION.Id = "a99c22f2-5372-4b18-8f78-6ba751a15261"
        Me.TXT_MULT_COHESION.Location = New System.Drawing.Point(98, 2)
        Me.TXT_MULT_COHESION.Name = "TXT_MULT_COHESION"
        Me.TXT_MULT_COHESION.Size = New System.Drawing.Size(47, 19)
        Me.TXT_MULT_COHESION.TabIndex = 50
        Me.TXT_MULT_COHESION.Text = "1"
        Me.Label18.Location = New System.Drawing.Point(31, 7)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(66, 15)
        Me.Label18.TabIndex = 56
        Me.Label18.Text = "on c' or Su"
        Me.Label19.Font = New System.Drawing.Font("Symbol", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label19.Location = New System.Drawing.Point(16, 4)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(34, 30)
        Me.Label19.TabIndex = 55
        Me.Label19.Text = "a"
        Me.RibbonGroup17.Controls.Add(Me.CBX_Creductions)
        Me.RibbonGroup17.Controls.Add(Me.PAN_SingleFactorC)
        Me.RibbonGroup17.Controls.Add(Me.Panel11)
        Me.RibbonGroup17.DialogLauncherButtonEnabled = False
        Me.RibbonGroup17.DialogLauncherButtonVisible = False
        Me.RibbonGroup17.InformativenessMinimumLevel = "Elegant.Ui.RibbonGroupInformativenessLevel:Expanded"
        Me.RibbonGroup17.Location = New System.Drawing.Point(593, 1)
        Me.RibbonGroup17.Name = "RibbonGroup17"

    End Sub
End Class
