<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SlabSections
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_SlabSections))
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LST_ConcreteSections = New System.Windows.Forms.ListBox()
        Me.RBTN_New1 = New Elegant.Ui.Button()
        Me.RBTN_Delete1 = New Elegant.Ui.Button()
        Me.Panel_Sec_Properties = New System.Windows.Forms.Panel()
        Me.GRB_Reinf = New System.Windows.Forms.GroupBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.CBX_Ry = New System.Windows.Forms.ComboBox()
        Me.CBX_Rx = New System.Windows.Forms.ComboBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Lbl_y_dir = New System.Windows.Forms.Label()
        Me.Lbl_x_dir = New System.Windows.Forms.Label()
        Me.GRB_Sec_Prop = New System.Windows.Forms.GroupBox()
        Me.Panel_Rect = New System.Windows.Forms.Panel()
        Me.Lbl_hf = New System.Windows.Forms.Label()
        Me.TXT_Hf = New System.Windows.Forms.TextBox()
        Me.LAB_H = New System.Windows.Forms.Label()
        Me.Panel_Clearance = New System.Windows.Forms.Panel()
        Me.BTN_EST_Clearance = New System.Windows.Forms.Button()
        Me.TXT_C = New System.Windows.Forms.TextBox()
        Me.Lbl_C = New System.Windows.Forms.Label()
        Me.LAB_C = New System.Windows.Forms.Label()
        Me.PBX_Sections = New System.Windows.Forms.PictureBox()
        Me.GRB_CONC = New System.Windows.Forms.GroupBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.CBX_fyRebar = New System.Windows.Forms.ComboBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.CBX_Fc = New System.Windows.Forms.ComboBox()
        Me.CBX_RebarMat = New System.Windows.Forms.ComboBox()
        Me.LAB_Fc1 = New System.Windows.Forms.Label()
        Me.CBX_ConcMat = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LAB_Fc2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel_Sec_Properties.SuspendLayout()
        Me.GRB_Reinf.SuspendLayout()
        Me.GRB_Sec_Prop.SuspendLayout()
        Me.Panel_Rect.SuspendLayout()
        Me.Panel_Clearance.SuspendLayout()
        CType(Me.PBX_Sections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_CONC.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel2.Controls.Add(Me.TXT_Name)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(156, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(427, 25)
        Me.Panel2.TabIndex = 84
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(56, 1)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(279, 20)
        Me.TXT_Name.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Name"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTNOk)
        Me.Panel3.Controls.Add(Me.BTNCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 318)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(583, 36)
        Me.Panel3.TabIndex = 85
        '
        'BTNOk
        '
        Me.BTNOk.Id = "3a86f83f-acbc-4c3e-9f87-64a04f11347b"
        Me.BTNOk.Location = New System.Drawing.Point(416, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 34)
        Me.BTNOk.TabIndex = 68
        Me.BTNOk.Text = "OK"
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "1b1b8508-18fc-4749-a78c-73b0cd136f13"
        Me.BTNCancel.Location = New System.Drawing.Point(508, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 36)
        Me.BTNCancel.TabIndex = 69
        Me.BTNCancel.Text = "Cancel"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(156, 318)
        Me.Panel1.TabIndex = 86
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.LST_ConcreteSections)
        Me.GroupBox1.Controls.Add(Me.RBTN_New1)
        Me.GroupBox1.Controls.Add(Me.RBTN_Delete1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(156, 318)
        Me.GroupBox1.TabIndex = 69
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Slab Sections"
        '
        'LST_ConcreteSections
        '
        Me.LST_ConcreteSections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST_ConcreteSections.Location = New System.Drawing.Point(3, 16)
        Me.LST_ConcreteSections.Name = "LST_ConcreteSections"
        Me.LST_ConcreteSections.Size = New System.Drawing.Size(150, 235)
        Me.LST_ConcreteSections.TabIndex = 5
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "b332fccd-9115-4fda-9eef-d9513d7e6693"
        Me.RBTN_New1.Location = New System.Drawing.Point(3, 251)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(150, 32)
        Me.RBTN_New1.TabIndex = 6
        Me.RBTN_New1.Text = "Add New Slab Section"
        Me.RBTN_New1.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "d3be5e66-b802-4de9-8fed-ed141362436a"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(3, 283)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(150, 32)
        Me.RBTN_Delete1.TabIndex = 7
        Me.RBTN_Delete1.Text = "Delete Selected Slab Section"
        Me.RBTN_Delete1.WordWrap = True
        '
        'Panel_Sec_Properties
        '
        Me.Panel_Sec_Properties.Controls.Add(Me.GRB_Reinf)
        Me.Panel_Sec_Properties.Controls.Add(Me.GRB_Sec_Prop)
        Me.Panel_Sec_Properties.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_Sec_Properties.Location = New System.Drawing.Point(156, 107)
        Me.Panel_Sec_Properties.Name = "Panel_Sec_Properties"
        Me.Panel_Sec_Properties.Size = New System.Drawing.Size(427, 202)
        Me.Panel_Sec_Properties.TabIndex = 87
        '
        'GRB_Reinf
        '
        Me.GRB_Reinf.Controls.Add(Me.Label61)
        Me.GRB_Reinf.Controls.Add(Me.CBX_Ry)
        Me.GRB_Reinf.Controls.Add(Me.CBX_Rx)
        Me.GRB_Reinf.Controls.Add(Me.Label63)
        Me.GRB_Reinf.Controls.Add(Me.Lbl_y_dir)
        Me.GRB_Reinf.Controls.Add(Me.Lbl_x_dir)
        Me.GRB_Reinf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_Reinf.Location = New System.Drawing.Point(0, 118)
        Me.GRB_Reinf.Name = "GRB_Reinf"
        Me.GRB_Reinf.Size = New System.Drawing.Size(427, 84)
        Me.GRB_Reinf.TabIndex = 107
        Me.GRB_Reinf.TabStop = False
        Me.GRB_Reinf.Text = "Reinforcement"
        '
        'Label61
        '
        Me.Label61.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label61.Location = New System.Drawing.Point(87, 54)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(46, 18)
        Me.Label61.TabIndex = 136
        Me.Label61.Text = "Bars #"
        '
        'CBX_Ry
        '
        Me.CBX_Ry.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Ry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Ry.Location = New System.Drawing.Point(139, 51)
        Me.CBX_Ry.Name = "CBX_Ry"
        Me.CBX_Ry.Size = New System.Drawing.Size(56, 21)
        Me.CBX_Ry.TabIndex = 135
        '
        'CBX_Rx
        '
        Me.CBX_Rx.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CBX_Rx.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Rx.Location = New System.Drawing.Point(139, 27)
        Me.CBX_Rx.Name = "CBX_Rx"
        Me.CBX_Rx.Size = New System.Drawing.Size(56, 21)
        Me.CBX_Rx.TabIndex = 131
        '
        'Label63
        '
        Me.Label63.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label63.Location = New System.Drawing.Point(87, 30)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(46, 17)
        Me.Label63.TabIndex = 132
        Me.Label63.Text = "Bars #"
        '
        'Lbl_y_dir
        '
        Me.Lbl_y_dir.AutoSize = True
        Me.Lbl_y_dir.Location = New System.Drawing.Point(15, 54)
        Me.Lbl_y_dir.Name = "Lbl_y_dir"
        Me.Lbl_y_dir.Size = New System.Drawing.Size(58, 13)
        Me.Lbl_y_dir.TabIndex = 1
        Me.Lbl_y_dir.Text = "y-direction:"
        '
        'Lbl_x_dir
        '
        Me.Lbl_x_dir.AutoSize = True
        Me.Lbl_x_dir.Location = New System.Drawing.Point(15, 29)
        Me.Lbl_x_dir.Name = "Lbl_x_dir"
        Me.Lbl_x_dir.Size = New System.Drawing.Size(58, 13)
        Me.Lbl_x_dir.TabIndex = 0
        Me.Lbl_x_dir.Text = "x-direction:"
        '
        'GRB_Sec_Prop
        '
        Me.GRB_Sec_Prop.Controls.Add(Me.Panel_Rect)
        Me.GRB_Sec_Prop.Controls.Add(Me.Panel_Clearance)
        Me.GRB_Sec_Prop.Controls.Add(Me.PBX_Sections)
        Me.GRB_Sec_Prop.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Sec_Prop.Location = New System.Drawing.Point(0, 0)
        Me.GRB_Sec_Prop.Name = "GRB_Sec_Prop"
        Me.GRB_Sec_Prop.Size = New System.Drawing.Size(427, 118)
        Me.GRB_Sec_Prop.TabIndex = 106
        Me.GRB_Sec_Prop.TabStop = False
        Me.GRB_Sec_Prop.Text = "Section Properties"
        '
        'Panel_Rect
        '
        Me.Panel_Rect.Controls.Add(Me.Lbl_hf)
        Me.Panel_Rect.Controls.Add(Me.TXT_Hf)
        Me.Panel_Rect.Controls.Add(Me.LAB_H)
        Me.Panel_Rect.Location = New System.Drawing.Point(12, 31)
        Me.Panel_Rect.Name = "Panel_Rect"
        Me.Panel_Rect.Size = New System.Drawing.Size(113, 23)
        Me.Panel_Rect.TabIndex = 102
        '
        'Lbl_hf
        '
        Me.Lbl_hf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_hf.Location = New System.Drawing.Point(3, 1)
        Me.Lbl_hf.Name = "Lbl_hf"
        Me.Lbl_hf.Size = New System.Drawing.Size(24, 16)
        Me.Lbl_hf.TabIndex = 80
        Me.Lbl_hf.Text = "H"
        Me.Lbl_hf.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Hf
        '
        Me.TXT_Hf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Hf.Location = New System.Drawing.Point(39, 1)
        Me.TXT_Hf.Name = "TXT_Hf"
        Me.TXT_Hf.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Hf.TabIndex = 81
        Me.TXT_Hf.Text = "0"
        '
        'LAB_H
        '
        Me.LAB_H.Location = New System.Drawing.Point(87, 3)
        Me.LAB_H.Name = "LAB_H"
        Me.LAB_H.Size = New System.Drawing.Size(24, 16)
        Me.LAB_H.TabIndex = 82
        Me.LAB_H.Text = "in"
        '
        'Panel_Clearance
        '
        Me.Panel_Clearance.Controls.Add(Me.BTN_EST_Clearance)
        Me.Panel_Clearance.Controls.Add(Me.TXT_C)
        Me.Panel_Clearance.Controls.Add(Me.Lbl_C)
        Me.Panel_Clearance.Controls.Add(Me.LAB_C)
        Me.Panel_Clearance.Location = New System.Drawing.Point(12, 60)
        Me.Panel_Clearance.Name = "Panel_Clearance"
        Me.Panel_Clearance.Size = New System.Drawing.Size(151, 29)
        Me.Panel_Clearance.TabIndex = 105
        '
        'BTN_EST_Clearance
        '
        Me.BTN_EST_Clearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_EST_Clearance.Location = New System.Drawing.Point(110, 2)
        Me.BTN_EST_Clearance.Name = "BTN_EST_Clearance"
        Me.BTN_EST_Clearance.Size = New System.Drawing.Size(27, 22)
        Me.BTN_EST_Clearance.TabIndex = 99
        Me.BTN_EST_Clearance.Text = ">"
        Me.BTN_EST_Clearance.UseVisualStyleBackColor = False
        Me.BTN_EST_Clearance.Visible = False
        '
        'TXT_C
        '
        Me.TXT_C.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_C.Location = New System.Drawing.Point(38, 4)
        Me.TXT_C.Name = "TXT_C"
        Me.TXT_C.Size = New System.Drawing.Size(48, 20)
        Me.TXT_C.TabIndex = 102
        Me.TXT_C.Text = "0"
        '
        'Lbl_C
        '
        Me.Lbl_C.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_C.Location = New System.Drawing.Point(5, 4)
        Me.Lbl_C.Name = "Lbl_C"
        Me.Lbl_C.Size = New System.Drawing.Size(24, 16)
        Me.Lbl_C.TabIndex = 101
        Me.Lbl_C.Text = "C"
        Me.Lbl_C.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_C
        '
        Me.LAB_C.Location = New System.Drawing.Point(86, 6)
        Me.LAB_C.Name = "LAB_C"
        Me.LAB_C.Size = New System.Drawing.Size(24, 16)
        Me.LAB_C.TabIndex = 103
        Me.LAB_C.Text = "in"
        '
        'PBX_Sections
        '
        Me.PBX_Sections.Image = CType(resources.GetObject("PBX_Sections.Image"), System.Drawing.Image)
        Me.PBX_Sections.Location = New System.Drawing.Point(163, 19)
        Me.PBX_Sections.Name = "PBX_Sections"
        Me.PBX_Sections.Size = New System.Drawing.Size(258, 90)
        Me.PBX_Sections.TabIndex = 101
        Me.PBX_Sections.TabStop = False
        '
        'GRB_CONC
        '
        Me.GRB_CONC.Controls.Add(Me.Label44)
        Me.GRB_CONC.Controls.Add(Me.CBX_fyRebar)
        Me.GRB_CONC.Controls.Add(Me.Label41)
        Me.GRB_CONC.Controls.Add(Me.CBX_Fc)
        Me.GRB_CONC.Controls.Add(Me.CBX_RebarMat)
        Me.GRB_CONC.Controls.Add(Me.LAB_Fc1)
        Me.GRB_CONC.Controls.Add(Me.CBX_ConcMat)
        Me.GRB_CONC.Controls.Add(Me.Label16)
        Me.GRB_CONC.Controls.Add(Me.LAB_Fc2)
        Me.GRB_CONC.Controls.Add(Me.Label7)
        Me.GRB_CONC.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_CONC.Location = New System.Drawing.Point(156, 25)
        Me.GRB_CONC.Name = "GRB_CONC"
        Me.GRB_CONC.Size = New System.Drawing.Size(427, 82)
        Me.GRB_CONC.TabIndex = 88
        Me.GRB_CONC.TabStop = False
        Me.GRB_CONC.Text = "Concrete slab materials and options."
        '
        'Label44
        '
        Me.Label44.Location = New System.Drawing.Point(31, 46)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(87, 18)
        Me.Label44.TabIndex = 70
        Me.Label44.Text = "Rebar steel mat."
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_fyRebar
        '
        Me.CBX_fyRebar.Enabled = False
        Me.CBX_fyRebar.Items.AddRange(New Object() {"45", "60", "80"})
        Me.CBX_fyRebar.Location = New System.Drawing.Point(294, 43)
        Me.CBX_fyRebar.Name = "CBX_fyRebar"
        Me.CBX_fyRebar.Size = New System.Drawing.Size(65, 21)
        Me.CBX_fyRebar.TabIndex = 18
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(37, 22)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(81, 16)
        Me.Label41.TabIndex = 69
        Me.Label41.Text = "Concrete mat."
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Fc
        '
        Me.CBX_Fc.Enabled = False
        Me.CBX_Fc.Items.AddRange(New Object() {"3", "4", "5", "6"})
        Me.CBX_Fc.Location = New System.Drawing.Point(294, 19)
        Me.CBX_Fc.Name = "CBX_Fc"
        Me.CBX_Fc.Size = New System.Drawing.Size(65, 21)
        Me.CBX_Fc.TabIndex = 17
        '
        'CBX_RebarMat
        '
        Me.CBX_RebarMat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RebarMat.FormattingEnabled = True
        Me.CBX_RebarMat.Location = New System.Drawing.Point(132, 47)
        Me.CBX_RebarMat.Name = "CBX_RebarMat"
        Me.CBX_RebarMat.Size = New System.Drawing.Size(93, 21)
        Me.CBX_RebarMat.TabIndex = 68
        '
        'LAB_Fc1
        '
        Me.LAB_Fc1.Location = New System.Drawing.Point(361, 19)
        Me.LAB_Fc1.Name = "LAB_Fc1"
        Me.LAB_Fc1.Size = New System.Drawing.Size(40, 16)
        Me.LAB_Fc1.TabIndex = 13
        Me.LAB_Fc1.Text = "ksi"
        '
        'CBX_ConcMat
        '
        Me.CBX_ConcMat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ConcMat.FormattingEnabled = True
        Me.CBX_ConcMat.Location = New System.Drawing.Point(132, 23)
        Me.CBX_ConcMat.Name = "CBX_ConcMat"
        Me.CBX_ConcMat.Size = New System.Drawing.Size(93, 21)
        Me.CBX_ConcMat.TabIndex = 67
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(266, 21)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(24, 16)
        Me.Label16.TabIndex = 11
        Me.Label16.Text = "fc'"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Fc2
        '
        Me.LAB_Fc2.Location = New System.Drawing.Point(360, 46)
        Me.LAB_Fc2.Name = "LAB_Fc2"
        Me.LAB_Fc2.Size = New System.Drawing.Size(40, 16)
        Me.LAB_Fc2.TabIndex = 10
        Me.LAB_Fc2.Text = "ksi"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(264, 46)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(24, 16)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "fy"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FRM_SlabSections
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(583, 354)
        Me.Controls.Add(Me.Panel_Sec_Properties)
        Me.Controls.Add(Me.GRB_CONC)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SlabSections"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Slab Sections"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel_Sec_Properties.ResumeLayout(False)
        Me.GRB_Reinf.ResumeLayout(False)
        Me.GRB_Reinf.PerformLayout()
        Me.GRB_Sec_Prop.ResumeLayout(False)
        Me.Panel_Rect.ResumeLayout(False)
        Me.Panel_Rect.PerformLayout()
        Me.Panel_Clearance.ResumeLayout(False)
        Me.Panel_Clearance.PerformLayout()
        CType(Me.PBX_Sections, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_CONC.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LST_ConcreteSections As System.Windows.Forms.ListBox
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents Panel_Sec_Properties As System.Windows.Forms.Panel
    Friend WithEvents GRB_Reinf As System.Windows.Forms.GroupBox
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents CBX_Ry As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Rx As System.Windows.Forms.ComboBox
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents Lbl_y_dir As System.Windows.Forms.Label
    Friend WithEvents Lbl_x_dir As System.Windows.Forms.Label
    Friend WithEvents GRB_Sec_Prop As System.Windows.Forms.GroupBox
    Friend WithEvents Panel_Rect As System.Windows.Forms.Panel
    Friend WithEvents Lbl_hf As System.Windows.Forms.Label
    Friend WithEvents TXT_Hf As System.Windows.Forms.TextBox
    Friend WithEvents LAB_H As System.Windows.Forms.Label
    Friend WithEvents Panel_Clearance As System.Windows.Forms.Panel
    Friend WithEvents BTN_EST_Clearance As System.Windows.Forms.Button
    Friend WithEvents TXT_C As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_C As System.Windows.Forms.Label
    Friend WithEvents LAB_C As System.Windows.Forms.Label
    Friend WithEvents PBX_Sections As System.Windows.Forms.PictureBox
    Friend WithEvents GRB_CONC As System.Windows.Forms.GroupBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents CBX_fyRebar As System.Windows.Forms.ComboBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents CBX_Fc As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_RebarMat As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_Fc1 As System.Windows.Forms.Label
    Friend WithEvents CBX_ConcMat As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents LAB_Fc2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
