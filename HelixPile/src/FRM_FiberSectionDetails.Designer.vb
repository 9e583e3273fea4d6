<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_FiberSectionDetails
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
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CorrelationValuePicker1 = New correlationControl.CorrelationValuePicker()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.gr = New System.Windows.Forms.GroupBox()
        Me.rdb_steel = New System.Windows.Forms.RadioButton()
        Me.rdb_rebarsteel = New System.Windows.Forms.RadioButton()
        Me.rdb_concrete = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbx_steel = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbx_steelrein = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_concrete = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.BTN_close = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBX_confModel = New System.Windows.Forms.ComboBox()
        Me.GroupBox4.SuspendLayout()
        Me.gr.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CorrelationValuePicker1)
        Me.GroupBox4.Controls.Add(Me.ComboBox1)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(396, 0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(548, 528)
        Me.GroupBox4.TabIndex = 6
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Section Graphs"
        '
        'CorrelationValuePicker1
        '
        Me.CorrelationValuePicker1.CurveSelectorVisible = False
        Me.CorrelationValuePicker1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CorrelationValuePicker1.GraphTitle = "Uniaxial stress-strain curves"
        Me.CorrelationValuePicker1.Location = New System.Drawing.Point(3, 16)
        Me.CorrelationValuePicker1.MinimumSize = New System.Drawing.Size(300, 200)
        Me.CorrelationValuePicker1.Name = "CorrelationValuePicker1"
        Me.CorrelationValuePicker1.Size = New System.Drawing.Size(542, 509)
        Me.CorrelationValuePicker1.SymbolSize = 5
        Me.CorrelationValuePicker1.TabIndex = 75
        Me.CorrelationValuePicker1.titleReadOnly = True
        Me.CorrelationValuePicker1.XAxisTitle = "strain ε "
        Me.CorrelationValuePicker1.YAxisTitle = "stress σ"
        '
        'ComboBox1
        '
        Me.ComboBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Items.AddRange(New Object() {"N11", "N22", "N12", "M11", "M12", "M22", "Q1", "Q2", "ux", "uy", "uz"})
        Me.ComboBox1.Location = New System.Drawing.Point(142, 486)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(117, 21)
        Me.ComboBox1.TabIndex = 73
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(27, 486)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(109, 20)
        Me.Label5.TabIndex = 74
        Me.Label5.Text = "Stress Component:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gr
        '
        Me.gr.Controls.Add(Me.GroupBox2)
        Me.gr.Controls.Add(Me.rdb_steel)
        Me.gr.Controls.Add(Me.rdb_rebarsteel)
        Me.gr.Controls.Add(Me.rdb_concrete)
        Me.gr.Controls.Add(Me.Label3)
        Me.gr.Controls.Add(Me.cbx_steel)
        Me.gr.Controls.Add(Me.Label2)
        Me.gr.Controls.Add(Me.cbx_steelrein)
        Me.gr.Controls.Add(Me.Label1)
        Me.gr.Controls.Add(Me.CBX_concrete)
        Me.gr.Dock = System.Windows.Forms.DockStyle.Left
        Me.gr.Location = New System.Drawing.Point(0, 0)
        Me.gr.Name = "gr"
        Me.gr.Size = New System.Drawing.Size(396, 528)
        Me.gr.TabIndex = 5
        Me.gr.TabStop = False
        Me.gr.Text = "Slab View"
        '
        'rdb_steel
        '
        Me.rdb_steel.AutoSize = True
        Me.rdb_steel.Location = New System.Drawing.Point(315, 92)
        Me.rdb_steel.Name = "rdb_steel"
        Me.rdb_steel.Size = New System.Drawing.Size(14, 13)
        Me.rdb_steel.TabIndex = 13
        Me.rdb_steel.TabStop = True
        Me.rdb_steel.UseVisualStyleBackColor = True
        '
        'rdb_rebarsteel
        '
        Me.rdb_rebarsteel.AutoSize = True
        Me.rdb_rebarsteel.Location = New System.Drawing.Point(315, 61)
        Me.rdb_rebarsteel.Name = "rdb_rebarsteel"
        Me.rdb_rebarsteel.Size = New System.Drawing.Size(14, 13)
        Me.rdb_rebarsteel.TabIndex = 12
        Me.rdb_rebarsteel.TabStop = True
        Me.rdb_rebarsteel.UseVisualStyleBackColor = True
        '
        'rdb_concrete
        '
        Me.rdb_concrete.AutoSize = True
        Me.rdb_concrete.Location = New System.Drawing.Point(315, 31)
        Me.rdb_concrete.Name = "rdb_concrete"
        Me.rdb_concrete.Size = New System.Drawing.Size(14, 13)
        Me.rdb_concrete.TabIndex = 11
        Me.rdb_concrete.TabStop = True
        Me.rdb_concrete.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 92)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Steel beam Material:"
        '
        'cbx_steel
        '
        Me.cbx_steel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_steel.FormattingEnabled = True
        Me.cbx_steel.Location = New System.Drawing.Point(135, 89)
        Me.cbx_steel.Name = "cbx_steel"
        Me.cbx_steel.Size = New System.Drawing.Size(164, 21)
        Me.cbx_steel.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(146, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Steel Reinforcement Material:"
        '
        'cbx_steelrein
        '
        Me.cbx_steelrein.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_steelrein.FormattingEnabled = True
        Me.cbx_steelrein.Location = New System.Drawing.Point(178, 58)
        Me.cbx_steelrein.Name = "cbx_steelrein"
        Me.cbx_steelrein.Size = New System.Drawing.Size(121, 21)
        Me.cbx_steelrein.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Concrete Material:"
        '
        'CBX_concrete
        '
        Me.CBX_concrete.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_concrete.FormattingEnabled = True
        Me.CBX_concrete.Location = New System.Drawing.Point(122, 27)
        Me.CBX_concrete.Name = "CBX_concrete"
        Me.CBX_concrete.Size = New System.Drawing.Size(177, 21)
        Me.CBX_concrete.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.BTN_close)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 528)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(944, 54)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Button2.Location = New System.Drawing.Point(787, 18)
        Me.Button2.Margin = New System.Windows.Forms.Padding(2)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(71, 23)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "Ok"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'BTN_close
        '
        Me.BTN_close.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_close.Location = New System.Drawing.Point(862, 18)
        Me.BTN_close.Margin = New System.Windows.Forms.Padding(2)
        Me.BTN_close.Name = "BTN_close"
        Me.BTN_close.Size = New System.Drawing.Size(71, 23)
        Me.BTN_close.TabIndex = 4
        Me.BTN_close.Text = "Cancel"
        Me.BTN_close.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.CBX_confModel)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox2.Location = New System.Drawing.Point(3, 144)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(390, 381)
        Me.GroupBox2.TabIndex = 14
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Fiber section properties"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(141, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Confined Concrete Strength:"
        '
        'CBX_confModel
        '
        Me.CBX_confModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_confModel.FormattingEnabled = True
        Me.CBX_confModel.Items.AddRange(New Object() {"Use unconfined Fc strength", "Use Mander et al 1988 "})
        Me.CBX_confModel.Location = New System.Drawing.Point(175, 29)
        Me.CBX_confModel.Name = "CBX_confModel"
        Me.CBX_confModel.Size = New System.Drawing.Size(177, 21)
        Me.CBX_confModel.TabIndex = 2
        '
        'FRM_FiberSectionDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(944, 582)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.gr)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "FRM_FiberSectionDetails"
        Me.ShowIcon = False
        Me.Text = "Fiber Section properties"
        Me.GroupBox4.ResumeLayout(False)
        Me.gr.ResumeLayout(False)
        Me.gr.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents CorrelationValuePicker1 As correlationControl.CorrelationValuePicker
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents gr As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents BTN_close As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents CBX_concrete As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cbx_steel As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cbx_steelrein As ComboBox
    Friend WithEvents Button2 As Button
    Friend WithEvents rdb_steel As RadioButton
    Friend WithEvents rdb_rebarsteel As RadioButton
    Friend WithEvents rdb_concrete As RadioButton
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CBX_confModel As ComboBox
End Class
