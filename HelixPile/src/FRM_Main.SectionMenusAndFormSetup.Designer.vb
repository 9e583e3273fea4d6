Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart13()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Main))
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Design Sections", 85, 85)
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Soils", 83, 83)
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Stratigraphy - Boreholes", 81, 81)
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Helical anchors", 92, 92)
        TreeNode17.ImageIndex = 85
        TreeNode17.Name = "ND_DES"
        TreeNode17.SelectedImageIndex = 85
        TreeNode17.Text = "Design Sections"
        TreeNode18.ImageIndex = 83
        TreeNode18.Name = "ND_SOILS"
        TreeNode18.SelectedImageIndex = 83
        TreeNode18.Text = "Soils"
        TreeNode19.ImageIndex = 81
        TreeNode19.Name = "ND_BOR"
        TreeNode19.SelectedImageIndex = 81
        TreeNode19.Text = "Stratigraphy - Boreholes"
        TreeNode22.ImageIndex = 92
        TreeNode22.Name = "ND_Helical"
        TreeNode22.SelectedImageIndex = 92
        TreeNode22.Text = "Helical anchors"
        Me.TREE_ALL.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode17, TreeNode18, TreeNode19, TreeNode22})
        Me.TREE_ALL.SelectedImageIndex = 0
        Me.TREE_ALL.Size = New System.Drawing.Size(481, 526)
        Me.TREE_ALL.TabIndex = 46
        '
        'IMGL_InfoParatie
        '
        Me.IMGL_InfoParatie.ImageStream = CType(resources.GetObject("IMGL_InfoParatie.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGL_InfoParatie.TransparentColor = System.Drawing.Color.Lime
        Me.IMGL_InfoParatie.Images.SetKeyName(0, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(1, "options.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(2, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(3, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(4, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(5, "Design_sections16.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(6, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(7, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(8, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(9, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(10, "drawFooting24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(11, "adBuilding24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(12, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(13, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(14, "tieback24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(15, "strut24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(16, "slab24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(17, "raker24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(18, "fixedSuport24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(19, "spring24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(20, "wallEdit.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(21, "wallEdit2.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(22, "icona-paratie24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(23, "surface-surchage24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(24, "lineloadonWall24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(25, "surcharge-on-the-wall24-copy.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(26, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(27, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(28, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(29, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(30, "stage_insert.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(31, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(32, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(33, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(34, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(35, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(36, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(37, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(38, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(39, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(40, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(41, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(42, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(43, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(44, "")
        Me.IMGL_InfoParatie.Images.SetKeyName(45, "PileSettingsEdit.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(46, "AnalysisAssumptions.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(47, "Water_Hydrostatic.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(48, "Water_SimpleFlow.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(49, "Water_FullFlow.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(50, "Water_User.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(51, "tieback24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(52, "strut24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(53, "raker24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(54, "slab24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(55, "Add_Fixity.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(56, "spring16.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(57, "surface-surchage24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(58, "surcharge-on-the-wall24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(59, "icona-paratie24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(60, "lineloadonWall24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(61, "prescribed-condition24.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(62, "3D_Wizard.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(63, "3D_Nodes.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(64, "3D_NodesVar.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(65, "3D_Perimeters.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(66, "3D_Surface.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(67, "3D_WallPerimeter.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(68, "3D_WaleSegments.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(69, "3D_Anchor.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(70, "3D_Strut.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(71, "3D_Slabs.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(72, "AreaLoad.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(73, "3D_SurchargeGrid.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(74, "3D_PointLoad.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(75, "Vehicle.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(76, "RTWallEdit.bmp")
        Me.IMGL_InfoParatie.Images.SetKeyName(77, "Change_STRMat.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(78, "Change_soilMat.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(79, "DesignSection.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(80, "3D_items16.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(81, "3D_Load16.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(82, "Boring.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(83, "gravity-Wall-sections16b.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(84, "soils16.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(85, "wallEdit.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(86, "MAT_Steel.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(87, "MAT_Concrete.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(88, "MAT_Rebar.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(89, "MAT_User.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(90, "MAT_Timber.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(91, "Moment_Load-copy-GreenBack.png")
        Me.IMGL_InfoParatie.Images.SetKeyName(92, "Helical16.png")
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BTN_CheckMethods)
        Me.GroupBox2.Controls.Add(Me.ToolBarButton45NN)
        Me.GroupBox2.Controls.Add(Me.ToolBarButton47NN)
        Me.GroupBox2.Controls.Add(Me.TOG_BoringSide)
        Me.GroupBox2.Controls.Add(Me.ToolBarButton48N)
        Me.GroupBox2.Controls.Add(Me.TLB_ShowAssumptions)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox2.Location = New System.Drawing.Point(0, 597)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(495, 48)
        Me.GroupBox2.TabIndex = 61
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "View"
        '
        'BTN_CheckMethods
        '
        Me.BTN_CheckMethods.Id = "6668728d-3b9b-4acf-bf1d-e3c33d0a3d67"
        Me.BTN_CheckMethods.Location = New System.Drawing.Point(162, 15)
        Me.BTN_CheckMethods.Name = "BTN_CheckMethods"
        Me.BTN_CheckMethods.Size = New System.Drawing.Size(152, 30)
        Me.BTN_CheckMethods.TabIndex = 6
        Me.BTN_CheckMethods.Text = "Check suggested methods"
        '
        'ToolBarButton45NN
        '
        Me.ToolBarButton45NN.Id = "d6bfdf78-778c-4672-b927-2623b0d74119"
        Me.ToolBarButton45NN.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton45NN.LargeImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton45NN.Location = New System.Drawing.Point(4, 15)
        Me.ToolBarButton45NN.Name = "ToolBarButton45NN"
        Me.ToolBarButton45NN.Pressed = True
        Me.ToolBarButton45NN.Size = New System.Drawing.Size(30, 30)
        Me.ToolBarButton45NN.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton45NN.SmallImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton45NN.TabIndex = 0
        '
        'ToolBarButton47NN
        '
        Me.ToolBarButton47NN.Id = "bd59d759-ba8c-4537-ba70-1a81bf141e55"
        Me.ToolBarButton47NN.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton47NN.LargeImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton47NN.Location = New System.Drawing.Point(98, 15)
        Me.ToolBarButton47NN.Name = "ToolBarButton47NN"
        Me.ToolBarButton47NN.Pressed = True
        Me.ToolBarButton47NN.Size = New System.Drawing.Size(30, 30)
        Me.ToolBarButton47NN.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton47NN.SmallImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton47NN.TabIndex = 2
        '
        'TOG_BoringSide
        '
        Me.TOG_BoringSide.Id = "5bb9ae6b-d0b6-4d30-aa25-c6c52157ad64"
        Me.TOG_BoringSide.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_BoringSide.LargeImages.Images"), System.Drawing.Image))})
        Me.TOG_BoringSide.Location = New System.Drawing.Point(67, 15)
        Me.TOG_BoringSide.Name = "TOG_BoringSide"
        Me.TOG_BoringSide.Pressed = True
        Me.TOG_BoringSide.ScreenTip.Caption = "Boring Location"
        Me.TOG_BoringSide.ScreenTip.Text = "Select this option to let the program automatically locate the boring information" & _
    " on the left or right side of the model view. Otherwise, the boring is displayed " & _
    "at its actual X coordinate. "
        Me.TOG_BoringSide.Size = New System.Drawing.Size(30, 30)
        Me.TOG_BoringSide.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TOG_BoringSide.SmallImages.Images"), System.Drawing.Image))})
        Me.TOG_BoringSide.TabIndex = 5
        '
        'ToolBarButton48N
        '
        Me.ToolBarButton48N.Id = "ccc2f628-9411-4b10-85b4-10acd5fdc7a1"
        Me.ToolBarButton48N.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton48N.LargeImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton48N.Location = New System.Drawing.Point(129, 15)
        Me.ToolBarButton48N.Name = "ToolBarButton48N"
        Me.ToolBarButton48N.ScreenTip.Caption = "Zoom Extends"
        Me.ToolBarButton48N.Size = New System.Drawing.Size(30, 30)
        Me.ToolBarButton48N.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("ToolBarButton48N.SmallImages.Images"), System.Drawing.Image))})
        Me.ToolBarButton48N.TabIndex = 3
        '
        'TLB_ShowAssumptions
        '
        Me.TLB_ShowAssumptions.Id = "9d2981ea-27e7-4ab7-9970-5fb66916ac18"
        Me.TLB_ShowAssumptions.Location = New System.Drawing.Point(35, 15)
        Me.TLB_ShowAssumptions.Name = "TLB_ShowAssumptions"
        Me.TLB_ShowAssumptions.Pressed = True
        Me.TLB_ShowAssumptions.Size = New System.Drawing.Size(30, 30)
        Me.TLB_ShowAssumptions.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("TLB_ShowAssumptions.SmallImages.Images"), System.Drawing.Image))})
        Me.TLB_ShowAssumptions.TabIndex = 3
        '
        'btnCalcSelected
        '
        Me.btnCalcSelected.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnCalcSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCalcSelected.Id = "6ca9a37e-7de6-4592-beef-114062b83e57"
        Me.btnCalcSelected.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCalcSelected.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnCalcSelected.LargeImages.Images"), System.Drawing.Image))})
        Me.btnCalcSelected.Location = New System.Drawing.Point(0, 645)
        Me.btnCalcSelected.Name = "btnCalcSelected"
        Me.btnCalcSelected.ScreenTip.Caption = "Calculate Current Design Section "
        Me.btnCalcSelected.ScreenTip.Text = "You can also press F5"
        Me.btnCalcSelected.Size = New System.Drawing.Size(495, 40)
        Me.btnCalcSelected.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnCalcSelected.SmallImages.Images"), System.Drawing.Image))})
        Me.btnCalcSelected.TabIndex = 0
        Me.btnCalcSelected.Text = "Selected design section"
        Me.btnCalcSelected.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCalcSelected.WordWrap = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.listMeasurementUnits)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(495, 39)
        Me.GroupBox1.TabIndex = 60
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Units"
        '
        'btnCalcAll
        '
        Me.btnCalcAll.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnCalcAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCalcAll.Id = "fa649b62-1f46-49e2-84ce-8d635349b548"
        Me.btnCalcAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCalcAll.Location = New System.Drawing.Point(0, 685)
        Me.btnCalcAll.Name = "btnCalcAll"
        Me.btnCalcAll.ScreenTip.Caption = "Calculate All Design Sections"
        Me.btnCalcAll.ScreenTip.Text = "You can also press F6"
        Me.btnCalcAll.Size = New System.Drawing.Size(495, 41)
        Me.btnCalcAll.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnCalcAll.SmallImages.Images"), System.Drawing.Image))})
        Me.btnCalcAll.TabIndex = 1
        Me.btnCalcAll.Text = "All design sections"
        Me.btnCalcAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCalcAll.WordWrap = True
        '
        'TabControlDesignSection
        '
        Me.TabControlDesignSection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlDesignSection.Location = New System.Drawing.Point(0, 0)
        Me.TabControlDesignSection.Name = "TabControlDesignSection"
        Me.TabControlDesignSection.SelectedIndex = 0
        Me.TabControlDesignSection.Size = New System.Drawing.Size(1433, 726)
        Me.TabControlDesignSection.TabIndex = 0
        '
        'autosaveTimer
        '
        Me.autosaveTimer.Interval = 60000
        '
        'CNTM_Sections
        '
        Me.CNTM_Sections.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.CNTM_Sections.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MNU_Sections_Edit, Me.MNU_Section_Add, Me.MNU_Sections_AddAsNew, Me.MNU_Section_DEL, Me.MNU_Section_VIEW})
        Me.CNTM_Sections.Name = "CNTM_Sections"
        Me.CNTM_Sections.Size = New System.Drawing.Size(177, 114)
        '
        'MNU_Sections_Edit
        '
        Me.MNU_Sections_Edit.Name = "MNU_Sections_Edit"
        Me.MNU_Sections_Edit.Size = New System.Drawing.Size(176, 22)
        Me.MNU_Sections_Edit.Text = "Edit Name"
        '
        'MNU_Section_Add
        '
        Me.MNU_Section_Add.Name = "MNU_Section_Add"
        Me.MNU_Section_Add.Size = New System.Drawing.Size(176, 22)
        Me.MNU_Section_Add.Text = "Add Section"
        '
        'MNU_Sections_AddAsNew
        '
        Me.MNU_Sections_AddAsNew.Name = "MNU_Sections_AddAsNew"
        Me.MNU_Sections_AddAsNew.Size = New System.Drawing.Size(176, 22)
        Me.MNU_Sections_AddAsNew.Text = "Add as new section"
        '
        'MNU_Section_DEL
        '
        Me.MNU_Section_DEL.Name = "MNU_Section_DEL"
        Me.MNU_Section_DEL.Size = New System.Drawing.Size(176, 22)
        Me.MNU_Section_DEL.Text = "Delete Section"
        '
        'MNU_Section_VIEW
        '
        Me.MNU_Section_VIEW.Name = "MNU_Section_VIEW"
        Me.MNU_Section_VIEW.Size = New System.Drawing.Size(176, 22)
        Me.MNU_Section_VIEW.Text = "View Selected DS"
        '
        'CNTM_Tab
        '
        Me.CNTM_Tab.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.CNTM_Tab.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.CNTM_Tab.Name = "CNTM_Tab"
        Me.CNTM_Tab.Size = New System.Drawing.Size(104, 26)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(103, 22)
        Me.ToolStripMenuItem1.Text = "Close"
        '
        'PopupMenu8
        '
        Me.PopupMenu8.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu8.PlacementMode = Elegant.Ui.PopupPlacementMode.ClosestEdge
        Me.PopupMenu8.Size = New System.Drawing.Size(100, 100)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ToggleButton1
        '
        Me.ToggleButton1.Id = "bb61507f-66b3-402b-a7fc-78581bb1aa5f"
        Me.ToggleButton1.Location = New System.Drawing.Point(2, 2)
        Me.ToggleButton1.Name = "ToggleButton1"
        Me.ToggleButton1.Size = New System.Drawing.Size(197, 23)
        Me.ToggleButton1.TabIndex = 3
        Me.ToggleButton1.Tag = "0"
        Me.ToggleButton1.Text = "Table on top left of model"
        '
        'FRM_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1932, 880)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.RibbonMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FRM_Main"
        Me.Text = "HelixPile"
        CType(Me.RibbonMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationMenuRightPanePopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RecentFilesPopup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationMenuRightPanePopupMenu2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonTabPage1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabPage1.ResumeLayout(False)
        Me.RibbonTabPage1.PerformLayout()
        CType(Me.panelInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelInfo.ResumeLayout(False)
        Me.panelInfo.PerformLayout()
        CType(Me.RibbonGroupPanel19, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupPanel19.ResumeLayout(False)
        Me.RibbonGroupPanel19.PerformLayout()
        CType(Me.RibbonGroup8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup8.ResumeLayout(False)
        Me.RibbonGroup8.PerformLayout()
        CType(Me.PopupMenu29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroupPanel7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupPanel7.ResumeLayout(False)
        Me.RibbonGroupPanel7.PerformLayout()
        CType(Me.PopupMenu4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup16, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup16.ResumeLayout(False)
        Me.RibbonGroup16.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        CType(Me.RTXT_Water_Left, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RTXT_SurfaceEL_EL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup11, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup11.ResumeLayout(False)
        Me.RibbonGroup11.PerformLayout()
        CType(Me.RibbonGroup_Loads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup_Loads.ResumeLayout(False)
        Me.RibbonGroup_Loads.PerformLayout()
        CType(Me.PopupMenu26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup30, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup30.ResumeLayout(False)
        Me.RibbonGroup30.PerformLayout()
        CType(Me.PopupMenu5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup2.ResumeLayout(False)
        Me.RibbonGroup2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.TXT_DepthStep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TXT_MaxDepth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroupPanel18, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupPanel18.ResumeLayout(False)
        Me.RibbonGroupPanel18.PerformLayout()
        CType(Me.PopupMenu12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup34_GEN_TYPE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup34_GEN_TYPE.ResumeLayout(False)
        Me.RibbonGroup34_GEN_TYPE.PerformLayout()
        CType(Me.RibbonGroup37, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup37.ResumeLayout(False)
        Me.RibbonGroup37.PerformLayout()
        CType(Me.PopupMenu21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup34W, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup34W.ResumeLayout(False)
        Me.RibbonGroup34W.PerformLayout()
        CType(Me.PopupMenu10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonTabPage2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabPage2.ResumeLayout(False)
        Me.RibbonTabPage2.PerformLayout()
        CType(Me.RibbonGroup27, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup27.ResumeLayout(False)
        Me.RibbonGroup27.PerformLayout()
        Me.Panel17.ResumeLayout(False)
        Me.Panel17.PerformLayout()
        CType(Me.PopupMenu32, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel18.ResumeLayout(False)
        Me.Panel18.PerformLayout()
        CType(Me.RibbonGroup7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup7.ResumeLayout(False)
        Me.RibbonGroup7.PerformLayout()
        CType(Me.PopupMenu11, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel14.ResumeLayout(False)
        Me.Panel14.PerformLayout()
        CType(Me.RibbonGroup39, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup39.ResumeLayout(False)
        Me.RibbonGroup39.PerformLayout()
        CType(Me.RibbonGroup12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup12.ResumeLayout(False)
        Me.RibbonGroup12.PerformLayout()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonTabPage_Analysis, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabPage_Analysis.ResumeLayout(False)
        Me.RibbonTabPage_Analysis.PerformLayout()
        CType(Me.RibbonGroup13, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup13.ResumeLayout(False)
        Me.RibbonGroup13.PerformLayout()
        CType(Me.PopupMenu31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup15, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup15.ResumeLayout(False)
        Me.RibbonGroup15.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.PANEL_SHAFT_MULTIPLIERS.ResumeLayout(False)
        Me.Panel15.ResumeLayout(False)
        Me.Panel15.PerformLayout()
        Me.Panel16.ResumeLayout(False)
        Me.Panel16.PerformLayout()
        CType(Me.RibbonGroup17, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup17.ResumeLayout(False)
        Me.RibbonGroup17.PerformLayout()
        Me.PAN_SingleFactorC.ResumeLayout(False)
        Me.PAN_SingleFactorC.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        CType(Me.RibbonGroup18, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup18.ResumeLayout(False)
        Me.RibbonGroup18.PerformLayout()
        CType(Me.RibbonGroup34_lims, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup34_lims.ResumeLayout(False)
        Me.RibbonGroup34_lims.PerformLayout()
        CType(Me.RibbonGroup_Ddrag, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup_Ddrag.ResumeLayout(False)
        Me.RibbonGroup_Ddrag.PerformLayout()
        CType(Me.PopupMenu20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup38, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup38.ResumeLayout(False)
        Me.RibbonGroup38.PerformLayout()
        CType(Me.PopupMenu23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroupDCP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupDCP.ResumeLayout(False)
        Me.RibbonGroupDCP.PerformLayout()
        CType(Me.PopupMenu27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonTab_Settings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTab_Settings.ResumeLayout(False)
        Me.RibbonTab_Settings.PerformLayout()
        CType(Me.RibbonGroupInstallationTorque, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupInstallationTorque.ResumeLayout(False)
        Me.RibbonGroupInstallationTorque.PerformLayout()
        CType(Me.PopupMenu19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonTabDesign, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabDesign.ResumeLayout(False)
        Me.RibbonTabDesign.PerformLayout()
        CType(Me.RibbonGroup54, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup54.ResumeLayout(False)
        Me.RibbonGroup54.PerformLayout()
        CType(Me.PopupMenu6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup5.ResumeLayout(False)
        Me.RibbonGroup5.PerformLayout()
        CType(Me.RibbonGroup55, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup55.ResumeLayout(False)
        Me.RibbonGroup55.PerformLayout()
        CType(Me.RibbonGroup29, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup29.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.PopupMenu3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup19, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup19.ResumeLayout(False)
        Me.RibbonGroup19.PerformLayout()
        Me.PAN_DesignTime.ResumeLayout(False)
        Me.PAN_DesignTime.PerformLayout()
        CType(Me.PopupMenu16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroupRisk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupRisk.ResumeLayout(False)
        Me.RibbonGroupRisk.PerformLayout()
        CType(Me.RibbonTab_PY, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTab_PY.ResumeLayout(False)
        Me.RibbonTab_PY.PerformLayout()
        CType(Me.RibbonGroup20, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup20.ResumeLayout(False)
        Me.RibbonGroup20.PerformLayout()
        CType(Me.PopupMenu18, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_SETTLEMENT.ResumeLayout(False)
        Me.PAN_SETTLEMENT.PerformLayout()
        CType(Me.RGB_Settlement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RGB_Settlement.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        CType(Me.RibbonGroup22, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup22.ResumeLayout(False)
        Me.RibbonGroup22.PerformLayout()
        CType(Me.RibbonGroup10, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup10.ResumeLayout(False)
        Me.RibbonGroup10.PerformLayout()
        CType(Me.RibbonGroup_Calibrate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup_Calibrate.ResumeLayout(False)
        Me.RibbonGroup_Calibrate.PerformLayout()
        CType(Me.PopupMenu30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RTAB_Lateral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RTAB_Lateral.ResumeLayout(False)
        Me.RTAB_Lateral.PerformLayout()
        CType(Me.RibbonGroup21, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup21.ResumeLayout(False)
        Me.RibbonGroup21.PerformLayout()
        CType(Me.RibbonGroup23, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup23.ResumeLayout(False)
        Me.RibbonGroup23.PerformLayout()
        CType(Me.RibbonGroup24, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup24.ResumeLayout(False)
        Me.RibbonGroup24.PerformLayout()
        CType(Me.RibbonGroup25, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup25.ResumeLayout(False)
        Me.RibbonGroup25.PerformLayout()
        CType(Me.RibbonGroup26, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup26.ResumeLayout(False)
        Me.RibbonGroup26.PerformLayout()
        CType(Me.RibbonTabPagePileCaps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabPagePileCaps.ResumeLayout(False)
        Me.RibbonTabPagePileCaps.PerformLayout()
        CType(Me.RibbonGroup9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup9.ResumeLayout(False)
        Me.RibbonGroup9.PerformLayout()
        CType(Me.RibbonGroupPC1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupPC1.ResumeLayout(False)
        Me.RibbonGroupPC1.PerformLayout()
        CType(Me.RibbonGroup_PileSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup_PileSettings.ResumeLayout(False)
        Me.RibbonGroup_PileSettings.PerformLayout()
        Me.Panel20.ResumeLayout(False)
        Me.Panel20.PerformLayout()
        CType(Me.RibbonGroup28, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup28.ResumeLayout(False)
        Me.RibbonGroup28.PerformLayout()
        CType(Me.RGB_CAP_RESULTS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RGB_CAP_RESULTS.ResumeLayout(False)
        Me.RGB_CAP_RESULTS.PerformLayout()
        CType(Me.PopupMenu17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GRB_REINF, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_REINF.ResumeLayout(False)
        Me.GRB_REINF.PerformLayout()
        CType(Me.PopupMenu22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup31_ViewY, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup31_ViewY.ResumeLayout(False)
        Me.RibbonGroup31_ViewY.PerformLayout()
        CType(Me.NUM_ViewY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUM_ViewWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonTab_SuperStructure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTab_SuperStructure.ResumeLayout(False)
        Me.RibbonTab_SuperStructure.PerformLayout()
        CType(Me.RibbonGroup31, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup31.ResumeLayout(False)
        Me.RibbonGroup31.PerformLayout()
        CType(Me.RibbonGroup33, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup33.ResumeLayout(False)
        Me.RibbonGroup33.PerformLayout()
        CType(Me.RibbonGroup32, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup32.ResumeLayout(False)
        Me.RibbonGroup32.PerformLayout()
        CType(Me.RibbonGroup35, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup35.ResumeLayout(False)
        Me.RibbonGroup35.PerformLayout()
        CType(Me.RibbonTab_Results, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTab_Results.ResumeLayout(False)
        Me.RibbonTab_Results.PerformLayout()
        CType(Me.RGB_3D_FEM_RESULTS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RGB_3D_FEM_RESULTS.ResumeLayout(False)
        Me.RGB_3D_FEM_RESULTS.PerformLayout()
        CType(Me.RGB_HelicalResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RGB_HelicalResults.ResumeLayout(False)
        Me.RGB_HelicalResults.PerformLayout()
        CType(Me.RibbonGroup3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup3.ResumeLayout(False)
        Me.RibbonGroup3.PerformLayout()
        CType(Me.RBTN_Results_Lateral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RBTN_Results_Lateral.ResumeLayout(False)
        Me.RBTN_Results_Lateral.PerformLayout()
        CType(Me.RibbonGroup36, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup36.ResumeLayout(False)
        Me.RibbonGroup36.PerformLayout()
        CType(Me.RibbonTabReport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabReport.ResumeLayout(False)
        Me.RibbonTabReport.PerformLayout()
        CType(Me.RibbonGroup44, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup44.ResumeLayout(False)
        Me.RibbonGroup44.PerformLayout()
        CType(Me.RibbonGroup45, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup45.ResumeLayout(False)
        Me.RibbonGroup45.PerformLayout()
        CType(Me.RibbonGroup46, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup46.ResumeLayout(False)
        Me.RibbonGroup46.PerformLayout()
        CType(Me.RibbonTabView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabView.ResumeLayout(False)
        Me.RibbonTabView.PerformLayout()
        CType(Me.RibbonGroup4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup4.ResumeLayout(False)
        Me.RibbonGroup4.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.RibbonGroup61, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup61.ResumeLayout(False)
        Me.RibbonGroup61.PerformLayout()
        CType(Me.RibbonGroup62, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup62.ResumeLayout(False)
        Me.RibbonGroup62.PerformLayout()
        CType(Me.RibbonGroup63, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup63.ResumeLayout(False)
        Me.RibbonGroup63.PerformLayout()
        CType(Me.PopupMenu14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonGroup64, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup64.ResumeLayout(False)
        Me.RibbonGroup64.PerformLayout()
        CType(Me.RibbonTabHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabHelp.ResumeLayout(False)
        Me.RibbonTabHelp.PerformLayout()
        CType(Me.RibbonGroup6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup6.ResumeLayout(False)
        Me.RibbonGroup6.PerformLayout()
        CType(Me.RibbonGroup14, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup14.ResumeLayout(False)
        Me.RibbonGroup14.PerformLayout()
        CType(Me.RibbonGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup1.ResumeLayout(False)
        Me.RibbonGroup1.PerformLayout()
        CType(Me.RibbonGroupPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupPanel1.ResumeLayout(False)
        Me.RibbonGroupPanel1.PerformLayout()
        CType(Me.panelLocale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelLocale.ResumeLayout(False)
        Me.panelLocale.PerformLayout()
        CType(Me.RibbonTabPageDynamic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonTabPageDynamic.ResumeLayout(False)
        Me.RibbonTabPageDynamic.PerformLayout()
        CType(Me.RibbonGroup39EQ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup39EQ.ResumeLayout(False)
        Me.RibbonGroup39EQ.PerformLayout()
        CType(Me.RibbonGroup34, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroup34.ResumeLayout(False)
        Me.RibbonGroup34.PerformLayout()
        CType(Me.RibbonGroupPanel_EQ1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RibbonGroupPanel_EQ1.ResumeLayout(False)
        Me.RibbonGroupPanel_EQ1.PerformLayout()
        Me.PanelEQ.ResumeLayout(False)
        Me.PanelEQ.PerformLayout()
        CType(Me.RTXT_EQ_Ay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RTXT_EQ_Az, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RTXT_EQ_Ax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Ribbon_Dynamic_PostProcess, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Ribbon_Dynamic_PostProcess.ResumeLayout(False)
        Me.Ribbon_Dynamic_PostProcess.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.ButtonGroup3.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.CNTM_Sections.ResumeLayout(False)
        Me.CNTM_Tab.ResumeLayout(False)
        CType(Me.PopupMenu8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
