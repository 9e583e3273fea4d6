<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SteadyStateWater3DFEM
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
        Me.BTN_cancel = New System.Windows.Forms.Button()
        Me.BTN_ok = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cbx_zminb = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbx_YmaxB = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbx_YminB = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbx_xmaxB = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbx_xminB = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CBX_ApplyStage = New System.Windows.Forms.ComboBox()
        Me.PAN_ApplyToStages = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CBX_Stage2 = New System.Windows.Forms.ComboBox()
        Me.CBX_Stage1 = New System.Windows.Forms.ComboBox()
        Me.RB_Apply_FromStageToStage = New System.Windows.Forms.RadioButton()
        Me.RB_Apply_ToStage = New System.Windows.Forms.RadioButton()
        Me.RB_ApplyToAll = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_flowtype = New System.Windows.Forms.ComboBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.PAN_ApplyToStages.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BTN_cancel)
        Me.GroupBox1.Controls.Add(Me.BTN_ok)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 349)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(475, 37)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'BTN_cancel
        '
        Me.BTN_cancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_cancel.Location = New System.Drawing.Point(316, 5)
        Me.BTN_cancel.Margin = New System.Windows.Forms.Padding(2)
        Me.BTN_cancel.Name = "BTN_cancel"
        Me.BTN_cancel.Size = New System.Drawing.Size(71, 23)
        Me.BTN_cancel.TabIndex = 4
        Me.BTN_cancel.Text = "Cancel"
        Me.BTN_cancel.UseVisualStyleBackColor = False
        '
        'BTN_ok
        '
        Me.BTN_ok.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_ok.Location = New System.Drawing.Point(392, 6)
        Me.BTN_ok.Margin = New System.Windows.Forms.Padding(2)
        Me.BTN_ok.Name = "BTN_ok"
        Me.BTN_ok.Size = New System.Drawing.Size(71, 23)
        Me.BTN_ok.TabIndex = 3
        Me.BTN_ok.Text = "OK"
        Me.BTN_ok.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.cbx_zminb)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.cbx_YmaxB)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.cbx_YminB)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.cbx_xmaxB)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.cbx_xminB)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.CBX_flowtype)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(475, 349)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(46, 190)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(106, 13)
        Me.Label8.TabIndex = 72
        Me.Label8.Text = "Flow Boundary Zmin:"
        '
        'cbx_zminb
        '
        Me.cbx_zminb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_zminb.FormattingEnabled = True
        Me.cbx_zminb.Items.AddRange(New Object() {"open", "closed"})
        Me.cbx_zminb.Location = New System.Drawing.Point(166, 187)
        Me.cbx_zminb.Name = "cbx_zminb"
        Me.cbx_zminb.Size = New System.Drawing.Size(175, 21)
        Me.cbx_zminb.TabIndex = 71
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(46, 158)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(109, 13)
        Me.Label6.TabIndex = 70
        Me.Label6.Text = "Flow Boundary Ymax:"
        '
        'cbx_YmaxB
        '
        Me.cbx_YmaxB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_YmaxB.FormattingEnabled = True
        Me.cbx_YmaxB.Items.AddRange(New Object() {"open", "closed"})
        Me.cbx_YmaxB.Location = New System.Drawing.Point(166, 155)
        Me.cbx_YmaxB.Name = "cbx_YmaxB"
        Me.cbx_YmaxB.Size = New System.Drawing.Size(175, 21)
        Me.cbx_YmaxB.TabIndex = 69
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(49, 128)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(106, 13)
        Me.Label7.TabIndex = 68
        Me.Label7.Text = "Flow Boundary Ymin:"
        '
        'cbx_YminB
        '
        Me.cbx_YminB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_YminB.FormattingEnabled = True
        Me.cbx_YminB.Items.AddRange(New Object() {"open", "closed"})
        Me.cbx_YminB.Location = New System.Drawing.Point(166, 125)
        Me.cbx_YminB.Name = "cbx_YminB"
        Me.cbx_YminB.Size = New System.Drawing.Size(175, 21)
        Me.cbx_YminB.TabIndex = 67
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(49, 94)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(109, 13)
        Me.Label5.TabIndex = 66
        Me.Label5.Text = "Flow Boundary Xmax:"
        '
        'cbx_xmaxB
        '
        Me.cbx_xmaxB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_xmaxB.FormattingEnabled = True
        Me.cbx_xmaxB.Items.AddRange(New Object() {"open", "closed"})
        Me.cbx_xmaxB.Location = New System.Drawing.Point(166, 91)
        Me.cbx_xmaxB.Name = "cbx_xmaxB"
        Me.cbx_xmaxB.Size = New System.Drawing.Size(175, 21)
        Me.cbx_xmaxB.TabIndex = 65
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(49, 63)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 13)
        Me.Label4.TabIndex = 64
        Me.Label4.Text = "Flow Boundary Xmin:"
        '
        'cbx_xminB
        '
        Me.cbx_xminB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_xminB.FormattingEnabled = True
        Me.cbx_xminB.Items.AddRange(New Object() {"open", "closed"})
        Me.cbx_xminB.Location = New System.Drawing.Point(166, 60)
        Me.cbx_xminB.Name = "cbx_xminB"
        Me.cbx_xminB.Size = New System.Drawing.Size(175, 21)
        Me.cbx_xminB.TabIndex = 63
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox3.Controls.Add(Me.CBX_ApplyStage)
        Me.GroupBox3.Controls.Add(Me.PAN_ApplyToStages)
        Me.GroupBox3.Controls.Add(Me.RB_Apply_FromStageToStage)
        Me.GroupBox3.Controls.Add(Me.RB_Apply_ToStage)
        Me.GroupBox3.Controls.Add(Me.RB_ApplyToAll)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox3.Location = New System.Drawing.Point(3, 213)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(469, 133)
        Me.GroupBox3.TabIndex = 62
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Apply settings to stages"
        '
        'CBX_ApplyStage
        '
        Me.CBX_ApplyStage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ApplyStage.Enabled = False
        Me.CBX_ApplyStage.FormattingEnabled = True
        Me.CBX_ApplyStage.Location = New System.Drawing.Point(140, 40)
        Me.CBX_ApplyStage.Name = "CBX_ApplyStage"
        Me.CBX_ApplyStage.Size = New System.Drawing.Size(289, 21)
        Me.CBX_ApplyStage.TabIndex = 4
        '
        'PAN_ApplyToStages
        '
        Me.PAN_ApplyToStages.Controls.Add(Me.Label1)
        Me.PAN_ApplyToStages.Controls.Add(Me.Label3)
        Me.PAN_ApplyToStages.Controls.Add(Me.CBX_Stage2)
        Me.PAN_ApplyToStages.Controls.Add(Me.CBX_Stage1)
        Me.PAN_ApplyToStages.Enabled = False
        Me.PAN_ApplyToStages.Location = New System.Drawing.Point(121, 67)
        Me.PAN_ApplyToStages.Name = "PAN_ApplyToStages"
        Me.PAN_ApplyToStages.Size = New System.Drawing.Size(320, 50)
        Me.PAN_ApplyToStages.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(3, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 19)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "To stage"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(3, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 19)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "From stage"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Stage2
        '
        Me.CBX_Stage2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage2.FormattingEnabled = True
        Me.CBX_Stage2.Location = New System.Drawing.Point(89, 30)
        Me.CBX_Stage2.Name = "CBX_Stage2"
        Me.CBX_Stage2.Size = New System.Drawing.Size(219, 21)
        Me.CBX_Stage2.TabIndex = 6
        '
        'CBX_Stage1
        '
        Me.CBX_Stage1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage1.FormattingEnabled = True
        Me.CBX_Stage1.Location = New System.Drawing.Point(89, 3)
        Me.CBX_Stage1.Name = "CBX_Stage1"
        Me.CBX_Stage1.Size = New System.Drawing.Size(220, 21)
        Me.CBX_Stage1.TabIndex = 5
        '
        'RB_Apply_FromStageToStage
        '
        Me.RB_Apply_FromStageToStage.Location = New System.Drawing.Point(6, 67)
        Me.RB_Apply_FromStageToStage.Name = "RB_Apply_FromStageToStage"
        Me.RB_Apply_FromStageToStage.Size = New System.Drawing.Size(185, 20)
        Me.RB_Apply_FromStageToStage.TabIndex = 2
        Me.RB_Apply_FromStageToStage.Text = "Apply to stages"
        Me.RB_Apply_FromStageToStage.UseVisualStyleBackColor = True
        '
        'RB_Apply_ToStage
        '
        Me.RB_Apply_ToStage.Checked = True
        Me.RB_Apply_ToStage.Location = New System.Drawing.Point(6, 39)
        Me.RB_Apply_ToStage.Name = "RB_Apply_ToStage"
        Me.RB_Apply_ToStage.Size = New System.Drawing.Size(185, 21)
        Me.RB_Apply_ToStage.TabIndex = 1
        Me.RB_Apply_ToStage.TabStop = True
        Me.RB_Apply_ToStage.Text = "Apply to one stage"
        Me.RB_Apply_ToStage.UseVisualStyleBackColor = True
        '
        'RB_ApplyToAll
        '
        Me.RB_ApplyToAll.AutoSize = True
        Me.RB_ApplyToAll.Location = New System.Drawing.Point(6, 19)
        Me.RB_ApplyToAll.Name = "RB_ApplyToAll"
        Me.RB_ApplyToAll.Size = New System.Drawing.Size(110, 17)
        Me.RB_ApplyToAll.TabIndex = 0
        Me.RB_ApplyToAll.Text = "Apply to all stages"
        Me.RB_ApplyToAll.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 27)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(129, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "3D FEM single soil boring:"
        '
        'CBX_flowtype
        '
        Me.CBX_flowtype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_flowtype.FormattingEnabled = True
        Me.CBX_flowtype.Items.AddRange(New Object() {"Hydrostatic", "Confined Steady State"})
        Me.CBX_flowtype.Location = New System.Drawing.Point(166, 24)
        Me.CBX_flowtype.Name = "CBX_flowtype"
        Me.CBX_flowtype.Size = New System.Drawing.Size(175, 21)
        Me.CBX_flowtype.TabIndex = 5
        '
        'FRM_SteadyStateWater3DFEM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(475, 386)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SteadyStateWater3DFEM"
        Me.ShowIcon = False
        Me.Text = "Steady State Flow properties 3D FEM"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.PAN_ApplyToStages.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents BTN_cancel As System.Windows.Forms.Button
    Friend WithEvents BTN_ok As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CBX_flowtype As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_ApplyStage As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_ApplyToStages As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CBX_Stage2 As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Stage1 As System.Windows.Forms.ComboBox
    Friend WithEvents RB_Apply_FromStageToStage As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Apply_ToStage As System.Windows.Forms.RadioButton
    Friend WithEvents RB_ApplyToAll As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbx_xminB As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cbx_YmaxB As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cbx_YminB As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbx_xmaxB As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbx_zminb As System.Windows.Forms.ComboBox
End Class
