<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LayerData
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
        Me.LAB_Boring = New System.Windows.Forms.Label()
        Me.CBX_Boring = New System.Windows.Forms.ComboBox()
        Me.BTN_AddBoring = New Elegant.Ui.Button()
        Me.LAB_Name = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.LAB_X = New System.Windows.Forms.Label()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.LAB_Y = New System.Windows.Forms.Label()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.DGV_Layers = New System.Windows.Forms.DataGridView()
        Me.BTN_AddLayer = New Elegant.Ui.Button()
        Me.BTN_DeleteLayer = New Elegant.Ui.Button()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        CType(Me.DGV_Layers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.LAB_Boring.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Boring.Name = "LAB_Boring"
        Me.LAB_Boring.Size = New System.Drawing.Size(60, 16)
        Me.LAB_Boring.Text = "Boring"
        Me.CBX_Boring.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Boring.Location = New System.Drawing.Point(78, 12)
        Me.CBX_Boring.Name = "CBX_Boring"
        Me.CBX_Boring.Size = New System.Drawing.Size(230, 21)
        Me.CBX_Boring.TabIndex = 1
        Me.BTN_AddBoring.Id = "b06a95f0-5adb-57d3-bafe-695b8f9f4ad5"
        Me.BTN_AddBoring.Location = New System.Drawing.Point(314, 11)
        Me.BTN_AddBoring.Name = "BTN_AddBoring"
        Me.BTN_AddBoring.Size = New System.Drawing.Size(100, 24)
        Me.BTN_AddBoring.TabIndex = 2
        Me.BTN_AddBoring.Text = "Add boring"
        Me.LAB_Name.Location = New System.Drawing.Point(12, 45)
        Me.LAB_Name.Name = "LAB_Name"
        Me.LAB_Name.Size = New System.Drawing.Size(60, 16)
        Me.LAB_Name.Text = "Name"
        Me.TXT_Name.Location = New System.Drawing.Point(78, 42)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(230, 20)
        Me.TXT_Name.TabIndex = 4
        Me.LAB_X.Location = New System.Drawing.Point(12, 73)
        Me.LAB_X.Name = "LAB_X"
        Me.LAB_X.Size = New System.Drawing.Size(60, 16)
        Me.LAB_X.Text = "X"
        Me.TXT_X.Location = New System.Drawing.Point(78, 70)
        Me.TXT_X.Name = "TXT_X"
        Me.TXT_X.Size = New System.Drawing.Size(90, 20)
        Me.TXT_X.TabIndex = 6
        Me.LAB_Y.Location = New System.Drawing.Point(180, 73)
        Me.LAB_Y.Name = "LAB_Y"
        Me.LAB_Y.Size = New System.Drawing.Size(30, 16)
        Me.LAB_Y.Text = "Y"
        Me.TXT_Y.Location = New System.Drawing.Point(218, 70)
        Me.TXT_Y.Name = "TXT_Y"
        Me.TXT_Y.Size = New System.Drawing.Size(90, 20)
        Me.TXT_Y.TabIndex = 8
        Me.DGV_Layers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Layers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_Layers.Location = New System.Drawing.Point(12, 100)
        Me.DGV_Layers.Name = "DGV_Layers"
        Me.DGV_Layers.Size = New System.Drawing.Size(480, 230)
        Me.DGV_Layers.TabIndex = 9
        Me.DGV_Layers.AllowUserToAddRows = False
        Me.DGV_Layers.Columns.Add("COL_EL", "Top elevation")
        Me.DGV_Layers.Columns.Add(New System.Windows.Forms.DataGridViewComboBoxColumn() With {.Name = "COL_Soil", .HeaderText = "Soil", .FillWeight = 200})
        Me.DGV_Layers.Columns.Add("COL_OCR", "OCR")
        Me.DGV_Layers.Columns.Add("COL_Ko", "Ko (blank = from soil)")
        Me.BTN_AddLayer.Id = "68ff9594-5507-5db8-980a-d280f4c4fdc1"
        Me.BTN_AddLayer.Location = New System.Drawing.Point(12, 338)
        Me.BTN_AddLayer.Name = "BTN_AddLayer"
        Me.BTN_AddLayer.Size = New System.Drawing.Size(100, 26)
        Me.BTN_AddLayer.TabIndex = 10
        Me.BTN_AddLayer.Text = "Add layer"
        Me.BTN_DeleteLayer.Id = "7c2c6adb-0796-5b78-88f1-d52739780b4f"
        Me.BTN_DeleteLayer.Location = New System.Drawing.Point(118, 338)
        Me.BTN_DeleteLayer.Name = "BTN_DeleteLayer"
        Me.BTN_DeleteLayer.Size = New System.Drawing.Size(100, 26)
        Me.BTN_DeleteLayer.TabIndex = 11
        Me.BTN_DeleteLayer.Text = "Delete layer"
        Me.BTN_OK.Id = "af6cceae-0082-5d72-a969-4466334c4ae5"
        Me.BTN_OK.Location = New System.Drawing.Point(320, 338)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 12
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "1b0da2dc-a144-528c-8a15-f5c82ef15d0c"
        Me.BTN_Cancel.Location = New System.Drawing.Point(412, 338)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 13
        Me.BTN_Cancel.Text = "Cancel"
        '
        'LayerData
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(504, 376)
        Me.Controls.Add(Me.LAB_Boring)
        Me.Controls.Add(Me.CBX_Boring)
        Me.Controls.Add(Me.BTN_AddBoring)
        Me.Controls.Add(Me.LAB_Name)
        Me.Controls.Add(Me.TXT_Name)
        Me.Controls.Add(Me.LAB_X)
        Me.Controls.Add(Me.TXT_X)
        Me.Controls.Add(Me.LAB_Y)
        Me.Controls.Add(Me.TXT_Y)
        Me.Controls.Add(Me.DGV_Layers)
        Me.Controls.Add(Me.BTN_AddLayer)
        Me.Controls.Add(Me.BTN_DeleteLayer)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LayerData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Borings and soil layers"
        CType(Me.DGV_Layers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Boring As System.Windows.Forms.Label
    Friend WithEvents CBX_Boring As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_AddBoring As Elegant.Ui.Button
    Friend WithEvents LAB_Name As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents LAB_X As System.Windows.Forms.Label
    Friend WithEvents TXT_X As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Y As System.Windows.Forms.Label
    Friend WithEvents TXT_Y As System.Windows.Forms.TextBox
    Friend WithEvents DGV_Layers As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_AddLayer As Elegant.Ui.Button
    Friend WithEvents BTN_DeleteLayer As Elegant.Ui.Button
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
