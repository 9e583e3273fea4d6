<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_IP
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
        Me.LAB_Server = New System.Windows.Forms.Label()
        Me.TXT_Server = New System.Windows.Forms.TextBox()
        Me.LAB_Port = New System.Windows.Forms.Label()
        Me.TXT_Port = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_Server.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Server.Size = New System.Drawing.Size(90, 16)
        Me.LAB_Server.Text = "Server"
        Me.TXT_Server.Location = New System.Drawing.Point(108, 12)
        Me.TXT_Server.Size = New System.Drawing.Size(180, 20)
        Me.TXT_Server.TabIndex = 1
        Me.LAB_Port.Location = New System.Drawing.Point(12, 41)
        Me.LAB_Port.Size = New System.Drawing.Size(90, 16)
        Me.LAB_Port.Text = "Port"
        Me.TXT_Port.Location = New System.Drawing.Point(108, 38)
        Me.TXT_Port.Size = New System.Drawing.Size(80, 20)
        Me.TXT_Port.TabIndex = 2
        Me.BTN_OK.Id = "BTN_OK"
        Me.BTN_OK.Location = New System.Drawing.Point(108, 70)
        Me.BTN_OK.Size = New System.Drawing.Size(85, 24)
        Me.BTN_OK.TabIndex = 3
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "BTN_Cancel"
        Me.BTN_Cancel.Location = New System.Drawing.Point(203, 70)
        Me.BTN_Cancel.Size = New System.Drawing.Size(85, 24)
        Me.BTN_Cancel.TabIndex = 4
        Me.BTN_Cancel.Text = "Cancel"
        Me.ClientSize = New System.Drawing.Size(300, 106)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LAB_Server, Me.TXT_Server, Me.LAB_Port, Me.TXT_Port, Me.BTN_OK, Me.BTN_Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_IP"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Licence server"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents LAB_Server As System.Windows.Forms.Label
    Friend WithEvents TXT_Server As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Port As System.Windows.Forms.Label
    Friend WithEvents TXT_Port As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
