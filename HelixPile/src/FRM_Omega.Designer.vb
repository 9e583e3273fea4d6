<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Omega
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
        Me.LAB_v = New System.Windows.Forms.Label()
        Me.TXT_v = New System.Windows.Forms.TextBox()
        Me.LAB_my = New System.Windows.Forms.Label()
        Me.TXT_my = New System.Windows.Forms.TextBox()
        Me.LAB_mz = New System.Windows.Forms.Label()
        Me.TXT_mz = New System.Windows.Forms.TextBox()
        Me.LAB_DH = New System.Windows.Forms.Label()
        Me.TXT_DH = New System.Windows.Forms.TextBox()
        Me.LAB_Omega = New System.Windows.Forms.Label()
        Me.TXT_Omega = New System.Windows.Forms.TextBox()
        Me.LAB_Estimate = New System.Windows.Forms.Label()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_v.Location = New System.Drawing.Point(12, 15)
        Me.LAB_v.Name = "LAB_v"
        Me.LAB_v.Size = New System.Drawing.Size(140, 16)
        Me.LAB_v.Text = "v = N / (Ac fcd)"
        Me.TXT_v.Location = New System.Drawing.Point(158, 12)
        Me.TXT_v.Name = "TXT_v"
        Me.TXT_v.Size = New System.Drawing.Size(100, 20)
        Me.TXT_v.TabIndex = 1
        Me.TXT_v.ReadOnly = True
        Me.LAB_my.Location = New System.Drawing.Point(12, 41)
        Me.LAB_my.Name = "LAB_my"
        Me.LAB_my.Size = New System.Drawing.Size(140, 16)
        Me.LAB_my.Text = "my = My / (Ac h fcd)"
        Me.TXT_my.Location = New System.Drawing.Point(158, 38)
        Me.TXT_my.Name = "TXT_my"
        Me.TXT_my.Size = New System.Drawing.Size(100, 20)
        Me.TXT_my.TabIndex = 3
        Me.TXT_my.ReadOnly = True
        Me.LAB_mz.Location = New System.Drawing.Point(12, 67)
        Me.LAB_mz.Name = "LAB_mz"
        Me.LAB_mz.Size = New System.Drawing.Size(140, 16)
        Me.LAB_mz.Text = "mz = Mz / (Ac h fcd)"
        Me.TXT_mz.Location = New System.Drawing.Point(158, 64)
        Me.TXT_mz.Name = "TXT_mz"
        Me.TXT_mz.Size = New System.Drawing.Size(100, 20)
        Me.TXT_mz.TabIndex = 5
        Me.TXT_mz.ReadOnly = True
        Me.LAB_DH.Location = New System.Drawing.Point(12, 93)
        Me.LAB_DH.Name = "LAB_DH"
        Me.LAB_DH.Size = New System.Drawing.Size(140, 16)
        Me.LAB_DH.Text = "d' / h"
        Me.TXT_DH.Location = New System.Drawing.Point(158, 90)
        Me.TXT_DH.Name = "TXT_DH"
        Me.TXT_DH.Size = New System.Drawing.Size(100, 20)
        Me.TXT_DH.TabIndex = 7
        Me.TXT_DH.ReadOnly = True
        Me.LAB_Omega.Location = New System.Drawing.Point(12, 119)
        Me.LAB_Omega.Name = "LAB_Omega"
        Me.LAB_Omega.Size = New System.Drawing.Size(140, 16)
        Me.LAB_Omega.Text = "Omega"
        Me.TXT_Omega.Location = New System.Drawing.Point(158, 116)
        Me.TXT_Omega.Name = "TXT_Omega"
        Me.TXT_Omega.Size = New System.Drawing.Size(100, 20)
        Me.TXT_Omega.TabIndex = 9
        Me.LAB_Estimate.Location = New System.Drawing.Point(12, 145)
        Me.LAB_Estimate.Name = "LAB_Estimate"
        Me.LAB_Estimate.Size = New System.Drawing.Size(280, 16)
        Me.LAB_Estimate.Text = ""
        Me.BTN_OK.Id = "b0d6b3af-17d9-5739-8a42-68931ba323f5"
        Me.BTN_OK.Location = New System.Drawing.Point(116, 172)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 11
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "9c00bbb4-2c1c-5189-998e-c84e0fb25878"
        Me.BTN_Cancel.Location = New System.Drawing.Point(208, 172)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 12
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_Omega
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(300, 214)
        Me.Controls.Add(Me.LAB_v)
        Me.Controls.Add(Me.TXT_v)
        Me.Controls.Add(Me.LAB_my)
        Me.Controls.Add(Me.TXT_my)
        Me.Controls.Add(Me.LAB_mz)
        Me.Controls.Add(Me.TXT_mz)
        Me.Controls.Add(Me.LAB_DH)
        Me.Controls.Add(Me.TXT_DH)
        Me.Controls.Add(Me.LAB_Omega)
        Me.Controls.Add(Me.TXT_Omega)
        Me.Controls.Add(Me.LAB_Estimate)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Omega"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mechanical reinforcement ratio"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_v As System.Windows.Forms.Label
    Friend WithEvents TXT_v As System.Windows.Forms.TextBox
    Friend WithEvents LAB_my As System.Windows.Forms.Label
    Friend WithEvents TXT_my As System.Windows.Forms.TextBox
    Friend WithEvents LAB_mz As System.Windows.Forms.Label
    Friend WithEvents TXT_mz As System.Windows.Forms.TextBox
    Friend WithEvents LAB_DH As System.Windows.Forms.Label
    Friend WithEvents TXT_DH As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Omega As System.Windows.Forms.Label
    Friend WithEvents TXT_Omega As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Estimate As System.Windows.Forms.Label
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
