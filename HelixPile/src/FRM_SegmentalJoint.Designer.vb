<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SegmentalJoint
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
        Me.GRB_LST = New System.Windows.Forms.GroupBox()
        Me.LST = New System.Windows.Forms.ListBox()
        Me.BTN_ADD = New Elegant.Ui.Button()
        Me.BTN_DELETE = New Elegant.Ui.Button()
        Me.BTN_Clone = New Elegant.Ui.Button()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel2 = New Elegant.Ui.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.GRB = New System.Windows.Forms.GroupBox()
        Me.GRB_rCONVEX = New System.Windows.Forms.GroupBox()
        Me.LAB_DX16 = New System.Windows.Forms.Label()
        Me.TXT_rCONVEX = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.GRB_EXTERNAL = New System.Windows.Forms.GroupBox()
        Me.PAN_EXTERNAL_CHAMFER = New System.Windows.Forms.Panel()
        Me.LAB_DX15 = New System.Windows.Forms.Label()
        Me.TXT_External_Chamfer = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.CHK_External_HasChamfer = New System.Windows.Forms.CheckBox()
        Me.PAN_External_SlantOut = New System.Windows.Forms.Panel()
        Me.LAB_DX14 = New System.Windows.Forms.Label()
        Me.TXT_External_InsertT = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LAB_DX13 = New System.Windows.Forms.Label()
        Me.TXT_External_InsertH = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LAB_DX10 = New System.Windows.Forms.Label()
        Me.TXT_External_Tout = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LAB_DX8 = New System.Windows.Forms.Label()
        Me.TXT_External_hst = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LAB_DX7 = New System.Windows.Forms.Label()
        Me.TXT_External_SlantOut = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LAB_DX6 = New System.Windows.Forms.Label()
        Me.TXT_External_SlantIn = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LAB_DX5 = New System.Windows.Forms.Label()
        Me.TXT_External_hr = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LAB_DX4 = New System.Windows.Forms.Label()
        Me.TXT_External_t = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CHK_ExternalJointIsInternal = New System.Windows.Forms.CheckBox()
        Me.GRB_INTERNAL = New System.Windows.Forms.GroupBox()
        Me.PAN_INTERNAL_CHAMFER = New System.Windows.Forms.Panel()
        Me.LAB_DX12 = New System.Windows.Forms.Label()
        Me.TXT_Internal_ChamferOffset = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.LAB_DX11 = New System.Windows.Forms.Label()
        Me.TXT_Internal_Chamfer = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.CBX_InternalJointType = New System.Windows.Forms.ComboBox()
        Me.LAB_DX3 = New System.Windows.Forms.Label()
        Me.TXT_Internal_Slant = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LAB_DX2 = New System.Windows.Forms.Label()
        Me.TXT_hr = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LAB_DX1 = New System.Windows.Forms.Label()
        Me.TXT_Internal_t = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LAB_DX9 = New System.Windows.Forms.Label()
        Me.TXT_L = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_TYPE = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GRB_LST.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GRB.SuspendLayout()
        Me.GRB_rCONVEX.SuspendLayout()
        Me.GRB_EXTERNAL.SuspendLayout()
        Me.PAN_EXTERNAL_CHAMFER.SuspendLayout()
        Me.PAN_External_SlantOut.SuspendLayout()
        Me.GRB_INTERNAL.SuspendLayout()
        Me.PAN_INTERNAL_CHAMFER.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GRB_LST
        '
        Me.GRB_LST.Controls.Add(Me.LST)
        Me.GRB_LST.Controls.Add(Me.BTN_ADD)
        Me.GRB_LST.Controls.Add(Me.BTN_DELETE)
        Me.GRB_LST.Controls.Add(Me.BTN_Clone)
        Me.GRB_LST.Dock = System.Windows.Forms.DockStyle.Left
        Me.GRB_LST.Location = New System.Drawing.Point(0, 0)
        Me.GRB_LST.Name = "GRB_LST"
        Me.GRB_LST.Size = New System.Drawing.Size(141, 458)
        Me.GRB_LST.TabIndex = 79
        Me.GRB_LST.TabStop = False
        Me.GRB_LST.Text = "List"
        '
        'LST
        '
        Me.LST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST.FormattingEnabled = True
        Me.LST.Location = New System.Drawing.Point(3, 16)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(135, 352)
        Me.LST.TabIndex = 0
        '
        'BTN_ADD
        '
        Me.BTN_ADD.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_ADD.Id = "dddc1645-04be-4ca9-8124-d4a01e6264c8"
        Me.BTN_ADD.Location = New System.Drawing.Point(3, 368)
        Me.BTN_ADD.Name = "BTN_ADD"
        Me.BTN_ADD.Size = New System.Drawing.Size(135, 29)
        Me.BTN_ADD.TabIndex = 45
        Me.BTN_ADD.Text = "Add"
        '
        'BTN_DELETE
        '
        Me.BTN_DELETE.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_DELETE.Enabled = False
        Me.BTN_DELETE.Id = "549e320d-2f5e-4921-ab31-04c2d9654e06"
        Me.BTN_DELETE.Location = New System.Drawing.Point(3, 397)
        Me.BTN_DELETE.Name = "BTN_DELETE"
        Me.BTN_DELETE.Size = New System.Drawing.Size(135, 29)
        Me.BTN_DELETE.TabIndex = 44
        Me.BTN_DELETE.Text = "Delete"
        '
        'BTN_Clone
        '
        Me.BTN_Clone.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Clone.Enabled = False
        Me.BTN_Clone.Id = "0b1909ed-b8da-43ff-bd3d-27dcb1c98b29"
        Me.BTN_Clone.Location = New System.Drawing.Point(3, 426)
        Me.BTN_Clone.Name = "BTN_Clone"
        Me.BTN_Clone.Size = New System.Drawing.Size(135, 29)
        Me.BTN_Clone.TabIndex = 46
        Me.BTN_Clone.Text = "Clone"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 458)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(579, 29)
        Me.Panel1.TabIndex = 80
        Me.Panel1.Text = "Panel1"
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "71510564-fbad-4462-adb0-b5186f6dce53"
        Me.BTNOk.Location = New System.Drawing.Point(403, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 29)
        Me.BTNOk.TabIndex = 43
        Me.BTNOk.Text = "OK"
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(478, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(26, 29)
        Me.Panel2.TabIndex = 45
        Me.Panel2.Text = "Panel2"
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "773f1c95-5a87-4a9e-98b3-4ff02640bd75"
        Me.BTNCancel.Location = New System.Drawing.Point(504, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 29)
        Me.BTNCancel.TabIndex = 44
        Me.BTNCancel.Text = "Cancel"
        '
        'GRB
        '
        Me.GRB.Controls.Add(Me.GRB_rCONVEX)
        Me.GRB.Controls.Add(Me.GRB_EXTERNAL)
        Me.GRB.Controls.Add(Me.GRB_INTERNAL)
        Me.GRB.Controls.Add(Me.Panel3)
        Me.GRB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB.Enabled = False
        Me.GRB.Location = New System.Drawing.Point(141, 0)
        Me.GRB.Name = "GRB"
        Me.GRB.Size = New System.Drawing.Size(438, 458)
        Me.GRB.TabIndex = 81
        Me.GRB.TabStop = False
        Me.GRB.Text = "Joint Data"
        '
        'GRB_rCONVEX
        '
        Me.GRB_rCONVEX.Controls.Add(Me.LAB_DX16)
        Me.GRB_rCONVEX.Controls.Add(Me.TXT_rCONVEX)
        Me.GRB_rCONVEX.Controls.Add(Me.Label19)
        Me.GRB_rCONVEX.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_rCONVEX.Location = New System.Drawing.Point(3, 431)
        Me.GRB_rCONVEX.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.GRB_rCONVEX.Name = "GRB_rCONVEX"
        Me.GRB_rCONVEX.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.GRB_rCONVEX.Size = New System.Drawing.Size(432, 26)
        Me.GRB_rCONVEX.TabIndex = 85
        Me.GRB_rCONVEX.TabStop = False
        Me.GRB_rCONVEX.Text = "Convex joint radius"
        Me.GRB_rCONVEX.Visible = False
        '
        'LAB_DX16
        '
        Me.LAB_DX16.Location = New System.Drawing.Point(381, 4)
        Me.LAB_DX16.Name = "LAB_DX16"
        Me.LAB_DX16.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX16.TabIndex = 146
        Me.LAB_DX16.Text = "deg"
        Me.LAB_DX16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_rCONVEX
        '
        Me.TXT_rCONVEX.Location = New System.Drawing.Point(300, 4)
        Me.TXT_rCONVEX.Name = "TXT_rCONVEX"
        Me.TXT_rCONVEX.Size = New System.Drawing.Size(78, 20)
        Me.TXT_rCONVEX.TabIndex = 145
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(146, 4)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(149, 16)
        Me.Label19.TabIndex = 144
        Me.Label19.Text = "Convex edge radius"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GRB_EXTERNAL
        '
        Me.GRB_EXTERNAL.Controls.Add(Me.PAN_EXTERNAL_CHAMFER)
        Me.GRB_EXTERNAL.Controls.Add(Me.CHK_External_HasChamfer)
        Me.GRB_EXTERNAL.Controls.Add(Me.PAN_External_SlantOut)
        Me.GRB_EXTERNAL.Controls.Add(Me.LAB_DX6)
        Me.GRB_EXTERNAL.Controls.Add(Me.TXT_External_SlantIn)
        Me.GRB_EXTERNAL.Controls.Add(Me.Label5)
        Me.GRB_EXTERNAL.Controls.Add(Me.LAB_DX5)
        Me.GRB_EXTERNAL.Controls.Add(Me.TXT_External_hr)
        Me.GRB_EXTERNAL.Controls.Add(Me.Label7)
        Me.GRB_EXTERNAL.Controls.Add(Me.LAB_DX4)
        Me.GRB_EXTERNAL.Controls.Add(Me.TXT_External_t)
        Me.GRB_EXTERNAL.Controls.Add(Me.Label10)
        Me.GRB_EXTERNAL.Controls.Add(Me.CHK_ExternalJointIsInternal)
        Me.GRB_EXTERNAL.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_EXTERNAL.Location = New System.Drawing.Point(3, 200)
        Me.GRB_EXTERNAL.Name = "GRB_EXTERNAL"
        Me.GRB_EXTERNAL.Size = New System.Drawing.Size(432, 231)
        Me.GRB_EXTERNAL.TabIndex = 84
        Me.GRB_EXTERNAL.TabStop = False
        Me.GRB_EXTERNAL.Text = "External Water Proofing Groove"
        Me.GRB_EXTERNAL.Visible = False
        '
        'PAN_EXTERNAL_CHAMFER
        '
        Me.PAN_EXTERNAL_CHAMFER.Controls.Add(Me.LAB_DX15)
        Me.PAN_EXTERNAL_CHAMFER.Controls.Add(Me.TXT_External_Chamfer)
        Me.PAN_EXTERNAL_CHAMFER.Controls.Add(Me.Label18)
        Me.PAN_EXTERNAL_CHAMFER.Enabled = False
        Me.PAN_EXTERNAL_CHAMFER.Location = New System.Drawing.Point(127, 80)
        Me.PAN_EXTERNAL_CHAMFER.Name = "PAN_EXTERNAL_CHAMFER"
        Me.PAN_EXTERNAL_CHAMFER.Size = New System.Drawing.Size(304, 22)
        Me.PAN_EXTERNAL_CHAMFER.TabIndex = 137
        '
        'LAB_DX15
        '
        Me.LAB_DX15.Location = New System.Drawing.Point(254, 2)
        Me.LAB_DX15.Name = "LAB_DX15"
        Me.LAB_DX15.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX15.TabIndex = 128
        Me.LAB_DX15.Text = "deg"
        Me.LAB_DX15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_Chamfer
        '
        Me.TXT_External_Chamfer.Location = New System.Drawing.Point(173, 1)
        Me.TXT_External_Chamfer.Name = "TXT_External_Chamfer"
        Me.TXT_External_Chamfer.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_Chamfer.TabIndex = 127
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(118, 2)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(50, 16)
        Me.Label18.TabIndex = 126
        Me.Label18.Text = "Chamfer"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_External_HasChamfer
        '
        Me.CHK_External_HasChamfer.AutoSize = True
        Me.CHK_External_HasChamfer.Location = New System.Drawing.Point(10, 82)
        Me.CHK_External_HasChamfer.Name = "CHK_External_HasChamfer"
        Me.CHK_External_HasChamfer.Size = New System.Drawing.Size(86, 17)
        Me.CHK_External_HasChamfer.TabIndex = 136
        Me.CHK_External_HasChamfer.Text = "Has chamfer"
        Me.CHK_External_HasChamfer.UseVisualStyleBackColor = True
        '
        'PAN_External_SlantOut
        '
        Me.PAN_External_SlantOut.Controls.Add(Me.LAB_DX14)
        Me.PAN_External_SlantOut.Controls.Add(Me.TXT_External_InsertT)
        Me.PAN_External_SlantOut.Controls.Add(Me.Label17)
        Me.PAN_External_SlantOut.Controls.Add(Me.LAB_DX13)
        Me.PAN_External_SlantOut.Controls.Add(Me.TXT_External_InsertH)
        Me.PAN_External_SlantOut.Controls.Add(Me.Label16)
        Me.PAN_External_SlantOut.Controls.Add(Me.LAB_DX10)
        Me.PAN_External_SlantOut.Controls.Add(Me.TXT_External_Tout)
        Me.PAN_External_SlantOut.Controls.Add(Me.Label11)
        Me.PAN_External_SlantOut.Controls.Add(Me.LAB_DX8)
        Me.PAN_External_SlantOut.Controls.Add(Me.TXT_External_hst)
        Me.PAN_External_SlantOut.Controls.Add(Me.Label6)
        Me.PAN_External_SlantOut.Controls.Add(Me.LAB_DX7)
        Me.PAN_External_SlantOut.Controls.Add(Me.TXT_External_SlantOut)
        Me.PAN_External_SlantOut.Controls.Add(Me.Label13)
        Me.PAN_External_SlantOut.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_External_SlantOut.Location = New System.Drawing.Point(3, 102)
        Me.PAN_External_SlantOut.Name = "PAN_External_SlantOut"
        Me.PAN_External_SlantOut.Size = New System.Drawing.Size(426, 126)
        Me.PAN_External_SlantOut.TabIndex = 135
        Me.PAN_External_SlantOut.Visible = False
        '
        'LAB_DX14
        '
        Me.LAB_DX14.Location = New System.Drawing.Point(378, 105)
        Me.LAB_DX14.Name = "LAB_DX14"
        Me.LAB_DX14.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX14.TabIndex = 149
        Me.LAB_DX14.Text = "deg"
        Me.LAB_DX14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_InsertT
        '
        Me.TXT_External_InsertT.Location = New System.Drawing.Point(297, 104)
        Me.TXT_External_InsertT.Name = "TXT_External_InsertT"
        Me.TXT_External_InsertT.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_InsertT.TabIndex = 148
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(195, 106)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(97, 16)
        Me.Label17.TabIndex = 147
        Me.Label17.Text = "Inner slant"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX13
        '
        Me.LAB_DX13.Location = New System.Drawing.Point(378, 82)
        Me.LAB_DX13.Name = "LAB_DX13"
        Me.LAB_DX13.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX13.TabIndex = 146
        Me.LAB_DX13.Text = "deg"
        Me.LAB_DX13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_InsertH
        '
        Me.TXT_External_InsertH.Location = New System.Drawing.Point(297, 81)
        Me.TXT_External_InsertH.Name = "TXT_External_InsertH"
        Me.TXT_External_InsertH.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_InsertH.TabIndex = 145
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(148, 83)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(144, 16)
        Me.Label16.TabIndex = 144
        Me.Label16.Text = "Inner cut length"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX10
        '
        Me.LAB_DX10.Location = New System.Drawing.Point(378, 56)
        Me.LAB_DX10.Name = "LAB_DX10"
        Me.LAB_DX10.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX10.TabIndex = 143
        Me.LAB_DX10.Text = "deg"
        Me.LAB_DX10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_Tout
        '
        Me.TXT_External_Tout.Location = New System.Drawing.Point(297, 55)
        Me.TXT_External_Tout.Name = "TXT_External_Tout"
        Me.TXT_External_Tout.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_Tout.TabIndex = 142
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(146, 57)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(146, 16)
        Me.Label11.TabIndex = 141
        Me.Label11.Text = "Outer radial offet"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX8
        '
        Me.LAB_DX8.Location = New System.Drawing.Point(378, 30)
        Me.LAB_DX8.Name = "LAB_DX8"
        Me.LAB_DX8.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX8.TabIndex = 140
        Me.LAB_DX8.Text = "deg"
        Me.LAB_DX8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_hst
        '
        Me.TXT_External_hst.Location = New System.Drawing.Point(297, 29)
        Me.TXT_External_hst.Name = "TXT_External_hst"
        Me.TXT_External_hst.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_hst.TabIndex = 139
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(64, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(228, 16)
        Me.Label6.TabIndex = 138
        Me.Label6.Text = "Distance from outerface for groove to start"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX7
        '
        Me.LAB_DX7.Location = New System.Drawing.Point(378, 4)
        Me.LAB_DX7.Name = "LAB_DX7"
        Me.LAB_DX7.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX7.TabIndex = 137
        Me.LAB_DX7.Text = "deg"
        Me.LAB_DX7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_SlantOut
        '
        Me.TXT_External_SlantOut.Location = New System.Drawing.Point(297, 3)
        Me.TXT_External_SlantOut.Name = "TXT_External_SlantOut"
        Me.TXT_External_SlantOut.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_SlantOut.TabIndex = 136
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(81, 5)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(211, 16)
        Me.Label13.TabIndex = 135
        Me.Label13.Text = "Groove Slant length external"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX6
        '
        Me.LAB_DX6.Location = New System.Drawing.Point(381, 60)
        Me.LAB_DX6.Name = "LAB_DX6"
        Me.LAB_DX6.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX6.TabIndex = 134
        Me.LAB_DX6.Text = "deg"
        Me.LAB_DX6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_SlantIn
        '
        Me.TXT_External_SlantIn.Location = New System.Drawing.Point(300, 59)
        Me.TXT_External_SlantIn.Name = "TXT_External_SlantIn"
        Me.TXT_External_SlantIn.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_SlantIn.TabIndex = 133
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(134, 61)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(161, 16)
        Me.Label5.TabIndex = 132
        Me.Label5.Text = "Groove Slant length internal"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX5
        '
        Me.LAB_DX5.Location = New System.Drawing.Point(175, 43)
        Me.LAB_DX5.Name = "LAB_DX5"
        Me.LAB_DX5.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX5.TabIndex = 131
        Me.LAB_DX5.Text = "deg"
        Me.LAB_DX5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_hr
        '
        Me.TXT_External_hr.Location = New System.Drawing.Point(94, 36)
        Me.TXT_External_hr.Name = "TXT_External_hr"
        Me.TXT_External_hr.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_hr.TabIndex = 130
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(-19, 38)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(108, 16)
        Me.Label7.TabIndex = 129
        Me.Label7.Text = "Base length"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX4
        '
        Me.LAB_DX4.Location = New System.Drawing.Point(381, 34)
        Me.LAB_DX4.Name = "LAB_DX4"
        Me.LAB_DX4.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX4.TabIndex = 128
        Me.LAB_DX4.Text = "deg"
        Me.LAB_DX4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_External_t
        '
        Me.TXT_External_t.Location = New System.Drawing.Point(300, 33)
        Me.TXT_External_t.Name = "TXT_External_t"
        Me.TXT_External_t.Size = New System.Drawing.Size(78, 20)
        Me.TXT_External_t.TabIndex = 127
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(210, 35)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(85, 16)
        Me.Label10.TabIndex = 126
        Me.Label10.Text = "thickness"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_ExternalJointIsInternal
        '
        Me.CHK_ExternalJointIsInternal.AutoSize = True
        Me.CHK_ExternalJointIsInternal.Location = New System.Drawing.Point(10, 19)
        Me.CHK_ExternalJointIsInternal.Name = "CHK_ExternalJointIsInternal"
        Me.CHK_ExternalJointIsInternal.Size = New System.Drawing.Size(108, 17)
        Me.CHK_ExternalJointIsInternal.TabIndex = 0
        Me.CHK_ExternalJointIsInternal.Text = "Groove is internal"
        Me.CHK_ExternalJointIsInternal.UseVisualStyleBackColor = True
        '
        'GRB_INTERNAL
        '
        Me.GRB_INTERNAL.Controls.Add(Me.PAN_INTERNAL_CHAMFER)
        Me.GRB_INTERNAL.Controls.Add(Me.CBX_InternalJointType)
        Me.GRB_INTERNAL.Controls.Add(Me.LAB_DX3)
        Me.GRB_INTERNAL.Controls.Add(Me.TXT_Internal_Slant)
        Me.GRB_INTERNAL.Controls.Add(Me.Label4)
        Me.GRB_INTERNAL.Controls.Add(Me.LAB_DX2)
        Me.GRB_INTERNAL.Controls.Add(Me.TXT_hr)
        Me.GRB_INTERNAL.Controls.Add(Me.Label3)
        Me.GRB_INTERNAL.Controls.Add(Me.LAB_DX1)
        Me.GRB_INTERNAL.Controls.Add(Me.TXT_Internal_t)
        Me.GRB_INTERNAL.Controls.Add(Me.Label12)
        Me.GRB_INTERNAL.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_INTERNAL.Location = New System.Drawing.Point(3, 93)
        Me.GRB_INTERNAL.Name = "GRB_INTERNAL"
        Me.GRB_INTERNAL.Size = New System.Drawing.Size(432, 107)
        Me.GRB_INTERNAL.TabIndex = 83
        Me.GRB_INTERNAL.TabStop = False
        Me.GRB_INTERNAL.Text = "Internal Groove"
        Me.GRB_INTERNAL.Visible = False
        '
        'PAN_INTERNAL_CHAMFER
        '
        Me.PAN_INTERNAL_CHAMFER.Controls.Add(Me.LAB_DX12)
        Me.PAN_INTERNAL_CHAMFER.Controls.Add(Me.TXT_Internal_ChamferOffset)
        Me.PAN_INTERNAL_CHAMFER.Controls.Add(Me.Label15)
        Me.PAN_INTERNAL_CHAMFER.Controls.Add(Me.LAB_DX11)
        Me.PAN_INTERNAL_CHAMFER.Controls.Add(Me.TXT_Internal_Chamfer)
        Me.PAN_INTERNAL_CHAMFER.Controls.Add(Me.Label14)
        Me.PAN_INTERNAL_CHAMFER.Location = New System.Drawing.Point(246, 39)
        Me.PAN_INTERNAL_CHAMFER.Name = "PAN_INTERNAL_CHAMFER"
        Me.PAN_INTERNAL_CHAMFER.Size = New System.Drawing.Size(179, 61)
        Me.PAN_INTERNAL_CHAMFER.TabIndex = 127
        Me.PAN_INTERNAL_CHAMFER.Visible = False
        '
        'LAB_DX12
        '
        Me.LAB_DX12.Location = New System.Drawing.Point(135, 33)
        Me.LAB_DX12.Name = "LAB_DX12"
        Me.LAB_DX12.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX12.TabIndex = 128
        Me.LAB_DX12.Text = "deg"
        Me.LAB_DX12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Internal_ChamferOffset
        '
        Me.TXT_Internal_ChamferOffset.Location = New System.Drawing.Point(54, 32)
        Me.TXT_Internal_ChamferOffset.Name = "TXT_Internal_ChamferOffset"
        Me.TXT_Internal_ChamferOffset.Size = New System.Drawing.Size(78, 20)
        Me.TXT_Internal_ChamferOffset.TabIndex = 127
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(12, 34)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(37, 16)
        Me.Label15.TabIndex = 126
        Me.Label15.Text = "Offset"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX11
        '
        Me.LAB_DX11.Location = New System.Drawing.Point(135, 8)
        Me.LAB_DX11.Name = "LAB_DX11"
        Me.LAB_DX11.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX11.TabIndex = 125
        Me.LAB_DX11.Text = "deg"
        Me.LAB_DX11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Internal_Chamfer
        '
        Me.TXT_Internal_Chamfer.Location = New System.Drawing.Point(54, 7)
        Me.TXT_Internal_Chamfer.Name = "TXT_Internal_Chamfer"
        Me.TXT_Internal_Chamfer.Size = New System.Drawing.Size(78, 20)
        Me.TXT_Internal_Chamfer.TabIndex = 124
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(-1, 9)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(50, 16)
        Me.Label14.TabIndex = 123
        Me.Label14.Text = "Chamfer"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_InternalJointType
        '
        Me.CBX_InternalJointType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_InternalJointType.FormattingEnabled = True
        Me.CBX_InternalJointType.Items.AddRange(New Object() {"Single slant flat groove", "Groove with chamfer"})
        Me.CBX_InternalJointType.Location = New System.Drawing.Point(245, 18)
        Me.CBX_InternalJointType.Name = "CBX_InternalJointType"
        Me.CBX_InternalJointType.Size = New System.Drawing.Size(181, 21)
        Me.CBX_InternalJointType.TabIndex = 126
        '
        'LAB_DX3
        '
        Me.LAB_DX3.Location = New System.Drawing.Point(175, 72)
        Me.LAB_DX3.Name = "LAB_DX3"
        Me.LAB_DX3.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX3.TabIndex = 125
        Me.LAB_DX3.Text = "deg"
        Me.LAB_DX3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Internal_Slant
        '
        Me.TXT_Internal_Slant.Location = New System.Drawing.Point(94, 71)
        Me.TXT_Internal_Slant.Name = "TXT_Internal_Slant"
        Me.TXT_Internal_Slant.Size = New System.Drawing.Size(78, 20)
        Me.TXT_Internal_Slant.TabIndex = 124
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 73)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 16)
        Me.Label4.TabIndex = 123
        Me.Label4.Text = "Slant length"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX2
        '
        Me.LAB_DX2.Location = New System.Drawing.Point(175, 46)
        Me.LAB_DX2.Name = "LAB_DX2"
        Me.LAB_DX2.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX2.TabIndex = 122
        Me.LAB_DX2.Text = "deg"
        Me.LAB_DX2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_hr
        '
        Me.TXT_hr.Location = New System.Drawing.Point(94, 45)
        Me.TXT_hr.Name = "TXT_hr"
        Me.TXT_hr.Size = New System.Drawing.Size(78, 20)
        Me.TXT_hr.TabIndex = 121
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 16)
        Me.Label3.TabIndex = 120
        Me.Label3.Text = "Base length"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX1
        '
        Me.LAB_DX1.Location = New System.Drawing.Point(175, 20)
        Me.LAB_DX1.Name = "LAB_DX1"
        Me.LAB_DX1.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX1.TabIndex = 119
        Me.LAB_DX1.Text = "deg"
        Me.LAB_DX1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Internal_t
        '
        Me.TXT_Internal_t.Location = New System.Drawing.Point(94, 19)
        Me.TXT_Internal_t.Name = "TXT_Internal_t"
        Me.TXT_Internal_t.Size = New System.Drawing.Size(78, 20)
        Me.TXT_Internal_t.TabIndex = 118
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(4, 21)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(85, 16)
        Me.Label12.TabIndex = 117
        Me.Label12.Text = "thickness"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LAB_DX9)
        Me.Panel3.Controls.Add(Me.TXT_L)
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.CBX_TYPE)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Controls.Add(Me.TXT_Name)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(3, 16)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(432, 77)
        Me.Panel3.TabIndex = 82
        '
        'LAB_DX9
        '
        Me.LAB_DX9.Location = New System.Drawing.Point(352, 56)
        Me.LAB_DX9.Name = "LAB_DX9"
        Me.LAB_DX9.Size = New System.Drawing.Size(49, 16)
        Me.LAB_DX9.TabIndex = 122
        Me.LAB_DX9.Text = "deg"
        Me.LAB_DX9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_L
        '
        Me.TXT_L.Location = New System.Drawing.Point(271, 55)
        Me.TXT_L.Name = "TXT_L"
        Me.TXT_L.Size = New System.Drawing.Size(78, 20)
        Me.TXT_L.TabIndex = 121
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(91, 57)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(175, 16)
        Me.Label9.TabIndex = 120
        Me.Label9.Text = "Longitudinal clearance from edges"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(7, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 16)
        Me.Label1.TabIndex = 81
        Me.Label1.Text = "Type"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_TYPE
        '
        Me.CBX_TYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_TYPE.FormattingEnabled = True
        Me.CBX_TYPE.Items.AddRange(New Object() {"None", "Flat with grooves", "Convex with grooves (not typical)", "Convex without grooves (not rec)", "Concave hinge"})
        Me.CBX_TYPE.Location = New System.Drawing.Point(91, 28)
        Me.CBX_TYPE.Name = "CBX_TYPE"
        Me.CBX_TYPE.Size = New System.Drawing.Size(258, 21)
        Me.CBX_TYPE.TabIndex = 80
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(7, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 16)
        Me.Label8.TabIndex = 79
        Me.Label8.Text = "Name"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(91, 3)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(259, 20)
        Me.TXT_Name.TabIndex = 78
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FRM_SegmentalJoint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(579, 487)
        Me.Controls.Add(Me.GRB)
        Me.Controls.Add(Me.GRB_LST)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SegmentalJoint"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Segmental Panel Joint Data"
        Me.GRB_LST.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GRB.ResumeLayout(False)
        Me.GRB_rCONVEX.ResumeLayout(False)
        Me.GRB_rCONVEX.PerformLayout()
        Me.GRB_EXTERNAL.ResumeLayout(False)
        Me.GRB_EXTERNAL.PerformLayout()
        Me.PAN_EXTERNAL_CHAMFER.ResumeLayout(False)
        Me.PAN_EXTERNAL_CHAMFER.PerformLayout()
        Me.PAN_External_SlantOut.ResumeLayout(False)
        Me.PAN_External_SlantOut.PerformLayout()
        Me.GRB_INTERNAL.ResumeLayout(False)
        Me.GRB_INTERNAL.PerformLayout()
        Me.PAN_INTERNAL_CHAMFER.ResumeLayout(False)
        Me.PAN_INTERNAL_CHAMFER.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GRB_LST As System.Windows.Forms.GroupBox
    Friend WithEvents LST As System.Windows.Forms.ListBox
    Friend WithEvents BTN_ADD As Elegant.Ui.Button
    Friend WithEvents BTN_DELETE As Elegant.Ui.Button
    Friend WithEvents BTN_Clone As Elegant.Ui.Button
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel2 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents GRB As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CBX_TYPE As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents GRB_INTERNAL As System.Windows.Forms.GroupBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents LAB_DX2 As System.Windows.Forms.Label
    Friend WithEvents TXT_hr As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX1 As System.Windows.Forms.Label
    Friend WithEvents TXT_Internal_t As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX3 As System.Windows.Forms.Label
    Friend WithEvents TXT_Internal_Slant As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GRB_EXTERNAL As System.Windows.Forms.GroupBox
    Friend WithEvents PAN_External_SlantOut As System.Windows.Forms.Panel
    Friend WithEvents LAB_DX8 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_hst As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX7 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_SlantOut As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX6 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_SlantIn As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX5 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_hr As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX4 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_t As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CHK_ExternalJointIsInternal As System.Windows.Forms.CheckBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents LAB_DX9 As System.Windows.Forms.Label
    Friend WithEvents TXT_L As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX10 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_Tout As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents PAN_INTERNAL_CHAMFER As System.Windows.Forms.Panel
    Friend WithEvents LAB_DX11 As System.Windows.Forms.Label
    Friend WithEvents TXT_Internal_Chamfer As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents CBX_InternalJointType As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_DX12 As System.Windows.Forms.Label
    Friend WithEvents TXT_Internal_ChamferOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX13 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_InsertH As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX14 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_InsertT As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents PAN_EXTERNAL_CHAMFER As System.Windows.Forms.Panel
    Friend WithEvents LAB_DX15 As System.Windows.Forms.Label
    Friend WithEvents TXT_External_Chamfer As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents CHK_External_HasChamfer As System.Windows.Forms.CheckBox
    Friend WithEvents GRB_rCONVEX As GroupBox
    Friend WithEvents LAB_DX16 As Label
    Friend WithEvents TXT_rCONVEX As TextBox
    Friend WithEvents Label19 As Label
End Class
