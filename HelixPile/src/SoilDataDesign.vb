Partial Public Class SoilData
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SoilData))
        '
        'Label33
        '
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(182, 18)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(32, 16)
        Me.Label33.TabIndex = 22
        Me.Label33.Text = "Kwu"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Kwu
        '
        Me.TXT_Kwu.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Kwu.Location = New System.Drawing.Point(214, 17)
        Me.TXT_Kwu.Name = "TXT_Kwu"
        Me.TXT_Kwu.Size = New System.Drawing.Size(40, 20)
        Me.TXT_Kwu.TabIndex = 21
        Me.TXT_Kwu.Text = "2"
        Me.ToolTip1.SetToolTip(Me.TXT_Kwu, "Rate of increase in modulus if Eu=0")
        '
        'LAB_S3
        '
        Me.LAB_S3.Location = New System.Drawing.Point(77, 7)
        Me.LAB_S3.Name = "LAB_S3"
        Me.LAB_S3.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S3.TabIndex = 20
        Me.LAB_S3.Text = "ksf"
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(5, 3)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(32, 16)
        Me.Label23.TabIndex = 19
        Me.Label23.Text = "Pref"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Pref
        '
        Me.TXT_Pref.BackColor = System.Drawing.Color.White
        Me.TXT_Pref.Location = New System.Drawing.Point(37, 3)
        Me.TXT_Pref.Name = "TXT_Pref"
        Me.TXT_Pref.Size = New System.Drawing.Size(40, 20)
        Me.TXT_Pref.TabIndex = 18
        Me.TXT_Pref.Text = "2"
        Me.ToolTip1.SetToolTip(Me.TXT_Pref, "Reference Stress")
        '
        'LAB_S1
        '
        Me.LAB_S1.Location = New System.Drawing.Point(117, 20)
        Me.LAB_S1.Name = "LAB_S1"
        Me.LAB_S1.Size = New System.Drawing.Size(42, 16)
        Me.LAB_S1.TabIndex = 15
        Me.LAB_S1.Text = "ksf"
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(27, 41)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(35, 17)
        Me.Label16.TabIndex = 14
        Me.Label16.Text = "exp"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_m
        '
        Me.TXT_m.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_m.Location = New System.Drawing.Point(62, 42)
        Me.TXT_m.Name = "TXT_m"
        Me.TXT_m.Size = New System.Drawing.Size(52, 20)
        Me.TXT_m.TabIndex = 13
        Me.TXT_m.Text = ".5"
        Me.ToolTip1.SetToolTip(Me.TXT_m, "Exponent for non-linear modelling")
        '
        'TXT_Eload
        '
        Me.TXT_Eload.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Eload.Location = New System.Drawing.Point(62, 18)
        Me.TXT_Eload.Name = "TXT_Eload"
        Me.TXT_Eload.Size = New System.Drawing.Size(53, 20)
        Me.TXT_Eload.TabIndex = 12
        Me.TXT_Eload.Text = "200"
        Me.ToolTip1.SetToolTip(Me.TXT_Eload, "Loading young modulus")
        '
        'LAB_ELoad
        '
        Me.LAB_ELoad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LAB_ELoad.Location = New System.Drawing.Point(22, 18)
        Me.LAB_ELoad.Name = "LAB_ELoad"
        Me.LAB_ELoad.Size = New System.Drawing.Size(40, 16)
        Me.LAB_ELoad.TabIndex = 0
        Me.LAB_ELoad.Text = "Eload"
        Me.LAB_ELoad.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(51, 81)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(13, 13)
        Me.Label43.TabIndex = 26
        Me.Label43.Text = "v"
        Me.Label43.Visible = False
        '
        'LST_Model
        '
        Me.LST_Model.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LST_Model.Items.AddRange(New Object() {"Elastic-Plastic (Linear Load-Reload)", "Exponential", "Exponential with Linear creep", "Subgrade-modulus"})
        Me.LST_Model.Location = New System.Drawing.Point(6, 14)
        Me.LST_Model.Name = "LST_Model"
        Me.LST_Model.Size = New System.Drawing.Size(198, 43)
        Me.LST_Model.TabIndex = 0
        '
        'BTNColor
        '
        Me.BTNColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BTNColor.Location = New System.Drawing.Point(271, 13)
        Me.BTNColor.Name = "BTNColor"
        Me.BTNColor.Size = New System.Drawing.Size(116, 22)
        Me.BTNColor.TabIndex = 21
        Me.BTNColor.Text = "Color"
        Me.ToolTip1.SetToolTip(Me.BTNColor, "Click to change the soil color")
        Me.BTNColor.UseVisualStyleBackColor = False
        '
        'BTN_DataBase
        '
        Me.BTN_DataBase.Enabled = False
        Me.BTN_DataBase.Location = New System.Drawing.Point(12, 5)
        Me.BTN_DataBase.Name = "BTN_DataBase"
        Me.BTN_DataBase.Size = New System.Drawing.Size(95, 22)
        Me.BTN_DataBase.TabIndex = 23
        Me.BTN_DataBase.Text = "Database"
        Me.ToolTip1.SetToolTip(Me.BTN_DataBase, "Load properties from soil database.")
        Me.BTN_DataBase.Visible = False
        '
        'TXTname
        '
        Me.TXTname.Location = New System.Drawing.Point(70, 14)
        Me.TXTname.Name = "TXTname"
        Me.TXTname.Size = New System.Drawing.Size(195, 20)
        Me.TXTname.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.TXTname, "Enter the soil name")
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Soil Name"
        '
        'TXT_minKa
        '
        Me.TXT_minKa.Enabled = False
        Me.TXT_minKa.Location = New System.Drawing.Point(196, 14)
        Me.TXT_minKa.Name = "TXT_minKa"
        Me.TXT_minKa.Size = New System.Drawing.Size(40, 20)
        Me.TXT_minKa.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.TXT_minKa, "Min lateral pressure K for clays ONLY")
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label2.Location = New System.Drawing.Point(139, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 16)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Min Ka"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_MinSh
        '
        Me.TXT_MinSh.Enabled = False
        Me.TXT_MinSh.Location = New System.Drawing.Point(58, 14)
        Me.TXT_MinSh.Name = "TXT_MinSh"
        Me.TXT_MinSh.Size = New System.Drawing.Size(40, 20)
        Me.TXT_MinSh.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.TXT_MinSh, "Min lateral pressure for clays ONLY")
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label15.Location = New System.Drawing.Point(5, 14)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(52, 16)
        Me.Label15.TabIndex = 25
        Me.Label15.Text = "Min sh'"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_S5
        '
        Me.LAB_S5.Location = New System.Drawing.Point(96, 11)
        Me.LAB_S5.Name = "LAB_S5"
        Me.LAB_S5.Size = New System.Drawing.Size(37, 24)
        Me.LAB_S5.TabIndex = 27
        Me.LAB_S5.Text = "ksf"
        Me.LAB_S5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label35
        '
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(6, 16)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(24, 20)
        Me.Label35.TabIndex = 15
        Me.Label35.Text = "Kx"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label34
        '
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(169, 16)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(24, 19)
        Me.Label34.TabIndex = 14
        Me.Label34.Text = "Kz"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_K2
        '
        Me.LAB_K2.Location = New System.Drawing.Point(250, 16)
        Me.LAB_K2.Name = "LAB_K2"
        Me.LAB_K2.Size = New System.Drawing.Size(48, 21)
        Me.LAB_K2.TabIndex = 13
        Me.LAB_K2.Text = "ft/day"
        Me.LAB_K2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Ky
        '
        Me.TXT_Ky.Location = New System.Drawing.Point(195, 16)
        Me.TXT_Ky.Name = "TXT_Ky"
        Me.TXT_Ky.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Ky.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.TXT_Ky, "Vertical soil permeability")
        '
        'TXT_kx
        '
        Me.TXT_kx.Location = New System.Drawing.Point(30, 16)
        Me.TXT_kx.Name = "TXT_kx"
        Me.TXT_kx.Size = New System.Drawing.Size(54, 20)
        Me.TXT_kx.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.TXT_kx, "Horizontal soil permeability")
        '
        'LAB_K1
        '
        Me.LAB_K1.Location = New System.Drawing.Point(87, 17)
        Me.LAB_K1.Name = "LAB_K1"
        Me.LAB_K1.Size = New System.Drawing.Size(40, 21)
        Me.LAB_K1.TabIndex = 12
        Me.LAB_K1.Text = "ft/day"
        Me.LAB_K1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_c2
        '
        Me.LAB_c2.Location = New System.Drawing.Point(66, 15)
        Me.LAB_c2.Name = "LAB_c2"
        Me.LAB_c2.Size = New System.Drawing.Size(47, 24)
        Me.LAB_c2.TabIndex = 24
        Me.LAB_c2.Text = "psf"
        Me.LAB_c2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Su
        '
        Me.TXT_Su.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Su.Location = New System.Drawing.Point(26, 17)
        Me.TXT_Su.Name = "TXT_Su"
        Me.TXT_Su.Size = New System.Drawing.Size(40, 20)
        Me.TXT_Su.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.TXT_Su, "Undrained shear strength for CLAYS ONLY")
        '
        'Label57
        '
        Me.Label57.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label57.Location = New System.Drawing.Point(3, 17)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(23, 16)
        Me.Label57.TabIndex = 22
        Me.Label57.Text = "Su"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(5, 103)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(24, 16)
        Me.Label22.TabIndex = 20
        Me.Label22.Text = "v"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_v
        '
        Me.TXT_v.BackColor = System.Drawing.Color.Yellow
        Me.TXT_v.Location = New System.Drawing.Point(29, 103)
        Me.TXT_v.Name = "TXT_v"
        Me.TXT_v.Size = New System.Drawing.Size(40, 20)
        Me.TXT_v.TabIndex = 19
        Me.TXT_v.Text = ".35"
        Me.ToolTip1.SetToolTip(Me.TXT_v, "Poisson Ratio (for elastic load calculations)")
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(94, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(48, 16)
        Me.Label13.TabIndex = 18
        Me.Label13.Text = "degrees"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label14.Location = New System.Drawing.Point(11, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(20, 16)
        Me.Label14.TabIndex = 17
        Me.Label14.Text = "F"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FRcv
        '
        Me.TXT_FRcv.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_FRcv.Location = New System.Drawing.Point(54, 8)
        Me.TXT_FRcv.Name = "TXT_FRcv"
        Me.TXT_FRcv.Size = New System.Drawing.Size(40, 20)
        Me.TXT_FRcv.TabIndex = 16
        Me.TXT_FRcv.Text = "0"
        Me.ToolTip1.SetToolTip(Me.TXT_FRcv, "Constant volume shear friction angle")
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(230, 16)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(48, 24)
        Me.Label12.TabIndex = 15
        Me.Label12.Text = "degrees"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label11.Location = New System.Drawing.Point(137, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(44, 24)
        Me.Label11.TabIndex = 14
        Me.Label11.Text = "F"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_C
        '
        Me.LAB_C.Location = New System.Drawing.Point(65, 14)
        Me.LAB_C.Name = "LAB_C"
        Me.LAB_C.Size = New System.Drawing.Size(47, 24)
        Me.LAB_C.TabIndex = 13
        Me.LAB_C.Text = "psf"
        Me.LAB_C.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXTfr
        '
        Me.TXTfr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXTfr.Location = New System.Drawing.Point(189, 16)
        Me.TXTfr.Name = "TXTfr"
        Me.TXTfr.Size = New System.Drawing.Size(40, 20)
        Me.TXTfr.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.TXTfr, "Soil friction angle used in calculations")
        '
        'TXTc
        '
        Me.TXTc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXTc.Location = New System.Drawing.Point(25, 17)
        Me.TXTc.Name = "TXTc"
        Me.TXTc.Size = New System.Drawing.Size(40, 20)
        Me.TXTc.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.TXTc, "Effective cohesion  for converntional analyses ONLY")
        '
        'LAB_SU1
        '
        Me.LAB_SU1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LAB_SU1.Location = New System.Drawing.Point(-1, 17)
        Me.LAB_SU1.Name = "LAB_SU1"
        Me.LAB_SU1.Size = New System.Drawing.Size(26, 16)
        Me.LAB_SU1.TabIndex = 0
        Me.LAB_SU1.Text = "c'"
        Me.LAB_SU1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label54.Location = New System.Drawing.Point(179, 18)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(10, 13)
        Me.Label54.TabIndex = 21
        Me.Label54.Text = "'"
        '
        'TXTgt
        '
        Me.TXTgt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXTgt.Location = New System.Drawing.Point(29, 16)
        Me.TXTgt.Name = "TXTgt"
        Me.TXTgt.Size = New System.Drawing.Size(40, 20)
        Me.TXTgt.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.TXTgt, "Total unit weight of soil")
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(16, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(24, 16)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "t"
        '
        'TXTgd
        '
        Me.TXTgd.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXTgd.Location = New System.Drawing.Point(193, 15)
        Me.TXTgd.Name = "TXTgd"
        Me.TXTgd.Size = New System.Drawing.Size(40, 20)
        Me.TXTgd.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.TXTgd, "Dry unit weight of soil")
        '
        'LAB_g1
        '
        Me.LAB_g1.Location = New System.Drawing.Point(72, 16)
        Me.LAB_g1.Name = "LAB_g1"
        Me.LAB_g1.Size = New System.Drawing.Size(53, 20)
        Me.LAB_g1.TabIndex = 8
        Me.LAB_g1.Text = "pcf"
        Me.LAB_g1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label6.Location = New System.Drawing.Point(158, 15)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 16)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "g"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Symbol", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(16, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "g"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(169, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 16)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "dry"
        '
        'LAB_g2
        '
        Me.LAB_g2.Location = New System.Drawing.Point(233, 18)
        Me.LAB_g2.Name = "LAB_g2"
        Me.LAB_g2.Size = New System.Drawing.Size(40, 17)
        Me.LAB_g2.TabIndex = 10
        Me.LAB_g2.Text = "pcf"
        Me.LAB_g2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHKvary
        '
        Me.CHKvary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHKvary.Location = New System.Drawing.Point(3, 16)
        Me.CHKvary.Name = "CHKvary"
        Me.CHKvary.Size = New System.Drawing.Size(387, 44)
        Me.CHKvary.TabIndex = 20
        Me.CHKvary.Text = "Include in parameter variation (i.e. Eurocode, Statistical analysis). It is strong" & _
    "ly recommended to keep this option checked."
        Me.ToolTip1.SetToolTip(Me.CHKvary, "Check to use soil for parametric variation")
        '
        'Label76
        '
        Me.Label76.Location = New System.Drawing.Point(5, 72)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(335, 67)
        Me.Label76.TabIndex = 40
        Me.Label76.Text = resources.GetString("Label76.Text")
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label74.Location = New System.Drawing.Point(122, 32)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(35, 13)
        Me.Label74.TabIndex = 39
        Me.Label74.Text = "skin.u"
        '
        'Label73
        '
        Me.Label73.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label73.Location = New System.Drawing.Point(105, 19)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(24, 17)
        Me.Label73.TabIndex = 38
        Me.Label73.Text = "q"
        Me.Label73.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Bond
        '
        Me.LAB_Bond.Location = New System.Drawing.Point(205, 26)
        Me.LAB_Bond.Name = "LAB_Bond"
        Me.LAB_Bond.Size = New System.Drawing.Size(44, 18)
        Me.LAB_Bond.TabIndex = 37
        Me.LAB_Bond.Text = "psi"
        '
        'Label72
        '
        Me.Label72.Location = New System.Drawing.Point(92, 4)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(136, 31)
        Me.Label72.TabIndex = 36
        Me.Label72.Text = "Ultimate Bond Resistance for Tiebacks"
        Me.Label72.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'TXT_Bond
        '
        Me.TXT_Bond.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Bond.Location = New System.Drawing.Point(156, 23)
        Me.TXT_Bond.Name = "TXT_Bond"
        Me.TXT_Bond.Size = New System.Drawing.Size(47, 20)
        Me.TXT_Bond.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.TXT_Bond, "Ultimate bond stress for tiebacks.")
        '
        'SoilsList
        '
        Me.SoilsList.Dock = System.Windows.Forms.DockStyle.Top
        Me.SoilsList.Location = New System.Drawing.Point(3, 16)
        Me.SoilsList.Name = "SoilsList"
        Me.SoilsList.Size = New System.Drawing.Size(111, 394)
        Me.SoilsList.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.SoilsList, "List of available soil types")
        '
        'TXT_Cr
        '
        Me.TXT_Cr.Location = New System.Drawing.Point(167, 38)
        Me.TXT_Cr.Name = "TXT_Cr"
        Me.TXT_Cr.Size = New System.Drawing.Size(40, 20)
        Me.TXT_Cr.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.TXT_Cr, "Total unit weight of soil")
        '
        'TXT_Cc
        '
        Me.TXT_Cc.Location = New System.Drawing.Point(167, 14)
        Me.TXT_Cc.Name = "TXT_Cc"
        Me.TXT_Cc.Size = New System.Drawing.Size(40, 20)
        Me.TXT_Cc.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.TXT_Cc, "Total unit weight of soil")
        '
        'TXT_Ch
        '
        Me.TXT_Ch.Location = New System.Drawing.Point(275, 35)
        Me.TXT_Ch.Name = "TXT_Ch"
        Me.TXT_Ch.Size = New System.Drawing.Size(40, 20)
        Me.TXT_Ch.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.TXT_Ch, "Total unit weight of soil")
        '
        'TXT_Cv
        '
        Me.TXT_Cv.Location = New System.Drawing.Point(275, 11)
        Me.TXT_Cv.Name = "TXT_Cv"
        Me.TXT_Cv.Size = New System.Drawing.Size(40, 20)
        Me.TXT_Cv.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.TXT_Cv, "Total unit weight of soil")
        '
        'TXT_Eoed
        '
        Me.TXT_Eoed.Location = New System.Drawing.Point(65, 17)
        Me.TXT_Eoed.Name = "TXT_Eoed"
        Me.TXT_Eoed.Size = New System.Drawing.Size(40, 20)
        Me.TXT_Eoed.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.TXT_Eoed, "Total unit weight of soil")
        '
        'BTN_EST_EsandNSPT
        '
        Me.BTN_EST_EsandNSPT.BackColor = System.Drawing.Color.Red
        Me.BTN_EST_EsandNSPT.Location = New System.Drawing.Point(172, 73)
        Me.BTN_EST_EsandNSPT.Name = "BTN_EST_EsandNSPT"
        Me.BTN_EST_EsandNSPT.Size = New System.Drawing.Size(126, 24)
        Me.BTN_EST_EsandNSPT.TabIndex = 2
        Me.BTN_EST_EsandNSPT.Text = "Estimate E for sands"
        Me.ToolTip1.SetToolTip(Me.BTN_EST_EsandNSPT, "Estimate E for sands based on Randolph 1981")
        Me.BTN_EST_EsandNSPT.UseVisualStyleBackColor = False
        Me.BTN_EST_EsandNSPT.Visible = False
        '
        'BTN_EST_Eqc
        '
        Me.BTN_EST_Eqc.BackColor = System.Drawing.Color.Red
        Me.BTN_EST_Eqc.Location = New System.Drawing.Point(3, 51)
        Me.BTN_EST_Eqc.Name = "BTN_EST_Eqc"
        Me.BTN_EST_Eqc.Size = New System.Drawing.Size(146, 24)
        Me.BTN_EST_Eqc.TabIndex = 6
        Me.BTN_EST_Eqc.Text = "Estimate E for sands"
        Me.ToolTip1.SetToolTip(Me.BTN_EST_Eqc, "Estimate E for sands based on Randolph 1981")
        Me.BTN_EST_Eqc.UseVisualStyleBackColor = False
        Me.BTN_EST_Eqc.Visible = False
        '
        'TXT_FRpeak
        '
        Me.TXT_FRpeak.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_FRpeak.Location = New System.Drawing.Point(54, 32)
        Me.TXT_FRpeak.Name = "TXT_FRpeak"
        Me.TXT_FRpeak.Size = New System.Drawing.Size(40, 20)
        Me.TXT_FRpeak.TabIndex = 41
        Me.TXT_FRpeak.Text = "0"
        Me.ToolTip1.SetToolTip(Me.TXT_FRpeak, "Peak friction angle")
        '
        'TXT_SVeff
        '
        Me.TXT_SVeff.Location = New System.Drawing.Point(64, 22)
        Me.TXT_SVeff.Name = "TXT_SVeff"
        Me.TXT_SVeff.Size = New System.Drawing.Size(48, 20)
        Me.TXT_SVeff.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.TXT_SVeff, "Effective vertical in-situ stress for test specimen")
        '
        'TXT_SVtot
        '
        Me.TXT_SVtot.Location = New System.Drawing.Point(64, 49)
        Me.TXT_SVtot.Name = "TXT_SVtot"
        Me.TXT_SVtot.Size = New System.Drawing.Size(49, 20)
        Me.TXT_SVtot.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.TXT_SVtot, "Total vertical in-situ stress for test specimen")
        '
        'TXT_N60
        '
        Me.TXT_N60.Location = New System.Drawing.Point(64, 49)
        Me.TXT_N60.Name = "TXT_N60"
        Me.TXT_N60.Size = New System.Drawing.Size(48, 20)
        Me.TXT_N60.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.TXT_N60, "Standardized blow count to 60% efficiency")
        '
        'TXT_PIindex
        '
        Me.TXT_PIindex.Location = New System.Drawing.Point(240, 23)
        Me.TXT_PIindex.Name = "TXT_PIindex"
        Me.TXT_PIindex.Size = New System.Drawing.Size(48, 20)
        Me.TXT_PIindex.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.TXT_PIindex, "Plasticity index for clays")
        '
        'TXT_D50
        '
        Me.TXT_D50.Location = New System.Drawing.Point(241, 51)
        Me.TXT_D50.Name = "TXT_D50"
        Me.TXT_D50.Size = New System.Drawing.Size(47, 20)
        Me.TXT_D50.TabIndex = 24
        Me.ToolTip1.SetToolTip(Me.TXT_D50, "50% Grain size")
        '
        'TXT_DR
        '
        Me.TXT_DR.Location = New System.Drawing.Point(65, 75)
        Me.TXT_DR.Name = "TXT_DR"
        Me.TXT_DR.Size = New System.Drawing.Size(48, 20)
        Me.TXT_DR.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.TXT_DR, "Relative Density")
        '
        'TXT_OCR
        '
        Me.TXT_OCR.Location = New System.Drawing.Point(65, 76)
        Me.TXT_OCR.Name = "TXT_OCR"
        Me.TXT_OCR.Size = New System.Drawing.Size(48, 20)
        Me.TXT_OCR.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.TXT_OCR, "Overconsolidation Ratio")
        '
        'TXT_nHammer
        '
        Me.TXT_nHammer.Location = New System.Drawing.Point(280, 49)
        Me.TXT_nHammer.Name = "TXT_nHammer"
        Me.TXT_nHammer.Size = New System.Drawing.Size(48, 20)
        Me.TXT_nHammer.TabIndex = 48
        Me.ToolTip1.SetToolTip(Me.TXT_nHammer, "Standardized blow count to 60% efficiency")
        '
        'TXT_PL
        '
        Me.TXT_PL.Location = New System.Drawing.Point(64, 19)
        Me.TXT_PL.Name = "TXT_PL"
        Me.TXT_PL.Size = New System.Drawing.Size(48, 20)
        Me.TXT_PL.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.TXT_PL, "Plasticity index for clays")
        '
        'TXT_ConeN
        '
        Me.TXT_ConeN.Location = New System.Drawing.Point(240, 54)
        Me.TXT_ConeN.Name = "TXT_ConeN"
        Me.TXT_ConeN.Size = New System.Drawing.Size(48, 20)
        Me.TXT_ConeN.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.TXT_ConeN, "Cone factor")
        '
        'TXT_ConeQtip
        '
        Me.TXT_ConeQtip.Location = New System.Drawing.Point(241, 25)
        Me.TXT_ConeQtip.Name = "TXT_ConeQtip"
        Me.TXT_ConeQtip.Size = New System.Drawing.Size(48, 20)
        Me.TXT_ConeQtip.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.TXT_ConeQtip, "Tip Resistance for CPT test - (Also designated as Qc)")
        '
        'TXT_ConeQshaft
        '
        Me.TXT_ConeQshaft.Location = New System.Drawing.Point(65, 25)
        Me.TXT_ConeQshaft.Name = "TXT_ConeQshaft"
        Me.TXT_ConeQshaft.Size = New System.Drawing.Size(48, 20)
        Me.TXT_ConeQshaft.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TXT_ConeQshaft, "Shaft Recistance for CPT test Qs")
        '
        'TXT_SPTave
        '
        Me.TXT_SPTave.Location = New System.Drawing.Point(64, 22)
        Me.TXT_SPTave.Name = "TXT_SPTave"
        Me.TXT_SPTave.Size = New System.Drawing.Size(48, 20)
        Me.TXT_SPTave.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TXT_SPTave, "Average SPT Blow count per ft or per 30cm")
        '
        'TXT_Describe
        '
        Me.TXT_Describe.Location = New System.Drawing.Point(99, 34)
        Me.TXT_Describe.Name = "TXT_Describe"
        Me.TXT_Describe.Size = New System.Drawing.Size(166, 20)
        Me.TXT_Describe.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.TXT_Describe, "Enter the soil name")
        '
        'TXT_BondNails
        '
        Me.TXT_BondNails.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_BondNails.Location = New System.Drawing.Point(132, 19)
        Me.TXT_BondNails.Name = "TXT_BondNails"
        Me.TXT_BondNails.Size = New System.Drawing.Size(56, 20)
        Me.TXT_BondNails.TabIndex = 56
        Me.ToolTip1.SetToolTip(Me.TXT_BondNails, "Ultimate bond stress for tiebacks.")
        '
        'TXT_D60
        '
        Me.TXT_D60.Location = New System.Drawing.Point(64, 71)
        Me.TXT_D60.Name = "TXT_D60"
        Me.TXT_D60.Size = New System.Drawing.Size(48, 20)
        Me.TXT_D60.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.TXT_D60, "60% passing particle size")
        '
        'TXT_D30
        '
        Me.TXT_D30.Location = New System.Drawing.Point(64, 45)
        Me.TXT_D30.Name = "TXT_D30"
        Me.TXT_D30.Size = New System.Drawing.Size(48, 20)
        Me.TXT_D30.TabIndex = 58
        Me.ToolTip1.SetToolTip(Me.TXT_D30, "30% passing particle size")
        '
        'TXT_D10
        '
        Me.TXT_D10.Location = New System.Drawing.Point(64, 19)
        Me.TXT_D10.Name = "TXT_D10"
        Me.TXT_D10.Size = New System.Drawing.Size(48, 20)
        Me.TXT_D10.TabIndex = 62
        Me.ToolTip1.SetToolTip(Me.TXT_D10, "10% passing particle size")
        '
        'TXT_Cu
        '
        Me.TXT_Cu.Location = New System.Drawing.Point(268, 25)
        Me.TXT_Cu.Name = "TXT_Cu"
        Me.TXT_Cu.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Cu.TabIndex = 69
        Me.ToolTip1.SetToolTip(Me.TXT_Cu, "Coefficient of uniformity")
        '
        'TXT_Ccc
        '
        Me.TXT_Ccc.Location = New System.Drawing.Point(268, 74)
        Me.TXT_Ccc.Name = "TXT_Ccc"
        Me.TXT_Ccc.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Ccc.TabIndex = 85
        Me.ToolTip1.SetToolTip(Me.TXT_Ccc, "Coefficient of curvature")
        '
        'TXT_eVoid
        '
        Me.TXT_eVoid.Location = New System.Drawing.Point(268, 137)
        Me.TXT_eVoid.Name = "TXT_eVoid"
        Me.TXT_eVoid.Size = New System.Drawing.Size(48, 20)
        Me.TXT_eVoid.TabIndex = 88
        Me.ToolTip1.SetToolTip(Me.TXT_eVoid, "10% passing particle size")
        '
        'TXT_gSolids
        '
        Me.TXT_gSolids.Location = New System.Drawing.Point(268, 169)
        Me.TXT_gSolids.Name = "TXT_gSolids"
        Me.TXT_gSolids.Size = New System.Drawing.Size(48, 20)
        Me.TXT_gSolids.TabIndex = 90
        Me.ToolTip1.SetToolTip(Me.TXT_gSolids, "10% passing particle size")
        '
        'TXT_PLlimit
        '
        Me.TXT_PLlimit.Location = New System.Drawing.Point(268, 25)
        Me.TXT_PLlimit.Name = "TXT_PLlimit"
        Me.TXT_PLlimit.Size = New System.Drawing.Size(48, 20)
        Me.TXT_PLlimit.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.TXT_PLlimit, "Plastic limit for clays")
        '
        'TXT_LLimit
        '
        Me.TXT_LLimit.Location = New System.Drawing.Point(268, 54)
        Me.TXT_LLimit.Name = "TXT_LLimit"
        Me.TXT_LLimit.Size = New System.Drawing.Size(48, 20)
        Me.TXT_LLimit.TabIndex = 67
        Me.ToolTip1.SetToolTip(Me.TXT_LLimit, "Liquid limit for clays")
        '
        'TXT_rF
        '
        Me.TXT_rF.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_rF.Location = New System.Drawing.Point(60, 18)
        Me.TXT_rF.Name = "TXT_rF"
        Me.TXT_rF.Size = New System.Drawing.Size(52, 20)
        Me.TXT_rF.TabIndex = 15
        Me.TXT_rF.Text = ".8"
        Me.ToolTip1.SetToolTip(Me.TXT_rF, "Exponent for non-linear modelling")
        '
        'TXT_erF
        '
        Me.TXT_erF.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_erF.Location = New System.Drawing.Point(214, 18)
        Me.TXT_erF.Name = "TXT_erF"
        Me.TXT_erF.Size = New System.Drawing.Size(52, 20)
        Me.TXT_erF.TabIndex = 17
        Me.TXT_erF.Text = "5"
        Me.ToolTip1.SetToolTip(Me.TXT_erF, "Exponent for non-linear modelling")
        '
        'TXT_fClaysSuSVE
        '
        Me.TXT_fClaysSuSVE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_fClaysSuSVE.Location = New System.Drawing.Point(246, 29)
        Me.TXT_fClaysSuSVE.Name = "TXT_fClaysSuSVE"
        Me.TXT_fClaysSuSVE.Size = New System.Drawing.Size(40, 20)
        Me.TXT_fClaysSuSVE.TabIndex = 31
        Me.ToolTip1.SetToolTip(Me.TXT_fClaysSuSVE, "Undrained shear strength for CLAYS ONLY")
        '
        'TXT_SuStart
        '
        Me.TXT_SuStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_SuStart.Location = New System.Drawing.Point(81, 28)
        Me.TXT_SuStart.Name = "TXT_SuStart"
        Me.TXT_SuStart.Size = New System.Drawing.Size(40, 20)
        Me.TXT_SuStart.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.TXT_SuStart, "Undrained shear strength for CLAYS ONLY")
        '
        'TXT_PercentFines
        '
        Me.TXT_PercentFines.Location = New System.Drawing.Point(168, 19)
        Me.TXT_PercentFines.Name = "TXT_PercentFines"
        Me.TXT_PercentFines.Size = New System.Drawing.Size(48, 20)
        Me.TXT_PercentFines.TabIndex = 51
        Me.ToolTip1.SetToolTip(Me.TXT_PercentFines, "Standardized blow count to 60% efficiency")
        '
        'TXT_WellGradedPercent
        '
        Me.TXT_WellGradedPercent.Location = New System.Drawing.Point(168, 43)
        Me.TXT_WellGradedPercent.Name = "TXT_WellGradedPercent"
        Me.TXT_WellGradedPercent.Size = New System.Drawing.Size(48, 20)
        Me.TXT_WellGradedPercent.TabIndex = 54
        Me.ToolTip1.SetToolTip(Me.TXT_WellGradedPercent, "Standardized blow count to 60% efficiency")
        '
        'TXT_RatioErock_Side
        '
        Me.TXT_RatioErock_Side.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_RatioErock_Side.Location = New System.Drawing.Point(211, 4)
        Me.TXT_RatioErock_Side.Name = "TXT_RatioErock_Side"
        Me.TXT_RatioErock_Side.Size = New System.Drawing.Size(53, 20)
        Me.TXT_RatioErock_Side.TabIndex = 14
        Me.TXT_RatioErock_Side.Text = "200"
        Me.ToolTip1.SetToolTip(Me.TXT_RatioErock_Side, "Loading young modulus")
        '
        'TXT_ePeak
        '
        Me.TXT_ePeak.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_ePeak.Location = New System.Drawing.Point(67, 17)
        Me.TXT_ePeak.Name = "TXT_ePeak"
        Me.TXT_ePeak.Size = New System.Drawing.Size(49, 20)
        Me.TXT_ePeak.TabIndex = 17
        Me.TXT_ePeak.Text = ".8"
        Me.ToolTip1.SetToolTip(Me.TXT_ePeak, "Exponent for non-linear modelling")
        '
        'TXT_Eresidual
        '
        Me.TXT_Eresidual.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Eresidual.Location = New System.Drawing.Point(218, 15)
        Me.TXT_Eresidual.Name = "TXT_Eresidual"
        Me.TXT_Eresidual.Size = New System.Drawing.Size(49, 20)
        Me.TXT_Eresidual.TabIndex = 32
        Me.TXT_Eresidual.Text = ".8"
        Me.ToolTip1.SetToolTip(Me.TXT_Eresidual, "Exponent for non-linear modelling")
        '
        'TXT_ResidualStrengthReduce
        '
        Me.TXT_ResidualStrengthReduce.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_ResidualStrengthReduce.Location = New System.Drawing.Point(218, 37)
        Me.TXT_ResidualStrengthReduce.Name = "TXT_ResidualStrengthReduce"
        Me.TXT_ResidualStrengthReduce.Size = New System.Drawing.Size(40, 20)
        Me.TXT_ResidualStrengthReduce.TabIndex = 36
        Me.TXT_ResidualStrengthReduce.Text = ".25"
        Me.ToolTip1.SetToolTip(Me.TXT_ResidualStrengthReduce, "Reloading poisson ratio")
        '
        'TXT_Joint_Sv
        '
        Me.TXT_Joint_Sv.Location = New System.Drawing.Point(90, 118)
        Me.TXT_Joint_Sv.Name = "TXT_Joint_Sv"
        Me.TXT_Joint_Sv.Size = New System.Drawing.Size(47, 20)
        Me.TXT_Joint_Sv.TabIndex = 81
        Me.ToolTip1.SetToolTip(Me.TXT_Joint_Sv, "Standardized blow count to 60% efficiency")
        '
        'TXT_Joint_Tv
        '
        Me.TXT_Joint_Tv.Location = New System.Drawing.Point(260, 118)
        Me.TXT_Joint_Tv.Name = "TXT_Joint_Tv"
        Me.TXT_Joint_Tv.Size = New System.Drawing.Size(47, 20)
        Me.TXT_Joint_Tv.TabIndex = 84
        Me.ToolTip1.SetToolTip(Me.TXT_Joint_Tv, "Standardized blow count to 60% efficiency")
        '
        'TXT_PercentGravel
        '
        Me.TXT_PercentGravel.Location = New System.Drawing.Point(168, 66)
        Me.TXT_PercentGravel.Name = "TXT_PercentGravel"
        Me.TXT_PercentGravel.Size = New System.Drawing.Size(48, 20)
        Me.TXT_PercentGravel.TabIndex = 57
        Me.ToolTip1.SetToolTip(Me.TXT_PercentGravel, "Standardized blow count to 60% efficiency")
        '
        'TXT_Nmin
        '
        Me.TXT_Nmin.Location = New System.Drawing.Point(192, 22)
        Me.TXT_Nmin.Name = "TXT_Nmin"
        Me.TXT_Nmin.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Nmin.TabIndex = 58
        Me.ToolTip1.SetToolTip(Me.TXT_Nmin, "Average SPT Blow count per ft or per 30cm")
        '
        'TXT_Nmax
        '
        Me.TXT_Nmax.Location = New System.Drawing.Point(318, 22)
        Me.TXT_Nmax.Name = "TXT_Nmax"
        Me.TXT_Nmax.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Nmax.TabIndex = 60
        Me.ToolTip1.SetToolTip(Me.TXT_Nmax, "Average SPT Blow count per ft or per 30cm")
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.DataMember = ""
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label46)
        Me.GroupBox4.Controls.Add(Me.Label47)
        Me.GroupBox4.Controls.Add(Me.TXT_Cr)
        Me.GroupBox4.Controls.Add(Me.TXT_Cc)
        Me.GroupBox4.Controls.Add(Me.Label36)
        Me.GroupBox4.Controls.Add(Me.Label37)
        Me.GroupBox4.Controls.Add(Me.Label38)
        Me.GroupBox4.Controls.Add(Me.Label39)
        Me.GroupBox4.Controls.Add(Me.TXT_Ch)
        Me.GroupBox4.Controls.Add(Me.TXT_Cv)
        Me.GroupBox4.Controls.Add(Me.Label19)
        Me.GroupBox4.Controls.Add(Me.TXT_Eoed)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Enabled = False
        Me.GroupBox4.Location = New System.Drawing.Point(0, 286)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(391, 67)
        Me.GroupBox4.TabIndex = 5
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Consolidation"
        Me.GroupBox4.Visible = False
        '
        'Label46
        '
        Me.Label46.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(143, 14)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(24, 16)
        Me.Label46.TabIndex = 25
        Me.Label46.Text = "Cc"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label47
        '
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(143, 38)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(24, 16)
        Me.Label47.TabIndex = 24
        Me.Label47.Text = "Cr"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label36
        '
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(251, 11)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(24, 24)
        Me.Label36.TabIndex = 21
        Me.Label36.Text = "Cv"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label37
        '
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(251, 35)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(24, 24)
        Me.Label37.TabIndex = 20
        Me.Label37.Text = "Ch"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(315, 35)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(40, 24)
        Me.Label38.TabIndex = 19
        Me.Label38.Text = "ft2/day"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(315, 11)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(40, 24)
        Me.Label39.TabIndex = 18
        Me.Label39.Text = "ft2/day"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(105, 17)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(32, 16)
        Me.Label19.TabIndex = 15
        Me.Label19.Text = "ksf"
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(25, 17)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(40, 16)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Eoed"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label31
        '
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(144, 56)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(80, 24)
        Me.Label31.TabIndex = 4
        Me.Label31.Text = "Cone Factor N"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label30
        '
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(168, 25)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(73, 20)
        Me.Label30.TabIndex = 2
        Me.Label30.Text = "Qtip"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label29
        '
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(18, 25)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(45, 16)
        Me.Label29.TabIndex = 0
        Me.Label29.Text = "Qshaft"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label28
        '
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(3, 23)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(55, 17)
        Me.Label28.TabIndex = 0
        Me.Label28.Text = "Ave. N"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CNTM_EST_EXP
        '
        Me.CNTM_EST_EXP.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LooseSand05ToolStripMenuItem, Me.MediumSand045ToolStripMenuItem, Me.DenseSand040ToolStripMenuItem, Me.LooseSandAndGravel045ToolStripMenuItem, Me.MediumDenseSandAndGravel040ToolStripMenuItem, Me.DenseSandAndGravel035ToolStripMenuItem, Me.NCClay10ToolStripMenuItem, Me.OCClayToolStripMenuItem})
        Me.CNTM_EST_EXP.Name = "ContextMenuStrip1"
        Me.CNTM_EST_EXP.Size = New System.Drawing.Size(264, 180)
        '
        'LooseSand05ToolStripMenuItem
        '
        Me.LooseSand05ToolStripMenuItem.Name = "LooseSand05ToolStripMenuItem"
        Me.LooseSand05ToolStripMenuItem.Size = New System.Drawing.Size(263, 22)
        Me.LooseSand05ToolStripMenuItem.Tag = "0.50"
        Me.LooseSand05ToolStripMenuItem.Text = "Loose sand                                0.50"
        '
        'MediumSand045ToolStripMenuItem
        '
        Me.MediumSand045ToolStripMenuItem.Name = "MediumSand045ToolStripMenuItem"
        Me.MediumSand045ToolStripMenuItem.Size = New System.Drawing.Size(263, 22)
        Me.MediumSand045ToolStripMenuItem.Tag = "0.45"
        Me.MediumSand045ToolStripMenuItem.Text = "Medium sand                             0.45"
        '
        'DenseSand040ToolStripMenuItem
        '
        Me.DenseSand040ToolStripMenuItem.Name = "DenseSand040ToolStripMenuItem"
        Me.DenseSand040ToolStripMenuItem.Size = New System.Drawing.Size(263, 22)
        Me.DenseSand040ToolStripMenuItem.Tag = "0.40"
        Me.DenseSand040ToolStripMenuItem.Text = "Dense sand                               0.40"
        '
        'LooseSandAndGravel045ToolStripMenuItem
        '
        Me.LooseSandAndGravel045ToolStripMenuItem.Name = "LooseSandAndGravel045ToolStripMenuItem"
        Me.LooseSandAndGravel045ToolStripMenuItem.Size = New System.Drawing.Size(263, 22)
        Me.LooseSandAndGravel045ToolStripMenuItem.Tag = "0.45"
        Me.LooseSandAndGravel045ToolStripMenuItem.Text = "Loose sand and gravel              0.45"
        '
        'MediumDenseSandAndGravel040ToolStripMenuItem
        '
        Me.MediumDenseSandAndGravel040ToolStripMenuItem.Name = "MediumDenseSandAndGravel040ToolStripMenuItem"
        Me.MediumDenseSandAndGravel040ToolStripMenuItem.Size = New System.Drawing.Size(263, 22)
        Me.MediumDenseSandAndGravel040ToolStripMenuItem.Tag = "0.4"
        Me.MediumDenseSandAndGravel040ToolStripMenuItem.Text = "Medium dense sand and gravel 0.40"
        '
        'DenseSandAndGravel035ToolStripMenuItem
        '
        Me.DenseSandAndGravel035ToolStripMenuItem.Name = "DenseSandAndGravel035ToolStripMenuItem"
        Me.DenseSandAndGravel035ToolStripMenuItem.Size = New System.Drawing.Size(263, 22)
        Me.DenseSandAndGravel035ToolStripMenuItem.Tag = "0.35"
        Me.DenseSandAndGravel035ToolStripMenuItem.Text = "Dense sand and gravel             0.35"
        '
        'NCClay10ToolStripMenuItem
        '
        Me.NCClay10ToolStripMenuItem.Name = "NCClay10ToolStripMenuItem"
        Me.NCClay10ToolStripMenuItem.Size = New System.Drawing.Size(263, 22)
        Me.NCClay10ToolStripMenuItem.Tag = "1.0"
        Me.NCClay10ToolStripMenuItem.Text = "NC Clay                                     1.0"
        '
        'OCClayToolStripMenuItem
        '
        Me.OCClayToolStripMenuItem.Name = "OCClayToolStripMenuItem"
        Me.OCClayToolStripMenuItem.Size = New System.Drawing.Size(263, 22)
        Me.OCClayToolStripMenuItem.Text = "OC Clay"
        '
        'CNTM_EST_AlphaV
        '
        Me.CNTM_EST_AlphaV.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SandAndGravel0ToolStripMenuItem, Me.Clays1ToolStripMenuItem})
        Me.CNTM_EST_AlphaV.Name = "CNTM_EST_AlphaV"
        Me.CNTM_EST_AlphaV.Size = New System.Drawing.Size(171, 48)
        '
        'SandAndGravel0ToolStripMenuItem
        '
        Me.SandAndGravel0ToolStripMenuItem.Name = "SandAndGravel0ToolStripMenuItem"
        Me.SandAndGravel0ToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.SandAndGravel0ToolStripMenuItem.Tag = "0"
        Me.SandAndGravel0ToolStripMenuItem.Text = "Sand and gravel  0"
        '
        'Clays1ToolStripMenuItem
        '
        Me.Clays1ToolStripMenuItem.Name = "Clays1ToolStripMenuItem"
        Me.Clays1ToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.Clays1ToolStripMenuItem.Tag = "1"
        Me.Clays1ToolStripMenuItem.Text = "Clays                    1"
        '
        'CNTM_EST_AlphaH
        '
        Me.CNTM_EST_AlphaH.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.CNTM_EST_AlphaH.Name = "CNTM_EST_AlphaV"
        Me.CNTM_EST_AlphaH.Size = New System.Drawing.Size(171, 48)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem1.Tag = "1"
        Me.ToolStripMenuItem1.Text = "Sand and gravel  1"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem2.Tag = "0"
        Me.ToolStripMenuItem2.Text = "Clays                   0"
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage8)
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage6)
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Left
        Me.TabControl2.Location = New System.Drawing.Point(518, 0)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(399, 727)
        Me.TabControl2.TabIndex = 9
        Me.TabControl2.Visible = False
        '
        'TabPage8
        '
        Me.TabPage8.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage8.Controls.Add(Me.Panel5)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(391, 701)
        Me.TabPage8.TabIndex = 3
        Me.TabPage8.Text = "Test Data"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.GRB_Classification)
        Me.Panel5.Controls.Add(Me.GroupBox17)
        Me.Panel5.Controls.Add(Me.EfgGroupBox5)
        Me.Panel5.Controls.Add(Me.GroupBox4)
        Me.Panel5.Controls.Add(Me.EfgGroupBox4)
        Me.Panel5.Controls.Add(Me.EfgGroupBox3)
        Me.Panel5.Controls.Add(Me.EfgGroupBox2)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(391, 701)
        Me.Panel5.TabIndex = 10
        '
        'GRB_Classification
        '
        Me.GRB_Classification.Controls.Add(Me.TBC_Classification)
        Me.GRB_Classification.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Classification.Location = New System.Drawing.Point(0, 485)
        Me.GRB_Classification.Name = "GRB_Classification"
        Me.GRB_Classification.Size = New System.Drawing.Size(391, 161)
        Me.GRB_Classification.TabIndex = 74
        Me.GRB_Classification.TabStop = False
        Me.GRB_Classification.Text = "6. Classification"
        '
        'TBC_Classification
        '
        Me.TBC_Classification.Controls.Add(Me.TabPage10)
        Me.TBC_Classification.Controls.Add(Me.TabPage11)
        Me.TBC_Classification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBC_Classification.Location = New System.Drawing.Point(3, 16)
        Me.TBC_Classification.Name = "TBC_Classification"
        Me.TBC_Classification.SelectedIndex = 0
        Me.TBC_Classification.Size = New System.Drawing.Size(385, 142)
        Me.TBC_Classification.TabIndex = 92
        '
        'TabPage10
        '
        Me.TabPage10.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage10.Controls.Add(Me.CBX_USCS)
        Me.TabPage10.Controls.Add(Me.CBX_ASTM)
        Me.TabPage10.Controls.Add(Me.Label165UU)
        Me.TabPage10.Controls.Add(Me.Label165B)
        Me.TabPage10.Location = New System.Drawing.Point(4, 22)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage10.Size = New System.Drawing.Size(377, 116)
        Me.TabPage10.TabIndex = 0
        Me.TabPage10.Text = "General"
        '
        'CBX_USCS
        '
        Me.CBX_USCS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_USCS.FormattingEnabled = True
        Me.CBX_USCS.Location = New System.Drawing.Point(70, 8)
        Me.CBX_USCS.Name = "CBX_USCS"
        Me.CBX_USCS.Size = New System.Drawing.Size(221, 21)
        Me.CBX_USCS.TabIndex = 89
        '
        'CBX_ASTM
        '
        Me.CBX_ASTM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ASTM.FormattingEnabled = True
        Me.CBX_ASTM.Location = New System.Drawing.Point(70, 33)
        Me.CBX_ASTM.Name = "CBX_ASTM"
        Me.CBX_ASTM.Size = New System.Drawing.Size(220, 21)
        Me.CBX_ASTM.TabIndex = 91
        '
        'Label165UU
        '
        Me.Label165UU.Location = New System.Drawing.Point(11, 10)
        Me.Label165UU.Name = "Label165UU"
        Me.Label165UU.Size = New System.Drawing.Size(58, 16)
        Me.Label165UU.TabIndex = 88
        Me.Label165UU.Text = "USCS"
        Me.Label165UU.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label165B
        '
        Me.Label165B.Location = New System.Drawing.Point(11, 35)
        Me.Label165B.Name = "Label165B"
        Me.Label165B.Size = New System.Drawing.Size(58, 16)
        Me.Label165B.TabIndex = 90
        Me.Label165B.Text = "ASTM"
        Me.Label165B.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage11
        '
        Me.TabPage11.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.TabPage11.Controls.Add(Me.Label166C)
        Me.TabPage11.Controls.Add(Me.CBX_SecondaryDes)
        Me.TabPage11.Controls.Add(Me.Label166F)
        Me.TabPage11.Controls.Add(Me.CBX_FHWA2_Code)
        Me.TabPage11.Controls.Add(Me.Label165)
        Me.TabPage11.Controls.Add(Me.CBX_PlasticityDescribe)
        Me.TabPage11.Controls.Add(Me.Label165CD)
        Me.TabPage11.Controls.Add(Me.CBX_FHWADLF2_Describe)
        Me.TabPage11.Location = New System.Drawing.Point(4, 22)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage11.Size = New System.Drawing.Size(377, 116)
        Me.TabPage11.TabIndex = 1
        Me.TabPage11.Text = "FHWA DFLT2"
        '
        'Label166C
        '
        Me.Label166C.Location = New System.Drawing.Point(2, 85)
        Me.Label166C.Name = "Label166C"
        Me.Label166C.Size = New System.Drawing.Size(97, 16)
        Me.Label166C.TabIndex = 97
        Me.Label166C.Text = "Secondary Des."
        Me.Label166C.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_SecondaryDes
        '
        Me.CBX_SecondaryDes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SecondaryDes.FormattingEnabled = True
        Me.CBX_SecondaryDes.Location = New System.Drawing.Point(101, 84)
        Me.CBX_SecondaryDes.Name = "CBX_SecondaryDes"
        Me.CBX_SecondaryDes.Size = New System.Drawing.Size(221, 21)
        Me.CBX_SecondaryDes.TabIndex = 96
        '
        'Label166F
        '
        Me.Label166F.Location = New System.Drawing.Point(25, 59)
        Me.Label166F.Name = "Label166F"
        Me.Label166F.Size = New System.Drawing.Size(74, 16)
        Me.Label166F.TabIndex = 95
        Me.Label166F.Text = "Primary Des."
        Me.Label166F.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_FHWA2_Code
        '
        Me.CBX_FHWA2_Code.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_FHWA2_Code.FormattingEnabled = True
        Me.CBX_FHWA2_Code.Location = New System.Drawing.Point(101, 58)
        Me.CBX_FHWA2_Code.Name = "CBX_FHWA2_Code"
        Me.CBX_FHWA2_Code.Size = New System.Drawing.Size(221, 21)
        Me.CBX_FHWA2_Code.TabIndex = 94
        '
        'Label165
        '
        Me.Label165.Location = New System.Drawing.Point(25, 34)
        Me.Label165.Name = "Label165"
        Me.Label165.Size = New System.Drawing.Size(74, 16)
        Me.Label165.TabIndex = 93
        Me.Label165.Text = "Plasticity"
        Me.Label165.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_PlasticityDescribe
        '
        Me.CBX_PlasticityDescribe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PlasticityDescribe.FormattingEnabled = True
        Me.CBX_PlasticityDescribe.Location = New System.Drawing.Point(101, 33)
        Me.CBX_PlasticityDescribe.Name = "CBX_PlasticityDescribe"
        Me.CBX_PlasticityDescribe.Size = New System.Drawing.Size(221, 21)
        Me.CBX_PlasticityDescribe.TabIndex = 92
        '
        'Label165CD
        '
        Me.Label165CD.Location = New System.Drawing.Point(25, 7)
        Me.Label165CD.Name = "Label165CD"
        Me.Label165CD.Size = New System.Drawing.Size(74, 16)
        Me.Label165CD.TabIndex = 91
        Me.Label165CD.Text = "Description"
        Me.Label165CD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_FHWADLF2_Describe
        '
        Me.CBX_FHWADLF2_Describe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_FHWADLF2_Describe.FormattingEnabled = True
        Me.CBX_FHWADLF2_Describe.Location = New System.Drawing.Point(101, 6)
        Me.CBX_FHWADLF2_Describe.Name = "CBX_FHWADLF2_Describe"
        Me.CBX_FHWADLF2_Describe.Size = New System.Drawing.Size(221, 21)
        Me.CBX_FHWADLF2_Describe.TabIndex = 90
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.Label160)
    End Sub

End Class
