<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_TrapezoidLoadInput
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
        Me.LAB_Stage = New System.Windows.Forms.Label()
        Me.CBX_Stage = New System.Windows.Forms.ComboBox()
        Me.LAB_Units = New System.Windows.Forms.Label()
        Me.DGV_Loads = New System.Windows.Forms.DataGridView()
        Me.BTN_Add = New Elegant.Ui.Button()
        Me.BTN_Delete = New Elegant.Ui.Button()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        CType(Me.DGV_Loads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.LAB_Stage.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Stage.Name = "LAB_Stage"
        Me.LAB_Stage.Size = New System.Drawing.Size(50, 16)
        Me.LAB_Stage.Text = "Stage"
        Me.CBX_Stage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage.Location = New System.Drawing.Point(68, 12)
        Me.CBX_Stage.Name = "CBX_Stage"
        Me.CBX_Stage.Size = New System.Drawing.Size(160, 21)
        Me.CBX_Stage.TabIndex = 1
        Me.LAB_Units.Location = New System.Drawing.Point(240, 15)
        Me.LAB_Units.Name = "LAB_Units"
        Me.LAB_Units.Size = New System.Drawing.Size(420, 16)
        Me.LAB_Units.Text = ""
        Me.DGV_Loads.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Loads.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_Loads.Location = New System.Drawing.Point(12, 42)
        Me.DGV_Loads.Name = "DGV_Loads"
        Me.DGV_Loads.Size = New System.Drawing.Size(700, 250)
        Me.DGV_Loads.TabIndex = 3
        Me.DGV_Loads.AllowUserToAddRows = False
        Me.DGV_Loads.Columns.Add("COL_Name", "Name")
        Me.DGV_Loads.Columns.Add("COL_Li", "Start position Li")
        Me.DGV_Loads.Columns.Add("COL_Lf", "End position Lf")
        Me.DGV_Loads.Columns.Add("COL_Qxs", "Qx start")
        Me.DGV_Loads.Columns.Add("COL_Qxf", "Qx end")
        Me.DGV_Loads.Columns.Add("COL_Qzs", "Qz start")
        Me.DGV_Loads.Columns.Add("COL_Qzf", "Qz end")
        Me.DGV_Loads.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn() With {.Name = "COL_Active", .HeaderText = "Active"})
        Me.DGV_Loads.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn() With {.Name = "COL_Permanent", .HeaderText = "Permanent"})
        Me.DGV_Loads.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn() With {.Name = "COL_Same", .HeaderText = "Same in all stages"})
        Me.BTN_Add.Id = "abd8e241-8454-5376-84e2-cd775365633e"
        Me.BTN_Add.Location = New System.Drawing.Point(12, 300)
        Me.BTN_Add.Name = "BTN_Add"
        Me.BTN_Add.Size = New System.Drawing.Size(100, 26)
        Me.BTN_Add.TabIndex = 4
        Me.BTN_Add.Text = "Add load"
        Me.BTN_Delete.Id = "eedc2d65-3b2c-50cf-b59d-9b950306917f"
        Me.BTN_Delete.Location = New System.Drawing.Point(118, 300)
        Me.BTN_Delete.Name = "BTN_Delete"
        Me.BTN_Delete.Size = New System.Drawing.Size(100, 26)
        Me.BTN_Delete.TabIndex = 5
        Me.BTN_Delete.Text = "Delete load"
        Me.BTN_OK.Id = "949ef4dd-e03b-5f2f-8c5d-67750b8d57ea"
        Me.BTN_OK.Location = New System.Drawing.Point(540, 300)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 6
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "85b0381f-a002-55e9-b2f4-9d8b020ceaa5"
        Me.BTN_Cancel.Location = New System.Drawing.Point(632, 300)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 7
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_TrapezoidLoadInput
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(724, 338)
        Me.Controls.Add(Me.LAB_Stage)
        Me.Controls.Add(Me.CBX_Stage)
        Me.Controls.Add(Me.LAB_Units)
        Me.Controls.Add(Me.DGV_Loads)
        Me.Controls.Add(Me.BTN_Add)
        Me.Controls.Add(Me.BTN_Delete)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_TrapezoidLoadInput"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trapezoidal loads on pile"
        CType(Me.DGV_Loads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Stage As System.Windows.Forms.Label
    Friend WithEvents CBX_Stage As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_Units As System.Windows.Forms.Label
    Friend WithEvents DGV_Loads As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_Add As Elegant.Ui.Button
    Friend WithEvents BTN_Delete As Elegant.Ui.Button
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
