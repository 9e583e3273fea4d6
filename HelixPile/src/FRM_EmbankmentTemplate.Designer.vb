<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_EmbankmentTemplate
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
        Me.DGV_Params = New System.Windows.Forms.DataGridView()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        CType(Me.DGV_Params, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.LAB_Units.Location = New System.Drawing.Point(12, 10)
        Me.LAB_Units.Name = "LAB_Units"
        Me.LAB_Units.Size = New System.Drawing.Size(530, 16)
        Me.LAB_Units.Text = ""
        Me.DGV_Params.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Params.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_Params.Location = New System.Drawing.Point(12, 30)
        Me.DGV_Params.Name = "DGV_Params"
        Me.DGV_Params.Size = New System.Drawing.Size(536, 396)
        Me.DGV_Params.TabIndex = 1
        Me.DGV_Params.AllowUserToAddRows = False
        Me.DGV_Params.AllowUserToDeleteRows = False
        Me.DGV_Params.RowHeadersVisible = False
        Me.DGV_Params.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn() With {.Name = "COL_Param", .HeaderText = "Parameter", .ReadOnly = True, .FillWeight = 250})
        Me.DGV_Params.Columns.Add("COL_Value", "Value")
        Me.BTN_OK.Id = "4630abc6-70cd-5979-8186-740ab50f6f22"
        Me.BTN_OK.Location = New System.Drawing.Point(376, 434)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 2
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "b5dd6c78-7cb3-5d1c-a1a7-25c42ea4e84f"
        Me.BTN_Cancel.Location = New System.Drawing.Point(468, 434)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 3
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_EmbankmentTemplate
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(560, 470)
        Me.Controls.Add(Me.LAB_Units)
        Me.Controls.Add(Me.DGV_Params)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_EmbankmentTemplate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Embankment template"
        CType(Me.DGV_Params, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Units As System.Windows.Forms.Label
    Friend WithEvents DGV_Params As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
