<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_CodeOptions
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
        Me.LAB_SteelCode = New System.Windows.Forms.Label()
        Me.CBX_SteelCode = New System.Windows.Forms.ComboBox()
        Me.LAB_ConcreteCode = New System.Windows.Forms.Label()
        Me.CBX_ConcreteCode = New System.Windows.Forms.ComboBox()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_SteelCode.Location = New System.Drawing.Point(12, 15)
        Me.LAB_SteelCode.Name = "LAB_SteelCode"
        Me.LAB_SteelCode.Size = New System.Drawing.Size(130, 16)
        Me.LAB_SteelCode.Text = "Steel design code"
        Me.CBX_SteelCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SteelCode.Location = New System.Drawing.Point(148, 12)
        Me.CBX_SteelCode.Name = "CBX_SteelCode"
        Me.CBX_SteelCode.Size = New System.Drawing.Size(260, 21)
        Me.CBX_SteelCode.TabIndex = 1
        Me.LAB_ConcreteCode.Location = New System.Drawing.Point(12, 41)
        Me.LAB_ConcreteCode.Name = "LAB_ConcreteCode"
        Me.LAB_ConcreteCode.Size = New System.Drawing.Size(130, 16)
        Me.LAB_ConcreteCode.Text = "Concrete design code"
        Me.CBX_ConcreteCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ConcreteCode.Location = New System.Drawing.Point(148, 38)
        Me.CBX_ConcreteCode.Name = "CBX_ConcreteCode"
        Me.CBX_ConcreteCode.Size = New System.Drawing.Size(260, 21)
        Me.CBX_ConcreteCode.TabIndex = 3
        Me.BTN_OK.Id = "c866caef-161c-502f-8ed3-b66b23d9c487"
        Me.BTN_OK.Location = New System.Drawing.Point(236, 74)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 4
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "9eb44c6d-3b59-534e-9003-0a4c68ceee3c"
        Me.BTN_Cancel.Location = New System.Drawing.Point(328, 74)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 5
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_CodeOptions
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(420, 110)
        Me.Controls.Add(Me.LAB_SteelCode)
        Me.Controls.Add(Me.CBX_SteelCode)
        Me.Controls.Add(Me.LAB_ConcreteCode)
        Me.Controls.Add(Me.CBX_ConcreteCode)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_CodeOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Structural code options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_SteelCode As System.Windows.Forms.Label
    Friend WithEvents CBX_SteelCode As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_ConcreteCode As System.Windows.Forms.Label
    Friend WithEvents CBX_ConcreteCode As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
