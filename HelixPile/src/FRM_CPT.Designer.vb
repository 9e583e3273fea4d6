<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_CPT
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
        Me.LAB_CPT = New System.Windows.Forms.Label()
        Me.CBX_CPT = New System.Windows.Forms.ComboBox()
        Me.BTN_New = New Elegant.Ui.Button()
        Me.BTN_Delete = New Elegant.Ui.Button()
        Me.LAB_Name = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.LAB_X = New System.Windows.Forms.Label()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.LAB_Y = New System.Windows.Forms.Label()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.LAB_Z = New System.Windows.Forms.Label()
        Me.TXT_Z = New System.Windows.Forms.TextBox()
        Me.LAB_WaterDepth = New System.Windows.Forms.Label()
        Me.TXT_WaterDepth = New System.Windows.Forms.TextBox()
        Me.LAB_nKT = New System.Windows.Forms.Label()
        Me.TXT_nKT = New System.Windows.Forms.TextBox()
        Me.LAB_Units = New System.Windows.Forms.Label()
        Me.DGV_Data = New System.Windows.Forms.DataGridView()
        Me.BTN_Generate = New Elegant.Ui.Button()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        CType(Me.DGV_Data, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.LAB_CPT.Location = New System.Drawing.Point(12, 15)
        Me.LAB_CPT.Name = "LAB_CPT"
        Me.LAB_CPT.Size = New System.Drawing.Size(60, 16)
        Me.LAB_CPT.Text = "CPT log"
        Me.CBX_CPT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_CPT.Location = New System.Drawing.Point(78, 12)
        Me.CBX_CPT.Name = "CBX_CPT"
        Me.CBX_CPT.Size = New System.Drawing.Size(220, 21)
        Me.CBX_CPT.TabIndex = 1
        Me.BTN_New.Id = "92b86596-0a7a-558f-b595-e2d027615a57"
        Me.BTN_New.Location = New System.Drawing.Point(304, 11)
        Me.BTN_New.Name = "BTN_New"
        Me.BTN_New.Size = New System.Drawing.Size(80, 24)
        Me.BTN_New.TabIndex = 2
        Me.BTN_New.Text = "New"
        Me.BTN_Delete.Id = "e5ece599-f777-5e2b-997d-188b7051347f"
        Me.BTN_Delete.Location = New System.Drawing.Point(390, 11)
        Me.BTN_Delete.Name = "BTN_Delete"
        Me.BTN_Delete.Size = New System.Drawing.Size(80, 24)
        Me.BTN_Delete.TabIndex = 3
        Me.BTN_Delete.Text = "Delete"
        Me.LAB_Name.Location = New System.Drawing.Point(12, 47)
        Me.LAB_Name.Name = "LAB_Name"
        Me.LAB_Name.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Name.Text = "Name"
        Me.TXT_Name.Location = New System.Drawing.Point(118, 44)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(120, 20)
        Me.TXT_Name.TabIndex = 5
        Me.LAB_X.Location = New System.Drawing.Point(12, 73)
        Me.LAB_X.Name = "LAB_X"
        Me.LAB_X.Size = New System.Drawing.Size(100, 16)
        Me.LAB_X.Text = "X"
        Me.TXT_X.Location = New System.Drawing.Point(118, 70)
        Me.TXT_X.Name = "TXT_X"
        Me.TXT_X.Size = New System.Drawing.Size(120, 20)
        Me.TXT_X.TabIndex = 7
        Me.LAB_Y.Location = New System.Drawing.Point(12, 99)
        Me.LAB_Y.Name = "LAB_Y"
        Me.LAB_Y.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Y.Text = "Y"
        Me.TXT_Y.Location = New System.Drawing.Point(118, 96)
        Me.TXT_Y.Name = "TXT_Y"
        Me.TXT_Y.Size = New System.Drawing.Size(120, 20)
        Me.TXT_Y.TabIndex = 9
        Me.LAB_Z.Location = New System.Drawing.Point(12, 125)
        Me.LAB_Z.Name = "LAB_Z"
        Me.LAB_Z.Size = New System.Drawing.Size(100, 16)
        Me.LAB_Z.Text = "Ground elevation"
        Me.TXT_Z.Location = New System.Drawing.Point(118, 122)
        Me.TXT_Z.Name = "TXT_Z"
        Me.TXT_Z.Size = New System.Drawing.Size(120, 20)
        Me.TXT_Z.TabIndex = 11
        Me.LAB_WaterDepth.Location = New System.Drawing.Point(12, 151)
        Me.LAB_WaterDepth.Name = "LAB_WaterDepth"
        Me.LAB_WaterDepth.Size = New System.Drawing.Size(100, 16)
        Me.LAB_WaterDepth.Text = "Water depth"
        Me.TXT_WaterDepth.Location = New System.Drawing.Point(118, 148)
        Me.TXT_WaterDepth.Name = "TXT_WaterDepth"
        Me.TXT_WaterDepth.Size = New System.Drawing.Size(120, 20)
        Me.TXT_WaterDepth.TabIndex = 13
        Me.LAB_nKT.Location = New System.Drawing.Point(12, 177)
        Me.LAB_nKT.Name = "LAB_nKT"
        Me.LAB_nKT.Size = New System.Drawing.Size(100, 16)
        Me.LAB_nKT.Text = "Cone factor Nkt"
        Me.TXT_nKT.Location = New System.Drawing.Point(118, 174)
        Me.TXT_nKT.Name = "TXT_nKT"
        Me.TXT_nKT.Size = New System.Drawing.Size(120, 20)
        Me.TXT_nKT.TabIndex = 15
        Me.LAB_Units.Location = New System.Drawing.Point(12, 203)
        Me.LAB_Units.Name = "LAB_Units"
        Me.LAB_Units.Size = New System.Drawing.Size(460, 16)
        Me.LAB_Units.Text = ""
        Me.DGV_Data.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Data.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_Data.Location = New System.Drawing.Point(248, 44)
        Me.DGV_Data.Name = "DGV_Data"
        Me.DGV_Data.Size = New System.Drawing.Size(222, 152)
        Me.DGV_Data.TabIndex = 17
        Me.DGV_Data.Columns.Add("COL_Depth", "Depth")
        Me.DGV_Data.Columns.Add("COL_qc", "qc")
        Me.DGV_Data.Columns.Add("COL_fs", "fs")
        Me.DGV_Data.Columns.Add("COL_u2", "u2")
        Me.BTN_Generate.Id = "3fa5f3c1-8431-58a7-a4b7-dd37abd243ee"
        Me.BTN_Generate.Location = New System.Drawing.Point(12, 228)
        Me.BTN_Generate.Name = "BTN_Generate"
        Me.BTN_Generate.Size = New System.Drawing.Size(180, 26)
        Me.BTN_Generate.TabIndex = 18
        Me.BTN_Generate.Text = "Generate soils and borings"
        Me.BTN_OK.Id = "930f6a03-d323-5a8c-a243-b968d2615d5a"
        Me.BTN_OK.Location = New System.Drawing.Point(298, 228)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 19
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "fa3ce616-e72a-5dad-af56-788dc609e172"
        Me.BTN_Cancel.Location = New System.Drawing.Point(390, 228)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 20
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_CPT
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(482, 266)
        Me.Controls.Add(Me.LAB_CPT)
        Me.Controls.Add(Me.CBX_CPT)
        Me.Controls.Add(Me.BTN_New)
        Me.Controls.Add(Me.BTN_Delete)
        Me.Controls.Add(Me.LAB_Name)
        Me.Controls.Add(Me.TXT_Name)
        Me.Controls.Add(Me.LAB_X)
        Me.Controls.Add(Me.TXT_X)
        Me.Controls.Add(Me.LAB_Y)
        Me.Controls.Add(Me.TXT_Y)
        Me.Controls.Add(Me.LAB_Z)
        Me.Controls.Add(Me.TXT_Z)
        Me.Controls.Add(Me.LAB_WaterDepth)
        Me.Controls.Add(Me.TXT_WaterDepth)
        Me.Controls.Add(Me.LAB_nKT)
        Me.Controls.Add(Me.TXT_nKT)
        Me.Controls.Add(Me.LAB_Units)
        Me.Controls.Add(Me.DGV_Data)
        Me.Controls.Add(Me.BTN_Generate)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_CPT"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CPT logs"
        CType(Me.DGV_Data, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_CPT As System.Windows.Forms.Label
    Friend WithEvents CBX_CPT As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_New As Elegant.Ui.Button
    Friend WithEvents BTN_Delete As Elegant.Ui.Button
    Friend WithEvents LAB_Name As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents LAB_X As System.Windows.Forms.Label
    Friend WithEvents TXT_X As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Y As System.Windows.Forms.Label
    Friend WithEvents TXT_Y As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Z As System.Windows.Forms.Label
    Friend WithEvents TXT_Z As System.Windows.Forms.TextBox
    Friend WithEvents LAB_WaterDepth As System.Windows.Forms.Label
    Friend WithEvents TXT_WaterDepth As System.Windows.Forms.TextBox
    Friend WithEvents LAB_nKT As System.Windows.Forms.Label
    Friend WithEvents TXT_nKT As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Units As System.Windows.Forms.Label
    Friend WithEvents DGV_Data As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_Generate As Elegant.Ui.Button
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
