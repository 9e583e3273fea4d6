<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_LoadTest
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNok = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BTNcancel = New Elegant.Ui.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTN_ReverseP = New Elegant.Ui.Button()
        Me.BTN_ReverseY = New Elegant.Ui.Button()
        Me.BTN_MoveTo0 = New Elegant.Ui.Button()
        Me.BTN_DeleteAll = New Elegant.Ui.Button()
        Me.BTN_DeleteLayer = New Elegant.Ui.Button()
        Me.RBTN_Insert = New Elegant.Ui.Button()
        Me.EfgGroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BoringList = New System.Windows.Forms.ListBox()
        Me.RBTN_Add = New Elegant.Ui.Button()
        Me.RBTN_Delete = New Elegant.Ui.Button()
        Me.BTN_Import = New Elegant.Ui.Button()
        Me.EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CHK_IsTension = New System.Windows.Forms.CheckBox()
        Me.Label222 = New Elegant.Ui.Label()
        Me.CBX_LoadTestType = New System.Windows.Forms.ComboBox()
        Me.Label8 = New Elegant.Ui.Label()
        Me.MyDate = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New Elegant.Ui.Label()
        Me.TXT_Operator = New Elegant.Ui.TextBox()
        Me.Label1 = New Elegant.Ui.Label()
        Me.TXT_Company = New Elegant.Ui.TextBox()
        Me.TXT_Name = New Elegant.Ui.TextBox()
        Me.Label5 = New Elegant.Ui.Label()
        Me.EfgGroupBox3 = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_EL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_OCR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.BTN_CONS = New Elegant.Ui.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.EfgGroupBox1.SuspendLayout()
        Me.EfgGroupBox2.SuspendLayout()
        Me.EfgGroupBox3.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNok)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTNcancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 510)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(682, 26)
        Me.Panel1.TabIndex = 34
        '
        'BTNok
        '
        Me.BTNok.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNok.Id = "7c79c44f-e7b0-4118-9e35-2a1425553ba0"
        Me.BTNok.Location = New System.Drawing.Point(514, 0)
        Me.BTNok.Name = "BTNok"
        Me.BTNok.Size = New System.Drawing.Size(75, 26)
        Me.BTNok.TabIndex = 31
        Me.BTNok.Text = "OK"
        Me.BTNok.WordWrap = True
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(589, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(18, 26)
        Me.Panel2.TabIndex = 33
        '
        'BTNcancel
        '
        Me.BTNcancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNcancel.Id = "1a8866b4-ae3d-46db-b673-d3b48fbddec2"
        Me.BTNcancel.Location = New System.Drawing.Point(607, 0)
        Me.BTNcancel.Name = "BTNcancel"
        Me.BTNcancel.Size = New System.Drawing.Size(75, 26)
        Me.BTNcancel.TabIndex = 32
        Me.BTNcancel.Text = "Cancel"
        Me.BTNcancel.WordWrap = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel3.Controls.Add(Me.BTN_CONS)
        Me.Panel3.Controls.Add(Me.BTN_ReverseP)
        Me.Panel3.Controls.Add(Me.BTN_ReverseY)
        Me.Panel3.Controls.Add(Me.BTN_MoveTo0)
        Me.Panel3.Controls.Add(Me.BTN_DeleteAll)
        Me.Panel3.Controls.Add(Me.BTN_DeleteLayer)
        Me.Panel3.Controls.Add(Me.RBTN_Insert)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(116, 466)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(566, 44)
        Me.Panel3.TabIndex = 32
        '
        'BTN_ReverseP
        '
        Me.BTN_ReverseP.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_ReverseP.Id = "cdbb587c-7bcd-4482-ae62-4c8be5458cb4"
        Me.BTN_ReverseP.Location = New System.Drawing.Point(360, 0)
        Me.BTN_ReverseP.Name = "BTN_ReverseP"
        Me.BTN_ReverseP.Size = New System.Drawing.Size(85, 44)
        Me.BTN_ReverseP.TabIndex = 23
        Me.BTN_ReverseP.Text = "Reverse P values"
        Me.BTN_ReverseP.WordWrap = True
        '
        'BTN_ReverseY
        '
        Me.BTN_ReverseY.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_ReverseY.Id = "33fec5fb-201a-4299-8cd2-4579c2f14e9d"
        Me.BTN_ReverseY.Location = New System.Drawing.Point(275, 0)
        Me.BTN_ReverseY.Name = "BTN_ReverseY"
        Me.BTN_ReverseY.Size = New System.Drawing.Size(85, 44)
        Me.BTN_ReverseY.TabIndex = 22
        Me.BTN_ReverseY.Text = "Reverse Y values"
        Me.BTN_ReverseY.WordWrap = True
        '
        'BTN_MoveTo0
        '
        Me.BTN_MoveTo0.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_MoveTo0.Id = "8c0a323c-7270-4649-9ab0-f2db304d8924"
        Me.BTN_MoveTo0.Location = New System.Drawing.Point(190, 0)
        Me.BTN_MoveTo0.Name = "BTN_MoveTo0"
        Me.BTN_MoveTo0.Size = New System.Drawing.Size(85, 44)
        Me.BTN_MoveTo0.TabIndex = 21
        Me.BTN_MoveTo0.Text = "Move initial point to 0 dz"
        Me.BTN_MoveTo0.WordWrap = True
        '
        'BTN_DeleteAll
        '
        Me.BTN_DeleteAll.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_DeleteAll.Id = "447310be-99b7-48d1-900e-302045d96062"
        Me.BTN_DeleteAll.Location = New System.Drawing.Point(116, 0)
        Me.BTN_DeleteAll.Name = "BTN_DeleteAll"
        Me.BTN_DeleteAll.Size = New System.Drawing.Size(74, 44)
        Me.BTN_DeleteAll.TabIndex = 20
        Me.BTN_DeleteAll.Text = "Delete all points"
        Me.BTN_DeleteAll.WordWrap = True
        '
        'BTN_DeleteLayer
        '
        Me.BTN_DeleteLayer.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_DeleteLayer.Id = "c63e9579-89c2-4354-bd59-4b324a20f541"
        Me.BTN_DeleteLayer.Location = New System.Drawing.Point(54, 0)
        Me.BTN_DeleteLayer.Name = "BTN_DeleteLayer"
        Me.BTN_DeleteLayer.Size = New System.Drawing.Size(62, 44)
        Me.BTN_DeleteLayer.TabIndex = 19
        Me.BTN_DeleteLayer.Text = "Delete point"
        Me.BTN_DeleteLayer.WordWrap = True
        '
        'RBTN_Insert
        '
        Me.RBTN_Insert.Dock = System.Windows.Forms.DockStyle.Left
        Me.RBTN_Insert.Id = "85e2eb23-6c91-4418-87c4-7103a2fe92ef"
        Me.RBTN_Insert.Location = New System.Drawing.Point(0, 0)
        Me.RBTN_Insert.Name = "RBTN_Insert"
        Me.RBTN_Insert.Size = New System.Drawing.Size(54, 44)
        Me.RBTN_Insert.TabIndex = 17
        Me.RBTN_Insert.Text = "Insert point"
        Me.RBTN_Insert.WordWrap = True
        '
        'EfgGroupBox1
        '
        Me.EfgGroupBox1.Controls.Add(Me.BoringList)
        Me.EfgGroupBox1.Controls.Add(Me.RBTN_Add)
        Me.EfgGroupBox1.Controls.Add(Me.RBTN_Delete)
        Me.EfgGroupBox1.Controls.Add(Me.BTN_Import)
        Me.EfgGroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.EfgGroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox1.Name = "EfgGroupBox1"
        Me.EfgGroupBox1.Size = New System.Drawing.Size(116, 510)
        Me.EfgGroupBox1.TabIndex = 33
        Me.EfgGroupBox1.TabStop = False
        Me.EfgGroupBox1.Text = "Test Records"
        '
        'BoringList
        '
        Me.BoringList.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.BoringList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BoringList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BoringList.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.BoringList.Location = New System.Drawing.Point(3, 16)
        Me.BoringList.Name = "BoringList"
        Me.BoringList.Size = New System.Drawing.Size(110, 386)
        Me.BoringList.TabIndex = 10
        '
        'RBTN_Add
        '
        Me.RBTN_Add.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Add.Id = "0a1af526-9d7f-46ef-9646-76b010be71fb"
        Me.RBTN_Add.Location = New System.Drawing.Point(3, 402)
        Me.RBTN_Add.Name = "RBTN_Add"
        Me.RBTN_Add.Size = New System.Drawing.Size(110, 35)
        Me.RBTN_Add.TabIndex = 11
        Me.RBTN_Add.Text = "Add New Record"
        '
        'RBTN_Delete
        '
        Me.RBTN_Delete.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete.Id = "276055c7-d440-434d-a745-0dabbb9b4fa3"
        Me.RBTN_Delete.Location = New System.Drawing.Point(3, 437)
        Me.RBTN_Delete.Name = "RBTN_Delete"
        Me.RBTN_Delete.Size = New System.Drawing.Size(110, 35)
        Me.RBTN_Delete.TabIndex = 12
        Me.RBTN_Delete.Text = "Delete Selected Record"
        Me.RBTN_Delete.WordWrap = True
        '
        'BTN_Import
        '
        Me.BTN_Import.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Import.Id = "d2e355ff-057e-4221-9ae4-4c71d1eb8f49"
        Me.BTN_Import.Location = New System.Drawing.Point(3, 472)
        Me.BTN_Import.Name = "BTN_Import"
        Me.BTN_Import.Size = New System.Drawing.Size(110, 35)
        Me.BTN_Import.TabIndex = 13
        Me.BTN_Import.Text = "Import from tab delimited file"
        Me.BTN_Import.WordWrap = True
        '
        'EfgGroupBox2
        '
        Me.EfgGroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.EfgGroupBox2.Controls.Add(Me.CHK_IsTension)
        Me.EfgGroupBox2.Controls.Add(Me.Label222)
        Me.EfgGroupBox2.Controls.Add(Me.CBX_LoadTestType)
        Me.EfgGroupBox2.Controls.Add(Me.Label8)
        Me.EfgGroupBox2.Controls.Add(Me.MyDate)
        Me.EfgGroupBox2.Controls.Add(Me.Label6)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Operator)
        Me.EfgGroupBox2.Controls.Add(Me.Label1)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Company)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Name)
        Me.EfgGroupBox2.Controls.Add(Me.Label5)
        Me.EfgGroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox2.Location = New System.Drawing.Point(116, 0)
        Me.EfgGroupBox2.Name = "EfgGroupBox2"
        Me.EfgGroupBox2.Size = New System.Drawing.Size(566, 109)
        Me.EfgGroupBox2.TabIndex = 35
        Me.EfgGroupBox2.TabStop = False
        Me.EfgGroupBox2.Text = "1. General Load Test Information - Coordinates"
        '
        'CHK_IsTension
        '
        Me.CHK_IsTension.AutoSize = True
        Me.CHK_IsTension.Location = New System.Drawing.Point(82, 91)
        Me.CHK_IsTension.Name = "CHK_IsTension"
        Me.CHK_IsTension.Size = New System.Drawing.Size(114, 17)
        Me.CHK_IsTension.TabIndex = 20
        Me.CHK_IsTension.Text = "Is tension load test"
        Me.CHK_IsTension.UseVisualStyleBackColor = True
        '
        'Label222
        '
        Me.Label222.Location = New System.Drawing.Point(12, 67)
        Me.Label222.Name = "Label222"
        Me.Label222.Size = New System.Drawing.Size(65, 17)
        Me.Label222.TabIndex = 19
        Me.Label222.Text = "Test type"
        Me.Label222.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_LoadTestType
        '
        Me.CBX_LoadTestType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_LoadTestType.FormattingEnabled = True
        Me.CBX_LoadTestType.Items.AddRange(New Object() {"Static", "Osterberg", "Statnamic", "CapWap"})
        Me.CBX_LoadTestType.Location = New System.Drawing.Point(81, 65)
        Me.CBX_LoadTestType.Name = "CBX_LoadTestType"
        Me.CBX_LoadTestType.Size = New System.Drawing.Size(166, 21)
        Me.CBX_LoadTestType.TabIndex = 18
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(251, 69)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(65, 17)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Date"
        Me.Label8.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'MyDate
        '
        Me.MyDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.MyDate.Location = New System.Drawing.Point(319, 69)
        Me.MyDate.Name = "MyDate"
        Me.MyDate.Size = New System.Drawing.Size(187, 20)
        Me.MyDate.TabIndex = 16
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(319, 42)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 17)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Inspector"
        Me.Label6.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Operator
        '
        Me.TXT_Operator.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Operator.Id = "cb3fd63f-02fd-467a-8757-64c88e4a98d1"
        Me.TXT_Operator.Location = New System.Drawing.Point(386, 40)
        Me.TXT_Operator.Name = "TXT_Operator"
        Me.TXT_Operator.Size = New System.Drawing.Size(121, 21)
        Me.TXT_Operator.TabIndex = 14
        Me.TXT_Operator.Text = " "
        Me.TXT_Operator.TextEditorWidth = 115
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 17)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Company"
        Me.Label1.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Company
        '
        Me.TXT_Company.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Company.Id = "0ca1cd7e-93a9-4dfa-909a-d879ee4d750b"
        Me.TXT_Company.Location = New System.Drawing.Point(81, 40)
        Me.TXT_Company.Name = "TXT_Company"
        Me.TXT_Company.Size = New System.Drawing.Size(167, 21)
        Me.TXT_Company.TabIndex = 11
        Me.TXT_Company.Text = " "
        Me.TXT_Company.TextEditorWidth = 161
        '
        'TXT_Name
        '
        Me.TXT_Name.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Name.Id = "db9d70b0-7fb7-403a-bbe1-e32d98f1825f"
        Me.TXT_Name.Location = New System.Drawing.Point(81, 16)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(426, 21)
        Me.TXT_Name.TabIndex = 1
        Me.TXT_Name.TextEditorWidth = 420
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(45, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Name"
        Me.Label5.TextAlignment = System.Drawing.ContentAlignment.TopRight
        '
        'EfgGroupBox3
        '
        Me.EfgGroupBox3.Controls.Add(Me.DGV)
        Me.EfgGroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EfgGroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox3.Location = New System.Drawing.Point(116, 109)
        Me.EfgGroupBox3.Name = "EfgGroupBox3"
        Me.EfgGroupBox3.Size = New System.Drawing.Size(566, 357)
        Me.EfgGroupBox3.TabIndex = 36
        Me.EfgGroupBox3.TabStop = False
        Me.EfgGroupBox3.Text = "2. Load test data"
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_EL, Me.COL_OCR})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(560, 338)
        Me.DGV.TabIndex = 20
        '
        'COL_EL
        '
        Me.COL_EL.HeaderText = "Load P"
        Me.COL_EL.Name = "COL_EL"
        Me.COL_EL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_EL.Width = 70
        '
        'COL_OCR
        '
        Me.COL_OCR.HeaderText = "Pile head settlement y"
        Me.COL_OCR.Name = "COL_OCR"
        Me.COL_OCR.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'BTN_CONS
        '
        Me.BTN_CONS.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_CONS.Id = "52929b9f-444a-4764-bc5f-48efa3f3034c"
        Me.BTN_CONS.Location = New System.Drawing.Point(445, 0)
        Me.BTN_CONS.Name = "BTN_CONS"
        Me.BTN_CONS.Size = New System.Drawing.Size(112, 44)
        Me.BTN_CONS.TabIndex = 24
        Me.BTN_CONS.Text = "Remove consecutive same points"
        Me.BTN_CONS.WordWrap = True
        '
        'FRM_LoadTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(682, 536)
        Me.Controls.Add(Me.EfgGroupBox3)
        Me.Controls.Add(Me.EfgGroupBox2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.EfgGroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.Name = "FRM_LoadTest"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Axial pile load test records"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.EfgGroupBox1.ResumeLayout(False)
        Me.EfgGroupBox2.ResumeLayout(False)
        Me.EfgGroupBox2.PerformLayout()
        Me.EfgGroupBox3.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNok As Elegant.Ui.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BTNcancel As Elegant.Ui.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents RBTN_Insert As Elegant.Ui.Button
    Friend WithEvents BTN_DeleteLayer As Elegant.Ui.Button
    Friend WithEvents EfgGroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BoringList As System.Windows.Forms.ListBox
    Friend WithEvents RBTN_Add As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete As Elegant.Ui.Button
    Friend WithEvents BTN_Import As Elegant.Ui.Button
    Friend WithEvents EfgGroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As Elegant.Ui.Label
    Friend WithEvents MyDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label6 As Elegant.Ui.Label
    Friend WithEvents TXT_Operator As Elegant.Ui.TextBox
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents TXT_Company As Elegant.Ui.TextBox
    Friend WithEvents TXT_Name As Elegant.Ui.TextBox
    Friend WithEvents Label5 As Elegant.Ui.Label
    Friend WithEvents EfgGroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents COL_EL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_OCR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BTN_DeleteAll As Elegant.Ui.Button
    Friend WithEvents BTN_MoveTo0 As Elegant.Ui.Button
    Friend WithEvents BTN_ReverseP As Elegant.Ui.Button
    Friend WithEvents BTN_ReverseY As Elegant.Ui.Button
    Friend WithEvents Label222 As Elegant.Ui.Label
    Friend WithEvents CBX_LoadTestType As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_IsTension As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_CONS As Elegant.Ui.Button
End Class
