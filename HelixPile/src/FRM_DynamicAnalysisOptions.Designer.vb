<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_DynamicAnalysisOptions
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
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_N = New Elegant.Ui.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_dt = New Elegant.Ui.TextBox()
        Me.label111 = New System.Windows.Forms.Label()
        Me.EfgGroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "359a849a-1cd5-42fc-b98d-a43f4bee6551"
        Me.BTNCancel.Location = New System.Drawing.Point(235, 105)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 46
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "e6c2f46d-1676-4271-a432-3b44a85d1071"
        Me.BTNOk.Location = New System.Drawing.Point(153, 105)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 23)
        Me.BTNOk.TabIndex = 45
        Me.BTNOk.Text = "OK"
        '
        'EfgGroupBox2
        '
        Me.EfgGroupBox2.Controls.Add(Me.Label1)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_N)
        Me.EfgGroupBox2.Controls.Add(Me.Label3)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_dt)
        Me.EfgGroupBox2.Controls.Add(Me.label111)
        Me.EfgGroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox2.Location = New System.Drawing.Point(12, 12)
        Me.EfgGroupBox2.Name = "EfgGroupBox2"
        Me.EfgGroupBox2.Size = New System.Drawing.Size(362, 74)
        Me.EfgGroupBox2.TabIndex = 44
        Me.EfgGroupBox2.TabStop = False
        Me.EfgGroupBox2.Text = "Define slope angle bye"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Number of steps :"
        '
        'TXT_N
        '
        Me.TXT_N.Id = "d0c20c53-d949-442d-9da5-7cd277260047"
        Me.TXT_N.Location = New System.Drawing.Point(111, 46)
        Me.TXT_N.Name = "TXT_N"
        Me.TXT_N.Size = New System.Drawing.Size(47, 21)
        Me.TXT_N.TabIndex = 9
        Me.TXT_N.Text = "30"
        Me.TXT_N.TextEditorWidth = 41
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "timestep dt:"
        '
        'TXT_dt
        '
        Me.TXT_dt.Id = "7547249f-8bc3-4ed9-adde-418383f9c502"
        Me.TXT_dt.Location = New System.Drawing.Point(111, 16)
        Me.TXT_dt.Name = "TXT_dt"
        Me.TXT_dt.Size = New System.Drawing.Size(47, 21)
        Me.TXT_dt.TabIndex = 1
        Me.TXT_dt.Text = "30"
        Me.TXT_dt.TextEditorWidth = 41
        '
        'label111
        '
        Me.label111.Location = New System.Drawing.Point(160, 20)
        Me.label111.Name = "label111"
        Me.label111.Size = New System.Drawing.Size(56, 16)
        Me.label111.TabIndex = 3
        Me.label111.Text = "sec"
        '
        'FRM_DynamicAnalysisOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(327, 137)
        Me.Controls.Add(Me.BTNCancel)
        Me.Controls.Add(Me.BTNOk)
        Me.Controls.Add(Me.EfgGroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_DynamicAnalysisOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Dynamic Analysis Options"
        Me.EfgGroupBox2.ResumeLayout(False)
        Me.EfgGroupBox2.PerformLayout()
        Me.ResumeLayout(False)

End Sub
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents EfgGroupBox2 As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TXT_dt As Elegant.Ui.TextBox
    Friend WithEvents label111 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TXT_N As Elegant.Ui.TextBox
End Class
