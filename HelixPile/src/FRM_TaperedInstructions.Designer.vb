<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_TaperedInstructions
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
        Me.TXT_Instructions = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.TXT_Instructions.Multiline = True
        Me.TXT_Instructions.ReadOnly = True
        Me.TXT_Instructions.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_Instructions.Location = New System.Drawing.Point(12, 12)
        Me.TXT_Instructions.Name = "TXT_Instructions"
        Me.TXT_Instructions.Size = New System.Drawing.Size(396, 162)
        Me.TXT_Instructions.TabIndex = 0
        Me.BTN_OK.Id = "8746c888-e934-5919-99c3-a3530d60d63c"
        Me.BTN_OK.Location = New System.Drawing.Point(322, 184)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 1
        Me.BTN_OK.Text = "OK"
        '
        'FRM_TaperedInstructions
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(420, 220)
        Me.Controls.Add(Me.TXT_Instructions)
        Me.Controls.Add(Me.BTN_OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_TaperedInstructions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Tapered segments"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TXT_Instructions As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As Elegant.Ui.Button
End Class
