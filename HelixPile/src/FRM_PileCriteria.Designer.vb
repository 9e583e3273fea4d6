<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_PileCriteria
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LST = New System.Windows.Forms.ListBox()
        Me.RBTN_New1 = New Elegant.Ui.Button()
        Me.RBTN_Delete1 = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNOk = New System.Windows.Forms.Button()
        Me.Panel6 = New Elegant.Ui.Panel()
        Me.BTNCancel = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.BTN_Reset_NYC_11 = New System.Windows.Forms.Button()
        Me.PAN_MaxNetSettlement = New System.Windows.Forms.Panel()
        Me.LAB_DX1 = New System.Windows.Forms.Label()
        Me.TXT_MaxNetSettlement = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.CHK_HasMaxNetSettlement = New Elegant.Ui.CheckBox()
        Me.CBX_Dplate_Type = New System.Windows.Forms.ComboBox()
        Me.BTN_Davisson = New System.Windows.Forms.Button()
        Me.BTN_ResetICC = New System.Windows.Forms.Button()
        Me.BTN_SetElastic = New System.Windows.Forms.Button()
        Me.CHK_IsUltimate = New Elegant.Ui.CheckBox()
        Me.CHK_DetermineLoad = New Elegant.Ui.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_mEL = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_Bs = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_Bpl = New System.Windows.Forms.TextBox()
        Me.TXT_A = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CHK_IsVisible = New Elegant.Ui.CheckBox()
        Me.CHK_Active = New Elegant.Ui.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.BTNColor = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.PAN_GENERAL_FORM = New System.Windows.Forms.Panel()
        Me.CHK_UseSlope = New Elegant.Ui.CheckBox()
        Me.PAN_mSLOPE = New System.Windows.Forms.Panel()
        Me.LAB_mSlope = New System.Windows.Forms.Label()
        Me.TXT_mSlope = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.BTN_ButlerHoy = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.PAN_MaxNetSettlement.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_GENERAL_FORM.SuspendLayout()
        Me.PAN_mSLOPE.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Controls.Add(Me.RBTN_New1)
        Me.GroupBox1.Controls.Add(Me.RBTN_Delete1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(173, 438)
        Me.GroupBox1.TabIndex = 44
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Available criteria"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LST)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(3, 16)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(167, 333)
        Me.Panel2.TabIndex = 21
        '
        'LST
        '
        Me.LST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST.FormattingEnabled = True
        Me.LST.Location = New System.Drawing.Point(0, 0)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(167, 333)
        Me.LST.TabIndex = 17
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "52829e30-74cb-44c3-ad77-3fe56446b780"
        Me.RBTN_New1.Location = New System.Drawing.Point(3, 349)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(167, 43)
        Me.RBTN_New1.TabIndex = 19
        Me.RBTN_New1.Text = "Add new criteria"
        Me.RBTN_New1.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "ee630402-7e0c-4374-95c3-2664f0a33420"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(3, 392)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(167, 43)
        Me.RBTN_Delete1.TabIndex = 20
        Me.RBTN_Delete1.Text = "Delete criteria"
        Me.RBTN_Delete1.WordWrap = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 438)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(544, 32)
        Me.Panel1.TabIndex = 45
        '
        'BTNOk
        '
        Me.BTNOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Location = New System.Drawing.Point(375, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 32)
        Me.BTNOk.TabIndex = 45
        Me.BTNOk.Text = "OK"
        Me.BTNOk.UseVisualStyleBackColor = False
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(450, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(19, 32)
        Me.Panel6.TabIndex = 44
        Me.Panel6.Text = "Panel6"
        '
        'BTNCancel
        '
        Me.BTNCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Location = New System.Drawing.Point(469, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 32)
        Me.BTNCancel.TabIndex = 46
        Me.BTNCancel.Text = "Cancel"
        Me.BTNCancel.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.GroupBox5)
        Me.GroupBox2.Controls.Add(Me.GroupBox4)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Enabled = False
        Me.GroupBox2.Location = New System.Drawing.Point(173, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(371, 438)
        Me.GroupBox2.TabIndex = 46
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Acceptance criteria"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.BTN_ButlerHoy)
        Me.GroupBox5.Controls.Add(Me.PAN_mSLOPE)
        Me.GroupBox5.Controls.Add(Me.CHK_UseSlope)
        Me.GroupBox5.Controls.Add(Me.BTN_Reset_NYC_11)
        Me.GroupBox5.Controls.Add(Me.PAN_MaxNetSettlement)
        Me.GroupBox5.Controls.Add(Me.CHK_HasMaxNetSettlement)
        Me.GroupBox5.Controls.Add(Me.BTN_Davisson)
        Me.GroupBox5.Controls.Add(Me.BTN_ResetICC)
        Me.GroupBox5.Controls.Add(Me.BTN_SetElastic)
        Me.GroupBox5.Controls.Add(Me.CHK_IsUltimate)
        Me.GroupBox5.Controls.Add(Me.CHK_DetermineLoad)
        Me.GroupBox5.Controls.Add(Me.PAN_GENERAL_FORM)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox5.Location = New System.Drawing.Point(3, 130)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(365, 305)
        Me.GroupBox5.TabIndex = 47
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "3. Equation"
        '
        'BTN_Reset_NYC_11
        '
        Me.BTN_Reset_NYC_11.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_Reset_NYC_11.Location = New System.Drawing.Point(119, 276)
        Me.BTN_Reset_NYC_11.Name = "BTN_Reset_NYC_11"
        Me.BTN_Reset_NYC_11.Size = New System.Drawing.Size(119, 26)
        Me.BTN_Reset_NYC_11.TabIndex = 52
        Me.BTN_Reset_NYC_11.Tag = "3"
        Me.BTN_Reset_NYC_11.Text = "NYC 2011-011"
        Me.BTN_Reset_NYC_11.UseVisualStyleBackColor = False
        '
        'PAN_MaxNetSettlement
        '
        Me.PAN_MaxNetSettlement.Controls.Add(Me.LAB_DX1)
        Me.PAN_MaxNetSettlement.Controls.Add(Me.TXT_MaxNetSettlement)
        Me.PAN_MaxNetSettlement.Controls.Add(Me.Label16)
        Me.PAN_MaxNetSettlement.Controls.Add(Me.Label17)
        Me.PAN_MaxNetSettlement.Controls.Add(Me.Label18)
        Me.PAN_MaxNetSettlement.Location = New System.Drawing.Point(186, 112)
        Me.PAN_MaxNetSettlement.Name = "PAN_MaxNetSettlement"
        Me.PAN_MaxNetSettlement.Size = New System.Drawing.Size(175, 38)
        Me.PAN_MaxNetSettlement.TabIndex = 51
        Me.PAN_MaxNetSettlement.Visible = False
        '
        'LAB_DX1
        '
        Me.LAB_DX1.Location = New System.Drawing.Point(109, 4)
        Me.LAB_DX1.Name = "LAB_DX1"
        Me.LAB_DX1.Size = New System.Drawing.Size(61, 19)
        Me.LAB_DX1.TabIndex = 19
        Me.LAB_DX1.Text = "+"
        Me.LAB_DX1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_MaxNetSettlement
        '
        Me.TXT_MaxNetSettlement.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_MaxNetSettlement.Location = New System.Drawing.Point(72, 4)
        Me.TXT_MaxNetSettlement.Name = "TXT_MaxNetSettlement"
        Me.TXT_MaxNetSettlement.Size = New System.Drawing.Size(36, 20)
        Me.TXT_MaxNetSettlement.TabIndex = 18
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(13, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(49, 15)
        Me.Label16.TabIndex = 16
        Me.Label16.Text = "Max.Net"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(3, 3)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(21, 19)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "y"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(31, 4)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(39, 17)
        Me.Label18.TabIndex = 17
        Me.Label18.Text = "="
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_HasMaxNetSettlement
        '
        Me.CHK_HasMaxNetSettlement.Id = "75f7464a-1e5d-4129-813e-a24d3847d1d7"
        Me.CHK_HasMaxNetSettlement.Location = New System.Drawing.Point(3, 116)
        Me.CHK_HasMaxNetSettlement.Name = "CHK_HasMaxNetSettlement"
        Me.CHK_HasMaxNetSettlement.Size = New System.Drawing.Size(211, 26)
        Me.CHK_HasMaxNetSettlement.TabIndex = 50
        Me.CHK_HasMaxNetSettlement.Text = "Define maximum net settlement"
        '
        'CBX_Dplate_Type
        '
        Me.CBX_Dplate_Type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Dplate_Type.FormattingEnabled = True
        Me.CBX_Dplate_Type.Items.AddRange(New Object() {"Average plate size", "Base plate size", "Max. plate size"})
        Me.CBX_Dplate_Type.Location = New System.Drawing.Point(13, 70)
        Me.CBX_Dplate_Type.Name = "CBX_Dplate_Type"
        Me.CBX_Dplate_Type.Size = New System.Drawing.Size(168, 21)
        Me.CBX_Dplate_Type.TabIndex = 49
        '
        'BTN_Davisson
        '
        Me.BTN_Davisson.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_Davisson.Location = New System.Drawing.Point(240, 241)
        Me.BTN_Davisson.Name = "BTN_Davisson"
        Me.BTN_Davisson.Size = New System.Drawing.Size(122, 32)
        Me.BTN_Davisson.TabIndex = 48
        Me.BTN_Davisson.Tag = "2"
        Me.BTN_Davisson.Text = "Reset to Davisson"
        Me.BTN_Davisson.UseVisualStyleBackColor = False
        '
        'BTN_ResetICC
        '
        Me.BTN_ResetICC.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_ResetICC.Location = New System.Drawing.Point(119, 241)
        Me.BTN_ResetICC.Name = "BTN_ResetICC"
        Me.BTN_ResetICC.Size = New System.Drawing.Size(119, 32)
        Me.BTN_ResetICC.TabIndex = 47
        Me.BTN_ResetICC.Tag = "1"
        Me.BTN_ResetICC.Text = "Reset to ICC355"
        Me.BTN_ResetICC.UseVisualStyleBackColor = False
        '
        'BTN_SetElastic
        '
        Me.BTN_SetElastic.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_SetElastic.Location = New System.Drawing.Point(-1, 241)
        Me.BTN_SetElastic.Name = "BTN_SetElastic"
        Me.BTN_SetElastic.Size = New System.Drawing.Size(118, 32)
        Me.BTN_SetElastic.TabIndex = 46
        Me.BTN_SetElastic.Tag = "0"
        Me.BTN_SetElastic.Text = "Reset to Elastic"
        Me.BTN_SetElastic.UseVisualStyleBackColor = False
        '
        'CHK_IsUltimate
        '
        Me.CHK_IsUltimate.Id = "c7010fee-9bb0-4b56-98f6-85b887db3052"
        Me.CHK_IsUltimate.Location = New System.Drawing.Point(3, 150)
        Me.CHK_IsUltimate.Name = "CHK_IsUltimate"
        Me.CHK_IsUltimate.Size = New System.Drawing.Size(356, 26)
        Me.CHK_IsUltimate.TabIndex = 21
        Me.CHK_IsUltimate.Text = "Ultimate load criterion (Criteria determines ultimate load)"
        '
        'CHK_DetermineLoad
        '
        Me.CHK_DetermineLoad.Id = "fb8efcf9-8081-4f5d-b322-45c5a88b3216"
        Me.CHK_DetermineLoad.Location = New System.Drawing.Point(3, 176)
        Me.CHK_DetermineLoad.Name = "CHK_DetermineLoad"
        Me.CHK_DetermineLoad.Size = New System.Drawing.Size(353, 26)
        Me.CHK_DetermineLoad.TabIndex = 19
        Me.CHK_DetermineLoad.Text = "Determine load from criterion"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(209, 39)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(125, 19)
        Me.Label15.TabIndex = 18
        Me.Label15.Text = "= Shaft diameter"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(39, 39)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(125, 19)
        Me.Label14.TabIndex = 17
        Me.Label14.Text = "= Plate diameter"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(190, 52)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(21, 15)
        Me.Label12.TabIndex = 16
        Me.Label12.Text = "S"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(180, 39)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(21, 19)
        Me.Label13.TabIndex = 15
        Me.Label13.Text = "D"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(20, 52)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(21, 15)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "PL"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(10, 39)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(21, 19)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "D"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_mEL
        '
        Me.TXT_mEL.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_mEL.Location = New System.Drawing.Point(255, 7)
        Me.TXT_mEL.Name = "TXT_mEL"
        Me.TXT_mEL.Size = New System.Drawing.Size(36, 20)
        Me.TXT_mEL.TabIndex = 12
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(238, 7)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(21, 19)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "+"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(292, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(71, 19)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "P L / A E"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(224, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(21, 15)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "S"
        '
        'TXT_Bs
        '
        Me.TXT_Bs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Bs.Location = New System.Drawing.Point(165, 7)
        Me.TXT_Bs.Name = "TXT_Bs"
        Me.TXT_Bs.Size = New System.Drawing.Size(50, 20)
        Me.TXT_Bs.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(150, 7)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(21, 19)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "+"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(214, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(21, 19)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "D"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(137, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(21, 15)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "PL"
        '
        'TXT_Bpl
        '
        Me.TXT_Bpl.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Bpl.Location = New System.Drawing.Point(92, 7)
        Me.TXT_Bpl.Name = "TXT_Bpl"
        Me.TXT_Bpl.Size = New System.Drawing.Size(36, 20)
        Me.TXT_Bpl.TabIndex = 3
        '
        'TXT_A
        '
        Me.TXT_A.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_A.Location = New System.Drawing.Point(41, 6)
        Me.TXT_A.Name = "TXT_A"
        Me.TXT_A.Size = New System.Drawing.Size(36, 20)
        Me.TXT_A.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "y ="
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(74, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 19)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "+"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(127, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(21, 19)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "D"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CHK_IsVisible)
        Me.GroupBox4.Controls.Add(Me.CHK_Active)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Location = New System.Drawing.Point(3, 59)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(365, 71)
        Me.GroupBox4.TabIndex = 46
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "2. Set active/visible"
        '
        'CHK_IsVisible
        '
        Me.CHK_IsVisible.Id = "81ec64c8-37b9-48bf-a8cc-cc9013699041"
        Me.CHK_IsVisible.Location = New System.Drawing.Point(3, 42)
        Me.CHK_IsVisible.Name = "CHK_IsVisible"
        Me.CHK_IsVisible.Size = New System.Drawing.Size(271, 26)
        Me.CHK_IsVisible.TabIndex = 7
        Me.CHK_IsVisible.Text = "Criterion is visible (on graphs)"
        '
        'CHK_Active
        '
        Me.CHK_Active.Id = "8e440cc4-d87a-49eb-9b7a-00963ca95507"
        Me.CHK_Active.Location = New System.Drawing.Point(3, 16)
        Me.CHK_Active.Name = "CHK_Active"
        Me.CHK_Active.Size = New System.Drawing.Size(280, 26)
        Me.CHK_Active.TabIndex = 6
        Me.CHK_Active.Text = "Criterion is active (to be analyzed)"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TXT_Name)
        Me.GroupBox3.Controls.Add(Me.BTNColor)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(365, 43)
        Me.GroupBox3.TabIndex = 45
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "1. Name"
        '
        'TXT_Name
        '
        Me.TXT_Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TXT_Name.Location = New System.Drawing.Point(3, 16)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(274, 20)
        Me.TXT_Name.TabIndex = 0
        '
        'BTNColor
        '
        Me.BTNColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BTNColor.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNColor.Location = New System.Drawing.Point(277, 16)
        Me.BTNColor.Name = "BTNColor"
        Me.BTNColor.Size = New System.Drawing.Size(85, 24)
        Me.BTNColor.TabIndex = 22
        Me.BTNColor.Text = "Color"
        Me.BTNColor.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'PAN_GENERAL_FORM
        '
        Me.PAN_GENERAL_FORM.Controls.Add(Me.CBX_Dplate_Type)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label15)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label14)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label12)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label13)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label10)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label11)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.TXT_mEL)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label8)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label9)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label5)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.TXT_Bs)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label6)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label7)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label4)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.TXT_Bpl)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.TXT_A)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label1)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label2)
        Me.PAN_GENERAL_FORM.Controls.Add(Me.Label3)
        Me.PAN_GENERAL_FORM.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_GENERAL_FORM.Location = New System.Drawing.Point(3, 16)
        Me.PAN_GENERAL_FORM.Name = "PAN_GENERAL_FORM"
        Me.PAN_GENERAL_FORM.Size = New System.Drawing.Size(359, 97)
        Me.PAN_GENERAL_FORM.TabIndex = 53
        '
        'CHK_UseSlope
        '
        Me.CHK_UseSlope.Id = "53e1f211-4090-436a-ba53-15a80e85faf9"
        Me.CHK_UseSlope.Location = New System.Drawing.Point(3, 202)
        Me.CHK_UseSlope.Name = "CHK_UseSlope"
        Me.CHK_UseSlope.Size = New System.Drawing.Size(181, 26)
        Me.CHK_UseSlope.TabIndex = 54
        Me.CHK_UseSlope.Text = "Use deflection load slope"
        '
        'PAN_mSLOPE
        '
        Me.PAN_mSLOPE.Controls.Add(Me.LAB_mSlope)
        Me.PAN_mSLOPE.Controls.Add(Me.TXT_mSlope)
        Me.PAN_mSLOPE.Controls.Add(Me.Label20)
        Me.PAN_mSLOPE.Controls.Add(Me.Label21)
        Me.PAN_mSLOPE.Controls.Add(Me.Label22)
        Me.PAN_mSLOPE.Location = New System.Drawing.Point(181, 197)
        Me.PAN_mSLOPE.Name = "PAN_mSLOPE"
        Me.PAN_mSLOPE.Size = New System.Drawing.Size(175, 38)
        Me.PAN_mSLOPE.TabIndex = 55
        Me.PAN_mSLOPE.Visible = False
        '
        'LAB_mSlope
        '
        Me.LAB_mSlope.Location = New System.Drawing.Point(109, 4)
        Me.LAB_mSlope.Name = "LAB_mSlope"
        Me.LAB_mSlope.Size = New System.Drawing.Size(61, 19)
        Me.LAB_mSlope.TabIndex = 19
        Me.LAB_mSlope.Text = "+"
        Me.LAB_mSlope.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_mSlope
        '
        Me.TXT_mSlope.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_mSlope.Location = New System.Drawing.Point(59, 4)
        Me.TXT_mSlope.Name = "TXT_mSlope"
        Me.TXT_mSlope.Size = New System.Drawing.Size(49, 20)
        Me.TXT_mSlope.TabIndex = 18
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(13, 16)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(49, 15)
        Me.Label20.TabIndex = 16
        Me.Label20.Text = "slope"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(3, 3)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(21, 19)
        Me.Label21.TabIndex = 15
        Me.Label21.Text = "m"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(15, 4)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(39, 17)
        Me.Label22.TabIndex = 17
        Me.Label22.Text = "="
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_ButlerHoy
        '
        Me.BTN_ButlerHoy.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_ButlerHoy.Location = New System.Drawing.Point(-2, 276)
        Me.BTN_ButlerHoy.Name = "BTN_ButlerHoy"
        Me.BTN_ButlerHoy.Size = New System.Drawing.Size(119, 26)
        Me.BTN_ButlerHoy.TabIndex = 56
        Me.BTN_ButlerHoy.Tag = "4"
        Me.BTN_ButlerHoy.Text = "Butler-Hoy"
        Me.BTN_ButlerHoy.UseVisualStyleBackColor = False
        '
        'FRM_PileCriteria
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(544, 470)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_PileCriteria"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Pile acceptance criteria"
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.PAN_MaxNetSettlement.ResumeLayout(False)
        Me.PAN_MaxNetSettlement.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_GENERAL_FORM.ResumeLayout(False)
        Me.PAN_GENERAL_FORM.PerformLayout()
        Me.PAN_mSLOPE.ResumeLayout(False)
        Me.PAN_mSLOPE.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LST As System.Windows.Forms.ListBox
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As System.Windows.Forms.Button
    Friend WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_IsVisible As Elegant.Ui.CheckBox
    Friend WithEvents CHK_Active As Elegant.Ui.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_Bs As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_Bpl As System.Windows.Forms.TextBox
    Friend WithEvents TXT_A As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TXT_mEL As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents CHK_DetermineLoad As Elegant.Ui.CheckBox
    Friend WithEvents BTNColor As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents CHK_IsUltimate As Elegant.Ui.CheckBox
    Friend WithEvents BTN_Davisson As System.Windows.Forms.Button
    Friend WithEvents BTN_ResetICC As System.Windows.Forms.Button
    Friend WithEvents BTN_SetElastic As System.Windows.Forms.Button
    Friend WithEvents CBX_Dplate_Type As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_MaxNetSettlement As System.Windows.Forms.Panel
    Friend WithEvents LAB_DX1 As System.Windows.Forms.Label
    Friend WithEvents TXT_MaxNetSettlement As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents CHK_HasMaxNetSettlement As Elegant.Ui.CheckBox
    Friend WithEvents BTN_Reset_NYC_11 As System.Windows.Forms.Button
    Friend WithEvents PAN_mSLOPE As System.Windows.Forms.Panel
    Friend WithEvents LAB_mSlope As System.Windows.Forms.Label
    Friend WithEvents TXT_mSlope As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents CHK_UseSlope As Elegant.Ui.CheckBox
    Friend WithEvents PAN_GENERAL_FORM As System.Windows.Forms.Panel
    Friend WithEvents BTN_ButlerHoy As System.Windows.Forms.Button
End Class
