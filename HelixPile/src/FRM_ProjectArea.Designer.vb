<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_ProjectArea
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
        Me.LAB_Type = New System.Windows.Forms.Label()
        Me.CBX_Type = New System.Windows.Forms.ComboBox()
        Me.LAB_Points = New System.Windows.Forms.Label()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_Name.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Name.Name = "LAB_Name"
        Me.LAB_Name.Size = New System.Drawing.Size(110, 16)
        Me.LAB_Name.Text = "Name"
        Me.TXT_Name.Location = New System.Drawing.Point(128, 12)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(200, 20)
        Me.TXT_Name.TabIndex = 1
        Me.LAB_Type.Location = New System.Drawing.Point(12, 41)
        Me.LAB_Type.Name = "LAB_Type"
        Me.LAB_Type.Size = New System.Drawing.Size(110, 16)
        Me.LAB_Type.Text = "Coordinate type"
        Me.CBX_Type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Type.Location = New System.Drawing.Point(128, 38)
        Me.CBX_Type.Name = "CBX_Type"
        Me.CBX_Type.Size = New System.Drawing.Size(200, 21)
        Me.CBX_Type.TabIndex = 3
        Me.LAB_Points.Location = New System.Drawing.Point(12, 67)
        Me.LAB_Points.Name = "LAB_Points"
        Me.LAB_Points.Size = New System.Drawing.Size(300, 16)
        Me.LAB_Points.Text = ""
        Me.BTN_OK.Id = "3a571c6a-b8c9-56c4-a185-a5f5f471e5cc"
        Me.BTN_OK.Location = New System.Drawing.Point(156, 98)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 5
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "08a93f98-9b75-5d55-9edf-cc29d8173c45"
        Me.BTN_Cancel.Location = New System.Drawing.Point(248, 98)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 6
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_ProjectArea
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(340, 134)
        Me.Controls.Add(Me.LAB_Name)
        Me.Controls.Add(Me.TXT_Name)
        Me.Controls.Add(Me.LAB_Type)
        Me.Controls.Add(Me.CBX_Type)
        Me.Controls.Add(Me.LAB_Points)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_ProjectArea"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Project area"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Name As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Type As System.Windows.Forms.Label
    Friend WithEvents CBX_Type As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_Points As System.Windows.Forms.Label
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
