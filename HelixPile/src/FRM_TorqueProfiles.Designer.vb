<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_TorqueProfiles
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_TorqueProfiles))
        Me.EfgGroupBox3 = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_EL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_OCR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New Elegant.Ui.Label()
        Me.TXT_Name = New Elegant.Ui.TextBox()
        Me.Label5 = New Elegant.Ui.Label()
        Me.EfgGroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BoringList = New System.Windows.Forms.ListBox()
        Me.RBTN_Add = New Elegant.Ui.Button()
        Me.RBTN_Delete = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNok = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BTNcancel = New Elegant.Ui.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTN_DeleteAll = New Elegant.Ui.Button()
        Me.RBTN_Insert = New Elegant.Ui.Button()
        Me.BTN_DeleteLayer = New Elegant.Ui.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.EfgGroupBox3.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EfgGroupBox2.SuspendLayout()
        Me.EfgGroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EfgGroupBox3
        '
        Me.EfgGroupBox3.Controls.Add(Me.DGV)
        Me.EfgGroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EfgGroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox3.Location = New System.Drawing.Point(116, 99)
        Me.EfgGroupBox3.Name = "EfgGroupBox3"
        Me.EfgGroupBox3.Size = New System.Drawing.Size(515, 232)
        Me.EfgGroupBox3.TabIndex = 40
        Me.EfgGroupBox3.TabStop = False
        Me.EfgGroupBox3.Text = "2. Torque Installation Profile data"
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_EL, Me.COL_OCR})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(509, 213)
        Me.DGV.TabIndex = 20
        '
        'COL_EL
        '
        Me.COL_EL.HeaderText = "Diameter"
        Me.COL_EL.Name = "COL_EL"
        Me.COL_EL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_EL.Width = 70
        '
        'COL_OCR
        '
        Me.COL_OCR.HeaderText = "Torque Installation Factor kT"
        Me.COL_OCR.Name = "COL_OCR"
        Me.COL_OCR.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'EfgGroupBox2
        '
        Me.EfgGroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.EfgGroupBox2.Controls.Add(Me.Label1)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Name)
        Me.EfgGroupBox2.Controls.Add(Me.Label5)
        Me.EfgGroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox2.Location = New System.Drawing.Point(116, 0)
        Me.EfgGroupBox2.Name = "EfgGroupBox2"
        Me.EfgGroupBox2.Size = New System.Drawing.Size(515, 99)
        Me.EfgGroupBox2.TabIndex = 39
        Me.EfgGroupBox2.TabStop = False
        Me.EfgGroupBox2.Text = "1. General Load Test Information - Coordinates"
        '
        'Label1
        '
        Me.Label1.AutoSize = False
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label1.Id = "489a2323-535f-49a6-8317-f5253753df10"
        Me.Label1.Location = New System.Drawing.Point(3, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(509, 42)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = resources.GetString("Label1.Text")
        Me.Label1.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Name
        '
        Me.TXT_Name.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Name.Id = "d01c9b66-3cc8-4954-b3a8-eee9d6212f05"
        Me.TXT_Name.Location = New System.Drawing.Point(81, 16)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(426, 21)
        Me.TXT_Name.TabIndex = 1
        Me.TXT_Name.TextEditorWidth = 420
        '
        'Label5
        '
        Me.Label5.Id = "5917e216-aa08-43ca-99d9-c0af4758c8a9"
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
        Me.EfgGroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.EfgGroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox1.Name = "EfgGroupBox1"
        Me.EfgGroupBox1.Size = New System.Drawing.Size(116, 375)
        Me.EfgGroupBox1.TabIndex = 37
        Me.EfgGroupBox1.TabStop = False
        Me.EfgGroupBox1.Text = "Profiles"
        '
        'BoringList
        '
        Me.BoringList.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.BoringList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BoringList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BoringList.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.BoringList.Location = New System.Drawing.Point(3, 16)
        Me.BoringList.Name = "BoringList"
        Me.BoringList.Size = New System.Drawing.Size(110, 286)
        Me.BoringList.TabIndex = 10
        '
        'RBTN_Add
        '
        Me.RBTN_Add.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Add.Id = "a3f69597-1a69-46a7-aa43-f7b08ea0dd49"
        Me.RBTN_Add.Location = New System.Drawing.Point(3, 302)
        Me.RBTN_Add.Name = "RBTN_Add"
        Me.RBTN_Add.Size = New System.Drawing.Size(110, 35)
        Me.RBTN_Add.TabIndex = 11
        Me.RBTN_Add.Text = "Add New Profile"
        '
        'RBTN_Delete
        '
        Me.RBTN_Delete.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete.Id = "6762688a-2a7b-4026-9496-3f3b42a5d93d"
        Me.RBTN_Delete.Location = New System.Drawing.Point(3, 337)
        Me.RBTN_Delete.Name = "RBTN_Delete"
        Me.RBTN_Delete.Size = New System.Drawing.Size(110, 35)
        Me.RBTN_Delete.TabIndex = 12
        Me.RBTN_Delete.Text = "Delete Selected Record"
        Me.RBTN_Delete.WordWrap = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNok)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTNcancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 375)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(631, 26)
        Me.Panel1.TabIndex = 38
        '
        'BTNok
        '
        Me.BTNok.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNok.Id = "f5fad8f9-a9ab-4ba1-ab71-05018e8ee175"
        Me.BTNok.Location = New System.Drawing.Point(463, 0)
        Me.BTNok.Name = "BTNok"
        Me.BTNok.Size = New System.Drawing.Size(75, 26)
        Me.BTNok.TabIndex = 31
        Me.BTNok.Text = "OK"
        Me.BTNok.WordWrap = True
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(538, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(18, 26)
        Me.Panel2.TabIndex = 33
        '
        'BTNcancel
        '
        Me.BTNcancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNcancel.Id = "99d1210b-fa1c-4414-b843-b3a0e5b425b5"
        Me.BTNcancel.Location = New System.Drawing.Point(556, 0)
        Me.BTNcancel.Name = "BTNcancel"
        Me.BTNcancel.Size = New System.Drawing.Size(75, 26)
        Me.BTNcancel.TabIndex = 32
        Me.BTNcancel.Text = "Cancel"
        Me.BTNcancel.WordWrap = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel3.Controls.Add(Me.BTN_DeleteAll)
        Me.Panel3.Controls.Add(Me.RBTN_Insert)
        Me.Panel3.Controls.Add(Me.BTN_DeleteLayer)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(116, 331)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(515, 44)
        Me.Panel3.TabIndex = 41
        '
        'BTN_DeleteAll
        '
        Me.BTN_DeleteAll.Id = "2b212899-8243-4b95-bf2d-988ba82912fe"
        Me.BTN_DeleteAll.Location = New System.Drawing.Point(234, 3)
        Me.BTN_DeleteAll.Name = "BTN_DeleteAll"
        Me.BTN_DeleteAll.Size = New System.Drawing.Size(106, 35)
        Me.BTN_DeleteAll.TabIndex = 20
        Me.BTN_DeleteAll.Text = "Delete all points"
        Me.BTN_DeleteAll.WordWrap = True
        '
        'RBTN_Insert
        '
        Me.RBTN_Insert.Id = "9d75c7fc-4847-496e-9914-8810515f252e"
        Me.RBTN_Insert.Location = New System.Drawing.Point(8, 4)
        Me.RBTN_Insert.Name = "RBTN_Insert"
        Me.RBTN_Insert.Size = New System.Drawing.Size(106, 35)
        Me.RBTN_Insert.TabIndex = 17
        Me.RBTN_Insert.Text = "Insert point"
        Me.RBTN_Insert.WordWrap = True
        '
        'BTN_DeleteLayer
        '
        Me.BTN_DeleteLayer.Id = "6b6605d2-a9fb-46a4-bb70-61534ed7ef33"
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
        'FRM_TorqueProfiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(631, 401)
        Me.Controls.Add(Me.EfgGroupBox3)
        Me.Controls.Add(Me.EfgGroupBox2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.EfgGroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_TorqueProfiles"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Torque Installation Profiles"
        Me.EfgGroupBox3.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EfgGroupBox2.ResumeLayout(False)
        Me.EfgGroupBox2.PerformLayout()
        Me.EfgGroupBox1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents EfgGroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents EfgGroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents TXT_Name As Elegant.Ui.TextBox
    Friend WithEvents Label5 As Elegant.Ui.Label
    Friend WithEvents EfgGroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BoringList As System.Windows.Forms.ListBox
    Friend WithEvents RBTN_Add As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete As Elegant.Ui.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNok As Elegant.Ui.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BTNcancel As Elegant.Ui.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents BTN_DeleteAll As Elegant.Ui.Button
    Friend WithEvents RBTN_Insert As Elegant.Ui.Button
    Friend WithEvents BTN_DeleteLayer As Elegant.Ui.Button
    Friend WithEvents COL_EL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_OCR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
