Partial Class FRM_HelicalWizard
    Inherits System.Windows.Forms.Form

#Region "Part 3 Designer code"
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_HelicalWizard))
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(863, 516)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "D. Pile data"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.PBX)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(440, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(420, 510)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Drawing"
        '
        'PBX
        '
        Me.PBX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PBX.Location = New System.Drawing.Point(3, 16)
        Me.PBX.Name = "PBX"
        Me.PBX.Size = New System.Drawing.Size(414, 491)
        Me.PBX.TabIndex = 0
        Me.PBX.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.PAN_MAX_SHAFT_R)
        Me.GroupBox3.Controls.Add(Me.BTN_SEC_Edit)
        Me.GroupBox3.Controls.Add(Me.GroupBox5)
        Me.GroupBox3.Controls.Add(Me.CBX_PILE_SECTION)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(175, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(265, 510)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "2. Select the pile section"
        '
        'PAN_MAX_SHAFT_R
        '
        Me.PAN_MAX_SHAFT_R.Controls.Add(Me.LAB_F3)
        Me.PAN_MAX_SHAFT_R.Controls.Add(Me.TXT_Fcap)
        Me.PAN_MAX_SHAFT_R.Controls.Add(Me.Label22)
        Me.PAN_MAX_SHAFT_R.Location = New System.Drawing.Point(6, 108)
        Me.PAN_MAX_SHAFT_R.Name = "PAN_MAX_SHAFT_R"
        Me.PAN_MAX_SHAFT_R.Size = New System.Drawing.Size(206, 54)
        Me.PAN_MAX_SHAFT_R.TabIndex = 78
        '
        'LAB_F3
        '
        Me.LAB_F3.Location = New System.Drawing.Point(79, 31)
        Me.LAB_F3.Name = "LAB_F3"
        Me.LAB_F3.Size = New System.Drawing.Size(47, 15)
        Me.LAB_F3.TabIndex = 77
        Me.LAB_F3.Text = "% Lfix"
        Me.LAB_F3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Fcap
        '
        Me.TXT_Fcap.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Fcap.Location = New System.Drawing.Point(6, 27)
        Me.TXT_Fcap.Name = "TXT_Fcap"
        Me.TXT_Fcap.Size = New System.Drawing.Size(69, 22)
        Me.TXT_Fcap.TabIndex = 75
        Me.TXT_Fcap.Text = "0"
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(3, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(174, 25)
        Me.Label22.TabIndex = 76
        Me.Label22.Text = "Max. shaft resistance"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BTN_SEC_Edit
        '
        Me.BTN_SEC_Edit.Id = "159e661f-40a1-4651-8550-66ef5c4aad2f"
        Me.BTN_SEC_Edit.Location = New System.Drawing.Point(6, 47)
        Me.BTN_SEC_Edit.Name = "BTN_SEC_Edit"
        Me.BTN_SEC_Edit.Size = New System.Drawing.Size(253, 46)
        Me.BTN_SEC_Edit.TabIndex = 74
        Me.BTN_SEC_Edit.Text = "Manually edit the pile section"
        Me.BTN_SEC_Edit.WordWrap = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.GroupBox15)
        Me.GroupBox5.Controls.Add(Me.TXT_Ftension)
        Me.GroupBox5.Controls.Add(Me.LAB_F2)
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.TXT_Fcompression)
        Me.GroupBox5.Controls.Add(Me.LAB_F1)
        Me.GroupBox5.Controls.Add(Me.Label6)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(3, 251)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(259, 256)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "3. Define loads"
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.CHK_LAT_PY)
        Me.GroupBox15.Controls.Add(Me.CHK_FixedHead)
        Me.GroupBox15.Controls.Add(Me.TXT_Flateral)
        Me.GroupBox15.Controls.Add(Me.LAB_F5)
        Me.GroupBox15.Controls.Add(Me.Label41)
        Me.GroupBox15.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox15.Location = New System.Drawing.Point(3, 144)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(253, 109)
        Me.GroupBox15.TabIndex = 37
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Lateral load analysis"
        '
        'CHK_LAT_PY
        '
        Me.CHK_LAT_PY.AutoSize = True
        Me.CHK_LAT_PY.Checked = True
        Me.CHK_LAT_PY.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_LAT_PY.Location = New System.Drawing.Point(9, 45)
        Me.CHK_LAT_PY.Name = "CHK_LAT_PY"
        Me.CHK_LAT_PY.Size = New System.Drawing.Size(166, 20)
        Me.CHK_LAT_PY.TabIndex = 38
        Me.CHK_LAT_PY.Text = "Perform PY analysis"
        Me.CHK_LAT_PY.UseVisualStyleBackColor = True
        '
        'CHK_FixedHead
        '
        Me.CHK_FixedHead.AutoSize = True
        Me.CHK_FixedHead.Location = New System.Drawing.Point(9, 70)
        Me.CHK_FixedHead.Name = "CHK_FixedHead"
        Me.CHK_FixedHead.Size = New System.Drawing.Size(170, 20)
        Me.CHK_FixedHead.TabIndex = 37
        Me.CHK_FixedHead.Text = "Fixed head condition"
        Me.CHK_FixedHead.UseVisualStyleBackColor = True
        '
        'TXT_Flateral
        '
        Me.TXT_Flateral.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Flateral.Location = New System.Drawing.Point(111, 18)
        Me.TXT_Flateral.Name = "TXT_Flateral"
        Me.TXT_Flateral.Size = New System.Drawing.Size(69, 22)
        Me.TXT_Flateral.TabIndex = 34
        Me.TXT_Flateral.Text = "0"
        '
        'LAB_F5
        '
        Me.LAB_F5.Location = New System.Drawing.Point(184, 22)
        Me.LAB_F5.Name = "LAB_F5"
        Me.LAB_F5.Size = New System.Drawing.Size(67, 15)
        Me.LAB_F5.TabIndex = 36
        Me.LAB_F5.Text = "% Lfix"
        Me.LAB_F5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label41
        '
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(6, 17)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(105, 25)
        Me.Label41.TabIndex = 35
        Me.Label41.Text = "Lateral load"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Ftension
        '
        Me.TXT_Ftension.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Ftension.Location = New System.Drawing.Point(9, 101)
        Me.TXT_Ftension.Name = "TXT_Ftension"
        Me.TXT_Ftension.Size = New System.Drawing.Size(69, 22)
        Me.TXT_Ftension.TabIndex = 31
        Me.TXT_Ftension.Text = "0"
        '
        'LAB_F2
        '
        Me.LAB_F2.Location = New System.Drawing.Point(84, 105)
        Me.LAB_F2.Name = "LAB_F2"
        Me.LAB_F2.Size = New System.Drawing.Size(47, 15)
        Me.LAB_F2.TabIndex = 33
        Me.LAB_F2.Text = "% Lfix"
        Me.LAB_F2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 74)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(174, 25)
        Me.Label7.TabIndex = 32
        Me.Label7.Text = "Max. tension load"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Fcompression
        '
        Me.TXT_Fcompression.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Fcompression.Location = New System.Drawing.Point(9, 48)
        Me.TXT_Fcompression.Name = "TXT_Fcompression"
        Me.TXT_Fcompression.Size = New System.Drawing.Size(69, 22)
        Me.TXT_Fcompression.TabIndex = 28
        Me.TXT_Fcompression.Text = "0"
        '
        'LAB_F1
        '
        Me.LAB_F1.Location = New System.Drawing.Point(84, 52)
        Me.LAB_F1.Name = "LAB_F1"
        Me.LAB_F1.Size = New System.Drawing.Size(47, 15)
        Me.LAB_F1.TabIndex = 30
        Me.LAB_F1.Text = "% Lfix"
        Me.LAB_F1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(174, 25)
        Me.Label6.TabIndex = 29
        Me.Label6.Text = "Max. compression load"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CBX_PILE_SECTION
        '
        Me.CBX_PILE_SECTION.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PILE_SECTION.FormattingEnabled = True
        Me.CBX_PILE_SECTION.Location = New System.Drawing.Point(6, 20)
        Me.CBX_PILE_SECTION.Name = "CBX_PILE_SECTION"
        Me.CBX_PILE_SECTION.Size = New System.Drawing.Size(253, 24)
        Me.CBX_PILE_SECTION.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BTN_Ideal)
        Me.GroupBox2.Controls.Add(Me.BTN_CHANCE)
        Me.GroupBox2.Controls.Add(Me.BTN_RamJack)
        Me.GroupBox2.Controls.Add(Me.BTN_Magnum)
        Me.GroupBox2.Controls.Add(Me.BTN_DataBase)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(172, 510)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "1. Manufacturers"
        '
        'BTN_Ideal
        '
        Me.BTN_Ideal.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_Ideal.Id = "d36a1369-b109-4b0b-b698-b973cade4366"
        Me.BTN_Ideal.InformativenessMinimumLevel = Elegant.Ui.ButtonInformativenessLevel.LargeImage
        Me.BTN_Ideal.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Ideal.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_Ideal.Location = New System.Drawing.Point(3, 301)
        Me.BTN_Ideal.Name = "BTN_Ideal"
        Me.BTN_Ideal.Size = New System.Drawing.Size(166, 39)
        Me.BTN_Ideal.TabIndex = 74
        Me.BTN_Ideal.WordWrap = True
        '
        'BTN_CHANCE
        '
        Me.BTN_CHANCE.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_CHANCE.Id = "02b95c12-d22f-44ee-b78f-69152da80b0e"
        Me.BTN_CHANCE.InformativenessMinimumLevel = Elegant.Ui.ButtonInformativenessLevel.LargeImage
        Me.BTN_CHANCE.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_CHANCE.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_CHANCE.Location = New System.Drawing.Point(3, 226)
        Me.BTN_CHANCE.Name = "BTN_CHANCE"
        Me.BTN_CHANCE.Size = New System.Drawing.Size(166, 75)
        Me.BTN_CHANCE.TabIndex = 27
        Me.BTN_CHANCE.WordWrap = True
        '
        'BTN_RamJack
        '
        Me.BTN_RamJack.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_RamJack.Id = "6e9e7981-167b-4921-b866-4b6da8588395"
        Me.BTN_RamJack.InformativenessMinimumLevel = Elegant.Ui.ButtonInformativenessLevel.LargeImage
        Me.BTN_RamJack.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_RamJack.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_RamJack.Location = New System.Drawing.Point(3, 162)
        Me.BTN_RamJack.Name = "BTN_RamJack"
        Me.BTN_RamJack.Size = New System.Drawing.Size(166, 64)
        Me.BTN_RamJack.TabIndex = 26
        Me.BTN_RamJack.WordWrap = True
        '
        'BTN_Magnum
        '
        Me.BTN_Magnum.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_Magnum.Id = "e75e1dff-2a14-41e9-b37d-11104fa541cf"
        Me.BTN_Magnum.InformativenessMinimumLevel = Elegant.Ui.ButtonInformativenessLevel.LargeImage
        Me.BTN_Magnum.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Magnum.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_Magnum.Location = New System.Drawing.Point(3, 93)
        Me.BTN_Magnum.Name = "BTN_Magnum"
        Me.BTN_Magnum.Size = New System.Drawing.Size(166, 69)
        Me.BTN_Magnum.TabIndex = 25
        Me.BTN_Magnum.WordWrap = True
        '
        'BTN_DataBase
        '
        Me.BTN_DataBase.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_DataBase.Id = "d6871b13-e55a-4d09-81e4-af0f5fbefb3f"
        Me.BTN_DataBase.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_DataBase.Location = New System.Drawing.Point(3, 18)
        Me.BTN_DataBase.Name = "BTN_DataBase"
        Me.BTN_DataBase.Size = New System.Drawing.Size(166, 75)
        Me.BTN_DataBase.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_DataBase.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_DataBase.TabIndex = 73
        Me.BTN_DataBase.Text = "Database"
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage4.Controls.Add(Me.Panel4)
        Me.TabPage4.Controls.Add(Me.Panel2)
        Me.TabPage4.Controls.Add(Me.GroupBox10)
        Me.TabPage4.Controls.Add(Me.Label23)
        Me.TabPage4.Controls.Add(Me.CBX_Borings)
        Me.TabPage4.Controls.Add(Me.Panel3)
        Me.TabPage4.Controls.Add(Me.Label11)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Controls.Add(Me.Label8)
        Me.TabPage4.Controls.Add(Me.BTN_BORINGS)
        Me.TabPage4.Controls.Add(Me.Label2)
        Me.TabPage4.Controls.Add(Me.BTN_EDIT_SOIL_TYPES)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(863, 516)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "E. Soils"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.CBX_DCP)
        Me.Panel4.Controls.Add(Me.Label79)
        Me.Panel4.Controls.Add(Me.Label78)
        Me.Panel4.Controls.Add(Me.BTN_EDIT_DCP)
        Me.Panel4.Location = New System.Drawing.Point(9, 448)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(845, 71)
        Me.Panel4.TabIndex = 14
        '
        'CBX_DCP
        '
        Me.CBX_DCP.Editable = False
        Me.CBX_DCP.FormattingEnabled = False
        Me.CBX_DCP.Id = "08a17bfc-f06f-4259-948e-5f5b975be6fb"
        Me.CBX_DCP.Location = New System.Drawing.Point(318, 24)
        Me.CBX_DCP.Name = "CBX_DCP"
        Me.CBX_DCP.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_DCP.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section." &
    ""
        Me.CBX_DCP.Size = New System.Drawing.Size(232, 21)
        Me.CBX_DCP.TabIndex = 14
        Me.CBX_DCP.TextEditorWidth = 213
        '
        'Label79
        '
        Me.Label79.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label79.Location = New System.Drawing.Point(320, 1)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(230, 21)
        Me.Label79.TabIndex = 15
        Me.Label79.Text = "Assign an DCP record"
        '
        'Label78
        '
        Me.Label78.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label78.Location = New System.Drawing.Point(5, 0)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(69, 55)
        Me.Label78.TabIndex = 6
        Me.Label78.Text = "5."
        Me.Label78.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_EDIT_DCP
        '
        Me.BTN_EDIT_DCP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_EDIT_DCP.Id = "c5548a85-be07-4e26-845b-be80a176a388"
        Me.BTN_EDIT_DCP.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_EDIT_DCP.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EDIT_DCP.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_EDIT_DCP.Location = New System.Drawing.Point(69, 10)
        Me.BTN_EDIT_DCP.Name = "BTN_EDIT_DCP"
        Me.BTN_EDIT_DCP.Size = New System.Drawing.Size(235, 35)
        Me.BTN_EDIT_DCP.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EDIT_DCP.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_EDIT_DCP.TabIndex = 13
        Me.BTN_EDIT_DCP.Text = "Edit DCP records"
        Me.BTN_EDIT_DCP.WordWrap = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label75)
        Me.Panel2.Controls.Add(Me.Panel6)
        Me.Panel2.Controls.Add(Me.Label68)
        Me.Panel2.Controls.Add(Me.CBX_CPTs)
        Me.Panel2.Controls.Add(Me.Label71)
        Me.Panel2.Controls.Add(Me.Label73)
        Me.Panel2.Controls.Add(Me.BTN_CPT)
        Me.Panel2.Location = New System.Drawing.Point(11, 307)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(844, 138)
        Me.Panel2.TabIndex = 13
        '
        'Label75
        '
        Me.Label75.Location = New System.Drawing.Point(40, 117)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(438, 19)
        Me.Label75.TabIndex = 62
        Me.Label75.Text = "Between low-average- high values % Closer to upper limit"
        Me.Label75.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.CBX_CPT_TipMethod)
        Me.Panel6.Controls.Add(Me.Panel18)
        Me.Panel6.Controls.Add(Me.CBX_CPT_SideMethod)
        Me.Panel6.Location = New System.Drawing.Point(221, 68)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(325, 70)
        Me.Panel6.TabIndex = 11
        '
        'CBX_CPT_TipMethod
        '
        Me.CBX_CPT_TipMethod.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_CPT_TipMethod.Editable = False
        Me.CBX_CPT_TipMethod.FormattingEnabled = False
        Me.CBX_CPT_TipMethod.Id = "b2b65177-9b02-4c75-a4b1-bb1800b968ab"
        Me.CBX_CPT_TipMethod.Items.AddRange(New Object() {"Est. soil properties", "LPC method (driven)", "FHWA GEC8 (CFA-DD piles)", "EC7 Part 2 Methods", "LCPC 1982 (all pile types)", "Elsami-Fellenius 1997", "TRM Ductile driven 2022"})
        Me.CBX_CPT_TipMethod.LabelText = "Tip resistance methods"
        Me.CBX_CPT_TipMethod.Location = New System.Drawing.Point(0, 21)
        Me.CBX_CPT_TipMethod.Name = "CBX_CPT_TipMethod"
        Me.CBX_CPT_TipMethod.Size = New System.Drawing.Size(325, 21)
        Me.CBX_CPT_TipMethod.TabIndex = 12
        Me.CBX_CPT_TipMethod.TextEditorWidth = 194
        '
        'Panel18
        '
        Me.Panel18.Controls.Add(Me.TXT_CPT_fs_PercentToUpper)
        Me.Panel18.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel18.Location = New System.Drawing.Point(0, 46)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(325, 24)
        Me.Panel18.TabIndex = 11
        Me.Panel18.Text = "Panel10"
        '
        'TXT_CPT_fs_PercentToUpper
        '
        Me.TXT_CPT_fs_PercentToUpper.Id = "96e3ccb1-cbb0-4e66-a1ba-06ff90f8fe99"
        Me.TXT_CPT_fs_PercentToUpper.Location = New System.Drawing.Point(258, 3)
        Me.TXT_CPT_fs_PercentToUpper.Name = "TXT_CPT_fs_PercentToUpper"
        Me.TXT_CPT_fs_PercentToUpper.Size = New System.Drawing.Size(47, 21)
        Me.TXT_CPT_fs_PercentToUpper.TabIndex = 60
        Me.TXT_CPT_fs_PercentToUpper.Text = "1"
        '
        'CBX_CPT_SideMethod
        '
        Me.CBX_CPT_SideMethod.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_CPT_SideMethod.Editable = False
        Me.CBX_CPT_SideMethod.FormattingEnabled = False
        Me.CBX_CPT_SideMethod.Id = "43bdbc84-6dcd-4f62-8dd6-6ddef4458d4c"
        Me.CBX_CPT_SideMethod.Items.AddRange(New Object() {"Est. soil properties", "LPC method (driven)", "FHWA GEC8 (CFA-DD piles)", "EC7 Part 2 Methods", "LCPC 1982 (all pile types)", "Elsami-Fellenius 1997", "TRM Ductile driven 2022"})
        Me.CBX_CPT_SideMethod.LabelText = "Shaft resistance methods"
        Me.CBX_CPT_SideMethod.Location = New System.Drawing.Point(0, 0)
        Me.CBX_CPT_SideMethod.Name = "CBX_CPT_SideMethod"
        Me.CBX_CPT_SideMethod.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_CPT_SideMethod.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section." &
    ""
        Me.CBX_CPT_SideMethod.Size = New System.Drawing.Size(325, 21)
        Me.CBX_CPT_SideMethod.TabIndex = 10
        Me.CBX_CPT_SideMethod.TextEditorWidth = 184
        '
        'Label68
        '
        Me.Label68.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label68.Location = New System.Drawing.Point(315, 8)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(230, 21)
        Me.Label68.TabIndex = 10
        Me.Label68.Text = "Assign an CPT record"
        '
        'CBX_CPTs
        '
        Me.CBX_CPTs.Editable = False
        Me.CBX_CPTs.FormattingEnabled = False
        Me.CBX_CPTs.Id = "b235074e-91b3-4923-a028-873ce392e87c"
        Me.CBX_CPTs.Location = New System.Drawing.Point(313, 43)
        Me.CBX_CPTs.Name = "CBX_CPTs"
        Me.CBX_CPTs.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_CPTs.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section." &
    ""
        Me.CBX_CPTs.Size = New System.Drawing.Size(232, 21)
        Me.CBX_CPTs.TabIndex = 9
        Me.CBX_CPTs.TextEditorWidth = 213
        '
        'Label71
        '
        Me.Label71.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label71.Location = New System.Drawing.Point(551, 8)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(290, 144)
        Me.Label71.TabIndex = 8
        Me.Label71.Text = resources.GetString("Label71.Text")
        '
        'Label73
        '
        Me.Label73.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label73.Location = New System.Drawing.Point(0, 5)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(69, 55)
        Me.Label73.TabIndex = 5
        Me.Label73.Text = "4."
        Me.Label73.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_CPT
        '
        Me.BTN_CPT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_CPT.Id = "80603333-7235-4e62-a627-07504443a7b3"
        Me.BTN_CPT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_CPT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_CPT.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_CPT.Location = New System.Drawing.Point(70, 3)
        Me.BTN_CPT.Name = "BTN_CPT"
        Me.BTN_CPT.Size = New System.Drawing.Size(232, 60)
        Me.BTN_CPT.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_CPT.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_CPT.TabIndex = 4
        Me.BTN_CPT.Text = "Edit CPT records"
        Me.BTN_CPT.WordWrap = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.TXT_WATER_DEPTH)
        Me.GroupBox10.Controls.Add(Me.LAB_L4)
        Me.GroupBox10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox10.Location = New System.Drawing.Point(331, 22)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(297, 58)
        Me.GroupBox10.TabIndex = 12
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Depth to water table"
        '
        'TXT_WATER_DEPTH
        '
        Me.TXT_WATER_DEPTH.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_WATER_DEPTH.Location = New System.Drawing.Point(6, 21)
        Me.TXT_WATER_DEPTH.Name = "TXT_WATER_DEPTH"
        Me.TXT_WATER_DEPTH.Size = New System.Drawing.Size(69, 22)
        Me.TXT_WATER_DEPTH.TabIndex = 37
        Me.TXT_WATER_DEPTH.Text = "15"
        '
        'LAB_L4
        '
        Me.LAB_L4.Location = New System.Drawing.Point(78, 25)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(47, 15)
        Me.LAB_L4.TabIndex = 38
        Me.LAB_L4.Text = "% Lfix"
        Me.LAB_L4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(329, 109)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(230, 21)
        Me.Label23.TabIndex = 11
        Me.Label23.Text = "Assign soil profile (borehole)"
        '
        'CBX_Borings
        '
        Me.CBX_Borings.Editable = False
        Me.CBX_Borings.FormattingEnabled = False
        Me.CBX_Borings.Id = "8743ed53-2a01-4e56-8611-698d277e0fe3"
        Me.CBX_Borings.Location = New System.Drawing.Point(327, 141)
        Me.CBX_Borings.Name = "CBX_Borings"
        Me.CBX_Borings.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_Borings.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section." &
    ""
        Me.CBX_Borings.Size = New System.Drawing.Size(232, 21)
        Me.CBX_Borings.TabIndex = 10
        Me.CBX_Borings.TextEditorWidth = 213
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.CBX_SPTS)
        Me.Panel3.Controls.Add(Me.PAN_TXcone)
        Me.Panel3.Controls.Add(Me.CHK_SPT_ESTIMATES)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.BTN_SPT)
        Me.Panel3.Location = New System.Drawing.Point(6, 169)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(844, 138)
        Me.Panel3.TabIndex = 8
        '
        'CBX_SPTS
        '
        Me.CBX_SPTS.Editable = False
        Me.CBX_SPTS.FormattingEnabled = False
        Me.CBX_SPTS.Id = "49b20954-b100-4e83-ae8a-b1a975fb5c93"
        Me.CBX_SPTS.Location = New System.Drawing.Point(313, 32)
        Me.CBX_SPTS.Name = "CBX_SPTS"
        Me.CBX_SPTS.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_SPTS.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section." &
    ""
        Me.CBX_SPTS.Size = New System.Drawing.Size(232, 21)
        Me.CBX_SPTS.TabIndex = 9
        Me.CBX_SPTS.TextEditorWidth = 213
        '
        'PAN_TXcone
        '
        Me.PAN_TXcone.Controls.Add(Me.Label77)
        Me.PAN_TXcone.Controls.Add(Me.CBX_TXCONE)
        Me.PAN_TXcone.Location = New System.Drawing.Point(179, 97)
        Me.PAN_TXcone.Name = "PAN_TXcone"
        Me.PAN_TXcone.Size = New System.Drawing.Size(651, 29)
        Me.PAN_TXcone.TabIndex = 12
        Me.PAN_TXcone.Visible = False
        '
        'Label77
        '
        Me.Label77.Location = New System.Drawing.Point(3, 9)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(128, 15)
        Me.Label77.TabIndex = 39
        Me.Label77.Text = "Texas Cone Method"
        Me.Label77.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_TXCONE
        '
        Me.CBX_TXCONE.Editable = False
        Me.CBX_TXCONE.FormattingEnabled = False
        Me.CBX_TXCONE.Id = "7368616c-7a02-48ae-bf19-9a629c58e57f"
        Me.CBX_TXCONE.Items.AddRange(New Object() {"Don't use TXcone method", "TXDOT cone method (ignores rock types)", "TXDOT cone method modified by Salman 2021 (recommended)"})
        Me.CBX_TXCONE.Location = New System.Drawing.Point(135, 6)
        Me.CBX_TXCONE.Name = "CBX_TXCONE"
        Me.CBX_TXCONE.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_TXCONE.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section." &
    ""
        Me.CBX_TXCONE.Size = New System.Drawing.Size(364, 21)
        Me.CBX_TXCONE.TabIndex = 10
        Me.CBX_TXCONE.TextEditorWidth = 345
        '
        'CHK_SPT_ESTIMATES
        '
        Me.CHK_SPT_ESTIMATES.Checked = True
        Me.CHK_SPT_ESTIMATES.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_SPT_ESTIMATES.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_SPT_ESTIMATES.Location = New System.Drawing.Point(312, 58)
        Me.CHK_SPT_ESTIMATES.Name = "CHK_SPT_ESTIMATES"
        Me.CHK_SPT_ESTIMATES.Size = New System.Drawing.Size(517, 41)
        Me.CHK_SPT_ESTIMATES.TabIndex = 11
        Me.CHK_SPT_ESTIMATES.Text = "If an SPT record is assigned, then use SPT to estimate as many different paramete" &
    "rs along the pile depth."
        Me.CHK_SPT_ESTIMATES.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(315, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(230, 21)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Assign an SPT record"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(549, 8)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(292, 59)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "When using SPT's you  still need to define the unit weights of each soil type. Ef" &
    "fective cohesion for mixed soils cannot be estimated."
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(0, 5)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(69, 55)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "3."
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_SPT
        '
        Me.BTN_SPT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_SPT.Id = "2870ea9d-8749-42b2-a5cb-b859175cedbd"
        Me.BTN_SPT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_SPT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SPT.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_SPT.Location = New System.Drawing.Point(75, 4)
        Me.BTN_SPT.Name = "BTN_SPT"
        Me.BTN_SPT.Size = New System.Drawing.Size(232, 60)
        Me.BTN_SPT.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SPT.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SPT.TabIndex = 4
        Me.BTN_SPT.Text = "Edit SPT records"
        Me.BTN_SPT.WordWrap = True
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 83)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(798, 23)
        Me.Label11.TabIndex = 7
        Me.Label11.Text = "Please define an approximate soil layer stratigraphy (boring). A boring uses soil" &
    " types and top of layer elevations."
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(19, 5)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(514, 16)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "Please define your basic soil types. Soil types are used in borehole records (bor" &
    "ings)."
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(14, 107)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(69, 55)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "2."
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_BORINGS
        '
        Me.BTN_BORINGS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_BORINGS.Id = "11f4a60a-7bbc-471b-a1e0-2b5035ee5c92"
        Me.BTN_BORINGS.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_BORINGS.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_BORINGS.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_BORINGS.Location = New System.Drawing.Point(84, 107)
        Me.BTN_BORINGS.Name = "BTN_BORINGS"
        Me.BTN_BORINGS.Size = New System.Drawing.Size(232, 60)
        Me.BTN_BORINGS.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_BORINGS.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_BORINGS.TabIndex = 2
        Me.BTN_BORINGS.Text = "Edit borings"
        Me.BTN_BORINGS.WordWrap = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 55)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "1."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_EDIT_SOIL_TYPES
        '
        Me.BTN_EDIT_SOIL_TYPES.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_EDIT_SOIL_TYPES.Id = "48181e8b-646e-4672-b985-63264b732478"
        Me.BTN_EDIT_SOIL_TYPES.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_EDIT_SOIL_TYPES.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EDIT_SOIL_TYPES.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_EDIT_SOIL_TYPES.Location = New System.Drawing.Point(83, 21)
        Me.BTN_EDIT_SOIL_TYPES.Name = "BTN_EDIT_SOIL_TYPES"
        Me.BTN_EDIT_SOIL_TYPES.Size = New System.Drawing.Size(232, 60)
        Me.BTN_EDIT_SOIL_TYPES.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EDIT_SOIL_TYPES.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_EDIT_SOIL_TYPES.TabIndex = 0
        Me.BTN_EDIT_SOIL_TYPES.Text = "Edit soil types"
        Me.BTN_EDIT_SOIL_TYPES.WordWrap = True
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage5.Controls.Add(Me.CHK_ExamineCorrosion)
        Me.TabPage5.Controls.Add(Me.GRB_DESIGN_LIFE)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(863, 516)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "F. Corrosion"
        '
        'CHK_ExamineCorrosion
        '
        Me.CHK_ExamineCorrosion.AutoSize = True
        Me.CHK_ExamineCorrosion.BackColor = System.Drawing.Color.Transparent
        Me.CHK_ExamineCorrosion.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_ExamineCorrosion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_ExamineCorrosion.Location = New System.Drawing.Point(3, 3)
        Me.CHK_ExamineCorrosion.Name = "CHK_ExamineCorrosion"
        Me.CHK_ExamineCorrosion.Size = New System.Drawing.Size(857, 20)
        Me.CHK_ExamineCorrosion.TabIndex = 58
        Me.CHK_ExamineCorrosion.Text = "Examine corrosion effects"
        Me.CHK_ExamineCorrosion.UseVisualStyleBackColor = False
        '
        'GRB_DESIGN_LIFE
        '
        Me.GRB_DESIGN_LIFE.Controls.Add(Me.PAN_COR)
        Me.GRB_DESIGN_LIFE.Controls.Add(Me.CHK_IncludeCorrosion)
        Me.GRB_DESIGN_LIFE.Controls.Add(Me.GRB_DesignTime)
        Me.GRB_DESIGN_LIFE.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GRB_DESIGN_LIFE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_DESIGN_LIFE.Location = New System.Drawing.Point(3, 117)
        Me.GRB_DESIGN_LIFE.Name = "GRB_DESIGN_LIFE"
        Me.GRB_DESIGN_LIFE.Size = New System.Drawing.Size(857, 396)
        Me.GRB_DESIGN_LIFE.TabIndex = 47
        Me.GRB_DESIGN_LIFE.TabStop = False
        Me.GRB_DESIGN_LIFE.Text = "Corrosion options"
        Me.GRB_DESIGN_LIFE.Visible = False
        '
        'PAN_COR
        '
        Me.PAN_COR.Controls.Add(Me.GRB_Galvanize)
        Me.PAN_COR.Controls.Add(Me.GroupBox7)
        Me.PAN_COR.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_COR.Location = New System.Drawing.Point(3, 162)
        Me.PAN_COR.Name = "PAN_COR"
        Me.PAN_COR.Size = New System.Drawing.Size(851, 103)
        Me.PAN_COR.TabIndex = 1
        Me.PAN_COR.Visible = False
        '
        'GRB_Galvanize
        '
        Me.GRB_Galvanize.Controls.Add(Me.LAB_PROT1)
        Me.GRB_Galvanize.Controls.Add(Me.Label14)
        Me.GRB_Galvanize.Controls.Add(Me.TXT_Tprotect)
        Me.GRB_Galvanize.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Galvanize.Location = New System.Drawing.Point(0, 46)
        Me.GRB_Galvanize.Name = "GRB_Galvanize"
        Me.GRB_Galvanize.Size = New System.Drawing.Size(851, 48)
        Me.GRB_Galvanize.TabIndex = 1
        Me.GRB_Galvanize.TabStop = False
        Me.GRB_Galvanize.Text = "C. Zinc protection thickness"
        '
        'LAB_PROT1
        '
        Me.LAB_PROT1.Location = New System.Drawing.Point(301, 22)
        Me.LAB_PROT1.Name = "LAB_PROT1"
        Me.LAB_PROT1.Size = New System.Drawing.Size(259, 17)
        Me.LAB_PROT1.TabIndex = 25
        Me.LAB_PROT1.Text = "mils       (1mil= 0.001 inches)"
        Me.LAB_PROT1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(18, 19)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(201, 20)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Protection thickness tProt"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Tprotect
        '
        Me.TXT_Tprotect.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Tprotect.Location = New System.Drawing.Point(225, 19)
        Me.TXT_Tprotect.Name = "TXT_Tprotect"
        Me.TXT_Tprotect.Size = New System.Drawing.Size(72, 20)
        Me.TXT_Tprotect.TabIndex = 23
        Me.TXT_Tprotect.Text = "4"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.CBX_ProtectType)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox7.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(851, 46)
        Me.GroupBox7.TabIndex = 0
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "B. Protection type"
        '
        'CBX_ProtectType
        '
        Me.CBX_ProtectType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ProtectType.FormattingEnabled = True
        Me.CBX_ProtectType.Items.AddRange(New Object() {"Zinc coated", "Bare steel", "Powder coated steel"})
        Me.CBX_ProtectType.Location = New System.Drawing.Point(100, 19)
        Me.CBX_ProtectType.Name = "CBX_ProtectType"
        Me.CBX_ProtectType.Size = New System.Drawing.Size(261, 21)
        Me.CBX_ProtectType.TabIndex = 0
        '
        'CHK_IncludeCorrosion
        '
        Me.CHK_IncludeCorrosion.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_IncludeCorrosion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_IncludeCorrosion.Id = "10a8040e-3705-4d4e-ba72-de58420e99b5"
        Me.CHK_IncludeCorrosion.Location = New System.Drawing.Point(3, 138)
        Me.CHK_IncludeCorrosion.Name = "CHK_IncludeCorrosion"
        Me.CHK_IncludeCorrosion.Size = New System.Drawing.Size(851, 24)
        Me.CHK_IncludeCorrosion.TabIndex = 0
        Me.CHK_IncludeCorrosion.Text = "Use protection against corrosion"
        '
        'GRB_DesignTime
        '
        Me.GRB_DesignTime.BackColor = System.Drawing.Color.Transparent
        Me.GRB_DesignTime.Controls.Add(Me.Label21)
        Me.GRB_DesignTime.Controls.Add(Me.CBX_CORMETHOD)
        Me.GRB_DesignTime.Controls.Add(Me.Label15)
        Me.GRB_DesignTime.Controls.Add(Me.Label16)
        Me.GRB_DesignTime.Controls.Add(Me.TXT_TimeDes)
        Me.GRB_DesignTime.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_DesignTime.Location = New System.Drawing.Point(3, 16)
        Me.GRB_DesignTime.Name = "GRB_DesignTime"
        Me.GRB_DesignTime.Size = New System.Drawing.Size(851, 122)
        Me.GRB_DesignTime.TabIndex = 59
        Me.GRB_DesignTime.TabStop = False
        Me.GRB_DesignTime.Text = "A. Design time (this stage)"
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(97, 54)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(264, 20)
        Me.Label21.TabIndex = 26
        Me.Label21.Text = "Analysis method (approx. est.)"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'CBX_CORMETHOD
        '
        Me.CBX_CORMETHOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_CORMETHOD.FormattingEnabled = True
        Me.CBX_CORMETHOD.Items.AddRange(New Object() {"ICC Method AC355", "AASHTO 2004"})
        Me.CBX_CORMETHOD.Location = New System.Drawing.Point(100, 77)
        Me.CBX_CORMETHOD.Name = "CBX_CORMETHOD"
        Me.CBX_CORMETHOD.Size = New System.Drawing.Size(261, 21)
        Me.CBX_CORMETHOD.TabIndex = 0
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(300, 25)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(74, 17)
        Me.Label15.TabIndex = 25
        Me.Label15.Text = "years"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(57, 23)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(168, 20)
        Me.Label16.TabIndex = 24
        Me.Label16.Text = "Design time"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_TimeDes
        '
        Me.TXT_TimeDes.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_TimeDes.Location = New System.Drawing.Point(225, 22)
        Me.TXT_TimeDes.Name = "TXT_TimeDes"
        Me.TXT_TimeDes.Size = New System.Drawing.Size(72, 20)
        Me.TXT_TimeDes.TabIndex = 23
        Me.TXT_TimeDes.Text = "30"
        '
        'TabPage6
        '
        Me.TabPage6.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage6.Controls.Add(Me.GRB_Unbraced)
        Me.TabPage6.Controls.Add(Me.GroupBox6)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(863, 516)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "G. Structural"
        '
        'GRB_Unbraced
        '
        Me.GRB_Unbraced.Controls.Add(Me.PAN_Unbraced)
        Me.GRB_Unbraced.Controls.Add(Me.LAB_L6)
        Me.GRB_Unbraced.Controls.Add(Me.CHK_UserUnbraced)
        Me.GRB_Unbraced.Controls.Add(Me.TXT_LFREE)
        Me.GRB_Unbraced.Controls.Add(Me.Label27)
        Me.GRB_Unbraced.Controls.Add(Me.Label30)
        Me.GRB_Unbraced.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Unbraced.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRB_Unbraced.Location = New System.Drawing.Point(3, 136)
        Me.GRB_Unbraced.Name = "GRB_Unbraced"
        Me.GRB_Unbraced.Size = New System.Drawing.Size(857, 184)
        Me.GRB_Unbraced.TabIndex = 2
        Me.GRB_Unbraced.TabStop = False
        Me.GRB_Unbraced.Text = "2. Free length - Unbraced-Buckling"
        '
        'PAN_Unbraced
        '
        Me.PAN_Unbraced.Controls.Add(Me.BTN_ToolLuV)
        Me.PAN_Unbraced.Controls.Add(Me.LAB_L7)
        Me.PAN_Unbraced.Controls.Add(Me.TXT_LuV)
        Me.PAN_Unbraced.Controls.Add(Me.Label25)
        Me.PAN_Unbraced.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_Unbraced.Location = New System.Drawing.Point(3, 100)
        Me.PAN_Unbraced.Name = "PAN_Unbraced"
        Me.PAN_Unbraced.Size = New System.Drawing.Size(851, 46)
        Me.PAN_Unbraced.TabIndex = 39
        Me.PAN_Unbraced.Visible = False
        '
        'BTN_ToolLuV
        '
        Me.BTN_ToolLuV.Id = "75b21fa8-d0ce-44a4-9560-2f97aaddd64a"
        Me.BTN_ToolLuV.Location = New System.Drawing.Point(396, 11)
        Me.BTN_ToolLuV.Name = "BTN_ToolLuV"
        Me.BTN_ToolLuV.Size = New System.Drawing.Size(20, 20)
        Me.BTN_ToolLuV.TabIndex = 41
        Me.BTN_ToolLuV.Text = ">"
        '
        'LAB_L7
        '
        Me.LAB_L7.Location = New System.Drawing.Point(364, 13)
        Me.LAB_L7.Name = "LAB_L7"
        Me.LAB_L7.Size = New System.Drawing.Size(29, 17)
        Me.LAB_L7.TabIndex = 37
        Me.LAB_L7.Text = "% Lfix"
        Me.LAB_L7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_LuV
        '
        Me.TXT_LuV.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_LuV.Location = New System.Drawing.Point(289, 10)
        Me.TXT_LuV.Name = "TXT_LuV"
        Me.TXT_LuV.Size = New System.Drawing.Size(69, 22)
        Me.TXT_LuV.TabIndex = 34
        Me.TXT_LuV.Text = "3"
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(34, 7)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(249, 31)
        Me.Label25.TabIndex = 35
        Me.Label25.Text = "Unbraced length for buckling"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L6
        '
        Me.LAB_L6.Location = New System.Drawing.Point(367, 24)
        Me.LAB_L6.Name = "LAB_L6"
        Me.LAB_L6.Size = New System.Drawing.Size(29, 17)
        Me.LAB_L6.TabIndex = 38
        Me.LAB_L6.Text = "% Lfix"
        Me.LAB_L6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHK_UserUnbraced
        '
        Me.CHK_UserUnbraced.Location = New System.Drawing.Point(0, 67)
        Me.CHK_UserUnbraced.Name = "CHK_UserUnbraced"
        Me.CHK_UserUnbraced.Size = New System.Drawing.Size(216, 27)
        Me.CHK_UserUnbraced.TabIndex = 36
        Me.CHK_UserUnbraced.Text = "Consider buckling length"
        '
        'TXT_LFREE
        '
        Me.TXT_LFREE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_LFREE.Location = New System.Drawing.Point(292, 21)
        Me.TXT_LFREE.Name = "TXT_LFREE"
        Me.TXT_LFREE.Size = New System.Drawing.Size(69, 22)
        Me.TXT_LFREE.TabIndex = 32
        Me.TXT_LFREE.Text = "2"
        '
        'Label27
        '
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(37, 19)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(249, 25)
        Me.Label27.TabIndex = 33
        Me.Label27.Text = "Free length"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label30
        '
        Me.Label30.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label30.ForeColor = System.Drawing.Color.Red
        Me.Label30.Location = New System.Drawing.Point(3, 146)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(851, 35)
        Me.Label30.TabIndex = 40
        Me.Label30.Text = "(Some building codes have minimum requirements for buckling length i.e. NYC Utili" &
    "ties Lu.min= 10ft, i.e. in the event that utilties need to be repaired or instal" &
    "led)."
    End Sub
#End Region
End Class
