<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_timeHistory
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LST_Records = New System.Windows.Forms.ListBox()
        Me.RBTN_New1 = New Elegant.Ui.Button()
        Me.RBTN_Delete1 = New Elegant.Ui.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.BTN_deletePoint = New Elegant.Ui.Button()
        Me.BTN_addPoint = New Elegant.Ui.Button()
        Me.CVP_Multiplier = New correlationControl.CorrelationValuePicker()
        Me.DGV_data = New System.Windows.Forms.DataGridView()
        Me.COL_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_X = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.DGV_data, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BTNOk)
        Me.GroupBox1.Controls.Add(Me.BTNCancel)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 501)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(855, 46)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'BTNOk
        '
        Me.BTNOk.Id = "7ec45c4f-bac0-407a-b9be-79074b2836d3"
        Me.BTNOk.Location = New System.Drawing.Point(771, 16)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 27)
        Me.BTNOk.TabIndex = 70
        Me.BTNOk.Text = "OK"
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "365db2e0-da42-4c01-aab0-ebcd9deb150f"
        Me.BTNCancel.Location = New System.Drawing.Point(684, 16)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 27)
        Me.BTNCancel.TabIndex = 71
        Me.BTNCancel.Text = "Cancel"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox2.Controls.Add(Me.LST_Records)
        Me.GroupBox2.Controls.Add(Me.RBTN_New1)
        Me.GroupBox2.Controls.Add(Me.RBTN_Delete1)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(156, 501)
        Me.GroupBox2.TabIndex = 70
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Multiplier Records"
        '
        'LST_Records
        '
        Me.LST_Records.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST_Records.Location = New System.Drawing.Point(3, 16)
        Me.LST_Records.Name = "LST_Records"
        Me.LST_Records.Size = New System.Drawing.Size(150, 418)
        Me.LST_Records.TabIndex = 5
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "d50993f5-29e5-4c62-9818-dfc6601c22db"
        Me.RBTN_New1.Location = New System.Drawing.Point(3, 434)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(150, 32)
        Me.RBTN_New1.TabIndex = 6
        Me.RBTN_New1.Text = "Add New Record"
        Me.RBTN_New1.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "0d37e22e-c28e-482c-a12c-218843c5b6ab"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(3, 466)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(150, 32)
        Me.RBTN_Delete1.TabIndex = 7
        Me.RBTN_Delete1.Text = "Delete Existing record"
        Me.RBTN_Delete1.WordWrap = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.BTN_deletePoint)
        Me.GroupBox3.Controls.Add(Me.BTN_addPoint)
        Me.GroupBox3.Controls.Add(Me.CVP_Multiplier)
        Me.GroupBox3.Controls.Add(Me.DGV_data)
        Me.GroupBox3.Controls.Add(Me.GroupBox4)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Enabled = False
        Me.GroupBox3.Location = New System.Drawing.Point(156, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(699, 501)
        Me.GroupBox3.TabIndex = 71
        Me.GroupBox3.TabStop = False
        '
        'BTN_deletePoint
        '
        Me.BTN_deletePoint.Id = "97a9348f-e865-4075-963e-2d0285a2364d"
        Me.BTN_deletePoint.Location = New System.Drawing.Point(34, 466)
        Me.BTN_deletePoint.Name = "BTN_deletePoint"
        Me.BTN_deletePoint.Size = New System.Drawing.Size(111, 22)
        Me.BTN_deletePoint.TabIndex = 29
        Me.BTN_deletePoint.Text = "Delete Point"
        Me.BTN_deletePoint.WordWrap = True
        '
        'BTN_addPoint
        '
        Me.BTN_addPoint.Id = "8a08e520-b6d5-4e63-be58-530f8c78aabb"
        Me.BTN_addPoint.Location = New System.Drawing.Point(34, 439)
        Me.BTN_addPoint.Name = "BTN_addPoint"
        Me.BTN_addPoint.Size = New System.Drawing.Size(111, 22)
        Me.BTN_addPoint.TabIndex = 28
        Me.BTN_addPoint.Text = "Add Point"
        Me.BTN_addPoint.WordWrap = True
        '
        'CVP_Multiplier
        '
        Me.CVP_Multiplier.CurveSelectorVisible = False
        Me.CVP_Multiplier.Dock = System.Windows.Forms.DockStyle.Right
        Me.CVP_Multiplier.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CVP_Multiplier.GraphTitle = ""
        Me.CVP_Multiplier.Location = New System.Drawing.Point(196, 72)
        Me.CVP_Multiplier.Margin = New System.Windows.Forms.Padding(4)
        Me.CVP_Multiplier.MinimumSize = New System.Drawing.Size(500, 400)
        Me.CVP_Multiplier.Name = "CVP_Multiplier"
        Me.CVP_Multiplier.Size = New System.Drawing.Size(500, 426)
        Me.CVP_Multiplier.SymbolSize = 5
        Me.CVP_Multiplier.TabIndex = 27
        Me.CVP_Multiplier.titleReadOnly = True
        Me.CVP_Multiplier.XAxisTitle = "time (sec)"
        Me.CVP_Multiplier.YAxisTitle = "Multiplier coefficient"
        '
        'DGV_data
        '
        Me.DGV_data.AllowUserToAddRows = False
        Me.DGV_data.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_data.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_NAME, Me.COL_X})
        Me.DGV_data.Location = New System.Drawing.Point(6, 78)
        Me.DGV_data.Name = "DGV_data"
        Me.DGV_data.Size = New System.Drawing.Size(161, 334)
        Me.DGV_data.TabIndex = 1
        '
        'COL_NAME
        '
        Me.COL_NAME.HeaderText = "time (sec)"
        Me.COL_NAME.Name = "COL_NAME"
        Me.COL_NAME.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_NAME.Width = 60
        '
        'COL_X
        '
        Me.COL_X.HeaderText = "Multiplier"
        Me.COL_X.Name = "COL_X"
        Me.COL_X.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_X.Width = 60
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.TXT_Name)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(693, 56)
        Me.GroupBox4.TabIndex = 72
        Me.GroupBox4.TabStop = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(18, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 16)
        Me.Label2.TabIndex = 73
        Me.Label2.Text = "Record Name:"
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(132, 22)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(196, 20)
        Me.TXT_Name.TabIndex = 72
        '
        'FRM_timeHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(855, 547)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_timeHistory"
        Me.ShowIcon = False
        Me.Text = "Time History Records"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.DGV_data, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LST_Records As System.Windows.Forms.ListBox
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents DGV_data As System.Windows.Forms.DataGridView
    Friend WithEvents COL_NAME As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_X As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CVP_Multiplier As correlationControl.CorrelationValuePicker
    Friend WithEvents BTN_deletePoint As Elegant.Ui.Button
    Friend WithEvents BTN_addPoint As Elegant.Ui.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
End Class
