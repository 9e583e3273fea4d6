<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_RadiusAnalysis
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
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.GRB_RECT = New System.Windows.Forms.GroupBox()
        Me.Label13 = New Elegant.Ui.Label()
        Me.Label12 = New Elegant.Ui.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label11 = New Elegant.Ui.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label10 = New Elegant.Ui.Label()
        Me.Label9 = New Elegant.Ui.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label8 = New Elegant.Ui.Label()
        Me.CBX_SHAPE = New System.Windows.Forms.ComboBox()
        Me.Label5 = New Elegant.Ui.Label()
        Me.Label4 = New Elegant.Ui.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New Elegant.Ui.Label()
        Me.Label1 = New Elegant.Ui.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.CHKBOX_UserDefined = New Elegant.Ui.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label3 = New Elegant.Ui.Label()
        Me.Panel3.SuspendLayout()
        Me.GRB_RECT.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTNOk)
        Me.Panel3.Controls.Add(Me.Panel8)
        Me.Panel3.Controls.Add(Me.BTNCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 260)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(670, 34)
        Me.Panel3.TabIndex = 94
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "75109642-eb21-43cf-9aba-6844616ac6a1"
        Me.BTNOk.Location = New System.Drawing.Point(501, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 34)
        Me.BTNOk.TabIndex = 68
        Me.BTNOk.Text = "OK"
        '
        'Panel8
        '
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel8.Location = New System.Drawing.Point(576, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(19, 34)
        Me.Panel8.TabIndex = 71
        '
        'BTNCancel
        '
        Me.BTNCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "386bf274-b2c8-4de9-a7ae-f764c937a215"
        Me.BTNCancel.Location = New System.Drawing.Point(595, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 34)
        Me.BTNCancel.TabIndex = 69
        Me.BTNCancel.Text = "Cancel"
        '
        'GRB_RECT
        '
        Me.GRB_RECT.Controls.Add(Me.Label13)
        Me.GRB_RECT.Controls.Add(Me.Label12)
        Me.GRB_RECT.Controls.Add(Me.TextBox7)
        Me.GRB_RECT.Controls.Add(Me.Label11)
        Me.GRB_RECT.Controls.Add(Me.TextBox6)
        Me.GRB_RECT.Controls.Add(Me.Label10)
        Me.GRB_RECT.Controls.Add(Me.Label9)
        Me.GRB_RECT.Controls.Add(Me.ComboBox1)
        Me.GRB_RECT.Controls.Add(Me.TextBox5)
        Me.GRB_RECT.Controls.Add(Me.Label8)
        Me.GRB_RECT.Controls.Add(Me.CBX_SHAPE)
        Me.GRB_RECT.Controls.Add(Me.Label5)
        Me.GRB_RECT.Controls.Add(Me.Label4)
        Me.GRB_RECT.Controls.Add(Me.TextBox2)
        Me.GRB_RECT.Controls.Add(Me.Label2)
        Me.GRB_RECT.Controls.Add(Me.Label1)
        Me.GRB_RECT.Controls.Add(Me.TextBox1)
        Me.GRB_RECT.Controls.Add(Me.CHKBOX_UserDefined)
        Me.GRB_RECT.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_RECT.Location = New System.Drawing.Point(0, 0)
        Me.GRB_RECT.Name = "GRB_RECT"
        Me.GRB_RECT.Size = New System.Drawing.Size(670, 167)
        Me.GRB_RECT.TabIndex = 96
        Me.GRB_RECT.TabStop = False
        Me.GRB_RECT.Text = "1.Curve Radius Input"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(629, 126)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(38, 17)
        Me.Label13.TabIndex = 110
        Me.Label13.Text = "mm"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(629, 96)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(38, 17)
        Me.Label12.TabIndex = 109
        Me.Label12.Text = "mm"
        '
        'TextBox7
        '
        Me.TextBox7.Enabled = False
        Me.TextBox7.Location = New System.Drawing.Point(441, 123)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(106, 20)
        Me.TextBox7.TabIndex = 108
        Me.TextBox7.Text = "100"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(359, 126)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(78, 13)
        Me.Label11.TabIndex = 107
        Me.Label11.Text = "Cant deficiency"
        '
        'TextBox6
        '
        Me.TextBox6.Enabled = False
        Me.TextBox6.Location = New System.Drawing.Point(441, 93)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(106, 20)
        Me.TextBox6.TabIndex = 106
        Me.TextBox6.Text = "160"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(359, 96)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(107, 13)
        Me.Label10.TabIndex = 105
        Me.Label10.Text = "Cant"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(629, 67)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(38, 17)
        Me.Label9.TabIndex = 104
        Me.Label9.Text = "mm"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"User Defined", "Normal Gauge", "Irish Gauge", "Broad Gauge", "Minimum Gauge"})
        Me.ComboBox1.Location = New System.Drawing.Point(441, 63)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(106, 21)
        Me.ComboBox1.TabIndex = 103
        '
        'TextBox5
        '
        Me.TextBox5.Enabled = False
        Me.TextBox5.Location = New System.Drawing.Point(559, 64)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(61, 20)
        Me.TextBox5.TabIndex = 102
        Me.TextBox5.Text = "1435" & ChrW(160)
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(359, 67)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(107, 13)
        Me.Label8.TabIndex = 101
        Me.Label8.Text = "Gauge"
        '
        'CBX_SHAPE
        '
        Me.CBX_SHAPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SHAPE.FormattingEnabled = True
        Me.CBX_SHAPE.Items.AddRange(New Object() {"Normal Metro Line", "Airport Metro Line"})
        Me.CBX_SHAPE.Location = New System.Drawing.Point(145, 29)
        Me.CBX_SHAPE.Name = "CBX_SHAPE"
        Me.CBX_SHAPE.Size = New System.Drawing.Size(198, 21)
        Me.CBX_SHAPE.TabIndex = 100
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(291, 96)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 13)
        Me.Label5.TabIndex = 96
        Me.Label5.Text = "Μeters"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(291, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 13)
        Me.Label4.TabIndex = 95
        Me.Label4.Text = "Km/Hour"
        '
        'TextBox2
        '
        Me.TextBox2.Enabled = False
        Me.TextBox2.Location = New System.Drawing.Point(145, 93)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(136, 20)
        Me.TextBox2.TabIndex = 93
        Me.TextBox2.Text = "175"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 13)
        Me.Label2.TabIndex = 91
        Me.Label2.Text = "Minimum Curve Radius"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(45, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 90
        Me.Label1.Text = "Train Max Velocity"
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(145, 63)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(136, 20)
        Me.TextBox1.TabIndex = 89
        Me.TextBox1.Text = "90"
        '
        'CHKBOX_UserDefined
        '
        Me.CHKBOX_UserDefined.Id = "1082c52e-baaa-48ea-b9a2-99c4668720e3"
        Me.CHKBOX_UserDefined.Location = New System.Drawing.Point(24, 27)
        Me.CHKBOX_UserDefined.Name = "CHKBOX_UserDefined"
        Me.CHKBOX_UserDefined.Size = New System.Drawing.Size(104, 24)
        Me.CHKBOX_UserDefined.TabIndex = 88
        Me.CHKBOX_UserDefined.Text = "User Defined"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TextBox3)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 167)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(670, 79)
        Me.GroupBox1.TabIndex = 97
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "2. Subway Alignment"
        '
        'TextBox3
        '
        Me.TextBox3.Enabled = False
        Me.TextBox3.Location = New System.Drawing.Point(135, 39)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(208, 20)
        Me.TextBox3.TabIndex = 97
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 13)
        Me.Label3.TabIndex = 97
        Me.Label3.Text = "Selected Subway Line:"
        '
        'FRM_RadiusAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(670, 294)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.GRB_RECT)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_RadiusAnalysis"
        Me.ShowIcon = False
        Me.Panel3.ResumeLayout(False)
        Me.GRB_RECT.ResumeLayout(False)
        Me.GRB_RECT.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Private WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Private WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents GRB_RECT As GroupBox
    Friend WithEvents CHKBOX_UserDefined As Elegant.Ui.CheckBox
    Friend WithEvents Label5 As Elegant.Ui.Label
    Friend WithEvents Label4 As Elegant.Ui.Label
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents Label2 As Elegant.Ui.Label
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label3 As Elegant.Ui.Label
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents CBX_SHAPE As ComboBox
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents Label8 As Elegant.Ui.Label
    Friend WithEvents Label9 As Elegant.Ui.Label
    Friend WithEvents Label13 As Elegant.Ui.Label
    Friend WithEvents Label12 As Elegant.Ui.Label
    Friend WithEvents TextBox7 As TextBox
    Friend WithEvents Label11 As Elegant.Ui.Label
    Friend WithEvents TextBox6 As TextBox
    Friend WithEvents Label10 As Elegant.Ui.Label
End Class
