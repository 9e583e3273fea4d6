<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_ActivatePC_Guard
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
        Me.LAB_User = New System.Windows.Forms.Label()
        Me.TXT_User = New System.Windows.Forms.TextBox()
        Me.LAB_Password = New System.Windows.Forms.Label()
        Me.TXT_Password = New System.Windows.Forms.TextBox()
        Me.LAB_Code = New System.Windows.Forms.Label()
        Me.TXT_Code = New System.Windows.Forms.TextBox()
        Me.LAB_Status = New System.Windows.Forms.Label()
        Me.BTN_Activate = New Elegant.Ui.Button()
        Me.BTN_Close = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_User.Location = New System.Drawing.Point(12, 15)
        Me.LAB_User.Name = "LAB_User"
        Me.LAB_User.Size = New System.Drawing.Size(110, 16)
        Me.LAB_User.Text = "User name"
        Me.TXT_User.Location = New System.Drawing.Point(128, 12)
        Me.TXT_User.Name = "TXT_User"
        Me.TXT_User.Size = New System.Drawing.Size(220, 20)
        Me.TXT_User.TabIndex = 1
        Me.LAB_Password.Location = New System.Drawing.Point(12, 41)
        Me.LAB_Password.Name = "LAB_Password"
        Me.LAB_Password.Size = New System.Drawing.Size(110, 16)
        Me.LAB_Password.Text = "Password"
        Me.TXT_Password.Location = New System.Drawing.Point(128, 38)
        Me.TXT_Password.Name = "TXT_Password"
        Me.TXT_Password.Size = New System.Drawing.Size(220, 20)
        Me.TXT_Password.TabIndex = 3
        Me.TXT_Password.UseSystemPasswordChar = True
        Me.LAB_Code.Location = New System.Drawing.Point(12, 67)
        Me.LAB_Code.Name = "LAB_Code"
        Me.LAB_Code.Size = New System.Drawing.Size(110, 16)
        Me.LAB_Code.Text = "Activation code"
        Me.TXT_Code.Location = New System.Drawing.Point(128, 64)
        Me.TXT_Code.Name = "TXT_Code"
        Me.TXT_Code.Size = New System.Drawing.Size(220, 20)
        Me.TXT_Code.TabIndex = 5
        Me.LAB_Status.Location = New System.Drawing.Point(12, 93)
        Me.LAB_Status.Name = "LAB_Status"
        Me.LAB_Status.Size = New System.Drawing.Size(340, 16)
        Me.LAB_Status.Text = ""
        Me.BTN_Activate.Id = "0009f68d-4a4a-528f-9c14-33453617407f"
        Me.BTN_Activate.Location = New System.Drawing.Point(176, 120)
        Me.BTN_Activate.Name = "BTN_Activate"
        Me.BTN_Activate.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Activate.TabIndex = 7
        Me.BTN_Activate.Text = "Activate"
        Me.BTN_Close.Id = "5326a745-935f-5f08-bc84-1d85e97652b1"
        Me.BTN_Close.Location = New System.Drawing.Point(268, 120)
        Me.BTN_Close.Name = "BTN_Close"
        Me.BTN_Close.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Close.TabIndex = 8
        Me.BTN_Close.Text = "Close"
        '
        'FRM_ActivatePC_Guard
        '
        Me.AcceptButton = Me.BTN_Activate
        Me.CancelButton = Me.BTN_Close
        Me.ClientSize = New System.Drawing.Size(360, 162)
        Me.Controls.Add(Me.LAB_User)
        Me.Controls.Add(Me.TXT_User)
        Me.Controls.Add(Me.LAB_Password)
        Me.Controls.Add(Me.TXT_Password)
        Me.Controls.Add(Me.LAB_Code)
        Me.Controls.Add(Me.TXT_Code)
        Me.Controls.Add(Me.LAB_Status)
        Me.Controls.Add(Me.BTN_Activate)
        Me.Controls.Add(Me.BTN_Close)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_ActivatePC_Guard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Software activation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_User As System.Windows.Forms.Label
    Friend WithEvents TXT_User As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Password As System.Windows.Forms.Label
    Friend WithEvents TXT_Password As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Code As System.Windows.Forms.Label
    Friend WithEvents TXT_Code As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Status As System.Windows.Forms.Label
    Friend WithEvents BTN_Activate As Elegant.Ui.Button
    Friend WithEvents BTN_Close As Elegant.Ui.Button
End Class
