<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_ClearenceCalculations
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
        Me.LAB_Cover = New System.Windows.Forms.Label()
        Me.TXT_Cover = New System.Windows.Forms.TextBox()
        Me.LAB_MainBar = New System.Windows.Forms.Label()
        Me.CBX_MainBar = New System.Windows.Forms.ComboBox()
        Me.LAB_Stirrup = New System.Windows.Forms.Label()
        Me.CBX_Stirrup = New System.Windows.Forms.ComboBox()
        Me.LAB_Result = New System.Windows.Forms.Label()
        Me.TXT_Result = New System.Windows.Forms.TextBox()
        Me.LAB_Units = New System.Windows.Forms.Label()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_Cover.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Cover.Name = "LAB_Cover"
        Me.LAB_Cover.Size = New System.Drawing.Size(130, 16)
        Me.LAB_Cover.Text = "Clear cover"
        Me.TXT_Cover.Location = New System.Drawing.Point(148, 12)
        Me.TXT_Cover.Name = "TXT_Cover"
        Me.TXT_Cover.Size = New System.Drawing.Size(120, 20)
        Me.TXT_Cover.TabIndex = 1
        Me.LAB_MainBar.Location = New System.Drawing.Point(12, 41)
        Me.LAB_MainBar.Name = "LAB_MainBar"
        Me.LAB_MainBar.Size = New System.Drawing.Size(130, 16)
        Me.LAB_MainBar.Text = "Main bar"
        Me.CBX_MainBar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_MainBar.Location = New System.Drawing.Point(148, 38)
        Me.CBX_MainBar.Name = "CBX_MainBar"
        Me.CBX_MainBar.Size = New System.Drawing.Size(120, 21)
        Me.CBX_MainBar.TabIndex = 3
        Me.LAB_Stirrup.Location = New System.Drawing.Point(12, 67)
        Me.LAB_Stirrup.Name = "LAB_Stirrup"
        Me.LAB_Stirrup.Size = New System.Drawing.Size(130, 16)
        Me.LAB_Stirrup.Text = "Stirrup bar"
        Me.CBX_Stirrup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stirrup.Location = New System.Drawing.Point(148, 64)
        Me.CBX_Stirrup.Name = "CBX_Stirrup"
        Me.CBX_Stirrup.Size = New System.Drawing.Size(120, 21)
        Me.CBX_Stirrup.TabIndex = 5
        Me.LAB_Result.Location = New System.Drawing.Point(12, 93)
        Me.LAB_Result.Name = "LAB_Result"
        Me.LAB_Result.Size = New System.Drawing.Size(130, 16)
        Me.LAB_Result.Text = "Cover to bar centre"
        Me.TXT_Result.Location = New System.Drawing.Point(148, 90)
        Me.TXT_Result.Name = "TXT_Result"
        Me.TXT_Result.Size = New System.Drawing.Size(120, 20)
        Me.TXT_Result.TabIndex = 7
        Me.TXT_Result.ReadOnly = True
        Me.LAB_Units.Location = New System.Drawing.Point(12, 119)
        Me.LAB_Units.Name = "LAB_Units"
        Me.LAB_Units.Size = New System.Drawing.Size(260, 16)
        Me.LAB_Units.Text = ""
        Me.BTN_OK.Id = "f2496561-e213-5b4e-8fdc-c50a1323cabe"
        Me.BTN_OK.Location = New System.Drawing.Point(96, 146)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 9
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "10a3eb1d-21d4-5f1f-9c09-0909938e9175"
        Me.BTN_Cancel.Location = New System.Drawing.Point(188, 146)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 10
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_ClearenceCalculations
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(280, 188)
        Me.Controls.Add(Me.LAB_Cover)
        Me.Controls.Add(Me.TXT_Cover)
        Me.Controls.Add(Me.LAB_MainBar)
        Me.Controls.Add(Me.CBX_MainBar)
        Me.Controls.Add(Me.LAB_Stirrup)
        Me.Controls.Add(Me.CBX_Stirrup)
        Me.Controls.Add(Me.LAB_Result)
        Me.Controls.Add(Me.TXT_Result)
        Me.Controls.Add(Me.LAB_Units)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_ClearenceCalculations"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cover to reinforcement"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Cover As System.Windows.Forms.Label
    Friend WithEvents TXT_Cover As System.Windows.Forms.TextBox
    Friend WithEvents LAB_MainBar As System.Windows.Forms.Label
    Friend WithEvents CBX_MainBar As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_Stirrup As System.Windows.Forms.Label
    Friend WithEvents CBX_Stirrup As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_Result As System.Windows.Forms.Label
    Friend WithEvents TXT_Result As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Units As System.Windows.Forms.Label
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
