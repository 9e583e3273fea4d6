<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_UnitsChange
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
        Me.LAB_Units = New System.Windows.Forms.Label()
        Me.CBX_Units = New System.Windows.Forms.ComboBox()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_Units.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Units.Name = "LAB_Units"
        Me.LAB_Units.Size = New System.Drawing.Size(90, 16)
        Me.LAB_Units.Text = "Unit system"
        Me.CBX_Units.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Units.Location = New System.Drawing.Point(108, 12)
        Me.CBX_Units.Name = "CBX_Units"
        Me.CBX_Units.Size = New System.Drawing.Size(200, 21)
        Me.CBX_Units.TabIndex = 1
        Me.CBX_Units.Items.AddRange(New Object() {"US units (ft, kips)", "Metric units (m, kN)"})
        Me.BTN_OK.Id = "e4a1aefa-6fe8-5af0-8f7b-8ca3be2043ff"
        Me.BTN_OK.Location = New System.Drawing.Point(136, 46)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 2
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "6eac4d4f-e97a-535d-8871-b607a07ec9e5"
        Me.BTN_Cancel.Location = New System.Drawing.Point(228, 46)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 3
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_UnitsChange
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(320, 82)
        Me.Controls.Add(Me.LAB_Units)
        Me.Controls.Add(Me.CBX_Units)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_UnitsChange"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Project units"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Units As System.Windows.Forms.Label
    Friend WithEvents CBX_Units As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
