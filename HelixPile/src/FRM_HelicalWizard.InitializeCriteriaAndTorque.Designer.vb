Partial Class FRM_HelicalWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_HelicalWizard))
        Me.GroupBox6.Controls.Add(Me.CBX_PileSTRmethod)
        Me.GroupBox6.Controls.Add(Me.PanelSTR_FS)
        Me.GroupBox6.Controls.Add(Me.CBX_CODE)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox6.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(857, 133)
        Me.GroupBox6.TabIndex = 0
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "1. Select Design Code"
        '
        'CBX_PileSTRmethod
        '
        Me.CBX_PileSTRmethod.Editable = False
        Me.CBX_PileSTRmethod.FormattingEnabled = False
        Me.CBX_PileSTRmethod.Id = "4dc27c2a-fa57-4212-89b0-1a18d494f413"
        Me.CBX_PileSTRmethod.LabelText = "Method"
        Me.CBX_PileSTRmethod.Location = New System.Drawing.Point(240, 50)
        Me.CBX_PileSTRmethod.Name = "CBX_PileSTRmethod"
        Me.CBX_PileSTRmethod.Size = New System.Drawing.Size(308, 24)
        Me.CBX_PileSTRmethod.TabIndex = 33
        Me.CBX_PileSTRmethod.TextEditorWidth = 235
        '
        'PanelSTR_FS
        '
        Me.PanelSTR_FS.Controls.Add(Me.TXT_FS_STR)
        Me.PanelSTR_FS.Controls.Add(Me.Label17)
        Me.PanelSTR_FS.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelSTR_FS.Location = New System.Drawing.Point(3, 93)
        Me.PanelSTR_FS.Name = "PanelSTR_FS"
        Me.PanelSTR_FS.Size = New System.Drawing.Size(851, 37)
        Me.PanelSTR_FS.TabIndex = 32
        '
        'TXT_FS_STR
        '
        Me.TXT_FS_STR.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_FS_STR.Location = New System.Drawing.Point(289, 9)
        Me.TXT_FS_STR.Name = "TXT_FS_STR"
        Me.TXT_FS_STR.Size = New System.Drawing.Size(69, 22)
        Me.TXT_FS_STR.TabIndex = 30
        Me.TXT_FS_STR.Text = "2"
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(109, 6)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(174, 25)
        Me.Label17.TabIndex = 31
        Me.Label17.Text = "Structural safety factor"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_CODE
        '
        Me.CBX_CODE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_CODE.FormattingEnabled = True
        Me.CBX_CODE.Items.AddRange(New Object() {"AISC LRFD (USA)", "AISC Allowable Stress Design (USA)", "Eurocodes BS", "AS 2159-2009 (Australia Ultimate)"})
        Me.CBX_CODE.Location = New System.Drawing.Point(100, 23)
        Me.CBX_CODE.Name = "CBX_CODE"
        Me.CBX_CODE.Size = New System.Drawing.Size(448, 24)
        Me.CBX_CODE.TabIndex = 0
        '
        'TabPage9
        '
        Me.TabPage9.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage9.Controls.Add(Me.GroupBox8)
        Me.TabPage9.Controls.Add(Me.GroupBox12)
        Me.TabPage9.Controls.Add(Me.GroupBox11)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage9.Size = New System.Drawing.Size(863, 516)
        Me.TabPage9.TabIndex = 8
        Me.TabPage9.Text = "H. Capacity"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.PAN_GEO_FS)
        Me.GroupBox8.Controls.Add(Me.Panel9)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox8.Location = New System.Drawing.Point(3, 380)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(857, 113)
        Me.GroupBox8.TabIndex = 1
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "3. Select Safety Factors"
        '
        'PAN_GEO_FS
        '
        Me.PAN_GEO_FS.Controls.Add(Me.TXT_FS_SHAFT)
        Me.PAN_GEO_FS.Controls.Add(Me.Label19)
        Me.PAN_GEO_FS.Controls.Add(Me.TXT_FS_BEARING)
        Me.PAN_GEO_FS.Controls.Add(Me.Label18)
        Me.PAN_GEO_FS.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_GEO_FS.Location = New System.Drawing.Point(3, 62)
        Me.PAN_GEO_FS.Name = "PAN_GEO_FS"
        Me.PAN_GEO_FS.Size = New System.Drawing.Size(851, 37)
        Me.PAN_GEO_FS.TabIndex = 36
        '
        'TXT_FS_SHAFT
        '
        Me.TXT_FS_SHAFT.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_FS_SHAFT.Location = New System.Drawing.Point(494, 5)
        Me.TXT_FS_SHAFT.Name = "TXT_FS_SHAFT"
        Me.TXT_FS_SHAFT.Size = New System.Drawing.Size(69, 22)
        Me.TXT_FS_SHAFT.TabIndex = 34
        Me.TXT_FS_SHAFT.Text = "2"
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(307, -4)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(181, 40)
        Me.Label19.TabIndex = 35
        Me.Label19.Text = "Safety factor on shaft-soil friction-adhesion"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FS_BEARING
        '
        Me.TXT_FS_BEARING.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_FS_BEARING.Location = New System.Drawing.Point(212, 6)
        Me.TXT_FS_BEARING.Name = "TXT_FS_BEARING"
        Me.TXT_FS_BEARING.Size = New System.Drawing.Size(69, 22)
        Me.TXT_FS_BEARING.TabIndex = 32
        Me.TXT_FS_BEARING.Text = "2"
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(21, 5)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(185, 25)
        Me.Label18.TabIndex = 33
        Me.Label18.Text = "Safety factor on bearing"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.Label76)
        Me.Panel9.Controls.Add(Me.CBX_RiskBased)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel9.Location = New System.Drawing.Point(3, 18)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(851, 44)
        Me.Panel9.TabIndex = 37
        '
        'Label76
        '
        Me.Label76.Location = New System.Drawing.Point(3, 0)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(203, 41)
        Me.Label76.TabIndex = 61
        Me.Label76.Text = "Use Safety factors or Risk Based Approach"
        Me.Label76.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_RiskBased
        '
        Me.CBX_RiskBased.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RiskBased.FormattingEnabled = True
        Me.CBX_RiskBased.Items.AddRange(New Object() {"Use traditional safety factors", "AS 2159-2009 Risk Based Analysis"})
        Me.CBX_RiskBased.Location = New System.Drawing.Point(212, 11)
        Me.CBX_RiskBased.Name = "CBX_RiskBased"
        Me.CBX_RiskBased.Size = New System.Drawing.Size(351, 24)
        Me.CBX_RiskBased.TabIndex = 53
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.Label45)
        Me.GroupBox12.Controls.Add(Me.CBX_Creductions)
        Me.GroupBox12.Controls.Add(Me.Label32)
        Me.GroupBox12.Controls.Add(Me.CHK_IncludeShaftResistance)
        Me.GroupBox12.Controls.Add(Me.Label29)
        Me.GroupBox12.Controls.Add(Me.CBX_CylinderMethod)
        Me.GroupBox12.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox12.Location = New System.Drawing.Point(3, 191)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(857, 189)
        Me.GroupBox12.TabIndex = 4
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "2. Cylinder and shaft friction"
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(6, 74)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(203, 16)
        Me.Label45.TabIndex = 60
        Me.Label45.Text = "Adhesion on c' or Su"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Creductions
        '
        Me.CBX_Creductions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Creductions.FormattingEnabled = True
        Me.CBX_Creductions.Items.AddRange(New Object() {"Trilinear c' or Su", "Single Factor", "Hyperbolic", "FHWA GEC8-CFA piles", "FHWA GEC10-Drilled piles, caissons", "FHWA-AASHTO: Driven Piles", "Randolph-Murphy 1985: Driven piles", "Semple 1984: Driven offshore", "Bowles 1997", "Sladen 1992: 0.4 (Su/Sv)^-0.45 drill, 0.5 driven", "Oneil-Reise 1987: Drilled", "USACE 1991", "FHWA-1999-O'Neil-Reese Drilled Piles", "IS 2911 (2010)", "RIL 230/070 254/2016 (Finland)"})
        Me.CBX_Creductions.Location = New System.Drawing.Point(215, 71)
        Me.CBX_Creductions.Name = "CBX_Creductions"
        Me.CBX_Creductions.Size = New System.Drawing.Size(541, 24)
        Me.CBX_Creductions.TabIndex = 59
        '
        'Label32
        '
        Me.Label32.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.ForeColor = System.Drawing.Color.Red
        Me.Label32.Location = New System.Drawing.Point(3, 150)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(851, 36)
        Me.Label32.TabIndex = 58
        Me.Label32.Text = "Note: Most industry software does not consider cylindrical failure. Cylindrical fa" &
    "ilure might be more critical than the individual plate mode and should be consid" &
    "ered." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'CHK_IncludeShaftResistance
        '
        Me.CHK_IncludeShaftResistance.Checked = True
        Me.CHK_IncludeShaftResistance.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_IncludeShaftResistance.Location = New System.Drawing.Point(29, 120)
        Me.CHK_IncludeShaftResistance.Name = "CHK_IncludeShaftResistance"
        Me.CHK_IncludeShaftResistance.Size = New System.Drawing.Size(519, 27)
        Me.CHK_IncludeShaftResistance.TabIndex = 55
        Me.CHK_IncludeShaftResistance.Text = "Include shaft resistance"
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(6, 31)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(203, 16)
        Me.Label29.TabIndex = 54
        Me.Label29.Text = "Lateral pressures method"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_CylinderMethod
        '
        Me.CBX_CylinderMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_CylinderMethod.FormattingEnabled = True
        Me.CBX_CylinderMethod.Items.AddRange(New Object() {"Ko: At-rest earth pressures", "Mitsch-Clemence 0.09 e^(0.08 fr)", "FHWA-GEC8 - CFA Piles (N60)", "FHWA-GEC10- Drilled piles, caissons", "AASHTO-Norlund, Driven Piles", "FHWA-GEC8 - CFA (Alt. method USA, Mississippi, Louissiana)", "FHWA-GEC8 - Drilled-In-Displacement piles", "FHWA-1999-O'Neil-Reese Drilled Piles", "CALTRANS LRFD 8th (2019) drilled piles", "RIL 230/070 254/2016 (Finland)"})
        Me.CBX_CylinderMethod.Location = New System.Drawing.Point(215, 28)
        Me.CBX_CylinderMethod.Name = "CBX_CylinderMethod"
        Me.CBX_CylinderMethod.Size = New System.Drawing.Size(541, 24)
        Me.CBX_CylinderMethod.TabIndex = 52
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Panel_LimQtensSVE)
        Me.GroupBox11.Controls.Add(Me.CHK_LimitTensionSVE)
        Me.GroupBox11.Controls.Add(Me.Label31)
        Me.GroupBox11.Controls.Add(Me.BTN_DistrurbFactors)
        Me.GroupBox11.Controls.Add(Me.CHK_ConsiderDisturbanceEffects)
        Me.GroupBox11.Controls.Add(Me.Label53)
        Me.GroupBox11.Controls.Add(Me.Label52)
        Me.GroupBox11.Controls.Add(Me.CBX_BearingCapEquation)
        Me.GroupBox11.Controls.Add(Me.CBX_Formulation)
        Me.GroupBox11.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox11.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(857, 188)
        Me.GroupBox11.TabIndex = 3
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "1. Bearing Capacity Equations"
        '
        'Panel_LimQtensSVE
        '
        Me.Panel_LimQtensSVE.Controls.Add(Me.Label62T)
        Me.Panel_LimQtensSVE.Controls.Add(Me.TXT_MaxPercentQultT)
        Me.Panel_LimQtensSVE.Location = New System.Drawing.Point(497, 125)
        Me.Panel_LimQtensSVE.Name = "Panel_LimQtensSVE"
        Me.Panel_LimQtensSVE.Size = New System.Drawing.Size(108, 27)
        Me.Panel_LimQtensSVE.TabIndex = 59
        Me.Panel_LimQtensSVE.Visible = False
        '
        'Label62T
        '
        Me.Label62T.Location = New System.Drawing.Point(58, 7)
        Me.Label62T.Name = "Label62T"
        Me.Label62T.Size = New System.Drawing.Size(24, 16)
        Me.Label62T.TabIndex = 56
        Me.Label62T.Text = "%"
        '
        'TXT_MaxPercentQultT
        '
        Me.TXT_MaxPercentQultT.Location = New System.Drawing.Point(6, 4)
        Me.TXT_MaxPercentQultT.Name = "TXT_MaxPercentQultT"
        Me.TXT_MaxPercentQultT.Size = New System.Drawing.Size(48, 22)
        Me.TXT_MaxPercentQultT.TabIndex = 55
        Me.TXT_MaxPercentQultT.Text = "1"
        '
        'CHK_LimitTensionSVE
        '
        Me.CHK_LimitTensionSVE.Location = New System.Drawing.Point(27, 124)
        Me.CHK_LimitTensionSVE.Name = "CHK_LimitTensionSVE"
        Me.CHK_LimitTensionSVE.Size = New System.Drawing.Size(464, 41)
        Me.CHK_LimitTensionSVE.TabIndex = 58
        Me.CHK_LimitTensionSVE.Text = "Set ultimate tension stress as percentage of vertical effective stress"
        '
        'Label31
        '
        Me.Label31.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.ForeColor = System.Drawing.Color.Red
        Me.Label31.Location = New System.Drawing.Point(3, 169)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(851, 16)
        Me.Label31.TabIndex = 57
        Me.Label31.Text = "Note: Assumptions are default selections but can be adjusted according to your pr" &
    "eferences"
        '
        'BTN_DistrurbFactors
        '
        Me.BTN_DistrurbFactors.Id = "946567ca-2c3f-42d0-9954-d56c9ee7b77c"
        Me.BTN_DistrurbFactors.Location = New System.Drawing.Point(335, 92)
        Me.BTN_DistrurbFactors.Name = "BTN_DistrurbFactors"
        Me.BTN_DistrurbFactors.Size = New System.Drawing.Size(213, 24)
        Me.BTN_DistrurbFactors.TabIndex = 56
        Me.BTN_DistrurbFactors.Text = "Edit disturbance factors"
        '
        'CHK_ConsiderDisturbanceEffects
        '
        Me.CHK_ConsiderDisturbanceEffects.Checked = True
        Me.CHK_ConsiderDisturbanceEffects.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_ConsiderDisturbanceEffects.Location = New System.Drawing.Point(29, 92)
        Me.CHK_ConsiderDisturbanceEffects.Name = "CHK_ConsiderDisturbanceEffects"
        Me.CHK_ConsiderDisturbanceEffects.Size = New System.Drawing.Size(303, 27)
        Me.CHK_ConsiderDisturbanceEffects.TabIndex = 55
        Me.CHK_ConsiderDisturbanceEffects.Text = "Include installation disturbance effects"
        '
        'Label53
        '
        Me.Label53.Location = New System.Drawing.Point(6, 31)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(203, 16)
        Me.Label53.TabIndex = 54
        Me.Label53.Text = "Capacity equation"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(26, 65)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(183, 16)
        Me.Label52.TabIndex = 53
        Me.Label52.Text = "Bearing factors"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_BearingCapEquation
        '
        Me.CBX_BearingCapEquation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_BearingCapEquation.FormattingEnabled = True
        Me.CBX_BearingCapEquation.Items.AddRange(New Object() {"Vesic 1974", "Meyerhof/Hansen", "SPT values (must assign SPT record)", "CPT log (must assign CPT log and method)", "Eurocode 7", "Spangler-Handy", "Brinch-Hansen", "Texas Cone SPT (SPT must be Texas cone)", "Salman 2024 rock from Qu (Vesic otherwise)", "TRM-DCP method for Ductile Driven Piles", "Indian code IS 2911 (2010)", "RIL 230/070 254/2016 (Finland)"})
        Me.CBX_BearingCapEquation.Location = New System.Drawing.Point(215, 62)
        Me.CBX_BearingCapEquation.Name = "CBX_BearingCapEquation"
        Me.CBX_BearingCapEquation.Size = New System.Drawing.Size(333, 24)
        Me.CBX_BearingCapEquation.TabIndex = 51
        '
        'CBX_Formulation
        '
        Me.CBX_Formulation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Formulation.FormattingEnabled = True
        Me.CBX_Formulation.Items.AddRange(New Object() {"General: Nc c' + (Nq-1) sv + Ng g D", "HeliCap: Nc c' + Nq sv", "HeliCap: Nc c' + Nq sv (when PHI>0) ", "FHWA GEC8-CFA piles: Nc* c' + Nq sv", "FHWA GEC10-Drilled piles: Nc* + Nq sv", "AASHTO Driven: Norlund aT sands", "User defined values from Adv. soil tab", "FHWA 1999: Drilled piles O'Neil-Reese", "General with shape and depth factors", "CALTRANS LRFD 8th (2019) drilled piles", "IS 2911 (2010 Indian Code)", "RIL 230/070 254/2016 (Finland)", "Perko Helical Manual + depth-shape factors"})
        Me.CBX_Formulation.Location = New System.Drawing.Point(215, 28)
        Me.CBX_Formulation.Name = "CBX_Formulation"
        Me.CBX_Formulation.Size = New System.Drawing.Size(333, 24)
        Me.CBX_Formulation.TabIndex = 52
        '
        'TabPage7
        '
        Me.TabPage7.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage7.Controls.Add(Me.GRB_Criteria)
        Me.TabPage7.Controls.Add(Me.GroupBox9)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(863, 516)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Text = "I. Settlement"
        '
        'GRB_Criteria
        '
        Me.GRB_Criteria.Controls.Add(Me.CBX_AcceptanceCriteria)
        Me.GRB_Criteria.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Criteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRB_Criteria.Location = New System.Drawing.Point(3, 146)
        Me.GRB_Criteria.Name = "GRB_Criteria"
        Me.GRB_Criteria.Size = New System.Drawing.Size(857, 100)
        Me.GRB_Criteria.TabIndex = 3
        Me.GRB_Criteria.TabStop = False
        Me.GRB_Criteria.Text = "Define acceptance criteria"
        '
        'CBX_AcceptanceCriteria
        '
        Me.CBX_AcceptanceCriteria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_AcceptanceCriteria.FormattingEnabled = True
        Me.CBX_AcceptanceCriteria.Items.AddRange(New Object() {"ICC 358", "Davisson", "New York City 2011-011", "Butler-Hoy"})
        Me.CBX_AcceptanceCriteria.Location = New System.Drawing.Point(23, 26)
        Me.CBX_AcceptanceCriteria.Name = "CBX_AcceptanceCriteria"
        Me.CBX_AcceptanceCriteria.Size = New System.Drawing.Size(419, 28)
        Me.CBX_AcceptanceCriteria.TabIndex = 0
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.CHK_ESTIMATE_PY)
        Me.GroupBox9.Controls.Add(Me.Label20)
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox9.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(857, 143)
        Me.GroupBox9.TabIndex = 2
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "1. Predict Settlement Response"
        '
        'CHK_ESTIMATE_PY
        '
        Me.CHK_ESTIMATE_PY.Checked = True
        Me.CHK_ESTIMATE_PY.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_ESTIMATE_PY.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_ESTIMATE_PY.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_ESTIMATE_PY.Location = New System.Drawing.Point(3, 95)
        Me.CHK_ESTIMATE_PY.Name = "CHK_ESTIMATE_PY"
        Me.CHK_ESTIMATE_PY.Size = New System.Drawing.Size(851, 68)
        Me.CHK_ESTIMATE_PY.TabIndex = 12
        Me.CHK_ESTIMATE_PY.Text = "Please estimate the settlement response of the pile"
        Me.CHK_ESTIMATE_PY.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(3, 18)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(851, 77)
        Me.Label20.TabIndex = 13
        Me.Label20.Text = resources.GetString("Label20.Text")
        '
        'TabPage8
        '
        Me.TabPage8.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage8.Controls.Add(Me.PAN_Torque)
        Me.TabPage8.Controls.Add(Me.CHK_Torque)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(863, 516)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Text = "J. Torque"
        '
        'PAN_Torque
        '
        Me.PAN_Torque.Controls.Add(Me.Label34)
        Me.PAN_Torque.Controls.Add(Me.Button4)
        Me.PAN_Torque.Controls.Add(Me.Label28)
        Me.PAN_Torque.Controls.Add(Me.CBX_TorqueProfile)
        Me.PAN_Torque.Location = New System.Drawing.Point(2, 50)
        Me.PAN_Torque.Name = "PAN_Torque"
        Me.PAN_Torque.Size = New System.Drawing.Size(630, 119)
        Me.PAN_Torque.TabIndex = 14
        '
        'Label34
        '
        Me.Label34.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.Color.Red
        Me.Label34.Location = New System.Drawing.Point(0, 67)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(630, 52)
        Me.Label34.TabIndex = 41
        Me.Label34.Text = "AC 358 only covers torque correlations for piles up to 3.5inches in diameter. You" &
    " need to define your own torque installation profiles for larger diameter piles."
        '
        'Button4
        '
        Me.Button4.Id = "2e1d63b7-5f3b-4f56-9a0e-8d1b4e221fef"
        Me.Button4.Location = New System.Drawing.Point(404, 8)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(177, 24)
        Me.Button4.TabIndex = 35
        Me.Button4.Text = "Edit Torque Factor Profile"
        Me.Button4.WordWrap = True
        '
        'Label28
        '
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(4, 7)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(158, 25)
        Me.Label28.TabIndex = 34
        Me.Label28.Text = "Torque profile"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_TorqueProfile
        '
        Me.CBX_TorqueProfile.Editable = False
        Me.CBX_TorqueProfile.FormattingEnabled = False
        Me.CBX_TorqueProfile.Id = "ace53018-3f97-478c-851e-1af0220b14a5"
        Me.CBX_TorqueProfile.Location = New System.Drawing.Point(166, 11)
        Me.CBX_TorqueProfile.Name = "CBX_TorqueProfile"
        Me.CBX_TorqueProfile.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_TorqueProfile.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_TorqueProfile.Size = New System.Drawing.Size(237, 21)
        Me.CBX_TorqueProfile.TabIndex = 1
        Me.CBX_TorqueProfile.TextEditorWidth = 218
        '
        'CHK_Torque
        '
        Me.CHK_Torque.Checked = True
        Me.CHK_Torque.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_Torque.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_Torque.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_Torque.Location = New System.Drawing.Point(3, 3)
        Me.CHK_Torque.Name = "CHK_Torque"
        Me.CHK_Torque.Size = New System.Drawing.Size(857, 55)
        Me.CHK_Torque.TabIndex = 13
        Me.CHK_Torque.Text = "Estimate installation torque" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.CHK_Torque.UseVisualStyleBackColor = True
        '
        'TabPage10
        '
        Me.TabPage10.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage10.Controls.Add(Me.GroupBox13)
        Me.TabPage10.Controls.Add(Me.CHK_Calculate)
        Me.TabPage10.Controls.Add(Me.GroupBox14)
        Me.TabPage10.Location = New System.Drawing.Point(4, 22)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage10.Size = New System.Drawing.Size(863, 516)
        Me.TabPage10.TabIndex = 9
        Me.TabPage10.Text = "K. Ok"
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.Label37)
        Me.GroupBox13.Controls.Add(Me.Label36)
        Me.GroupBox13.Controls.Add(Me.Panel5)
        Me.GroupBox13.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox13.Location = New System.Drawing.Point(3, 267)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(857, 101)
        Me.GroupBox13.TabIndex = 1
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Help with calculation buttons"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(247, 66)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(274, 13)
        Me.Label37.TabIndex = 2
        Me.Label37.Text = "This button analyzes the ALL design sections (scenarios)"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(243, 27)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(278, 13)
        Me.Label36.TabIndex = 1
        Me.Label36.Text = "This button analyzes the current design section (scenario)"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.btnCalcSelected)
        Me.Panel5.Controls.Add(Me.btnCalcAll)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel5.Enabled = False
        Me.Panel5.Location = New System.Drawing.Point(3, 16)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(231, 82)
        Me.Panel5.TabIndex = 0
        '
        'btnCalcSelected
        '
        Me.btnCalcSelected.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnCalcSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCalcSelected.Id = "e0f24663-c83b-423b-9d51-7f528a80264e"
        Me.btnCalcSelected.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCalcSelected.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnCalcSelected.LargeImages.Images"), System.Drawing.Image))})
        Me.btnCalcSelected.Location = New System.Drawing.Point(0, 1)
        Me.btnCalcSelected.Name = "btnCalcSelected"
        Me.btnCalcSelected.ScreenTip.Caption = "Calculate Current Design Section "
        Me.btnCalcSelected.ScreenTip.Text = "You can also press F5"
        Me.btnCalcSelected.Size = New System.Drawing.Size(231, 40)
        Me.btnCalcSelected.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnCalcSelected.SmallImages.Images"), System.Drawing.Image))})
        Me.btnCalcSelected.TabIndex = 2
        Me.btnCalcSelected.Text = "Selected design section"
        Me.btnCalcSelected.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCalcSelected.WordWrap = True
        '
        'btnCalcAll
        '
        Me.btnCalcAll.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnCalcAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCalcAll.Id = "abe39e95-6e15-43e1-9b3e-7a3f25e62d6f"
        Me.btnCalcAll.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCalcAll.Location = New System.Drawing.Point(0, 41)
        Me.btnCalcAll.Name = "btnCalcAll"
        Me.btnCalcAll.ScreenTip.Caption = "Calculate All Design Sections"
        Me.btnCalcAll.ScreenTip.Text = "You can also press F6"
        Me.btnCalcAll.Size = New System.Drawing.Size(231, 41)
        Me.btnCalcAll.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnCalcAll.SmallImages.Images"), System.Drawing.Image))})
        Me.btnCalcAll.TabIndex = 3
        Me.btnCalcAll.Text = "All design sections"
        Me.btnCalcAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCalcAll.WordWrap = True
        '
        'CHK_Calculate
        '
        Me.CHK_Calculate.AutoSize = True
        Me.CHK_Calculate.Checked = True
        Me.CHK_Calculate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_Calculate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_Calculate.Location = New System.Drawing.Point(92, 17)
        Me.CHK_Calculate.Name = "CHK_Calculate"
        Me.CHK_Calculate.Size = New System.Drawing.Size(458, 20)
        Me.CHK_Calculate.TabIndex = 0
        Me.CHK_Calculate.Text = "Analyze all scenarios (design sections when exiting the wizard)"
        Me.CHK_Calculate.UseVisualStyleBackColor = True
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.Label38)
        Me.GroupBox14.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox14.Location = New System.Drawing.Point(3, 368)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(857, 145)
        Me.GroupBox14.TabIndex = 2
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "More on DaldaDex"
        '
        'Label38
        '
        Me.Label38.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(3, 18)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(851, 102)
        Me.Label38.TabIndex = 0
        Me.Label38.Text = resources.GetString("Label38.Text")
        '
        'CNTM_LuV
        '
        Me.CNTM_LuV.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VerySoftSoilLu20FtToolStripMenuItem, Me.SoftSoilLu15FtToolStripMenuItem, Me.MediumSoilLuToolStripMenuItem, Me.VeryStiffSoilLu5FtToolStripMenuItem, Me.NYCUtiltiesLu10FtToolStripMenuItem})
        Me.CNTM_LuV.Name = "CNTM_LuV"
        Me.CNTM_LuV.Size = New System.Drawing.Size(200, 114)
        '
        'VerySoftSoilLu20FtToolStripMenuItem
        '
        Me.VerySoftSoilLu20FtToolStripMenuItem.Name = "VerySoftSoilLu20FtToolStripMenuItem"
        Me.VerySoftSoilLu20FtToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.VerySoftSoilLu20FtToolStripMenuItem.Tag = "12"
        Me.VerySoftSoilLu20FtToolStripMenuItem.Text = "Very soft soil   Lu= 12 ft"
        '
        'SoftSoilLu15FtToolStripMenuItem
        '
        Me.SoftSoilLu15FtToolStripMenuItem.Name = "SoftSoilLu15FtToolStripMenuItem"
        Me.SoftSoilLu15FtToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.SoftSoilLu15FtToolStripMenuItem.Tag = "10"
        Me.SoftSoilLu15FtToolStripMenuItem.Text = "Soft soil           Lu= 10 ft"
        '
        'MediumSoilLuToolStripMenuItem
        '
        Me.MediumSoilLuToolStripMenuItem.Name = "MediumSoilLuToolStripMenuItem"
        Me.MediumSoilLuToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.MediumSoilLuToolStripMenuItem.Tag = "7.5"
        Me.MediumSoilLuToolStripMenuItem.Text = "Medium soil   Lu= 7.5 ft"
        '
        'VeryStiffSoilLu5FtToolStripMenuItem
        '
        Me.VeryStiffSoilLu5FtToolStripMenuItem.Name = "VeryStiffSoilLu5FtToolStripMenuItem"
        Me.VeryStiffSoilLu5FtToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.VeryStiffSoilLu5FtToolStripMenuItem.Tag = "5"
        Me.VeryStiffSoilLu5FtToolStripMenuItem.Text = "Firm soil          Lu= 5 ft"
        '
        'NYCUtiltiesLu10FtToolStripMenuItem
        '
        Me.NYCUtiltiesLu10FtToolStripMenuItem.Name = "NYCUtiltiesLu10FtToolStripMenuItem"
        Me.NYCUtiltiesLu10FtToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.NYCUtiltiesLu10FtToolStripMenuItem.Tag = "10"
        Me.NYCUtiltiesLu10FtToolStripMenuItem.Text = "NYC Utilties     Lu= 10 ft"
        '
        'GRB_PileAI
        '
        Me.GRB_PileAI.Controls.Add(Me.BTN_MAP)
        Me.GRB_PileAI.Controls.Add(Me.TXT_City)
        Me.GRB_PileAI.Controls.Add(Me.Label2CT)
        Me.GRB_PileAI.Controls.Add(Me.TXT_State)
        Me.GRB_PileAI.Controls.Add(Me.Label2ss)
        Me.GRB_PileAI.Controls.Add(Me.TXT_Address)
        Me.GRB_PileAI.Controls.Add(Me.Label81)
        Me.GRB_PileAI.Controls.Add(Me.TXT_Country)
        Me.GRB_PileAI.Controls.Add(Me.Label1C)
        Me.GRB_PileAI.Controls.Add(Me.Label80)
        Me.GRB_PileAI.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_PileAI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRB_PileAI.Location = New System.Drawing.Point(0, 213)
        Me.GRB_PileAI.Name = "GRB_PileAI"
        Me.GRB_PileAI.Size = New System.Drawing.Size(863, 201)
        Me.GRB_PileAI.TabIndex = 24
        Me.GRB_PileAI.TabStop = False
        Me.GRB_PileAI.Text = "Project Location for PileCapacity.AI"
        '
        'Label80
        '
        Me.Label80.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label80.Location = New System.Drawing.Point(3, 18)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(857, 58)
        Me.Label80.TabIndex = 0
        Me.Label80.Text = resources.GetString("Label80.Text")
        '
        'BTN_MAP
        '
        Me.BTN_MAP.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_MAP.Id = "9baaae25-716a-485f-9903-242e1311094f"
        Me.BTN_MAP.Location = New System.Drawing.Point(145, 166)
        Me.BTN_MAP.Name = "BTN_MAP"
        Me.BTN_MAP.Size = New System.Drawing.Size(554, 32)
        Me.BTN_MAP.TabIndex = 35
        Me.BTN_MAP.Text = "Select longitude-latitude on map"
        '
        'TXT_City
        '
        Me.TXT_City.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_City.Id = "83a16208-ff47-4dae-a62b-db6f169a9a26"
        Me.TXT_City.Location = New System.Drawing.Point(145, 102)
        Me.TXT_City.Name = "TXT_City"
        Me.TXT_City.Size = New System.Drawing.Size(298, 24)
        Me.TXT_City.TabIndex = 34
        Me.TXT_City.Text = "not defined"
        Me.TXT_City.TextEditorWidth = 292
        '
        'Label2CT
        '
        Me.Label2CT.Location = New System.Drawing.Point(75, 106)
        Me.Label2CT.Name = "Label2CT"
        Me.Label2CT.Size = New System.Drawing.Size(69, 16)
        Me.Label2CT.TabIndex = 33
        Me.Label2CT.Text = "City"
        Me.Label2CT.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_State
        '
        Me.TXT_State.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_State.Id = "f28b29c6-6592-4c19-be4a-b4fb1443a9ef"
        Me.TXT_State.Location = New System.Drawing.Point(145, 134)
        Me.TXT_State.Name = "TXT_State"
        Me.TXT_State.Size = New System.Drawing.Size(100, 24)
        Me.TXT_State.TabIndex = 32
        Me.TXT_State.Text = "not defined"
        Me.TXT_State.TextEditorWidth = 94
        '
        'Label2ss
        '
        Me.Label2ss.Location = New System.Drawing.Point(75, 138)
        Me.Label2ss.Name = "Label2ss"
        Me.Label2ss.Size = New System.Drawing.Size(69, 16)
        Me.Label2ss.TabIndex = 31
        Me.Label2ss.Text = "State"
        Me.Label2ss.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Address
        '
        Me.TXT_Address.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Address.Id = "7177dae9-27a2-4d25-998a-907e64275b65"
        Me.TXT_Address.Location = New System.Drawing.Point(145, 76)
        Me.TXT_Address.Name = "TXT_Address"
        Me.TXT_Address.Size = New System.Drawing.Size(298, 24)
        Me.TXT_Address.TabIndex = 30
        Me.TXT_Address.Text = "not defined"
        Me.TXT_Address.TextEditorWidth = 292
        '
        'Label81
        '
        Me.Label81.Location = New System.Drawing.Point(72, 81)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(69, 16)
        Me.Label81.TabIndex = 29
        Me.Label81.Text = "Address"
        Me.Label81.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Country
        '
        Me.TXT_Country.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Country.Id = "0213cc57-2281-4cf4-90d2-f2c5767eca49"
        Me.TXT_Country.Location = New System.Drawing.Point(308, 134)
        Me.TXT_Country.Name = "TXT_Country"
        Me.TXT_Country.Size = New System.Drawing.Size(135, 24)
        Me.TXT_Country.TabIndex = 28
        Me.TXT_Country.Text = "not defined"
        Me.TXT_Country.TextEditorWidth = 129
        '
        'Label1C
        '
        Me.Label1C.Location = New System.Drawing.Point(255, 138)
        Me.Label1C.Name = "Label1C"
        Me.Label1C.Size = New System.Drawing.Size(52, 16)
        Me.Label1C.TabIndex = 27
        Me.Label1C.Text = "Country"
        Me.Label1C.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'FRM_HelicalWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(871, 571)
        Me.Controls.Add(Me.TAB_WIZ)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_HelicalWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "HelixPile Wizard"
        Me.Panel1.ResumeLayout(False)
        Me.TAB_WIZ.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PAN_AUTO_DEPTH.ResumeLayout(False)
        Me.PAN_AUTO_DEPTH.PerformLayout()
        CType(Me.TXT_MaxDepth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TXT_DepthStep, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_LFIX.ResumeLayout(False)
        Me.PAN_LFIX.PerformLayout()
        Me.TabPage11.ResumeLayout(False)
        Me.grpProjectInfo.ResumeLayout(False)
        Me.grpProjectInfo.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TBC_PileTypes.ResumeLayout(False)
        Me.TAB_PT_HELICAL.ResumeLayout(False)
        Me.PAN_GROUT.ResumeLayout(False)
        Me.PAN_GROUT.PerformLayout()
        Me.PAN_EXT2.ResumeLayout(False)
        Me.PAN_EXT2.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_EXT1.ResumeLayout(False)
        Me.PAN_EXT1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_LBOT.ResumeLayout(False)
        Me.PAN_LBOT.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TAB_PT_NONHELICAL.ResumeLayout(False)
        Me.TAB_PT_NONHELICAL.PerformLayout()
        CType(Me.PictureBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox17.ResumeLayout(False)
        Me.PAN_BELLED.ResumeLayout(False)
        Me.PAN_BELLED.PerformLayout()
        Me.PAN_TAPERED.ResumeLayout(False)
        Me.PAN_TAPERED.PerformLayout()
        Me.PAN_CONC_TAP.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.PAN_TIMBER_PILE.ResumeLayout(False)
        Me.PAN_TIMBER_PILE.PerformLayout()
        Me.Panel_Rebars_Top.ResumeLayout(False)
        Me.Panel_Clearance.ResumeLayout(False)
        Me.Panel_Clearance.PerformLayout()
        Me.Panel_Long_Reinf_Properties.ResumeLayout(False)
        Me.Panel_Long_Reinf_Properties.PerformLayout()
        Me.PAN_STEEL_BM.ResumeLayout(False)
        Me.PAN_Casing.ResumeLayout(False)
        Me.PAN_Casing.PerformLayout()
        Me.PAN_Lcasing.ResumeLayout(False)
        Me.PAN_Lcasing.PerformLayout()
        Me.PAN_Conc.ResumeLayout(False)
        Me.PAN_Conc.PerformLayout()
        Me.PAN_Lbond.ResumeLayout(False)
        Me.PAN_Lbond.PerformLayout()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.PBX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.PAN_MAX_SHAFT_R.ResumeLayout(False)
        Me.PAN_MAX_SHAFT_R.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox15.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel18.ResumeLayout(False)
        Me.Panel18.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.PAN_TXcone.ResumeLayout(False)
        Me.PAN_TXcone.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.GRB_DESIGN_LIFE.ResumeLayout(False)
        Me.PAN_COR.ResumeLayout(False)
        Me.GRB_Galvanize.ResumeLayout(False)
        Me.GRB_Galvanize.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GRB_DesignTime.ResumeLayout(False)
        Me.GRB_DesignTime.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.GRB_Unbraced.ResumeLayout(False)
        Me.GRB_Unbraced.PerformLayout()
        Me.PAN_Unbraced.ResumeLayout(False)
        Me.PAN_Unbraced.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.PanelSTR_FS.ResumeLayout(False)
        Me.PanelSTR_FS.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.PAN_GEO_FS.ResumeLayout(False)
        Me.PAN_GEO_FS.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox11.ResumeLayout(False)
        Me.Panel_LimQtensSVE.ResumeLayout(False)
        Me.Panel_LimQtensSVE.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.GRB_Criteria.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.PAN_Torque.ResumeLayout(False)
        Me.PAN_Torque.PerformLayout()
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage10.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.GroupBox14.ResumeLayout(False)
        Me.CNTM_LuV.ResumeLayout(False)
        Me.GRB_PileAI.ResumeLayout(False)
        Me.GRB_PileAI.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
