<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_bridgeStructure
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
        Me.BTNOk = New Elegant.Ui.Button()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.TAB_BridgeLoads = New System.Windows.Forms.TabPage()
        Me.DGV_AreaLoads = New System.Windows.Forms.DataGridView()
        Me.COL_ALOAD_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_EDIT_ALOAD = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.TAB_abutments = New System.Windows.Forms.TabPage()
        Me.DGV_abutments = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewButtonColumn1 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBoxLD = New System.Windows.Forms.GroupBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TAB_Spans = New System.Windows.Forms.TabPage()
        Me.DGV_spans = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.edit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GRB_PILE_OPTS = New System.Windows.Forms.GroupBox()
        Me.TAB_DeckGeo = New System.Windows.Forms.TabPage()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.PCB_vertical = New System.Windows.Forms.PictureBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.PICB_horizontal = New System.Windows.Forms.PictureBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button2 = New Elegant.Ui.Button()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.deckelevation = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.TXT_Z = New System.Windows.Forms.TextBox()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.LAB_L3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.DGV_pierlocations = New System.Windows.Forms.DataGridView()
        Me.Pierid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.xlocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.addpierlocation = New System.Windows.Forms.Button()
        Me.deletepierlocation = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Button1 = New Elegant.Ui.Button()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lengthdeck = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.deckcurvature = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TAB_piers = New System.Windows.Forms.TabPage()
        Me.DGV_piers = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewButtonColumn2 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TAB_BridgeLoads.SuspendLayout()
        CType(Me.DGV_AreaLoads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.TAB_abutments.SuspendLayout()
        CType(Me.DGV_abutments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TAB_Spans.SuspendLayout()
        CType(Me.DGV_spans, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TAB_DeckGeo.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        CType(Me.PCB_vertical, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox9.SuspendLayout()
        CType(Me.PICB_horizontal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.DGV_pierlocations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TAB_piers.SuspendLayout()
        CType(Me.DGV_piers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BTNOk
        '
        Me.BTNOk.Id = "6743f82b-51b5-411a-84b2-86059f4d91bb"
        Me.BTNOk.Location = New System.Drawing.Point(533, 535)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 23)
        Me.BTNOk.TabIndex = 44
        Me.BTNOk.Text = "OK"
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "44b5b478-d05c-4fba-9820-8847f12b6166"
        Me.BTNCancel.Location = New System.Drawing.Point(620, 535)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 45
        Me.BTNCancel.Text = "Cancel"
        '
        'TAB_BridgeLoads
        '
        Me.TAB_BridgeLoads.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_BridgeLoads.Controls.Add(Me.DGV_AreaLoads)
        Me.TAB_BridgeLoads.Controls.Add(Me.GroupBox4)
        Me.TAB_BridgeLoads.Location = New System.Drawing.Point(4, 22)
        Me.TAB_BridgeLoads.Name = "TAB_BridgeLoads"
        Me.TAB_BridgeLoads.Size = New System.Drawing.Size(703, 482)
        Me.TAB_BridgeLoads.TabIndex = 4
        Me.TAB_BridgeLoads.Text = "Loads"
        '
        'DGV_AreaLoads
        '
        Me.DGV_AreaLoads.AllowUserToAddRows = False
        Me.DGV_AreaLoads.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_AreaLoads.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_ALOAD_NAME, Me.COL_EDIT_ALOAD})
        Me.DGV_AreaLoads.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_AreaLoads.Location = New System.Drawing.Point(0, 0)
        Me.DGV_AreaLoads.Name = "DGV_AreaLoads"
        Me.DGV_AreaLoads.Size = New System.Drawing.Size(703, 357)
        Me.DGV_AreaLoads.TabIndex = 6
        '
        'COL_ALOAD_NAME
        '
        Me.COL_ALOAD_NAME.HeaderText = "Area load name"
        Me.COL_ALOAD_NAME.Name = "COL_ALOAD_NAME"
        Me.COL_ALOAD_NAME.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_ALOAD_NAME.Width = 120
        '
        'COL_EDIT_ALOAD
        '
        Me.COL_EDIT_ALOAD.HeaderText = "Edit Load"
        Me.COL_EDIT_ALOAD.Name = "COL_EDIT_ALOAD"
        Me.COL_EDIT_ALOAD.Width = 120
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.GroupBox7)
        Me.GroupBox4.Controls.Add(Me.GroupBox8)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox4.Location = New System.Drawing.Point(0, 357)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(703, 125)
        Me.GroupBox4.TabIndex = 5
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Add area load"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.RadioButton1)
        Me.GroupBox7.Controls.Add(Me.TextBox1)
        Me.GroupBox7.Controls.Add(Me.TextBox2)
        Me.GroupBox7.Controls.Add(Me.RadioButton2)
        Me.GroupBox7.Controls.Add(Me.RadioButton3)
        Me.GroupBox7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox7.Location = New System.Drawing.Point(158, 35)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(308, 69)
        Me.GroupBox7.TabIndex = 45
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Apply Changes to Stages"
        '
        'RadioButton1
        '
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(6, 19)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(107, 17)
        Me.RadioButton1.TabIndex = 4
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "All DesignSections(nSectionCur).Stages"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(87, 43)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(48, 20)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.Text = "0"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(158, 43)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(48, 20)
        Me.TextBox2.TabIndex = 3
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(119, 18)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(120, 18)
        Me.RadioButton2.TabIndex = 0
        Me.RadioButton2.Text = "This Stage Only"
        Me.RadioButton2.UseVisualStyleBackColor = False
        '
        'RadioButton3
        '
        Me.RadioButton3.Location = New System.Drawing.Point(5, 42)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(168, 22)
        Me.RadioButton3.TabIndex = 1
        Me.RadioButton3.Text = "From Stage                      to"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.CheckBox2)
        Me.GroupBox8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox8.Location = New System.Drawing.Point(15, 35)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(137, 68)
        Me.GroupBox8.TabIndex = 44
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Activate/Deactivate"
        '
        'CheckBox2
        '
        Me.CheckBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBox2.Location = New System.Drawing.Point(3, 16)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(131, 49)
        Me.CheckBox2.TabIndex = 0
        Me.CheckBox2.Text = "Activate for this Stage (All Design Sections)"
        Me.CheckBox2.UseVisualStyleBackColor = False
        '
        'TAB_abutments
        '
        Me.TAB_abutments.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_abutments.Controls.Add(Me.DGV_abutments)
        Me.TAB_abutments.Controls.Add(Me.GroupBoxLD)
        Me.TAB_abutments.Controls.Add(Me.Label27)
        Me.TAB_abutments.Location = New System.Drawing.Point(4, 22)
        Me.TAB_abutments.Name = "TAB_abutments"
        Me.TAB_abutments.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_abutments.Size = New System.Drawing.Size(703, 482)
        Me.TAB_abutments.TabIndex = 3
        Me.TAB_abutments.Text = "abutments"
        '
        'DGV_abutments
        '
        Me.DGV_abutments.AllowUserToAddRows = False
        Me.DGV_abutments.AllowUserToDeleteRows = False
        Me.DGV_abutments.AllowUserToResizeColumns = False
        Me.DGV_abutments.AllowUserToResizeRows = False
        Me.DGV_abutments.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_abutments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_abutments.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewButtonColumn1})
        Me.DGV_abutments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_abutments.Location = New System.Drawing.Point(3, 20)
        Me.DGV_abutments.Name = "DGV_abutments"
        Me.DGV_abutments.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_abutments.Size = New System.Drawing.Size(697, 407)
        Me.DGV_abutments.TabIndex = 5
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Abutment Id"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewButtonColumn1
        '
        Me.DataGridViewButtonColumn1.HeaderText = "Edit Section"
        Me.DataGridViewButtonColumn1.Name = "DataGridViewButtonColumn1"
        '
        'GroupBoxLD
        '
        Me.GroupBoxLD.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBoxLD.Location = New System.Drawing.Point(3, 427)
        Me.GroupBoxLD.Name = "GroupBoxLD"
        Me.GroupBoxLD.Size = New System.Drawing.Size(697, 52)
        Me.GroupBoxLD.TabIndex = 4
        Me.GroupBoxLD.TabStop = False
        '
        'Label27
        '
        Me.Label27.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label27.Location = New System.Drawing.Point(3, 3)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(697, 17)
        Me.Label27.TabIndex = 3
        Me.Label27.Text = "All coordinates are local to the pile cap (footing center)"
        '
        'TAB_Spans
        '
        Me.TAB_Spans.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_Spans.Controls.Add(Me.DGV_spans)
        Me.TAB_Spans.Controls.Add(Me.Label9)
        Me.TAB_Spans.Controls.Add(Me.GRB_PILE_OPTS)
        Me.TAB_Spans.Location = New System.Drawing.Point(4, 22)
        Me.TAB_Spans.Name = "TAB_Spans"
        Me.TAB_Spans.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_Spans.Size = New System.Drawing.Size(703, 482)
        Me.TAB_Spans.TabIndex = 2
        Me.TAB_Spans.Text = "Spans"
        '
        'DGV_spans
        '
        Me.DGV_spans.AllowUserToAddRows = False
        Me.DGV_spans.AllowUserToDeleteRows = False
        Me.DGV_spans.AllowUserToResizeColumns = False
        Me.DGV_spans.AllowUserToResizeRows = False
        Me.DGV_spans.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_spans.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_spans.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn4, Me.edit})
        Me.DGV_spans.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_spans.Location = New System.Drawing.Point(3, 20)
        Me.DGV_spans.Name = "DGV_spans"
        Me.DGV_spans.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_spans.Size = New System.Drawing.Size(697, 399)
        Me.DGV_spans.TabIndex = 3
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Span Id"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'edit
        '
        Me.edit.HeaderText = "Edit Section"
        Me.edit.Name = "edit"
        '
        'Label9
        '
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label9.Location = New System.Drawing.Point(3, 3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(697, 17)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "All coordinates are local to the pile cap (footing center)"
        '
        'GRB_PILE_OPTS
        '
        Me.GRB_PILE_OPTS.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GRB_PILE_OPTS.Location = New System.Drawing.Point(3, 419)
        Me.GRB_PILE_OPTS.Name = "GRB_PILE_OPTS"
        Me.GRB_PILE_OPTS.Size = New System.Drawing.Size(697, 60)
        Me.GRB_PILE_OPTS.TabIndex = 1
        Me.GRB_PILE_OPTS.TabStop = False
        '
        'TAB_DeckGeo
        '
        Me.TAB_DeckGeo.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_DeckGeo.Controls.Add(Me.GroupBox10)
        Me.TAB_DeckGeo.Controls.Add(Me.GroupBox9)
        Me.TAB_DeckGeo.Controls.Add(Me.GroupBox2)
        Me.TAB_DeckGeo.Controls.Add(Me.GroupBox1)
        Me.TAB_DeckGeo.Controls.Add(Me.GroupBox6)
        Me.TAB_DeckGeo.Controls.Add(Me.GroupBox5)
        Me.TAB_DeckGeo.Controls.Add(Me.Label21)
        Me.TAB_DeckGeo.Controls.Add(Me.TXT_Name)
        Me.TAB_DeckGeo.Location = New System.Drawing.Point(4, 22)
        Me.TAB_DeckGeo.Name = "TAB_DeckGeo"
        Me.TAB_DeckGeo.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_DeckGeo.Size = New System.Drawing.Size(703, 482)
        Me.TAB_DeckGeo.TabIndex = 0
        Me.TAB_DeckGeo.Text = "General"
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.PCB_vertical)
        Me.GroupBox10.Location = New System.Drawing.Point(365, 116)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(332, 123)
        Me.GroupBox10.TabIndex = 60
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Vertical Geometry"
        '
        'PCB_vertical
        '
        Me.PCB_vertical.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PCB_vertical.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PCB_vertical.InitialImage = Nothing
        Me.PCB_vertical.Location = New System.Drawing.Point(3, 16)
        Me.PCB_vertical.Name = "PCB_vertical"
        Me.PCB_vertical.Size = New System.Drawing.Size(326, 104)
        Me.PCB_vertical.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PCB_vertical.TabIndex = 2
        Me.PCB_vertical.TabStop = False
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.PICB_horizontal)
        Me.GroupBox9.Location = New System.Drawing.Point(12, 282)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(313, 174)
        Me.GroupBox9.TabIndex = 59
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Horizontal Geometry"
        '
        'PICB_horizontal
        '
        Me.PICB_horizontal.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PICB_horizontal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PICB_horizontal.InitialImage = Nothing
        Me.PICB_horizontal.Location = New System.Drawing.Point(3, 16)
        Me.PICB_horizontal.Name = "PICB_horizontal"
        Me.PICB_horizontal.Size = New System.Drawing.Size(307, 155)
        Me.PICB_horizontal.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PICB_horizontal.TabIndex = 2
        Me.PICB_horizontal.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button2)
        Me.GroupBox2.Controls.Add(Me.CheckBox4)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.deckelevation)
        Me.GroupBox2.Location = New System.Drawing.Point(365, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(319, 104)
        Me.GroupBox2.TabIndex = 58
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Vertical deck geometry"
        '
        'Button2
        '
        Me.Button2.Id = "0cc49752-f20e-46c0-9506-a6dafff59be0"
        Me.Button2.Location = New System.Drawing.Point(6, 72)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(229, 23)
        Me.Button2.TabIndex = 58
        Me.Button2.Text = "Edit vertical deck Geometry"
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(6, 47)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(171, 17)
        Me.CheckBox4.TabIndex = 8
        Me.CheckBox4.Text = "User defined vertical Geometry"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 25)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(119, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Deck Elevation ""e"" (%):"
        '
        'deckelevation
        '
        Me.deckelevation.Location = New System.Drawing.Point(155, 21)
        Me.deckelevation.Name = "deckelevation"
        Me.deckelevation.Size = New System.Drawing.Size(85, 20)
        Me.deckelevation.TabIndex = 6
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TXT_X)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.LAB_L2)
        Me.GroupBox1.Controls.Add(Me.TXT_Z)
        Me.GroupBox1.Controls.Add(Me.TXT_Y)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.LAB_L1)
        Me.GroupBox1.Controls.Add(Me.LAB_L3)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 40)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(319, 83)
        Me.GroupBox1.TabIndex = 57
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Deck Properties"
        '
        'TXT_X
        '
        Me.TXT_X.Location = New System.Drawing.Point(22, 49)
        Me.TXT_X.Name = "TXT_X"
        Me.TXT_X.Size = New System.Drawing.Size(48, 20)
        Me.TXT_X.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(184, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Deck Initial point(Global Coordinates):"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(16, 16)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "X"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(175, 49)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(32, 20)
        Me.LAB_L2.TabIndex = 21
        Me.LAB_L2.Text = "ft"
        Me.LAB_L2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Z
        '
        Me.TXT_Z.Location = New System.Drawing.Point(127, 49)
        Me.TXT_Z.Name = "TXT_Z"
        Me.TXT_Z.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Z.TabIndex = 16
        '
        'TXT_Y
        '
        Me.TXT_Y.Location = New System.Drawing.Point(223, 50)
        Me.TXT_Y.Name = "TXT_Y"
        Me.TXT_Y.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Y.TabIndex = 17
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(111, 49)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 16)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Z"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(70, 49)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(32, 20)
        Me.LAB_L1.TabIndex = 20
        Me.LAB_L1.Text = "ft"
        Me.LAB_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_L3
        '
        Me.LAB_L3.Location = New System.Drawing.Point(271, 50)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(18, 20)
        Me.LAB_L3.TabIndex = 23
        Me.LAB_L3.Text = "ft"
        Me.LAB_L3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(207, 50)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(16, 16)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "Y"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.DGV_pierlocations)
        Me.GroupBox6.Controls.Add(Me.addpierlocation)
        Me.GroupBox6.Controls.Add(Me.deletepierlocation)
        Me.GroupBox6.Location = New System.Drawing.Point(365, 263)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(332, 213)
        Me.GroupBox6.TabIndex = 56
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Pier Locations"
        '
        'DGV_pierlocations
        '
        Me.DGV_pierlocations.AllowUserToAddRows = False
        Me.DGV_pierlocations.AllowUserToResizeColumns = False
        Me.DGV_pierlocations.AllowUserToResizeRows = False
        Me.DGV_pierlocations.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_pierlocations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_pierlocations.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Pierid, Me.xlocation})
        Me.DGV_pierlocations.Location = New System.Drawing.Point(8, 19)
        Me.DGV_pierlocations.Name = "DGV_pierlocations"
        Me.DGV_pierlocations.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_pierlocations.Size = New System.Drawing.Size(318, 149)
        Me.DGV_pierlocations.TabIndex = 2
        '
        'Pierid
        '
        Me.Pierid.HeaderText = "Pier Id"
        Me.Pierid.Name = "Pierid"
        Me.Pierid.ReadOnly = True
        '
        'xlocation
        '
        Me.xlocation.HeaderText = "Location (Li at deck Length)"
        Me.xlocation.Name = "xlocation"
        '
        'addpierlocation
        '
        Me.addpierlocation.Location = New System.Drawing.Point(174, 173)
        Me.addpierlocation.Name = "addpierlocation"
        Me.addpierlocation.Size = New System.Drawing.Size(75, 23)
        Me.addpierlocation.TabIndex = 1
        Me.addpierlocation.Text = "Add Pier"
        Me.addpierlocation.UseVisualStyleBackColor = True
        '
        'deletepierlocation
        '
        Me.deletepierlocation.Location = New System.Drawing.Point(93, 173)
        Me.deletepierlocation.Name = "deletepierlocation"
        Me.deletepierlocation.Size = New System.Drawing.Size(75, 23)
        Me.deletepierlocation.TabIndex = 0
        Me.deletepierlocation.Text = "Delete Pier"
        Me.deletepierlocation.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Button1)
        Me.GroupBox5.Controls.Add(Me.CheckBox3)
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Controls.Add(Me.lengthdeck)
        Me.GroupBox5.Controls.Add(Me.Label4)
        Me.GroupBox5.Controls.Add(Me.deckcurvature)
        Me.GroupBox5.Location = New System.Drawing.Point(6, 129)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(319, 135)
        Me.GroupBox5.TabIndex = 55
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "plan view deck geometry"
        '
        'Button1
        '
        Me.Button1.Id = "09f7de78-2d85-4c90-befd-3104fc818970"
        Me.Button1.Location = New System.Drawing.Point(10, 101)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(229, 23)
        Me.Button1.TabIndex = 58
        Me.Button1.Text = "Edit plan view Geometry"
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(10, 76)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(181, 17)
        Me.CheckBox3.TabIndex = 8
        Me.CheckBox3.Text = "point defined plan view geometry"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(33, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(105, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Deck Length ""L""(m):"
        '
        'lengthdeck
        '
        Me.lengthdeck.Location = New System.Drawing.Point(154, 22)
        Me.lengthdeck.Name = "lengthdeck"
        Me.lengthdeck.Size = New System.Drawing.Size(85, 20)
        Me.lengthdeck.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(145, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Deck Curvature ""1/R"" (1/m):"
        '
        'deckcurvature
        '
        Me.deckcurvature.Location = New System.Drawing.Point(154, 50)
        Me.deckcurvature.Name = "deckcurvature"
        Me.deckcurvature.Size = New System.Drawing.Size(85, 20)
        Me.deckcurvature.TabIndex = 5
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(6, 16)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(80, 16)
        Me.Label21.TabIndex = 26
        Me.Label21.Text = "Name"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(92, 14)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(156, 20)
        Me.TXT_Name.TabIndex = 1
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TAB_DeckGeo)
        Me.TabControl1.Controls.Add(Me.TAB_Spans)
        Me.TabControl1.Controls.Add(Me.TAB_piers)
        Me.TabControl1.Controls.Add(Me.TAB_abutments)
        Me.TabControl1.Controls.Add(Me.TAB_BridgeLoads)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(711, 508)
        Me.TabControl1.TabIndex = 41
        '
        'TAB_piers
        '
        Me.TAB_piers.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TAB_piers.Controls.Add(Me.DGV_piers)
        Me.TAB_piers.Controls.Add(Me.GroupBox3)
        Me.TAB_piers.Controls.Add(Me.Label7)
        Me.TAB_piers.Location = New System.Drawing.Point(4, 22)
        Me.TAB_piers.Name = "TAB_piers"
        Me.TAB_piers.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_piers.Size = New System.Drawing.Size(703, 482)
        Me.TAB_piers.TabIndex = 1
        Me.TAB_piers.Text = "Piers"
        '
        'DGV_piers
        '
        Me.DGV_piers.AllowUserToAddRows = False
        Me.DGV_piers.AllowUserToDeleteRows = False
        Me.DGV_piers.AllowUserToResizeColumns = False
        Me.DGV_piers.AllowUserToResizeRows = False
        Me.DGV_piers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_piers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_piers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn5, Me.DataGridViewButtonColumn2})
        Me.DGV_piers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_piers.Location = New System.Drawing.Point(3, 20)
        Me.DGV_piers.Name = "DGV_piers"
        Me.DGV_piers.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_piers.Size = New System.Drawing.Size(697, 399)
        Me.DGV_piers.TabIndex = 5
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "Pier Id"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        '
        'DataGridViewButtonColumn2
        '
        Me.DataGridViewButtonColumn2.HeaderText = "Edit Section"
        Me.DataGridViewButtonColumn2.Name = "DataGridViewButtonColumn2"
        '
        'GroupBox3
        '
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox3.Location = New System.Drawing.Point(3, 419)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(697, 60)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        '
        'Label7
        '
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label7.Location = New System.Drawing.Point(3, 3)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(697, 17)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "All coordinates are local to the pile cap (footing center)"
        '
        'FRM_bridgeStructure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(739, 573)
        Me.Controls.Add(Me.BTNCancel)
        Me.Controls.Add(Me.BTNOk)
        Me.Controls.Add(Me.TabControl1)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_bridgeStructure"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Bridge Structure Options "
        Me.TAB_BridgeLoads.ResumeLayout(False)
        CType(Me.DGV_AreaLoads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.TAB_abutments.ResumeLayout(False)
        CType(Me.DGV_abutments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TAB_Spans.ResumeLayout(False)
        CType(Me.DGV_spans, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TAB_DeckGeo.ResumeLayout(False)
        Me.TAB_DeckGeo.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        CType(Me.PCB_vertical, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox9.ResumeLayout(False)
        CType(Me.PICB_horizontal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        CType(Me.DGV_pierlocations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TAB_piers.ResumeLayout(False)
        CType(Me.DGV_piers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents TAB_BridgeLoads As TabPage
    Friend WithEvents DGV_AreaLoads As DataGridView
    Friend WithEvents COL_ALOAD_NAME As DataGridViewTextBoxColumn
    Friend WithEvents COL_EDIT_ALOAD As DataGridViewButtonColumn
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents TAB_abutments As TabPage
    Friend WithEvents GroupBoxLD As GroupBox
    Friend WithEvents Label27 As Label
    Friend WithEvents TAB_Spans As TabPage
    Friend WithEvents TAB_DeckGeo As TabPage
    Friend WithEvents Label21 As Label
    Friend WithEvents TXT_Name As TextBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents deckelevation As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents deckcurvature As TextBox
    Friend WithEvents lengthdeck As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents DGV_pierlocations As DataGridView
    Friend WithEvents Pierid As DataGridViewTextBoxColumn
    Friend WithEvents xlocation As DataGridViewTextBoxColumn
    Friend WithEvents addpierlocation As Button
    Friend WithEvents deletepierlocation As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents GRB_PILE_OPTS As GroupBox
    Friend WithEvents DGV_spans As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents edit As DataGridViewButtonColumn
    Friend WithEvents TAB_piers As TabPage
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents DGV_piers As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn5 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewButtonColumn2 As DataGridViewButtonColumn
    Friend WithEvents DGV_abutments As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewButtonColumn1 As DataGridViewButtonColumn
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents RadioButton3 As RadioButton
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TXT_X As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents LAB_L2 As Label
    Friend WithEvents TXT_Z As TextBox
    Friend WithEvents TXT_Y As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents LAB_L1 As Label
    Friend WithEvents LAB_L3 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents GroupBox10 As GroupBox
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Button2 As Elegant.Ui.Button
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents Button1 As Elegant.Ui.Button
    Friend WithEvents PCB_vertical As PictureBox
    Friend WithEvents PICB_horizontal As PictureBox
End Class
