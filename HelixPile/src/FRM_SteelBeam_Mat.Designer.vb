<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SteelBeam_Mat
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
        Me.DGV_Steel = New System.Windows.Forms.DataGridView()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        CType(Me.DGV_Steel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.DGV_Steel.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Steel.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_Steel.Location = New System.Drawing.Point(12, 12)
        Me.DGV_Steel.Name = "DGV_Steel"
        Me.DGV_Steel.Size = New System.Drawing.Size(336, 240)
        Me.DGV_Steel.TabIndex = 0
        Me.DGV_Steel.AllowUserToAddRows = False
        Me.DGV_Steel.ReadOnly = True
        Me.DGV_Steel.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_Steel.Columns.Add("COL_Name", "Material")
        Me.DGV_Steel.Columns.Add("COL_Fy", "Fy")
        Me.BTN_OK.Id = "711d5a74-5b21-56a4-b86c-74b4cbd3a14a"
        Me.BTN_OK.Location = New System.Drawing.Point(176, 262)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 1
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "3d42b1c1-d53a-5c2a-b51b-8da9577d4699"
        Me.BTN_Cancel.Location = New System.Drawing.Point(268, 262)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 2
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_SteelBeam_Mat
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(360, 300)
        Me.Controls.Add(Me.DGV_Steel)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SteelBeam_Mat"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select steel material"
        CType(Me.DGV_Steel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DGV_Steel As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
