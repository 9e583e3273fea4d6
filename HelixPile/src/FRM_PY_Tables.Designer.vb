<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_PY_Tables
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
        Me.DGV_Py = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BTN_Copy = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CBX_Stage = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_DES = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CVP_PY = New correlationControl.CorrelationValuePicker()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CHK_ShowLoadTests = New System.Windows.Forms.CheckBox()
        Me.CHK_ShowCriteria = New System.Windows.Forms.CheckBox()
        Me.CHK_ShowAllDS = New System.Windows.Forms.CheckBox()
        Me.CHK_AllStages = New System.Windows.Forms.CheckBox()
        CType(Me.DGV_Py, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'DGV_Py
        '
        Me.DGV_Py.AllowUserToAddRows = False
        Me.DGV_Py.AllowUserToDeleteRows = False
        Me.DGV_Py.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Py.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
        Me.DGV_Py.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_Py.Location = New System.Drawing.Point(3, 87)
        Me.DGV_Py.Name = "DGV_Py"
        Me.DGV_Py.Size = New System.Drawing.Size(244, 377)
        Me.DGV_Py.TabIndex = 3
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Load"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Settlement"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DGV_Py)
        Me.GroupBox1.Controls.Add(Me.BTN_Copy)
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.CBX_DES)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(250, 499)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Table"
        '
        'BTN_Copy
        '
        Me.BTN_Copy.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_Copy.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Copy.Location = New System.Drawing.Point(3, 464)
        Me.BTN_Copy.Name = "BTN_Copy"
        Me.BTN_Copy.Size = New System.Drawing.Size(244, 32)
        Me.BTN_Copy.TabIndex = 46
        Me.BTN_Copy.Text = "Copy"
        Me.BTN_Copy.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CBX_Stage)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(3, 63)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(244, 24)
        Me.Panel2.TabIndex = 5
        '
        'CBX_Stage
        '
        Me.CBX_Stage.Dock = System.Windows.Forms.DockStyle.Right
        Me.CBX_Stage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage.FormattingEnabled = True
        Me.CBX_Stage.Location = New System.Drawing.Point(80, 0)
        Me.CBX_Stage.Name = "CBX_Stage"
        Me.CBX_Stage.Size = New System.Drawing.Size(164, 21)
        Me.CBX_Stage.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(3, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(244, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Select Stage"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CBX_DES
        '
        Me.CBX_DES.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_DES.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_DES.FormattingEnabled = True
        Me.CBX_DES.Location = New System.Drawing.Point(3, 29)
        Me.CBX_DES.Name = "CBX_DES"
        Me.CBX_DES.Size = New System.Drawing.Size(244, 21)
        Me.CBX_DES.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(3, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Design section"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CVP_PY)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(250, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(705, 499)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Graphs"
        '
        'CVP_PY
        '
        Me.CVP_PY.CurveSelectorVisible = True
        Me.CVP_PY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CVP_PY.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CVP_PY.GraphTitle = "Axial P-Y pile response in compression"
        Me.CVP_PY.Location = New System.Drawing.Point(3, 50)
        Me.CVP_PY.Margin = New System.Windows.Forms.Padding(4)
        Me.CVP_PY.MinimumSize = New System.Drawing.Size(700, 400)
        Me.CVP_PY.Name = "CVP_PY"
        Me.CVP_PY.Size = New System.Drawing.Size(700, 446)
        Me.CVP_PY.SymbolSize = 5
        Me.CVP_PY.TabIndex = 25
        Me.CVP_PY.titleReadOnly = True
        Me.CVP_PY.XAxisTitle = "Axial pile load P"
        Me.CVP_PY.YAxisTitle = "Pile head settlement y"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CHK_ShowLoadTests)
        Me.GroupBox3.Controls.Add(Me.CHK_ShowCriteria)
        Me.GroupBox3.Controls.Add(Me.CHK_ShowAllDS)
        Me.GroupBox3.Controls.Add(Me.CHK_AllStages)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(699, 34)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Options"
        '
        'CHK_ShowLoadTests
        '
        Me.CHK_ShowLoadTests.AutoSize = True
        Me.CHK_ShowLoadTests.Checked = True
        Me.CHK_ShowLoadTests.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_ShowLoadTests.Location = New System.Drawing.Point(545, 12)
        Me.CHK_ShowLoadTests.Name = "CHK_ShowLoadTests"
        Me.CHK_ShowLoadTests.Size = New System.Drawing.Size(109, 17)
        Me.CHK_ShowLoadTests.TabIndex = 3
        Me.CHK_ShowLoadTests.Text = "Show Load Tests"
        Me.CHK_ShowLoadTests.UseVisualStyleBackColor = True
        '
        'CHK_ShowCriteria
        '
        Me.CHK_ShowCriteria.AutoSize = True
        Me.CHK_ShowCriteria.Location = New System.Drawing.Point(340, 13)
        Me.CHK_ShowCriteria.Name = "CHK_ShowCriteria"
        Me.CHK_ShowCriteria.Size = New System.Drawing.Size(199, 17)
        Me.CHK_ShowCriteria.TabIndex = 2
        Me.CHK_ShowCriteria.Text = "Show criteria (current DS and Stage)"
        Me.CHK_ShowCriteria.UseVisualStyleBackColor = True
        '
        'CHK_ShowAllDS
        '
        Me.CHK_ShowAllDS.AutoSize = True
        Me.CHK_ShowAllDS.Location = New System.Drawing.Point(175, 15)
        Me.CHK_ShowAllDS.Name = "CHK_ShowAllDS"
        Me.CHK_ShowAllDS.Size = New System.Drawing.Size(142, 17)
        Me.CHK_ShowAllDS.TabIndex = 1
        Me.CHK_ShowAllDS.Text = "Show all design sections"
        Me.CHK_ShowAllDS.UseVisualStyleBackColor = True
        '
        'CHK_AllStages
        '
        Me.CHK_AllStages.AutoSize = True
        Me.CHK_AllStages.Location = New System.Drawing.Point(6, 15)
        Me.CHK_AllStages.Name = "CHK_AllStages"
        Me.CHK_AllStages.Size = New System.Drawing.Size(100, 17)
        Me.CHK_AllStages.TabIndex = 0
        Me.CHK_AllStages.Text = "Show all stages"
        Me.CHK_AllStages.UseVisualStyleBackColor = True
        '
        'FRM_PY_Tables
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(955, 499)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "FRM_PY_Tables"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "PY settlement data"
        CType(Me.DGV_Py, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DGV_Py As Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupBox1 As Windows.Forms.GroupBox
    Friend WithEvents BTN_Copy As Windows.Forms.Button
    Friend WithEvents Panel2 As Windows.Forms.Panel
    Friend WithEvents CBX_Stage As Windows.Forms.ComboBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents CBX_DES As Windows.Forms.ComboBox
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents GroupBox2 As Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As Windows.Forms.GroupBox
    Friend WithEvents CVP_PY As correlationControl.CorrelationValuePicker
    Friend WithEvents CHK_ShowAllDS As Windows.Forms.CheckBox
    Friend WithEvents CHK_AllStages As Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowCriteria As Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowLoadTests As Windows.Forms.CheckBox
End Class
