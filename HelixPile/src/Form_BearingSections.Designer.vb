<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_BearingSections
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
        Me.DGV_Bearings = New System.Windows.Forms.DataGridView()
        Me.BTN_Add = New Elegant.Ui.Button()
        Me.BTN_Delete = New Elegant.Ui.Button()
        Me.Ok = New Elegant.Ui.Button()
        Me.Cancel = New Elegant.Ui.Button()
        CType(Me.DGV_Bearings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.DGV_Bearings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Bearings.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_Bearings.Location = New System.Drawing.Point(12, 12)
        Me.DGV_Bearings.Name = "DGV_Bearings"
        Me.DGV_Bearings.Size = New System.Drawing.Size(536, 240)
        Me.DGV_Bearings.TabIndex = 0
        Me.DGV_Bearings.AllowUserToAddRows = False
        Me.DGV_Bearings.Columns.Add("COL_Name", "Name")
        Me.DGV_Bearings.Columns.Add("COL_h", "Height")
        Me.DGV_Bearings.Columns.Add("COL_Kh", "Horizontal stiffness")
        Me.DGV_Bearings.Columns.Add("COL_Kv", "Vertical stiffness")
        Me.DGV_Bearings.Columns.Add("COL_Krot", "Rotational stiffness")
        Me.BTN_Add.Id = "c2a3a233-a463-5a50-b61d-624af10699fb"
        Me.BTN_Add.Location = New System.Drawing.Point(12, 262)
        Me.BTN_Add.Name = "BTN_Add"
        Me.BTN_Add.Size = New System.Drawing.Size(90, 26)
        Me.BTN_Add.TabIndex = 1
        Me.BTN_Add.Text = "Add"
        Me.BTN_Delete.Id = "86823b1b-2ff1-5fb6-8aea-f7c4776e483b"
        Me.BTN_Delete.Location = New System.Drawing.Point(108, 262)
        Me.BTN_Delete.Name = "BTN_Delete"
        Me.BTN_Delete.Size = New System.Drawing.Size(90, 26)
        Me.BTN_Delete.TabIndex = 2
        Me.BTN_Delete.Text = "Delete"
        Me.Ok.Id = "8c17ce62-13cf-51ed-a856-b8844f419ca3"
        Me.Ok.Location = New System.Drawing.Point(376, 262)
        Me.Ok.Name = "Ok"
        Me.Ok.Size = New System.Drawing.Size(86, 26)
        Me.Ok.TabIndex = 3
        Me.Ok.Text = "OK"
        Me.Cancel.Id = "8d869318-7bb4-5ed6-8060-7a63efeb4553"
        Me.Cancel.Location = New System.Drawing.Point(468, 262)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(86, 26)
        Me.Cancel.TabIndex = 4
        Me.Cancel.Text = "Cancel"
        '
        'Form_BearingSections
        '
        Me.AcceptButton = Me.Ok
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(560, 300)
        Me.Controls.Add(Me.DGV_Bearings)
        Me.Controls.Add(Me.BTN_Add)
        Me.Controls.Add(Me.BTN_Delete)
        Me.Controls.Add(Me.Ok)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_BearingSections"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Bearings"
        CType(Me.DGV_Bearings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DGV_Bearings As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_Add As Elegant.Ui.Button
    Friend WithEvents BTN_Delete As Elegant.Ui.Button
    Friend WithEvents Ok As Elegant.Ui.Button
    Friend WithEvents Cancel As Elegant.Ui.Button
End Class
