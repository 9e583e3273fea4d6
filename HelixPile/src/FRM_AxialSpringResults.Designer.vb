<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_AxialSpringResults
    Inherits System.Windows.Forms.Form

    'Form effettua l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_Show = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_EL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_MA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_E = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Pf = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CHK_AxialOnX = New System.Windows.Forms.CheckBox()
        Me.CBX_Stage = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_DES = New System.Windows.Forms.ComboBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.CVP_PY = New correlationControl.CorrelationValuePicker()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.CVP_TIP = New correlationControl.CorrelationValuePicker()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.DGV_PLATES = New System.Windows.Forms.DataGridView()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CHK_PonXaxisPlates = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.CVP_PY_LAT = New correlationControl.CorrelationValuePicker()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.DGV_LAT = New System.Windows.Forms.DataGridView()
        Me.DataGridViewCheckBoxColumn2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.DGV_PLATES, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.DGV_LAT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DGV)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(311, 570)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "List of vertical soil springs"
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_Show, Me.COL_EL, Me.COL_MA, Me.COL_E, Me.COL_Pf})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 94)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(305, 473)
        Me.DGV.TabIndex = 0
        '
        'COL_Show
        '
        Me.COL_Show.FalseValue = "0"
        Me.COL_Show.HeaderText = "Display"
        Me.COL_Show.Name = "COL_Show"
        Me.COL_Show.TrueValue = "1"
        Me.COL_Show.Width = 50
        '
        'COL_EL
        '
        Me.COL_EL.HeaderText = "Elev."
        Me.COL_EL.Name = "COL_EL"
        Me.COL_EL.ReadOnly = True
        Me.COL_EL.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_EL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_EL.Width = 50
        '
        'COL_MA
        '
        Me.COL_MA.HeaderText = "Mat."
        Me.COL_MA.Name = "COL_MA"
        Me.COL_MA.ReadOnly = True
        Me.COL_MA.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_MA.Width = 50
        '
        'COL_E
        '
        Me.COL_E.HeaderText = "E"
        Me.COL_E.Name = "COL_E"
        Me.COL_E.ReadOnly = True
        Me.COL_E.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_E.Width = 50
        '
        'COL_Pf
        '
        Me.COL_Pf.HeaderText = "tf"
        Me.COL_Pf.Name = "COL_Pf"
        Me.COL_Pf.ReadOnly = True
        Me.COL_Pf.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Pf.Width = 50
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CHK_AxialOnX)
        Me.GroupBox2.Controls.Add(Me.CBX_Stage)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.CBX_DES)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(305, 78)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Design Section"
        '
        'CHK_AxialOnX
        '
        Me.CHK_AxialOnX.AutoSize = True
        Me.CHK_AxialOnX.Location = New System.Drawing.Point(5, 52)
        Me.CHK_AxialOnX.Name = "CHK_AxialOnX"
        Me.CHK_AxialOnX.Size = New System.Drawing.Size(79, 17)
        Me.CHK_AxialOnX.TabIndex = 9
        Me.CHK_AxialOnX.Text = "P on X axis"
        Me.CHK_AxialOnX.UseVisualStyleBackColor = True
        '
        'CBX_Stage
        '
        Me.CBX_Stage.Dock = System.Windows.Forms.DockStyle.Right
        Me.CBX_Stage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage.FormattingEnabled = True
        Me.CBX_Stage.Location = New System.Drawing.Point(93, 50)
        Me.CBX_Stage.Name = "CBX_Stage"
        Me.CBX_Stage.Size = New System.Drawing.Size(209, 21)
        Me.CBX_Stage.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(3, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(299, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Select Stage"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CBX_DES
        '
        Me.CBX_DES.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_DES.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_DES.FormattingEnabled = True
        Me.CBX_DES.Location = New System.Drawing.Point(3, 16)
        Me.CBX_DES.Name = "CBX_DES"
        Me.CBX_DES.Size = New System.Drawing.Size(299, 21)
        Me.CBX_DES.TabIndex = 6
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1147, 602)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.CVP_PY)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1139, 576)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Vertical Side springs"
        '
        'CVP_PY
        '
        Me.CVP_PY.CurveSelectorVisible = False
        Me.CVP_PY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CVP_PY.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CVP_PY.GraphTitle = "Axial T-z pile response individual springs"
        Me.CVP_PY.Location = New System.Drawing.Point(314, 3)
        Me.CVP_PY.Margin = New System.Windows.Forms.Padding(4)
        Me.CVP_PY.MinimumSize = New System.Drawing.Size(700, 400)
        Me.CVP_PY.Name = "CVP_PY"
        Me.CVP_PY.Size = New System.Drawing.Size(822, 570)
        Me.CVP_PY.SymbolSize = 5
        Me.CVP_PY.TabIndex = 26
        Me.CVP_PY.titleReadOnly = True
        Me.CVP_PY.XAxisTitle = "Axial pile load T"
        Me.CVP_PY.YAxisTitle = "Pile head settlement z"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.CVP_TIP)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1139, 576)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Bearing springs (tip/plates)"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CVP_TIP
        '
        Me.CVP_TIP.CurveSelectorVisible = False
        Me.CVP_TIP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CVP_TIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CVP_TIP.GraphTitle = "Axial T-z pile response for bearing"
        Me.CVP_TIP.Location = New System.Drawing.Point(314, 3)
        Me.CVP_TIP.Margin = New System.Windows.Forms.Padding(4)
        Me.CVP_TIP.MinimumSize = New System.Drawing.Size(700, 400)
        Me.CVP_TIP.Name = "CVP_TIP"
        Me.CVP_TIP.Size = New System.Drawing.Size(822, 570)
        Me.CVP_TIP.SymbolSize = 5
        Me.CVP_TIP.TabIndex = 28
        Me.CVP_TIP.titleReadOnly = True
        Me.CVP_TIP.XAxisTitle = "Axial pile load T"
        Me.CVP_TIP.YAxisTitle = "Pile head settlement z"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox3.Controls.Add(Me.DGV_PLATES)
        Me.GroupBox3.Controls.Add(Me.GroupBox4)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox3.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(311, 570)
        Me.GroupBox3.TabIndex = 27
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "List of vertical plate springs and tip spring"
        '
        'DGV_PLATES
        '
        Me.DGV_PLATES.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_PLATES.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewCheckBoxColumn1, Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4})
        Me.DGV_PLATES.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_PLATES.Location = New System.Drawing.Point(3, 64)
        Me.DGV_PLATES.Name = "DGV_PLATES"
        Me.DGV_PLATES.Size = New System.Drawing.Size(305, 503)
        Me.DGV_PLATES.TabIndex = 0
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.FalseValue = "0"
        Me.DataGridViewCheckBoxColumn1.HeaderText = "Display"
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.TrueValue = "1"
        Me.DataGridViewCheckBoxColumn1.Width = 50
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Elev."
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Width = 50
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Mat."
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn2.Width = 50
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "E"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Width = 50
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "tf"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn4.Width = 50
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CHK_PonXaxisPlates)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(305, 48)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Design Section"
        '
        'CHK_PonXaxisPlates
        '
        Me.CHK_PonXaxisPlates.AutoSize = True
        Me.CHK_PonXaxisPlates.Checked = True
        Me.CHK_PonXaxisPlates.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_PonXaxisPlates.Location = New System.Drawing.Point(3, 19)
        Me.CHK_PonXaxisPlates.Name = "CHK_PonXaxisPlates"
        Me.CHK_PonXaxisPlates.Size = New System.Drawing.Size(79, 17)
        Me.CHK_PonXaxisPlates.TabIndex = 9
        Me.CHK_PonXaxisPlates.Text = "P on X axis"
        Me.CHK_PonXaxisPlates.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Button1)
        Me.TabPage3.Controls.Add(Me.CVP_PY_LAT)
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(1139, 576)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Lateral Springs"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'CVP_PY_LAT
        '
        Me.CVP_PY_LAT.CurveSelectorVisible = False
        Me.CVP_PY_LAT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CVP_PY_LAT.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CVP_PY_LAT.GraphTitle = "Lateral P-Y pile response individual springs"
        Me.CVP_PY_LAT.Location = New System.Drawing.Point(311, 0)
        Me.CVP_PY_LAT.Margin = New System.Windows.Forms.Padding(4)
        Me.CVP_PY_LAT.MinimumSize = New System.Drawing.Size(700, 400)
        Me.CVP_PY_LAT.Name = "CVP_PY_LAT"
        Me.CVP_PY_LAT.Size = New System.Drawing.Size(828, 576)
        Me.CVP_PY_LAT.SymbolSize = 5
        Me.CVP_PY_LAT.TabIndex = 27
        Me.CVP_PY_LAT.titleReadOnly = True
        Me.CVP_PY_LAT.XAxisTitle = "Displacement Lateral Axis"
        Me.CVP_PY_LAT.YAxisTitle = "Force Lateral Axis"
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox5.Controls.Add(Me.DGV_LAT)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox5.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(311, 576)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "List of Lateral soil springs"
        '
        'DGV_LAT
        '
        Me.DGV_LAT.AllowUserToAddRows = False
        Me.DGV_LAT.AllowUserToDeleteRows = False
        Me.DGV_LAT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_LAT.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewCheckBoxColumn2, Me.DataGridViewTextBoxColumn5})
        Me.DGV_LAT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_LAT.Location = New System.Drawing.Point(3, 16)
        Me.DGV_LAT.Name = "DGV_LAT"
        Me.DGV_LAT.Size = New System.Drawing.Size(305, 557)
        Me.DGV_LAT.TabIndex = 0
        '
        'DataGridViewCheckBoxColumn2
        '
        Me.DataGridViewCheckBoxColumn2.FalseValue = "0"
        Me.DataGridViewCheckBoxColumn2.HeaderText = "Display"
        Me.DataGridViewCheckBoxColumn2.Name = "DataGridViewCheckBoxColumn2"
        Me.DataGridViewCheckBoxColumn2.TrueValue = "1"
        Me.DataGridViewCheckBoxColumn2.Width = 50
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "Elev."
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn5.Width = 50
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Button1.Location = New System.Drawing.Point(755, 530)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(117, 23)
        Me.Button1.TabIndex = 28
        Me.Button1.Text = "Copy to Clipboard"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'FRM_AxialSpringResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1147, 602)
        Me.Controls.Add(Me.TabControl1)
        Me.MinimizeBox = False
        Me.Name = "FRM_AxialSpringResults"
        Me.ShowIcon = False
        Me.Text = "Vertical PY spring results for settlement analysis"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.DGV_PLATES, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.DGV_LAT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents CVP_PY As correlationControl.CorrelationValuePicker
    Friend WithEvents CBX_DES As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CBX_Stage As System.Windows.Forms.ComboBox
    Friend WithEvents COL_Show As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_EL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_MA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_E As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Pf As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CHK_AxialOnX As System.Windows.Forms.CheckBox
    Friend WithEvents CVP_TIP As correlationControl.CorrelationValuePicker
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV_PLATES As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_PonXaxisPlates As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents CVP_PY_LAT As correlationControl.CorrelationValuePicker
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV_LAT As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewCheckBoxColumn2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
