<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_AreaLoad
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
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CHK_ApplyToFullArea = New System.Windows.Forms.CheckBox()
        Me.BTN_EditPTS = New Elegant.Ui.Button()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CBX_Type = New System.Windows.Forms.ComboBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GRB_F2 = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_IsActive = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_q = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GRB_F1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LAB_Q1 = New System.Windows.Forms.Label()
        Me.TXT_q = New System.Windows.Forms.TextBox()
        Me.CHK_IsActive = New System.Windows.Forms.CheckBox()
        Me.CHK_ApplySameAllStages = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNOk = New System.Windows.Forms.Button()
        Me.Panel6 = New Elegant.Ui.Panel()
        Me.BTNCancel = New System.Windows.Forms.Button()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GRB_F2.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_F1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CHK_ApplyToFullArea)
        Me.GroupBox3.Controls.Add(Me.BTN_EditPTS)
        Me.GroupBox3.Controls.Add(Me.TXT_Name)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(306, 111)
        Me.GroupBox3.TabIndex = 46
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "1. Name"
        '
        'CHK_ApplyToFullArea
        '
        Me.CHK_ApplyToFullArea.AutoSize = True
        Me.CHK_ApplyToFullArea.Location = New System.Drawing.Point(7, 44)
        Me.CHK_ApplyToFullArea.Name = "CHK_ApplyToFullArea"
        Me.CHK_ApplyToFullArea.Size = New System.Drawing.Size(104, 17)
        Me.CHK_ApplyToFullArea.TabIndex = 41
        Me.CHK_ApplyToFullArea.Text = "Apply to full area"
        Me.CHK_ApplyToFullArea.UseVisualStyleBackColor = True
        '
        'BTN_EditPTS
        '
        Me.BTN_EditPTS.Id = "87584139-df9a-4de6-82ae-bc6e0e5a9aca"
        Me.BTN_EditPTS.Location = New System.Drawing.Point(40, 64)
        Me.BTN_EditPTS.Name = "BTN_EditPTS"
        Me.BTN_EditPTS.Size = New System.Drawing.Size(221, 23)
        Me.BTN_EditPTS.TabIndex = 40
        Me.BTN_EditPTS.Text = "Edit coordinate points"
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(6, 19)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(255, 20)
        Me.TXT_Name.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CBX_Type)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Location = New System.Drawing.Point(0, 111)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(306, 42)
        Me.GroupBox4.TabIndex = 47
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "2. Load Type"
        '
        'CBX_Type
        '
        Me.CBX_Type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Type.FormattingEnabled = True
        Me.CBX_Type.Location = New System.Drawing.Point(40, 14)
        Me.CBX_Type.Name = "CBX_Type"
        Me.CBX_Type.Size = New System.Drawing.Size(221, 21)
        Me.CBX_Type.TabIndex = 0
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.GRB_F2)
        Me.GroupBox5.Controls.Add(Me.GRB_F1)
        Me.GroupBox5.Controls.Add(Me.CHK_IsActive)
        Me.GroupBox5.Controls.Add(Me.CHK_ApplySameAllStages)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox5.Location = New System.Drawing.Point(0, 153)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(306, 298)
        Me.GroupBox5.TabIndex = 48
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "3. Load magnitude"
        '
        'GRB_F2
        '
        Me.GRB_F2.Controls.Add(Me.DGV)
        Me.GRB_F2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_F2.Location = New System.Drawing.Point(3, 86)
        Me.GRB_F2.Name = "GRB_F2"
        Me.GRB_F2.Size = New System.Drawing.Size(300, 209)
        Me.GRB_F2.TabIndex = 47
        Me.GRB_F2.TabStop = False
        Me.GRB_F2.Text = "Load for every stage"
        Me.GRB_F2.Visible = False
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.AllowUserToDeleteRows = False
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_IsActive, Me.COL_q})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.RowHeadersWidth = 100
        Me.DGV.Size = New System.Drawing.Size(294, 190)
        Me.DGV.TabIndex = 0
        '
        'COL_IsActive
        '
        Me.COL_IsActive.FalseValue = "0"
        Me.COL_IsActive.HeaderText = "Active"
        Me.COL_IsActive.IndeterminateValue = "-1"
        Me.COL_IsActive.Name = "COL_IsActive"
        Me.COL_IsActive.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_IsActive.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.COL_IsActive.TrueValue = "1"
        Me.COL_IsActive.Width = 60
        '
        'COL_q
        '
        Me.COL_q.HeaderText = "Pressure"
        Me.COL_q.Name = "COL_q"
        Me.COL_q.Width = 80
        '
        'GRB_F1
        '
        Me.GRB_F1.Controls.Add(Me.Label3)
        Me.GRB_F1.Controls.Add(Me.LAB_Q1)
        Me.GRB_F1.Controls.Add(Me.TXT_q)
        Me.GRB_F1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_F1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_F1.Location = New System.Drawing.Point(3, 50)
        Me.GRB_F1.Name = "GRB_F1"
        Me.GRB_F1.Size = New System.Drawing.Size(300, 36)
        Me.GRB_F1.TabIndex = 46
        Me.GRB_F1.TabStop = False
        Me.GRB_F1.Text = "3.1. Forces"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 16)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Pressure"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Q1
        '
        Me.LAB_Q1.Location = New System.Drawing.Point(161, 12)
        Me.LAB_Q1.Name = "LAB_Q1"
        Me.LAB_Q1.Size = New System.Drawing.Size(32, 16)
        Me.LAB_Q1.TabIndex = 5
        Me.LAB_Q1.Text = "ksf"
        Me.LAB_Q1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_q
        '
        Me.TXT_q.Location = New System.Drawing.Point(97, 12)
        Me.TXT_q.Name = "TXT_q"
        Me.TXT_q.Size = New System.Drawing.Size(64, 20)
        Me.TXT_q.TabIndex = 2
        '
        'CHK_IsActive
        '
        Me.CHK_IsActive.AutoSize = True
        Me.CHK_IsActive.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_IsActive.Location = New System.Drawing.Point(3, 33)
        Me.CHK_IsActive.Name = "CHK_IsActive"
        Me.CHK_IsActive.Size = New System.Drawing.Size(300, 17)
        Me.CHK_IsActive.TabIndex = 7
        Me.CHK_IsActive.Text = "Activate for current stage"
        Me.CHK_IsActive.UseVisualStyleBackColor = True
        '
        'CHK_ApplySameAllStages
        '
        Me.CHK_ApplySameAllStages.AutoSize = True
        Me.CHK_ApplySameAllStages.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_ApplySameAllStages.Location = New System.Drawing.Point(3, 16)
        Me.CHK_ApplySameAllStages.Name = "CHK_ApplySameAllStages"
        Me.CHK_ApplySameAllStages.Size = New System.Drawing.Size(300, 17)
        Me.CHK_ApplySameAllStages.TabIndex = 6
        Me.CHK_ApplySameAllStages.Text = "Apply same load on all stages"
        Me.CHK_ApplySameAllStages.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 451)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(306, 32)
        Me.Panel1.TabIndex = 49
        '
        'BTNOk
        '
        Me.BTNOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Location = New System.Drawing.Point(137, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 32)
        Me.BTNOk.TabIndex = 45
        Me.BTNOk.Text = "OK"
        Me.BTNOk.UseVisualStyleBackColor = False
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(212, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(19, 32)
        Me.Panel6.TabIndex = 44
        Me.Panel6.Text = "Panel6"
        '
        'BTNCancel
        '
        Me.BTNCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Location = New System.Drawing.Point(231, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 32)
        Me.BTNCancel.TabIndex = 46
        Me.BTNCancel.Text = "Cancel"
        Me.BTNCancel.UseVisualStyleBackColor = False
        '
        'FRM_AreaLoad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(306, 483)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_AreaLoad"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Area Load Data"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GRB_F2.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_F1.ResumeLayout(False)
        Me.GRB_F1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_Type As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GRB_F2 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents GRB_F1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LAB_Q1 As System.Windows.Forms.Label
    Friend WithEvents TXT_q As System.Windows.Forms.TextBox
    Friend WithEvents CHK_IsActive As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ApplySameAllStages As System.Windows.Forms.CheckBox
    Friend WithEvents COL_IsActive As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_q As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As System.Windows.Forms.Button
    Friend WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As System.Windows.Forms.Button
    Friend WithEvents CHK_ApplyToFullArea As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_EditPTS As Elegant.Ui.Button
End Class
