<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProjectData_DS
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LAB_Name = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.LAB_Left = New System.Windows.Forms.Label()
        Me.TXT_Left = New System.Windows.Forms.TextBox()
        Me.LAB_Right = New System.Windows.Forms.Label()
        Me.TXT_Right = New System.Windows.Forms.TextBox()
        Me.LAB_Top = New System.Windows.Forms.Label()
        Me.TXT_Top = New System.Windows.Forms.TextBox()
        Me.LAB_Bottom = New System.Windows.Forms.Label()
        Me.TXT_Bottom = New System.Windows.Forms.TextBox()
        Me.LAB_Units = New System.Windows.Forms.Label()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_Name.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Name.Name = "LAB_Name"
        Me.LAB_Name.Size = New System.Drawing.Size(140, 16)
        Me.LAB_Name.Text = "Design section name"
        Me.TXT_Name.Location = New System.Drawing.Point(158, 12)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(140, 20)
        Me.TXT_Name.TabIndex = 1
        Me.LAB_Left.Location = New System.Drawing.Point(12, 41)
        Me.LAB_Left.Name = "LAB_Left"
        Me.LAB_Left.Size = New System.Drawing.Size(140, 16)
        Me.LAB_Left.Text = "Model left X"
        Me.TXT_Left.Location = New System.Drawing.Point(158, 38)
        Me.TXT_Left.Name = "TXT_Left"
        Me.TXT_Left.Size = New System.Drawing.Size(140, 20)
        Me.TXT_Left.TabIndex = 3
        Me.LAB_Right.Location = New System.Drawing.Point(12, 67)
        Me.LAB_Right.Name = "LAB_Right"
        Me.LAB_Right.Size = New System.Drawing.Size(140, 16)
        Me.LAB_Right.Text = "Model right X"
        Me.TXT_Right.Location = New System.Drawing.Point(158, 64)
        Me.TXT_Right.Name = "TXT_Right"
        Me.TXT_Right.Size = New System.Drawing.Size(140, 20)
        Me.TXT_Right.TabIndex = 5
        Me.LAB_Top.Location = New System.Drawing.Point(12, 93)
        Me.LAB_Top.Name = "LAB_Top"
        Me.LAB_Top.Size = New System.Drawing.Size(140, 16)
        Me.LAB_Top.Text = "Model top elevation"
        Me.TXT_Top.Location = New System.Drawing.Point(158, 90)
        Me.TXT_Top.Name = "TXT_Top"
        Me.TXT_Top.Size = New System.Drawing.Size(140, 20)
        Me.TXT_Top.TabIndex = 7
        Me.LAB_Bottom.Location = New System.Drawing.Point(12, 119)
        Me.LAB_Bottom.Name = "LAB_Bottom"
        Me.LAB_Bottom.Size = New System.Drawing.Size(140, 16)
        Me.LAB_Bottom.Text = "Model bottom elevation"
        Me.TXT_Bottom.Location = New System.Drawing.Point(158, 116)
        Me.TXT_Bottom.Name = "TXT_Bottom"
        Me.TXT_Bottom.Size = New System.Drawing.Size(140, 20)
        Me.TXT_Bottom.TabIndex = 9
        Me.LAB_Units.Location = New System.Drawing.Point(12, 145)
        Me.LAB_Units.Name = "LAB_Units"
        Me.LAB_Units.Size = New System.Drawing.Size(105, 32)
        Me.LAB_Units.Text = ""
        Me.BTN_OK.Id = "d71b2f1d-9703-5abc-9617-ca4dded5dab5"
        Me.BTN_OK.Location = New System.Drawing.Point(126, 152)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 11
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "71bf3401-6150-5ff5-9c69-1e8f1f476a44"
        Me.BTN_Cancel.Location = New System.Drawing.Point(218, 152)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 12
        Me.BTN_Cancel.Text = "Cancel"
        '
        'ProjectData_DS
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(310, 188)
        Me.Controls.Add(Me.LAB_Name)
        Me.Controls.Add(Me.TXT_Name)
        Me.Controls.Add(Me.LAB_Left)
        Me.Controls.Add(Me.TXT_Left)
        Me.Controls.Add(Me.LAB_Right)
        Me.Controls.Add(Me.TXT_Right)
        Me.Controls.Add(Me.LAB_Top)
        Me.Controls.Add(Me.TXT_Top)
        Me.Controls.Add(Me.LAB_Bottom)
        Me.Controls.Add(Me.TXT_Bottom)
        Me.Controls.Add(Me.LAB_Units)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProjectData_DS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Design section information"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Name As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Left As System.Windows.Forms.Label
    Friend WithEvents TXT_Left As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Right As System.Windows.Forms.Label
    Friend WithEvents TXT_Right As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Top As System.Windows.Forms.Label
    Friend WithEvents TXT_Top As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Bottom As System.Windows.Forms.Label
    Friend WithEvents TXT_Bottom As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Units As System.Windows.Forms.Label
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
