<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_WaveOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CBX_DesignMethod = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_Hdesign = New System.Windows.Forms.ComboBox()
        Me.PAN_HDESIGN = New System.Windows.Forms.Panel()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_Hdesign = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_BETA = New System.Windows.Forms.TextBox()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_Hs = New System.Windows.Forms.TextBox()
        Me.LAB_L3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_H = New System.Windows.Forms.TextBox()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TXT_H1_3 = New System.Windows.Forms.TextBox()
        Me.LAB_L5 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TXT_H1_10 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TXT_Duration = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TXT_Tp = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TXT_T1_3 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TXT_Tavg = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TXT_Tloc = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.CBX_WaveLengthMethod = New System.Windows.Forms.ComboBox()
        Me.PAN_L = New System.Windows.Forms.Panel()
        Me.LAB_L6 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TXT_L = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.CBX_SIDE = New System.Windows.Forms.ComboBox()
        Me.PAN_WAVE = New System.Windows.Forms.Panel()
        Me.CBX_WaveType = New System.Windows.Forms.ComboBox()
        Me.PAN_WAVE_BOTH = New System.Windows.Forms.Panel()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.CBX_WAVERIGHT = New System.Windows.Forms.ComboBox()
        Me.CBX_WAVELEFT = New System.Windows.Forms.ComboBox()
        Me.GRB_GODA = New System.Windows.Forms.GroupBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.CBX_RubbleMound = New System.Windows.Forms.ComboBox()
        Me.TXT_GODA_l3 = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.TXT_GODA_L2 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TXT_GODA_l1 = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CBX_ApplyToWalls = New System.Windows.Forms.ComboBox()
        Me.CBX_ApplyStage = New System.Windows.Forms.ComboBox()
        Me.PAN_ApplyToStages = New System.Windows.Forms.Panel()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.CBX_Stage2 = New System.Windows.Forms.ComboBox()
        Me.CBX_Stage1 = New System.Windows.Forms.ComboBox()
        Me.RB_Apply_FromStageToStage = New System.Windows.Forms.RadioButton()
        Me.RB_Apply_ToStage = New System.Windows.Forms.RadioButton()
        Me.RB_ApplyToAll = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PAN_LOW_METHOD = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.CBX_METHOD_SEAWARD = New System.Windows.Forms.ComboBox()
        Me.PAN_OPTS = New System.Windows.Forms.Panel()
        Me.PAN_ASCE = New System.Windows.Forms.Panel()
        Me.CHK_IsBreakingWave = New System.Windows.Forms.CheckBox()
        Me.PAN_CP = New System.Windows.Forms.Panel()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.TXT_Cp = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.CBX_ASCE_7_RISKCATEGORY = New System.Windows.Forms.ComboBox()
        Me.PAN_FORESHORE = New System.Windows.Forms.Panel()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.CBX_ForeShore = New System.Windows.Forms.ComboBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.CBX_Overtopping = New System.Windows.Forms.ComboBox()
        Me.BTN_Cr_EST = New Elegant.Ui.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_Cr = New System.Windows.Forms.TextBox()
        Me.LAB_L7 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.TXT_Hmo = New System.Windows.Forms.TextBox()
        Me.CHK_LowWaveBase_LandwardValue = New System.Windows.Forms.CheckBox()
        Me.CHK_LowWaveUplift = New System.Windows.Forms.CheckBox()
        Me.PAN_LOW_WAVE_FACTOR = New System.Windows.Forms.Panel()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.TXT_LowWaveFactor = New System.Windows.Forms.TextBox()
        Me.CHK_UseLowWaveFactor = New System.Windows.Forms.CheckBox()
        Me.BTN_SELECT_CEM = New Elegant.Ui.Button()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.CBX_BrokenTop = New System.Windows.Forms.ComboBox()
        Me.PAN_HSI = New System.Windows.Forms.Panel()
        Me.LAB_L11 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TXT_Hsi = New System.Windows.Forms.TextBox()
        Me.CNTM_Cr = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Cr09Overtopping1RcHs3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CHK_FootingUplift = New System.Windows.Forms.CheckBox()
        Me.PAN_HDESIGN.SuspendLayout()
        Me.PAN_L.SuspendLayout()
        Me.PAN_WAVE.SuspendLayout()
        Me.PAN_WAVE_BOTH.SuspendLayout()
        Me.GRB_GODA.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PAN_ApplyToStages.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PAN_LOW_METHOD.SuspendLayout()
        Me.PAN_OPTS.SuspendLayout()
        Me.PAN_ASCE.SuspendLayout()
        Me.PAN_CP.SuspendLayout()
        Me.PAN_FORESHORE.SuspendLayout()
        Me.PAN_LOW_WAVE_FACTOR.SuspendLayout()
        Me.PAN_HSI.SuspendLayout()
        Me.CNTM_Cr.SuspendLayout()
        Me.SuspendLayout()
        '
        'CBX_DesignMethod
        '
        Me.CBX_DesignMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_DesignMethod.FormattingEnabled = True
        Me.CBX_DesignMethod.Items.AddRange(New Object() {"Wave pressures ignored", "Sainflou 1928", "Leidraad Kustwerken 2003", "Coastal Engineering Manual 2002", "Sainflou alternative version", "Miche", "Goda", "Modified Goda (Takahasi 1996)", "Allsop 2000 (Impact waves)", "PROVERBS 2000 (automatic selection by software)", "Cuomo 2010 (Impact waves)", "ASCE 7-16 Broken waves", "ASCE 7-22"})
        Me.CBX_DesignMethod.Location = New System.Drawing.Point(116, 3)
        Me.CBX_DesignMethod.Name = "CBX_DesignMethod"
        Me.CBX_DesignMethod.Size = New System.Drawing.Size(280, 21)
        Me.CBX_DesignMethod.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(10, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 22)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Design method"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 22)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Design wave Hinc"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Hdesign
        '
        Me.CBX_Hdesign.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Hdesign.FormattingEnabled = True
        Me.CBX_Hdesign.Items.AddRange(New Object() {"User defined Hinc", "Leidraad (2.2 Hs)", "Goda (1.8 H1_3)", "Use Hs", "ASCE 7-22 (1.5 Hs)"})
        Me.CBX_Hdesign.Location = New System.Drawing.Point(118, 4)
        Me.CBX_Hdesign.Name = "CBX_Hdesign"
        Me.CBX_Hdesign.Size = New System.Drawing.Size(280, 21)
        Me.CBX_Hdesign.TabIndex = 2
        '
        'PAN_HDESIGN
        '
        Me.PAN_HDESIGN.Controls.Add(Me.LAB_L1)
        Me.PAN_HDESIGN.Controls.Add(Me.Label3)
        Me.PAN_HDESIGN.Controls.Add(Me.TXT_Hdesign)
        Me.PAN_HDESIGN.Location = New System.Drawing.Point(448, 2)
        Me.PAN_HDESIGN.Name = "PAN_HDESIGN"
        Me.PAN_HDESIGN.Size = New System.Drawing.Size(304, 23)
        Me.PAN_HDESIGN.TabIndex = 4
        '
        'LAB_L1
        '
        Me.LAB_L1.AutoSize = True
        Me.LAB_L1.Location = New System.Drawing.Point(211, 5)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(39, 13)
        Me.LAB_L1.TabIndex = 54
        Me.LAB_L1.Text = "Label1"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(32, 1)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 20)
        Me.Label3.TabIndex = 53
        Me.Label3.Text = "Hinc"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Hdesign
        '
        Me.TXT_Hdesign.Location = New System.Drawing.Point(111, 1)
        Me.TXT_Hdesign.Name = "TXT_Hdesign"
        Me.TXT_Hdesign.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Hdesign.TabIndex = 52
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(397, 126)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(25, 13)
        Me.Label4.TabIndex = 57
        Me.Label4.Text = "deg"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(10, 122)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(282, 20)
        Me.Label5.TabIndex = 56
        Me.Label5.Text = "Wave inclination to wall normal"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_BETA
        '
        Me.TXT_BETA.Location = New System.Drawing.Point(297, 122)
        Me.TXT_BETA.Name = "TXT_BETA"
        Me.TXT_BETA.Size = New System.Drawing.Size(96, 20)
        Me.TXT_BETA.TabIndex = 55
        '
        'LAB_L2
        '
        Me.LAB_L2.AutoSize = True
        Me.LAB_L2.Location = New System.Drawing.Point(397, 176)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(25, 13)
        Me.LAB_L2.TabIndex = 60
        Me.LAB_L2.Text = "deg"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(10, 172)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(282, 20)
        Me.Label7.TabIndex = 59
        Me.Label7.Text = "Significant wave height Hs"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Hs
        '
        Me.TXT_Hs.Location = New System.Drawing.Point(297, 172)
        Me.TXT_Hs.Name = "TXT_Hs"
        Me.TXT_Hs.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Hs.TabIndex = 58
        '
        'LAB_L3
        '
        Me.LAB_L3.AutoSize = True
        Me.LAB_L3.Location = New System.Drawing.Point(396, 230)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(25, 13)
        Me.LAB_L3.TabIndex = 63
        Me.LAB_L3.Text = "deg"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(9, 226)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(282, 20)
        Me.Label8.TabIndex = 62
        Me.Label8.Text = "Local wave height H"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_H
        '
        Me.TXT_H.Location = New System.Drawing.Point(296, 226)
        Me.TXT_H.Name = "TXT_H"
        Me.TXT_H.Size = New System.Drawing.Size(96, 20)
        Me.TXT_H.TabIndex = 61
        '
        'LAB_L4
        '
        Me.LAB_L4.AutoSize = True
        Me.LAB_L4.Location = New System.Drawing.Point(396, 256)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(25, 13)
        Me.LAB_L4.TabIndex = 66
        Me.LAB_L4.Text = "deg"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(9, 252)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(282, 20)
        Me.Label9.TabIndex = 65
        Me.Label9.Text = "Average of the heighest 1/3 of waves H1_3"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_H1_3
        '
        Me.TXT_H1_3.Location = New System.Drawing.Point(296, 252)
        Me.TXT_H1_3.Name = "TXT_H1_3"
        Me.TXT_H1_3.Size = New System.Drawing.Size(96, 20)
        Me.TXT_H1_3.TabIndex = 64
        '
        'LAB_L5
        '
        Me.LAB_L5.AutoSize = True
        Me.LAB_L5.Location = New System.Drawing.Point(396, 282)
        Me.LAB_L5.Name = "LAB_L5"
        Me.LAB_L5.Size = New System.Drawing.Size(25, 13)
        Me.LAB_L5.TabIndex = 69
        Me.LAB_L5.Text = "deg"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(9, 278)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(282, 20)
        Me.Label10.TabIndex = 68
        Me.Label10.Text = "Average of the heighest 1/10 of waves H1_10"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_H1_10
        '
        Me.TXT_H1_10.Location = New System.Drawing.Point(296, 278)
        Me.TXT_H1_10.Name = "TXT_H1_10"
        Me.TXT_H1_10.Size = New System.Drawing.Size(96, 20)
        Me.TXT_H1_10.TabIndex = 67
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(397, 444)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(35, 13)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Hours"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(183, 437)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(108, 20)
        Me.Label12.TabIndex = 74
        Me.Label12.Text = "Storm duration"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Duration
        '
        Me.TXT_Duration.Location = New System.Drawing.Point(297, 437)
        Me.TXT_Duration.Name = "TXT_Duration"
        Me.TXT_Duration.Size = New System.Drawing.Size(95, 20)
        Me.TXT_Duration.TabIndex = 73
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(397, 339)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(24, 13)
        Me.Label13.TabIndex = 78
        Me.Label13.Text = "sec"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(10, 335)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(282, 20)
        Me.Label14.TabIndex = 77
        Me.Label14.Text = "Peak period Tp"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Tp
        '
        Me.TXT_Tp.Location = New System.Drawing.Point(297, 335)
        Me.TXT_Tp.Name = "TXT_Tp"
        Me.TXT_Tp.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Tp.TabIndex = 76
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(397, 365)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(24, 13)
        Me.Label15.TabIndex = 81
        Me.Label15.Text = "sec"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(10, 361)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(282, 20)
        Me.Label16.TabIndex = 80
        Me.Label16.Text = "Wave period associated with H1_3, T1_3"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_T1_3
        '
        Me.TXT_T1_3.Location = New System.Drawing.Point(297, 361)
        Me.TXT_T1_3.Name = "TXT_T1_3"
        Me.TXT_T1_3.Size = New System.Drawing.Size(96, 20)
        Me.TXT_T1_3.TabIndex = 79
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(397, 391)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(24, 13)
        Me.Label17.TabIndex = 84
        Me.Label17.Text = "sec"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(10, 387)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(282, 20)
        Me.Label18.TabIndex = 83
        Me.Label18.Text = "Average wave period Tavg"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Tavg
        '
        Me.TXT_Tavg.Location = New System.Drawing.Point(297, 387)
        Me.TXT_Tavg.Name = "TXT_Tavg"
        Me.TXT_Tavg.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Tavg.TabIndex = 82
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(397, 417)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(24, 13)
        Me.Label19.TabIndex = 87
        Me.Label19.Text = "sec"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(10, 413)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(282, 20)
        Me.Label20.TabIndex = 86
        Me.Label20.Text = "Local wave period Tloc"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Tloc
        '
        Me.TXT_Tloc.Location = New System.Drawing.Point(297, 413)
        Me.TXT_Tloc.Name = "TXT_Tloc"
        Me.TXT_Tloc.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Tloc.TabIndex = 85
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(432, 377)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(120, 22)
        Me.Label21.TabIndex = 89
        Me.Label21.Text = "Wave length method"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_WaveLengthMethod
        '
        Me.CBX_WaveLengthMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_WaveLengthMethod.FormattingEnabled = True
        Me.CBX_WaveLengthMethod.Items.AddRange(New Object() {"User defined", "From Tpeak ", "From T1_3", "From Tavg", "From Tloc"})
        Me.CBX_WaveLengthMethod.Location = New System.Drawing.Point(558, 378)
        Me.CBX_WaveLengthMethod.Name = "CBX_WaveLengthMethod"
        Me.CBX_WaveLengthMethod.Size = New System.Drawing.Size(169, 21)
        Me.CBX_WaveLengthMethod.TabIndex = 88
        '
        'PAN_L
        '
        Me.PAN_L.Controls.Add(Me.LAB_L6)
        Me.PAN_L.Controls.Add(Me.Label23)
        Me.PAN_L.Controls.Add(Me.TXT_L)
        Me.PAN_L.Location = New System.Drawing.Point(447, 405)
        Me.PAN_L.Name = "PAN_L"
        Me.PAN_L.Size = New System.Drawing.Size(304, 23)
        Me.PAN_L.TabIndex = 90
        '
        'LAB_L6
        '
        Me.LAB_L6.AutoSize = True
        Me.LAB_L6.Location = New System.Drawing.Point(211, 5)
        Me.LAB_L6.Name = "LAB_L6"
        Me.LAB_L6.Size = New System.Drawing.Size(39, 13)
        Me.LAB_L6.TabIndex = 54
        Me.LAB_L6.Text = "Label1"
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(6, 1)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(100, 20)
        Me.Label23.TabIndex = 53
        Me.Label23.Text = "Wave length"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_L
        '
        Me.TXT_L.Location = New System.Drawing.Point(111, 1)
        Me.TXT_L.Name = "TXT_L"
        Me.TXT_L.Size = New System.Drawing.Size(96, 20)
        Me.TXT_L.TabIndex = 52
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(12, 28)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(102, 22)
        Me.Label22.TabIndex = 92
        Me.Label22.Text = "Wall side to apply"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_SIDE
        '
        Me.CBX_SIDE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SIDE.FormattingEnabled = True
        Me.CBX_SIDE.Items.AddRange(New Object() {"Automatic", "Wave on left side", "Wave on right side", "Waves on both sides"})
        Me.CBX_SIDE.Location = New System.Drawing.Point(118, 29)
        Me.CBX_SIDE.Name = "CBX_SIDE"
        Me.CBX_SIDE.Size = New System.Drawing.Size(280, 21)
        Me.CBX_SIDE.TabIndex = 91
        '
        'PAN_WAVE
        '
        Me.PAN_WAVE.Controls.Add(Me.CBX_WaveType)
        Me.PAN_WAVE.Location = New System.Drawing.Point(18, 51)
        Me.PAN_WAVE.Name = "PAN_WAVE"
        Me.PAN_WAVE.Size = New System.Drawing.Size(379, 28)
        Me.PAN_WAVE.TabIndex = 93
        '
        'CBX_WaveType
        '
        Me.CBX_WaveType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_WaveType.FormattingEnabled = True
        Me.CBX_WaveType.Items.AddRange(New Object() {"Wave is lower from water table (reduce pressures)", "Wave is higher from water table (increase pressures)"})
        Me.CBX_WaveType.Location = New System.Drawing.Point(142, 4)
        Me.CBX_WaveType.Name = "CBX_WaveType"
        Me.CBX_WaveType.Size = New System.Drawing.Size(234, 21)
        Me.CBX_WaveType.TabIndex = 89
        '
        'PAN_WAVE_BOTH
        '
        Me.PAN_WAVE_BOTH.Controls.Add(Me.Label25)
        Me.PAN_WAVE_BOTH.Controls.Add(Me.Label24)
        Me.PAN_WAVE_BOTH.Controls.Add(Me.CBX_WAVERIGHT)
        Me.PAN_WAVE_BOTH.Controls.Add(Me.CBX_WAVELEFT)
        Me.PAN_WAVE_BOTH.Location = New System.Drawing.Point(404, 28)
        Me.PAN_WAVE_BOTH.Name = "PAN_WAVE_BOTH"
        Me.PAN_WAVE_BOTH.Size = New System.Drawing.Size(357, 52)
        Me.PAN_WAVE_BOTH.TabIndex = 94
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(6, 25)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(102, 22)
        Me.Label25.TabIndex = 94
        Me.Label25.Text = "Right side"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label25.Visible = False
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(6, 2)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(102, 22)
        Me.Label24.TabIndex = 93
        Me.Label24.Text = "Left side"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_WAVERIGHT
        '
        Me.CBX_WAVERIGHT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_WAVERIGHT.FormattingEnabled = True
        Me.CBX_WAVERIGHT.Items.AddRange(New Object() {"Wave is lower from water table (reduce pressures)", "Wave is higher from water table (increase pressures)"})
        Me.CBX_WAVERIGHT.Location = New System.Drawing.Point(114, 27)
        Me.CBX_WAVERIGHT.Name = "CBX_WAVERIGHT"
        Me.CBX_WAVERIGHT.Size = New System.Drawing.Size(234, 21)
        Me.CBX_WAVERIGHT.TabIndex = 90
        '
        'CBX_WAVELEFT
        '
        Me.CBX_WAVELEFT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_WAVELEFT.FormattingEnabled = True
        Me.CBX_WAVELEFT.Items.AddRange(New Object() {"Wave is lower from water table (reduce pressures)", "Wave is higher from water table (increase pressures)"})
        Me.CBX_WAVELEFT.Location = New System.Drawing.Point(114, 3)
        Me.CBX_WAVELEFT.Name = "CBX_WAVELEFT"
        Me.CBX_WAVELEFT.Size = New System.Drawing.Size(234, 21)
        Me.CBX_WAVELEFT.TabIndex = 89
        '
        'GRB_GODA
        '
        Me.GRB_GODA.Controls.Add(Me.Label36)
        Me.GRB_GODA.Controls.Add(Me.CBX_RubbleMound)
        Me.GRB_GODA.Controls.Add(Me.TXT_GODA_l3)
        Me.GRB_GODA.Controls.Add(Me.Label30)
        Me.GRB_GODA.Controls.Add(Me.Label31)
        Me.GRB_GODA.Controls.Add(Me.TXT_GODA_L2)
        Me.GRB_GODA.Controls.Add(Me.Label28)
        Me.GRB_GODA.Controls.Add(Me.Label29)
        Me.GRB_GODA.Controls.Add(Me.TXT_GODA_l1)
        Me.GRB_GODA.Controls.Add(Me.Label26)
        Me.GRB_GODA.Controls.Add(Me.Label27)
        Me.GRB_GODA.Location = New System.Drawing.Point(456, 121)
        Me.GRB_GODA.Name = "GRB_GODA"
        Me.GRB_GODA.Size = New System.Drawing.Size(305, 110)
        Me.GRB_GODA.TabIndex = 95
        Me.GRB_GODA.TabStop = False
        Me.GRB_GODA.Text = "Goda Method Parameters"
        Me.GRB_GODA.Visible = False
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(9, 68)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(287, 20)
        Me.Label36.TabIndex = 72
        Me.Label36.Text = "Options for structures protected by Rubble-Mounds"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CBX_RubbleMound
        '
        Me.CBX_RubbleMound.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RubbleMound.FormattingEnabled = True
        Me.CBX_RubbleMound.Items.AddRange(New Object() {"Ignored", "Takahashi 1990, vertical walls, (CEM-11 Table VI-5-58)"})
        Me.CBX_RubbleMound.Location = New System.Drawing.Point(9, 89)
        Me.CBX_RubbleMound.Name = "CBX_RubbleMound"
        Me.CBX_RubbleMound.Size = New System.Drawing.Size(287, 21)
        Me.CBX_RubbleMound.TabIndex = 64
        '
        'TXT_GODA_l3
        '
        Me.TXT_GODA_l3.Location = New System.Drawing.Point(75, 45)
        Me.TXT_GODA_l3.Name = "TXT_GODA_l3"
        Me.TXT_GODA_l3.Size = New System.Drawing.Size(61, 20)
        Me.TXT_GODA_l3.TabIndex = 60
        '
        'Label30
        '
        Me.Label30.Font = New System.Drawing.Font("GreekC", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(3, 45)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(58, 20)
        Me.Label30.TabIndex = 61
        Me.Label30.Text = "l"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(31, 48)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(41, 20)
        Me.Label31.TabIndex = 62
        Me.Label31.Text = "3"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_GODA_L2
        '
        Me.TXT_GODA_L2.Location = New System.Drawing.Point(197, 19)
        Me.TXT_GODA_L2.Name = "TXT_GODA_L2"
        Me.TXT_GODA_L2.Size = New System.Drawing.Size(74, 20)
        Me.TXT_GODA_L2.TabIndex = 57
        '
        'Label28
        '
        Me.Label28.Font = New System.Drawing.Font("GreekC", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(153, 19)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(30, 20)
        Me.Label28.TabIndex = 58
        Me.Label28.Text = "l"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(153, 22)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(41, 20)
        Me.Label29.TabIndex = 59
        Me.Label29.Text = "2"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_GODA_l1
        '
        Me.TXT_GODA_l1.Location = New System.Drawing.Point(75, 19)
        Me.TXT_GODA_l1.Name = "TXT_GODA_l1"
        Me.TXT_GODA_l1.Size = New System.Drawing.Size(61, 20)
        Me.TXT_GODA_l1.TabIndex = 54
        '
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("GreekC", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(3, 19)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(58, 20)
        Me.Label26.TabIndex = 55
        Me.Label26.Text = "l"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(31, 22)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(41, 20)
        Me.Label27.TabIndex = 56
        Me.Label27.Text = "1"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 679)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(793, 29)
        Me.Panel1.TabIndex = 96
        Me.Panel1.Text = "Panel1"
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "dd28cb56-b422-42d3-9636-7c1558dbef6f"
        Me.BTNCancel.Location = New System.Drawing.Point(666, 2)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 44
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "7ab1c792-c612-42f4-94dc-d2423268f4e5"
        Me.BTNOk.Location = New System.Drawing.Point(580, 2)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 23)
        Me.BTNOk.TabIndex = 43
        Me.BTNOk.Text = "OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CBX_ApplyToWalls)
        Me.GroupBox1.Controls.Add(Me.CBX_ApplyStage)
        Me.GroupBox1.Controls.Add(Me.PAN_ApplyToStages)
        Me.GroupBox1.Controls.Add(Me.RB_Apply_FromStageToStage)
        Me.GroupBox1.Controls.Add(Me.RB_Apply_ToStage)
        Me.GroupBox1.Controls.Add(Me.RB_ApplyToAll)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 557)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(793, 122)
        Me.GroupBox1.TabIndex = 97
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Apply settings to stages"
        '
        'CBX_ApplyToWalls
        '
        Me.CBX_ApplyToWalls.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ApplyToWalls.Enabled = False
        Me.CBX_ApplyToWalls.FormattingEnabled = True
        Me.CBX_ApplyToWalls.Location = New System.Drawing.Point(471, 19)
        Me.CBX_ApplyToWalls.Name = "CBX_ApplyToWalls"
        Me.CBX_ApplyToWalls.Size = New System.Drawing.Size(282, 21)
        Me.CBX_ApplyToWalls.TabIndex = 5
        '
        'CBX_ApplyStage
        '
        Me.CBX_ApplyStage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ApplyStage.Enabled = False
        Me.CBX_ApplyStage.FormattingEnabled = True
        Me.CBX_ApplyStage.Location = New System.Drawing.Point(140, 39)
        Me.CBX_ApplyStage.Name = "CBX_ApplyStage"
        Me.CBX_ApplyStage.Size = New System.Drawing.Size(289, 21)
        Me.CBX_ApplyStage.TabIndex = 4
        '
        'PAN_ApplyToStages
        '
        Me.PAN_ApplyToStages.Controls.Add(Me.Label32)
        Me.PAN_ApplyToStages.Controls.Add(Me.Label33)
        Me.PAN_ApplyToStages.Controls.Add(Me.CBX_Stage2)
        Me.PAN_ApplyToStages.Controls.Add(Me.CBX_Stage1)
        Me.PAN_ApplyToStages.Enabled = False
        Me.PAN_ApplyToStages.Location = New System.Drawing.Point(121, 67)
        Me.PAN_ApplyToStages.Name = "PAN_ApplyToStages"
        Me.PAN_ApplyToStages.Size = New System.Drawing.Size(320, 55)
        Me.PAN_ApplyToStages.TabIndex = 3
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(3, 30)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(83, 19)
        Me.Label32.TabIndex = 8
        Me.Label32.Text = "To stage"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(3, 3)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(83, 19)
        Me.Label33.TabIndex = 7
        Me.Label33.Text = "From stage"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Stage2
        '
        Me.CBX_Stage2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage2.FormattingEnabled = True
        Me.CBX_Stage2.Location = New System.Drawing.Point(89, 30)
        Me.CBX_Stage2.Name = "CBX_Stage2"
        Me.CBX_Stage2.Size = New System.Drawing.Size(219, 21)
        Me.CBX_Stage2.TabIndex = 6
        '
        'CBX_Stage1
        '
        Me.CBX_Stage1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage1.FormattingEnabled = True
        Me.CBX_Stage1.Location = New System.Drawing.Point(89, 3)
        Me.CBX_Stage1.Name = "CBX_Stage1"
        Me.CBX_Stage1.Size = New System.Drawing.Size(220, 21)
        Me.CBX_Stage1.TabIndex = 5
        '
        'RB_Apply_FromStageToStage
        '
        Me.RB_Apply_FromStageToStage.Location = New System.Drawing.Point(6, 66)
        Me.RB_Apply_FromStageToStage.Name = "RB_Apply_FromStageToStage"
        Me.RB_Apply_FromStageToStage.Size = New System.Drawing.Size(185, 20)
        Me.RB_Apply_FromStageToStage.TabIndex = 2
        Me.RB_Apply_FromStageToStage.Text = "Apply to stages"
        Me.RB_Apply_FromStageToStage.UseVisualStyleBackColor = True
        '
        'RB_Apply_ToStage
        '
        Me.RB_Apply_ToStage.Location = New System.Drawing.Point(6, 37)
        Me.RB_Apply_ToStage.Name = "RB_Apply_ToStage"
        Me.RB_Apply_ToStage.Size = New System.Drawing.Size(185, 21)
        Me.RB_Apply_ToStage.TabIndex = 1
        Me.RB_Apply_ToStage.Text = "Apply to one stage"
        Me.RB_Apply_ToStage.UseVisualStyleBackColor = True
        '
        'RB_ApplyToAll
        '
        Me.RB_ApplyToAll.AutoSize = True
        Me.RB_ApplyToAll.Checked = True
        Me.RB_ApplyToAll.Location = New System.Drawing.Point(6, 19)
        Me.RB_ApplyToAll.Name = "RB_ApplyToAll"
        Me.RB_ApplyToAll.Size = New System.Drawing.Size(110, 17)
        Me.RB_ApplyToAll.TabIndex = 0
        Me.RB_ApplyToAll.TabStop = True
        Me.RB_ApplyToAll.Text = "Apply to all stages"
        Me.RB_ApplyToAll.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PAN_LOW_METHOD)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.CBX_DesignMethod)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(793, 32)
        Me.Panel2.TabIndex = 98
        '
        'PAN_LOW_METHOD
        '
        Me.PAN_LOW_METHOD.Controls.Add(Me.Label38)
        Me.PAN_LOW_METHOD.Controls.Add(Me.CBX_METHOD_SEAWARD)
        Me.PAN_LOW_METHOD.Dock = System.Windows.Forms.DockStyle.Right
        Me.PAN_LOW_METHOD.Location = New System.Drawing.Point(424, 0)
        Me.PAN_LOW_METHOD.Name = "PAN_LOW_METHOD"
        Me.PAN_LOW_METHOD.Size = New System.Drawing.Size(369, 32)
        Me.PAN_LOW_METHOD.TabIndex = 2
        Me.PAN_LOW_METHOD.Visible = False
        '
        'Label38
        '
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(8, 4)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(100, 20)
        Me.Label38.TabIndex = 54
        Me.Label38.Text = "Seaward"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_METHOD_SEAWARD
        '
        Me.CBX_METHOD_SEAWARD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_METHOD_SEAWARD.FormattingEnabled = True
        Me.CBX_METHOD_SEAWARD.Items.AddRange(New Object() {"Default method", "SainFlou as modified by McConnell"})
        Me.CBX_METHOD_SEAWARD.Location = New System.Drawing.Point(114, 3)
        Me.CBX_METHOD_SEAWARD.Name = "CBX_METHOD_SEAWARD"
        Me.CBX_METHOD_SEAWARD.Size = New System.Drawing.Size(235, 21)
        Me.CBX_METHOD_SEAWARD.TabIndex = 1
        '
        'PAN_OPTS
        '
        Me.PAN_OPTS.Controls.Add(Me.CHK_FootingUplift)
        Me.PAN_OPTS.Controls.Add(Me.PAN_ASCE)
        Me.PAN_OPTS.Controls.Add(Me.PAN_FORESHORE)
        Me.PAN_OPTS.Controls.Add(Me.Label40)
        Me.PAN_OPTS.Controls.Add(Me.CBX_Overtopping)
        Me.PAN_OPTS.Controls.Add(Me.BTN_Cr_EST)
        Me.PAN_OPTS.Controls.Add(Me.Label11)
        Me.PAN_OPTS.Controls.Add(Me.TXT_Cr)
        Me.PAN_OPTS.Controls.Add(Me.LAB_L7)
        Me.PAN_OPTS.Controls.Add(Me.Label39)
        Me.PAN_OPTS.Controls.Add(Me.TXT_Hmo)
        Me.PAN_OPTS.Controls.Add(Me.CHK_LowWaveBase_LandwardValue)
        Me.PAN_OPTS.Controls.Add(Me.CHK_LowWaveUplift)
        Me.PAN_OPTS.Controls.Add(Me.PAN_LOW_WAVE_FACTOR)
        Me.PAN_OPTS.Controls.Add(Me.CHK_UseLowWaveFactor)
        Me.PAN_OPTS.Controls.Add(Me.BTN_SELECT_CEM)
        Me.PAN_OPTS.Controls.Add(Me.Label34)
        Me.PAN_OPTS.Controls.Add(Me.CBX_BrokenTop)
        Me.PAN_OPTS.Controls.Add(Me.PAN_HSI)
        Me.PAN_OPTS.Controls.Add(Me.GRB_GODA)
        Me.PAN_OPTS.Controls.Add(Me.PAN_WAVE_BOTH)
        Me.PAN_OPTS.Controls.Add(Me.PAN_WAVE)
        Me.PAN_OPTS.Controls.Add(Me.Label22)
        Me.PAN_OPTS.Controls.Add(Me.CBX_SIDE)
        Me.PAN_OPTS.Controls.Add(Me.PAN_L)
        Me.PAN_OPTS.Controls.Add(Me.Label21)
        Me.PAN_OPTS.Controls.Add(Me.CBX_WaveLengthMethod)
        Me.PAN_OPTS.Controls.Add(Me.Label19)
        Me.PAN_OPTS.Controls.Add(Me.Label20)
        Me.PAN_OPTS.Controls.Add(Me.TXT_Tloc)
        Me.PAN_OPTS.Controls.Add(Me.Label17)
        Me.PAN_OPTS.Controls.Add(Me.Label18)
        Me.PAN_OPTS.Controls.Add(Me.TXT_Tavg)
        Me.PAN_OPTS.Controls.Add(Me.Label15)
        Me.PAN_OPTS.Controls.Add(Me.Label16)
        Me.PAN_OPTS.Controls.Add(Me.TXT_T1_3)
        Me.PAN_OPTS.Controls.Add(Me.Label13)
        Me.PAN_OPTS.Controls.Add(Me.Label14)
        Me.PAN_OPTS.Controls.Add(Me.TXT_Tp)
        Me.PAN_OPTS.Controls.Add(Me.Label6)
        Me.PAN_OPTS.Controls.Add(Me.Label12)
        Me.PAN_OPTS.Controls.Add(Me.TXT_Duration)
        Me.PAN_OPTS.Controls.Add(Me.LAB_L5)
        Me.PAN_OPTS.Controls.Add(Me.Label10)
        Me.PAN_OPTS.Controls.Add(Me.TXT_H1_10)
        Me.PAN_OPTS.Controls.Add(Me.LAB_L4)
        Me.PAN_OPTS.Controls.Add(Me.Label9)
        Me.PAN_OPTS.Controls.Add(Me.TXT_H1_3)
        Me.PAN_OPTS.Controls.Add(Me.LAB_L3)
        Me.PAN_OPTS.Controls.Add(Me.Label8)
        Me.PAN_OPTS.Controls.Add(Me.TXT_H)
        Me.PAN_OPTS.Controls.Add(Me.LAB_L2)
        Me.PAN_OPTS.Controls.Add(Me.Label7)
        Me.PAN_OPTS.Controls.Add(Me.TXT_Hs)
        Me.PAN_OPTS.Controls.Add(Me.Label4)
        Me.PAN_OPTS.Controls.Add(Me.Label5)
        Me.PAN_OPTS.Controls.Add(Me.TXT_BETA)
        Me.PAN_OPTS.Controls.Add(Me.PAN_HDESIGN)
        Me.PAN_OPTS.Controls.Add(Me.Label2)
        Me.PAN_OPTS.Controls.Add(Me.CBX_Hdesign)
        Me.PAN_OPTS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_OPTS.Enabled = False
        Me.PAN_OPTS.Location = New System.Drawing.Point(0, 32)
        Me.PAN_OPTS.Name = "PAN_OPTS"
        Me.PAN_OPTS.Size = New System.Drawing.Size(793, 525)
        Me.PAN_OPTS.TabIndex = 99
        '
        'PAN_ASCE
        '
        Me.PAN_ASCE.Controls.Add(Me.CHK_IsBreakingWave)
        Me.PAN_ASCE.Controls.Add(Me.PAN_CP)
        Me.PAN_ASCE.Controls.Add(Me.Label42)
        Me.PAN_ASCE.Controls.Add(Me.CBX_ASCE_7_RISKCATEGORY)
        Me.PAN_ASCE.Location = New System.Drawing.Point(19, 80)
        Me.PAN_ASCE.Name = "PAN_ASCE"
        Me.PAN_ASCE.Size = New System.Drawing.Size(742, 42)
        Me.PAN_ASCE.TabIndex = 120
        Me.PAN_ASCE.Visible = False
        '
        'CHK_IsBreakingWave
        '
        Me.CHK_IsBreakingWave.AutoSize = True
        Me.CHK_IsBreakingWave.Location = New System.Drawing.Point(142, 24)
        Me.CHK_IsBreakingWave.Name = "CHK_IsBreakingWave"
        Me.CHK_IsBreakingWave.Size = New System.Drawing.Size(165, 17)
        Me.CHK_IsBreakingWave.TabIndex = 121
        Me.CHK_IsBreakingWave.Text = "Is breaking wave (ASCE7-22)"
        Me.CHK_IsBreakingWave.UseVisualStyleBackColor = True
        '
        'PAN_CP
        '
        Me.PAN_CP.Controls.Add(Me.Label44)
        Me.PAN_CP.Controls.Add(Me.TXT_Cp)
        Me.PAN_CP.Dock = System.Windows.Forms.DockStyle.Right
        Me.PAN_CP.Location = New System.Drawing.Point(405, 0)
        Me.PAN_CP.Name = "PAN_CP"
        Me.PAN_CP.Size = New System.Drawing.Size(337, 42)
        Me.PAN_CP.TabIndex = 94
        Me.PAN_CP.Visible = False
        '
        'Label44
        '
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(11, 3)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(212, 20)
        Me.Label44.TabIndex = 53
        Me.Label44.Text = "Dynamic Pressure Coef. Cp"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Cp
        '
        Me.TXT_Cp.Location = New System.Drawing.Point(229, 3)
        Me.TXT_Cp.Name = "TXT_Cp"
        Me.TXT_Cp.Size = New System.Drawing.Size(74, 20)
        Me.TXT_Cp.TabIndex = 52
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(34, 4)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(102, 22)
        Me.Label42.TabIndex = 93
        Me.Label42.Text = "ASCE 7 Category"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_ASCE_7_RISKCATEGORY
        '
        Me.CBX_ASCE_7_RISKCATEGORY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ASCE_7_RISKCATEGORY.FormattingEnabled = True
        Me.CBX_ASCE_7_RISKCATEGORY.Items.AddRange(New Object() {"I   - Low risk    Cp= 1.6", "II - All except those in categories I, III, IV, Cp= 2.8", "III- Failure result in substantial risk to human life, Cp= 3.2", "IV- Essential facilities - Cp= 3.5", "User defined Cp"})
        Me.CBX_ASCE_7_RISKCATEGORY.Location = New System.Drawing.Point(142, 3)
        Me.CBX_ASCE_7_RISKCATEGORY.Name = "CBX_ASCE_7_RISKCATEGORY"
        Me.CBX_ASCE_7_RISKCATEGORY.Size = New System.Drawing.Size(234, 21)
        Me.CBX_ASCE_7_RISKCATEGORY.TabIndex = 89
        '
        'PAN_FORESHORE
        '
        Me.PAN_FORESHORE.Controls.Add(Me.Label41)
        Me.PAN_FORESHORE.Controls.Add(Me.CBX_ForeShore)
        Me.PAN_FORESHORE.Location = New System.Drawing.Point(4, 486)
        Me.PAN_FORESHORE.Name = "PAN_FORESHORE"
        Me.PAN_FORESHORE.Size = New System.Drawing.Size(447, 27)
        Me.PAN_FORESHORE.TabIndex = 119
        Me.PAN_FORESHORE.Visible = False
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(29, 1)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(120, 21)
        Me.Label41.TabIndex = 118
        Me.Label41.Text = "Influence of foreshore"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_ForeShore
        '
        Me.CBX_ForeShore.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ForeShore.FormattingEnabled = True
        Me.CBX_ForeShore.Items.AddRange(New Object() {"Automatic selection (EurOtop)", "Include foreshore action", "Ignore foreshore action"})
        Me.CBX_ForeShore.Location = New System.Drawing.Point(155, 1)
        Me.CBX_ForeShore.Name = "CBX_ForeShore"
        Me.CBX_ForeShore.Size = New System.Drawing.Size(280, 21)
        Me.CBX_ForeShore.TabIndex = 117
        '
        'Label40
        '
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(8, 463)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(71, 20)
        Me.Label40.TabIndex = 116
        Me.Label40.Text = "Overtopping"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Overtopping
        '
        Me.CBX_Overtopping.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Overtopping.FormattingEnabled = True
        Me.CBX_Overtopping.Items.AddRange(New Object() {"Ignored", "Takahashi and Hosoyamada 1994"})
        Me.CBX_Overtopping.Location = New System.Drawing.Point(85, 463)
        Me.CBX_Overtopping.Name = "CBX_Overtopping"
        Me.CBX_Overtopping.Size = New System.Drawing.Size(354, 21)
        Me.CBX_Overtopping.TabIndex = 115
        '
        'BTN_Cr_EST
        '
        Me.BTN_Cr_EST.Id = "cd01fa4e-f739-4390-a000-1b84959be24e"
        Me.BTN_Cr_EST.Location = New System.Drawing.Point(619, 353)
        Me.BTN_Cr_EST.Name = "BTN_Cr_EST"
        Me.BTN_Cr_EST.Size = New System.Drawing.Size(20, 20)
        Me.BTN_Cr_EST.TabIndex = 114
        Me.BTN_Cr_EST.Text = ">"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(458, 352)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(101, 20)
        Me.Label11.TabIndex = 113
        Me.Label11.Text = "Cuomo Factor Cr"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Cr
        '
        Me.TXT_Cr.Location = New System.Drawing.Point(564, 352)
        Me.TXT_Cr.Name = "TXT_Cr"
        Me.TXT_Cr.Size = New System.Drawing.Size(52, 20)
        Me.TXT_Cr.TabIndex = 112
        '
        'LAB_L7
        '
        Me.LAB_L7.AutoSize = True
        Me.LAB_L7.Location = New System.Drawing.Point(396, 308)
        Me.LAB_L7.Name = "LAB_L7"
        Me.LAB_L7.Size = New System.Drawing.Size(25, 13)
        Me.LAB_L7.TabIndex = 111
        Me.LAB_L7.Text = "deg"
        '
        'Label39
        '
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(9, 304)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(282, 20)
        Me.Label39.TabIndex = 110
        Me.Label39.Text = "Impact waves Cuomo (Significan wave height at toe) Hmo"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Hmo
        '
        Me.TXT_Hmo.Location = New System.Drawing.Point(296, 304)
        Me.TXT_Hmo.Name = "TXT_Hmo"
        Me.TXT_Hmo.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Hmo.TabIndex = 109
        '
        'CHK_LowWaveBase_LandwardValue
        '
        Me.CHK_LowWaveBase_LandwardValue.Location = New System.Drawing.Point(456, 279)
        Me.CHK_LowWaveBase_LandwardValue.Name = "CHK_LowWaveBase_LandwardValue"
        Me.CHK_LowWaveBase_LandwardValue.Size = New System.Drawing.Size(305, 23)
        Me.CHK_LowWaveBase_LandwardValue.TabIndex = 108
        Me.CHK_LowWaveBase_LandwardValue.Text = "Use landward value for base pressures for seaward action"
        Me.CHK_LowWaveBase_LandwardValue.UseVisualStyleBackColor = True
        '
        'CHK_LowWaveUplift
        '
        Me.CHK_LowWaveUplift.Location = New System.Drawing.Point(456, 256)
        Me.CHK_LowWaveUplift.Name = "CHK_LowWaveUplift"
        Me.CHK_LowWaveUplift.Size = New System.Drawing.Size(305, 23)
        Me.CHK_LowWaveUplift.TabIndex = 107
        Me.CHK_LowWaveUplift.Text = "Use uplift for seaward base action"
        Me.CHK_LowWaveUplift.UseVisualStyleBackColor = True
        '
        'PAN_LOW_WAVE_FACTOR
        '
        Me.PAN_LOW_WAVE_FACTOR.Controls.Add(Me.Label37)
        Me.PAN_LOW_WAVE_FACTOR.Controls.Add(Me.TXT_LowWaveFactor)
        Me.PAN_LOW_WAVE_FACTOR.Location = New System.Drawing.Point(456, 325)
        Me.PAN_LOW_WAVE_FACTOR.Name = "PAN_LOW_WAVE_FACTOR"
        Me.PAN_LOW_WAVE_FACTOR.Size = New System.Drawing.Size(265, 24)
        Me.PAN_LOW_WAVE_FACTOR.TabIndex = 106
        Me.PAN_LOW_WAVE_FACTOR.Visible = False
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(3, 0)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(101, 20)
        Me.Label37.TabIndex = 105
        Me.Label37.Text = "low wave factor"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_LowWaveFactor
        '
        Me.TXT_LowWaveFactor.Location = New System.Drawing.Point(108, 1)
        Me.TXT_LowWaveFactor.Name = "TXT_LowWaveFactor"
        Me.TXT_LowWaveFactor.Size = New System.Drawing.Size(93, 20)
        Me.TXT_LowWaveFactor.TabIndex = 104
        '
        'CHK_UseLowWaveFactor
        '
        Me.CHK_UseLowWaveFactor.Location = New System.Drawing.Point(456, 301)
        Me.CHK_UseLowWaveFactor.Name = "CHK_UseLowWaveFactor"
        Me.CHK_UseLowWaveFactor.Size = New System.Drawing.Size(305, 23)
        Me.CHK_UseLowWaveFactor.TabIndex = 103
        Me.CHK_UseLowWaveFactor.Text = "Use adjustment factor for low wave base pressure"
        Me.CHK_UseLowWaveFactor.UseVisualStyleBackColor = True
        '
        'BTN_SELECT_CEM
        '
        Me.BTN_SELECT_CEM.Id = "5ed8b909-21bb-4564-b0a1-1dbeff575ad2"
        Me.BTN_SELECT_CEM.Location = New System.Drawing.Point(16, 143)
        Me.BTN_SELECT_CEM.Name = "BTN_SELECT_CEM"
        Me.BTN_SELECT_CEM.Size = New System.Drawing.Size(376, 23)
        Me.BTN_SELECT_CEM.TabIndex = 102
        Me.BTN_SELECT_CEM.Text = "Select from CEM 2011 Part II Suggestions"
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(467, 439)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(265, 22)
        Me.Label34.TabIndex = 101
        Me.Label34.Text = "Pressure reductions for broken top"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CBX_BrokenTop
        '
        Me.CBX_BrokenTop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_BrokenTop.FormattingEnabled = True
        Me.CBX_BrokenTop.Items.AddRange(New Object() {"Ignored", "Takahashi and Hosoyamada 1994"})
        Me.CBX_BrokenTop.Location = New System.Drawing.Point(465, 464)
        Me.CBX_BrokenTop.Name = "CBX_BrokenTop"
        Me.CBX_BrokenTop.Size = New System.Drawing.Size(280, 21)
        Me.CBX_BrokenTop.TabIndex = 100
        '
        'PAN_HSI
        '
        Me.PAN_HSI.Controls.Add(Me.LAB_L11)
        Me.PAN_HSI.Controls.Add(Me.Label35)
        Me.PAN_HSI.Controls.Add(Me.TXT_Hsi)
        Me.PAN_HSI.Enabled = False
        Me.PAN_HSI.Location = New System.Drawing.Point(-2, 194)
        Me.PAN_HSI.Name = "PAN_HSI"
        Me.PAN_HSI.Size = New System.Drawing.Size(441, 30)
        Me.PAN_HSI.TabIndex = 99
        '
        'LAB_L11
        '
        Me.LAB_L11.AutoSize = True
        Me.LAB_L11.Location = New System.Drawing.Point(398, 8)
        Me.LAB_L11.Name = "LAB_L11"
        Me.LAB_L11.Size = New System.Drawing.Size(25, 13)
        Me.LAB_L11.TabIndex = 98
        Me.LAB_L11.Text = "deg"
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(11, 4)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(282, 20)
        Me.Label35.TabIndex = 97
        Me.Label35.Text = "Significant incident wave height at toe of structure Hsi"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Hsi
        '
        Me.TXT_Hsi.Location = New System.Drawing.Point(299, 4)
        Me.TXT_Hsi.Name = "TXT_Hsi"
        Me.TXT_Hsi.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Hsi.TabIndex = 96
        '
        'CNTM_Cr
        '
        Me.CNTM_Cr.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem, Me.Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem, Me.Cr09Overtopping1RcHs3ToolStripMenuItem})
        Me.CNTM_Cr.Name = "CNTM_Cr"
        Me.CNTM_Cr.Size = New System.Drawing.Size(361, 70)
        '
        'Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem
        '
        Me.Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem.Name = "Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem"
        Me.Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem.Size = New System.Drawing.Size(360, 22)
        Me.Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem.Tag = "0.9"
        Me.Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem.Text = "Cr= 0.7 to 0.9 for little breaking and low mounds"
        '
        'Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem
        '
        Me.Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem.Name = "Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem"
        Me.Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem.Size = New System.Drawing.Size(360, 22)
        Me.Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem.Tag = "0.7"
        Me.Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem.Text = "Cr= 0.5 to 0.7 for heavy breaking and/or large mounds"
        '
        'Cr09Overtopping1RcHs3ToolStripMenuItem
        '
        Me.Cr09Overtopping1RcHs3ToolStripMenuItem.Name = "Cr09Overtopping1RcHs3ToolStripMenuItem"
        Me.Cr09Overtopping1RcHs3ToolStripMenuItem.Size = New System.Drawing.Size(360, 22)
        Me.Cr09Overtopping1RcHs3ToolStripMenuItem.Tag = "0.9"
        Me.Cr09Overtopping1RcHs3ToolStripMenuItem.Text = "Cr = 0.9 overtopping 1<Rc/Hs<3"
        '
        'CHK_FootingUplift
        '
        Me.CHK_FootingUplift.Location = New System.Drawing.Point(456, 232)
        Me.CHK_FootingUplift.Name = "CHK_FootingUplift"
        Me.CHK_FootingUplift.Size = New System.Drawing.Size(305, 23)
        Me.CHK_FootingUplift.TabIndex = 121
        Me.CHK_FootingUplift.Text = "Use uplift for pile caps (simplified analysis)"
        Me.CHK_FootingUplift.UseVisualStyleBackColor = True
        '
        'FRM_WaveOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(793, 708)
        Me.Controls.Add(Me.PAN_OPTS)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_WaveOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Wave analysis options"
        Me.PAN_HDESIGN.ResumeLayout(False)
        Me.PAN_HDESIGN.PerformLayout()
        Me.PAN_L.ResumeLayout(False)
        Me.PAN_L.PerformLayout()
        Me.PAN_WAVE.ResumeLayout(False)
        Me.PAN_WAVE_BOTH.ResumeLayout(False)
        Me.GRB_GODA.ResumeLayout(False)
        Me.GRB_GODA.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PAN_ApplyToStages.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.PAN_LOW_METHOD.ResumeLayout(False)
        Me.PAN_OPTS.ResumeLayout(False)
        Me.PAN_OPTS.PerformLayout()
        Me.PAN_ASCE.ResumeLayout(False)
        Me.PAN_ASCE.PerformLayout()
        Me.PAN_CP.ResumeLayout(False)
        Me.PAN_CP.PerformLayout()
        Me.PAN_FORESHORE.ResumeLayout(False)
        Me.PAN_LOW_WAVE_FACTOR.ResumeLayout(False)
        Me.PAN_LOW_WAVE_FACTOR.PerformLayout()
        Me.PAN_HSI.ResumeLayout(False)
        Me.PAN_HSI.PerformLayout()
        Me.CNTM_Cr.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CBX_DesignMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CBX_Hdesign As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_HDESIGN As System.Windows.Forms.Panel
    Friend WithEvents LAB_L1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TXT_Hdesign As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_BETA As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_Hs As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_H As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L4 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TXT_H1_3 As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L5 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TXT_H1_10 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TXT_Duration As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TXT_Tp As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TXT_T1_3 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TXT_Tavg As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TXT_Tloc As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents CBX_WaveLengthMethod As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_L As System.Windows.Forms.Panel
    Friend WithEvents LAB_L6 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TXT_L As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents CBX_SIDE As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_WAVE As System.Windows.Forms.Panel
    Friend WithEvents CBX_WaveType As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_WAVE_BOTH As System.Windows.Forms.Panel
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents CBX_WAVERIGHT As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_WAVELEFT As System.Windows.Forms.ComboBox
    Friend WithEvents GRB_GODA As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_GODA_l3 As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents TXT_GODA_L2 As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TXT_GODA_l1 As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_ApplyStage As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_ApplyToStages As System.Windows.Forms.Panel
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents CBX_Stage2 As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Stage1 As System.Windows.Forms.ComboBox
    Friend WithEvents RB_Apply_FromStageToStage As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Apply_ToStage As System.Windows.Forms.RadioButton
    Friend WithEvents RB_ApplyToAll As System.Windows.Forms.RadioButton
    Friend WithEvents CBX_ApplyToWalls As System.Windows.Forms.ComboBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PAN_OPTS As System.Windows.Forms.Panel
    Friend WithEvents LAB_L11 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents TXT_Hsi As System.Windows.Forms.TextBox
    Friend WithEvents PAN_HSI As System.Windows.Forms.Panel
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents CBX_BrokenTop As System.Windows.Forms.ComboBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents CBX_RubbleMound As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_SELECT_CEM As Elegant.Ui.Button
    Friend WithEvents PAN_LOW_WAVE_FACTOR As System.Windows.Forms.Panel
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents TXT_LowWaveFactor As System.Windows.Forms.TextBox
    Friend WithEvents CHK_UseLowWaveFactor As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_LOW_METHOD As System.Windows.Forms.Panel
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents CBX_METHOD_SEAWARD As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_LowWaveUplift As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_LowWaveBase_LandwardValue As System.Windows.Forms.CheckBox
    Friend WithEvents LAB_L7 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents TXT_Hmo As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TXT_Cr As System.Windows.Forms.TextBox
    Private WithEvents BTN_Cr_EST As Elegant.Ui.Button
    Friend WithEvents CNTM_Cr As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Cr09Overtopping1RcHs3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label40 As Label
    Friend WithEvents CBX_Overtopping As ComboBox
    Friend WithEvents PAN_FORESHORE As Panel
    Friend WithEvents Label41 As Label
    Friend WithEvents CBX_ForeShore As ComboBox
    Friend WithEvents PAN_ASCE As Panel
    Friend WithEvents PAN_CP As Panel
    Friend WithEvents Label44 As Label
    Friend WithEvents TXT_Cp As TextBox
    Friend WithEvents Label42 As Label
    Friend WithEvents CBX_ASCE_7_RISKCATEGORY As ComboBox
    Friend WithEvents CHK_IsBreakingWave As CheckBox
    Friend WithEvents CHK_FootingUplift As CheckBox
End Class
