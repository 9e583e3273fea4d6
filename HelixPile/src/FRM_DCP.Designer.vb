<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_DCP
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
        Me.EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New Elegant.Ui.Label()
        Me.Label9 = New Elegant.Ui.Label()
        Me.TXT_nEfficiency = New Elegant.Ui.TextBox()
        Me.Label8 = New Elegant.Ui.Label()
        Me.MyDate = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New Elegant.Ui.Label()
        Me.TXT_Operator = New Elegant.Ui.TextBox()
        Me.Label1 = New Elegant.Ui.Label()
        Me.TXT_Company = New Elegant.Ui.TextBox()
        Me.Label16 = New Elegant.Ui.Label()
        Me.LAB_L3 = New Elegant.Ui.Label()
        Me.TXT_Z = New Elegant.Ui.TextBox()
        Me.TXT_Name = New Elegant.Ui.TextBox()
        Me.Label5 = New Elegant.Ui.Label()
        Me.EfgGroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BoringList = New System.Windows.Forms.ListBox()
        Me.RBTN_Add = New Elegant.Ui.Button()
        Me.RBTN_Delete = New Elegant.Ui.Button()
        Me.BTN_Import = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNok = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BTNcancel = New Elegant.Ui.Button()
        Me.EfgGroupBox3 = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_EL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_N10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.RBTN_Insert = New Elegant.Ui.Button()
        Me.BTN_DeleteLayer = New Elegant.Ui.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.CBX_TYPE = New System.Windows.Forms.ComboBox()
        Me.EfgGroupBox2.SuspendLayout()
        Me.EfgGroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.EfgGroupBox3.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EfgGroupBox2
        '
        Me.EfgGroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.EfgGroupBox2.Controls.Add(Me.CBX_TYPE)
        Me.EfgGroupBox2.Controls.Add(Me.Label10)
        Me.EfgGroupBox2.Controls.Add(Me.Label9)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_nEfficiency)
        Me.EfgGroupBox2.Controls.Add(Me.Label8)
        Me.EfgGroupBox2.Controls.Add(Me.MyDate)
        Me.EfgGroupBox2.Controls.Add(Me.Label6)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Operator)
        Me.EfgGroupBox2.Controls.Add(Me.Label1)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Company)
        Me.EfgGroupBox2.Controls.Add(Me.Label16)
        Me.EfgGroupBox2.Controls.Add(Me.LAB_L3)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Z)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Name)
        Me.EfgGroupBox2.Controls.Add(Me.Label5)
        Me.EfgGroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox2.Location = New System.Drawing.Point(116, 0)
        Me.EfgGroupBox2.Name = "EfgGroupBox2"
        Me.EfgGroupBox2.Size = New System.Drawing.Size(530, 116)
        Me.EfgGroupBox2.TabIndex = 33
        Me.EfgGroupBox2.TabStop = False
        Me.EfgGroupBox2.Text = "1. General Boring Information - Coordinates"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(486, 98)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(20, 13)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "%"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(333, 94)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(87, 17)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "Hammer efficiency"
        Me.Label9.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_nEfficiency
        '
        Me.TXT_nEfficiency.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_nEfficiency.Id = "3053a2c7-3187-4d3c-9164-13603132303a"
        Me.TXT_nEfficiency.Location = New System.Drawing.Point(424, 92)
        Me.TXT_nEfficiency.Name = "TXT_nEfficiency"
        Me.TXT_nEfficiency.Size = New System.Drawing.Size(61, 21)
        Me.TXT_nEfficiency.TabIndex = 18
        Me.TXT_nEfficiency.Text = " "
        Me.TXT_nEfficiency.TextEditorWidth = 55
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
        Me.Label6.Text = "Operator"
        Me.Label6.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Operator
        '
        Me.TXT_Operator.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Operator.Id = "358a0f4b-669c-4d16-ac2a-33cd6ba18923"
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
        Me.TXT_Company.Id = "34473bcc-5a03-4a9e-9966-bac4e222e41c"
        Me.TXT_Company.Location = New System.Drawing.Point(81, 40)
        Me.TXT_Company.Name = "TXT_Company"
        Me.TXT_Company.Size = New System.Drawing.Size(167, 21)
        Me.TXT_Company.TabIndex = 11
        Me.TXT_Company.Text = " "
        Me.TXT_Company.TextEditorWidth = 161
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(12, 66)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(65, 17)
        Me.Label16.TabIndex = 10
        Me.Label16.Text = "Elevation"
        Me.Label16.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L3
        '
        Me.LAB_L3.Location = New System.Drawing.Point(133, 68)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(20, 13)
        Me.LAB_L3.TabIndex = 8
        Me.LAB_L3.Text = "ft"
        '
        'TXT_Z
        '
        Me.TXT_Z.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Z.Id = "94b84ae3-adf0-40ea-855a-478e7334baf2"
        Me.TXT_Z.Location = New System.Drawing.Point(81, 64)
        Me.TXT_Z.Name = "TXT_Z"
        Me.TXT_Z.Size = New System.Drawing.Size(49, 21)
        Me.TXT_Z.TabIndex = 4
        Me.TXT_Z.Text = "0"
        Me.TXT_Z.TextEditorWidth = 43
        '
        'TXT_Name
        '
        Me.TXT_Name.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Name.Id = "36fc1d96-9530-4a6f-a9bf-ac23a47efdf0"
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
        Me.EfgGroupBox1.Size = New System.Drawing.Size(116, 424)
        Me.EfgGroupBox1.TabIndex = 32
        Me.EfgGroupBox1.TabStop = False
        Me.EfgGroupBox1.Text = "DCP Records"
        '
        'BoringList
        '
        Me.BoringList.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.BoringList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BoringList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BoringList.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.BoringList.Location = New System.Drawing.Point(3, 16)
        Me.BoringList.Name = "BoringList"
        Me.BoringList.Size = New System.Drawing.Size(110, 300)
        Me.BoringList.TabIndex = 10
        '
        'RBTN_Add
        '
        Me.RBTN_Add.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Add.Id = "a248478e-97cf-4ac2-ac89-4eaf7b6122da"
        Me.RBTN_Add.Location = New System.Drawing.Point(3, 316)
        Me.RBTN_Add.Name = "RBTN_Add"
        Me.RBTN_Add.Size = New System.Drawing.Size(110, 35)
        Me.RBTN_Add.TabIndex = 11
        Me.RBTN_Add.Text = "Add New Record"
        '
        'RBTN_Delete
        '
        Me.RBTN_Delete.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete.Id = "4ef02c3d-e4c8-417d-979a-c492b7eb7bef"
        Me.RBTN_Delete.Location = New System.Drawing.Point(3, 351)
        Me.RBTN_Delete.Name = "RBTN_Delete"
        Me.RBTN_Delete.Size = New System.Drawing.Size(110, 35)
        Me.RBTN_Delete.TabIndex = 12
        Me.RBTN_Delete.Text = "Delete Selected Record"
        Me.RBTN_Delete.WordWrap = True
        '
        'BTN_Import
        '
        Me.BTN_Import.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Import.Id = "0c3b9b80-4973-45ee-a0fc-4c792941f89b"
        Me.BTN_Import.Location = New System.Drawing.Point(3, 386)
        Me.BTN_Import.Name = "BTN_Import"
        Me.BTN_Import.Size = New System.Drawing.Size(110, 35)
        Me.BTN_Import.TabIndex = 13
        Me.BTN_Import.Text = "Import from tab delimited file"
        Me.BTN_Import.WordWrap = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNok)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTNcancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 424)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(646, 26)
        Me.Panel1.TabIndex = 34
        '
        'BTNok
        '
        Me.BTNok.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNok.Id = "a9a673df-5ff0-4be4-a52c-e45c9ba7a66c"
        Me.BTNok.Location = New System.Drawing.Point(478, 0)
        Me.BTNok.Name = "BTNok"
        Me.BTNok.Size = New System.Drawing.Size(75, 26)
        Me.BTNok.TabIndex = 31
        Me.BTNok.Text = "OK"
        Me.BTNok.WordWrap = True
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(553, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(18, 26)
        Me.Panel2.TabIndex = 33
        '
        'BTNcancel
        '
        Me.BTNcancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNcancel.Id = "371c2d83-1023-463c-8612-a1f9bad1e12b"
        Me.BTNcancel.Location = New System.Drawing.Point(571, 0)
        Me.BTNcancel.Name = "BTNcancel"
        Me.BTNcancel.Size = New System.Drawing.Size(75, 26)
        Me.BTNcancel.TabIndex = 32
        Me.BTNcancel.Text = "Cancel"
        Me.BTNcancel.WordWrap = True
        '
        'EfgGroupBox3
        '
        Me.EfgGroupBox3.Controls.Add(Me.DGV)
        Me.EfgGroupBox3.Controls.Add(Me.Panel3)
        Me.EfgGroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EfgGroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox3.Location = New System.Drawing.Point(116, 116)
        Me.EfgGroupBox3.Name = "EfgGroupBox3"
        Me.EfgGroupBox3.Size = New System.Drawing.Size(530, 308)
        Me.EfgGroupBox3.TabIndex = 35
        Me.EfgGroupBox3.TabStop = False
        Me.EfgGroupBox3.Text = "2. Boring Layers - Layer Elevations"
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_EL, Me.COL_N10})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(524, 245)
        Me.DGV.TabIndex = 20
        '
        'COL_EL
        '
        Me.COL_EL.HeaderText = "Depth"
        Me.COL_EL.Name = "COL_EL"
        Me.COL_EL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_EL.Width = 70
        '
        'COL_N10
        '
        Me.COL_N10.HeaderText = "N10"
        Me.COL_N10.Name = "COL_N10"
        Me.COL_N10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_N10.Width = 50
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.RBTN_Insert)
        Me.Panel3.Controls.Add(Me.BTN_DeleteLayer)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(3, 261)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(524, 44)
        Me.Panel3.TabIndex = 21
        '
        'RBTN_Insert
        '
        Me.RBTN_Insert.Id = "1063092d-2e97-46d0-a5a0-05c8aff0c6d4"
        Me.RBTN_Insert.Location = New System.Drawing.Point(8, 4)
        Me.RBTN_Insert.Name = "RBTN_Insert"
        Me.RBTN_Insert.Size = New System.Drawing.Size(106, 35)
        Me.RBTN_Insert.TabIndex = 17
        Me.RBTN_Insert.Text = "Insert point"
        Me.RBTN_Insert.WordWrap = True
        '
        'BTN_DeleteLayer
        '
        Me.BTN_DeleteLayer.Id = "89391dd2-1e63-4f52-9f27-211b0c89fde7"
        Me.BTN_DeleteLayer.Location = New System.Drawing.Point(118, 4)
        Me.BTN_DeleteLayer.Name = "BTN_DeleteLayer"
        Me.BTN_DeleteLayer.Size = New System.Drawing.Size(106, 35)
        Me.BTN_DeleteLayer.TabIndex = 19
        Me.BTN_DeleteLayer.Text = "Delete point"
        Me.BTN_DeleteLayer.WordWrap = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'CBX_TYPE
        '
        Me.CBX_TYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_TYPE.FormattingEnabled = True
        Me.CBX_TYPE.Items.AddRange(New Object() {"DHP", "DHSP"})
        Me.CBX_TYPE.Location = New System.Drawing.Point(82, 90)
        Me.CBX_TYPE.Name = "CBX_TYPE"
        Me.CBX_TYPE.Size = New System.Drawing.Size(164, 21)
        Me.CBX_TYPE.TabIndex = 21
        '
        'FRM_DCP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(646, 450)
        Me.Controls.Add(Me.EfgGroupBox3)
        Me.Controls.Add(Me.EfgGroupBox2)
        Me.Controls.Add(Me.EfgGroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.Name = "FRM_DCP"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "DCP (DHP) Test Data"
        Me.EfgGroupBox2.ResumeLayout(False)
        Me.EfgGroupBox2.PerformLayout()
        Me.EfgGroupBox1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.EfgGroupBox3.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents EfgGroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As Elegant.Ui.Label
    Friend WithEvents Label9 As Elegant.Ui.Label
    Friend WithEvents TXT_nEfficiency As Elegant.Ui.TextBox
    Friend WithEvents Label8 As Elegant.Ui.Label
    Friend WithEvents MyDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label6 As Elegant.Ui.Label
    Friend WithEvents TXT_Operator As Elegant.Ui.TextBox
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents TXT_Company As Elegant.Ui.TextBox
    Friend WithEvents Label16 As Elegant.Ui.Label
    Friend WithEvents LAB_L3 As Elegant.Ui.Label
    Friend WithEvents TXT_Z As Elegant.Ui.TextBox
    Friend WithEvents TXT_Name As Elegant.Ui.TextBox
    Friend WithEvents Label5 As Elegant.Ui.Label
    Friend WithEvents EfgGroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BoringList As System.Windows.Forms.ListBox
    Friend WithEvents RBTN_Add As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete As Elegant.Ui.Button
    Friend WithEvents BTN_Import As Elegant.Ui.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNok As Elegant.Ui.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BTNcancel As Elegant.Ui.Button
    Friend WithEvents EfgGroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents COL_EL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_N10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents RBTN_Insert As Elegant.Ui.Button
    Friend WithEvents BTN_DeleteLayer As Elegant.Ui.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CBX_TYPE As System.Windows.Forms.ComboBox
End Class
