<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ESTform_Base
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
        Me.TXT_Describe = New System.Windows.Forms.TextBox()
        Me.LAB_In1 = New System.Windows.Forms.Label()
        Me.TXT_In1 = New System.Windows.Forms.TextBox()
        Me.LAB_In2 = New System.Windows.Forms.Label()
        Me.TXT_In2 = New System.Windows.Forms.TextBox()
        Me.LAB_In3 = New System.Windows.Forms.Label()
        Me.TXT_In3 = New System.Windows.Forms.TextBox()
        Me.LAB_Out = New System.Windows.Forms.Label()
        Me.TXT_Out = New System.Windows.Forms.TextBox()
        Me.BTN_Accept = New Elegant.Ui.Button()
        Me.BTN_EXIT = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.TXT_Describe.Multiline = True
        Me.TXT_Describe.ReadOnly = True
        Me.TXT_Describe.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_Describe.Location = New System.Drawing.Point(12, 12)
        Me.TXT_Describe.Name = "TXT_Describe"
        Me.TXT_Describe.Size = New System.Drawing.Size(376, 70)
        Me.TXT_Describe.TabIndex = 0
        Me.LAB_In1.Location = New System.Drawing.Point(12, 95)
        Me.LAB_In1.Name = "LAB_In1"
        Me.LAB_In1.Size = New System.Drawing.Size(200, 16)
        Me.LAB_In1.Text = "Input 1"
        Me.TXT_In1.Location = New System.Drawing.Point(218, 92)
        Me.TXT_In1.Name = "TXT_In1"
        Me.TXT_In1.Size = New System.Drawing.Size(110, 20)
        Me.TXT_In1.TabIndex = 2
        Me.LAB_In2.Location = New System.Drawing.Point(12, 121)
        Me.LAB_In2.Name = "LAB_In2"
        Me.LAB_In2.Size = New System.Drawing.Size(200, 16)
        Me.LAB_In2.Text = "Input 2"
        Me.TXT_In2.Location = New System.Drawing.Point(218, 118)
        Me.TXT_In2.Name = "TXT_In2"
        Me.TXT_In2.Size = New System.Drawing.Size(110, 20)
        Me.TXT_In2.TabIndex = 4
        Me.LAB_In3.Location = New System.Drawing.Point(12, 147)
        Me.LAB_In3.Name = "LAB_In3"
        Me.LAB_In3.Size = New System.Drawing.Size(200, 16)
        Me.LAB_In3.Text = "Input 3"
        Me.TXT_In3.Location = New System.Drawing.Point(218, 144)
        Me.TXT_In3.Name = "TXT_In3"
        Me.TXT_In3.Size = New System.Drawing.Size(110, 20)
        Me.TXT_In3.TabIndex = 6
        Me.LAB_Out.Location = New System.Drawing.Point(12, 173)
        Me.LAB_Out.Name = "LAB_Out"
        Me.LAB_Out.Size = New System.Drawing.Size(200, 16)
        Me.LAB_Out.Text = "Estimate"
        Me.TXT_Out.Location = New System.Drawing.Point(218, 170)
        Me.TXT_Out.Name = "TXT_Out"
        Me.TXT_Out.Size = New System.Drawing.Size(110, 20)
        Me.TXT_Out.TabIndex = 8
        Me.BTN_Accept.Id = "58cfda37-9d27-5294-b9a8-40000411a25a"
        Me.BTN_Accept.Location = New System.Drawing.Point(216, 206)
        Me.BTN_Accept.Name = "BTN_Accept"
        Me.BTN_Accept.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Accept.TabIndex = 9
        Me.BTN_Accept.Text = "Accept"
        Me.BTN_EXIT.Id = "48b00936-5d0e-5518-88c4-2e588d18ad84"
        Me.BTN_EXIT.Location = New System.Drawing.Point(308, 206)
        Me.BTN_EXIT.Name = "BTN_EXIT"
        Me.BTN_EXIT.Size = New System.Drawing.Size(86, 26)
        Me.BTN_EXIT.TabIndex = 10
        Me.BTN_EXIT.Text = "Exit"
        '
        'ESTform_Base
        '
        Me.AcceptButton = Me.BTN_Accept
        Me.CancelButton = Me.BTN_EXIT
        Me.ClientSize = New System.Drawing.Size(400, 242)
        Me.Controls.Add(Me.TXT_Describe)
        Me.Controls.Add(Me.LAB_In1)
        Me.Controls.Add(Me.TXT_In1)
        Me.Controls.Add(Me.LAB_In2)
        Me.Controls.Add(Me.TXT_In2)
        Me.Controls.Add(Me.LAB_In3)
        Me.Controls.Add(Me.TXT_In3)
        Me.Controls.Add(Me.LAB_Out)
        Me.Controls.Add(Me.TXT_Out)
        Me.Controls.Add(Me.BTN_Accept)
        Me.Controls.Add(Me.BTN_EXIT)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ESTform_Base"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Estimate"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TXT_Describe As System.Windows.Forms.TextBox
    Friend WithEvents LAB_In1 As System.Windows.Forms.Label
    Friend WithEvents TXT_In1 As System.Windows.Forms.TextBox
    Friend WithEvents LAB_In2 As System.Windows.Forms.Label
    Friend WithEvents TXT_In2 As System.Windows.Forms.TextBox
    Friend WithEvents LAB_In3 As System.Windows.Forms.Label
    Friend WithEvents TXT_In3 As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Out As System.Windows.Forms.Label
    Friend WithEvents TXT_Out As System.Windows.Forms.TextBox
    Friend WithEvents BTN_Accept As Elegant.Ui.Button
    Friend WithEvents BTN_EXIT As Elegant.Ui.Button
End Class
