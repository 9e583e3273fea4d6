<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_spanEdit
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
        Me.LAB_Li = New System.Windows.Forms.Label()
        Me.TXT_Li = New System.Windows.Forms.TextBox()
        Me.LAB_Lf = New System.Windows.Forms.Label()
        Me.TXT_Lf = New System.Windows.Forms.TextBox()
        Me.CHK_ContinuousStart = New System.Windows.Forms.CheckBox()
        Me.CHK_ContinuousEnd = New System.Windows.Forms.CheckBox()
        Me.DGV_Sections = New System.Windows.Forms.DataGridView()
        Me.BTN_Add = New Elegant.Ui.Button()
        Me.BTN_Delete = New Elegant.Ui.Button()
        Me.Ok = New Elegant.Ui.Button()
        Me.Cancel = New Elegant.Ui.Button()
        CType(Me.DGV_Sections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.LAB_Li.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Li.Name = "LAB_Li"
        Me.LAB_Li.Size = New System.Drawing.Size(90, 16)
        Me.LAB_Li.Text = "Start station"
        Me.TXT_Li.Location = New System.Drawing.Point(108, 12)
        Me.TXT_Li.Name = "TXT_Li"
        Me.TXT_Li.Size = New System.Drawing.Size(90, 20)
        Me.TXT_Li.TabIndex = 1
        Me.LAB_Lf.Location = New System.Drawing.Point(210, 15)
        Me.LAB_Lf.Name = "LAB_Lf"
        Me.LAB_Lf.Size = New System.Drawing.Size(80, 16)
        Me.LAB_Lf.Text = "End station"
        Me.TXT_Lf.Location = New System.Drawing.Point(296, 12)
        Me.TXT_Lf.Name = "TXT_Lf"
        Me.TXT_Lf.Size = New System.Drawing.Size(90, 20)
        Me.TXT_Lf.TabIndex = 3
        Me.CHK_ContinuousStart.AutoSize = True
        Me.CHK_ContinuousStart.Location = New System.Drawing.Point(12, 40)
        Me.CHK_ContinuousStart.Name = "CHK_ContinuousStart"
        Me.CHK_ContinuousStart.Size = New System.Drawing.Size(170, 17)
        Me.CHK_ContinuousStart.TabIndex = 4
        Me.CHK_ContinuousStart.Text = "Continuous at start"
        Me.CHK_ContinuousEnd.AutoSize = True
        Me.CHK_ContinuousEnd.Location = New System.Drawing.Point(210, 40)
        Me.CHK_ContinuousEnd.Name = "CHK_ContinuousEnd"
        Me.CHK_ContinuousEnd.Size = New System.Drawing.Size(170, 17)
        Me.CHK_ContinuousEnd.TabIndex = 5
        Me.CHK_ContinuousEnd.Text = "Continuous at end"
        Me.DGV_Sections.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Sections.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_Sections.Location = New System.Drawing.Point(12, 66)
        Me.DGV_Sections.Name = "DGV_Sections"
        Me.DGV_Sections.Size = New System.Drawing.Size(456, 180)
        Me.DGV_Sections.TabIndex = 6
        Me.DGV_Sections.AllowUserToAddRows = False
        Me.DGV_Sections.Columns.Add("COL_L", "Distance from span start")
        Me.DGV_Sections.Columns.Add(New System.Windows.Forms.DataGridViewComboBoxColumn() With {.Name = "COL_Section", .HeaderText = "Deck section"})
        Me.DGV_Sections.Columns.Add(New System.Windows.Forms.DataGridViewComboBoxColumn() With {.Name = "COL_Type", .HeaderText = "Change to next", .DataSource = New String() {"linear", "parabola"}})
        Me.BTN_Add.Id = "e779411b-aa5e-5f1b-b1eb-0d3d49824350"
        Me.BTN_Add.Location = New System.Drawing.Point(12, 254)
        Me.BTN_Add.Name = "BTN_Add"
        Me.BTN_Add.Size = New System.Drawing.Size(90, 26)
        Me.BTN_Add.TabIndex = 7
        Me.BTN_Add.Text = "Add"
        Me.BTN_Delete.Id = "64547c1b-d1a6-5876-b8c0-fc40b0bda6bb"
        Me.BTN_Delete.Location = New System.Drawing.Point(108, 254)
        Me.BTN_Delete.Name = "BTN_Delete"
        Me.BTN_Delete.Size = New System.Drawing.Size(90, 26)
        Me.BTN_Delete.TabIndex = 8
        Me.BTN_Delete.Text = "Delete"
        Me.Ok.Id = "abeb1e62-a6b3-5dee-b10f-7e31025ed417"
        Me.Ok.Location = New System.Drawing.Point(296, 254)
        Me.Ok.Name = "Ok"
        Me.Ok.Size = New System.Drawing.Size(86, 26)
        Me.Ok.TabIndex = 9
        Me.Ok.Text = "OK"
        Me.Cancel.Id = "81285164-c649-5fa0-bf20-f0d2ab1f3dcf"
        Me.Cancel.Location = New System.Drawing.Point(388, 254)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(86, 26)
        Me.Cancel.TabIndex = 10
        Me.Cancel.Text = "Cancel"
        '
        'Form_spanEdit
        '
        Me.AcceptButton = Me.Ok
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(480, 292)
        Me.Controls.Add(Me.LAB_Li)
        Me.Controls.Add(Me.TXT_Li)
        Me.Controls.Add(Me.LAB_Lf)
        Me.Controls.Add(Me.TXT_Lf)
        Me.Controls.Add(Me.CHK_ContinuousStart)
        Me.Controls.Add(Me.CHK_ContinuousEnd)
        Me.Controls.Add(Me.DGV_Sections)
        Me.Controls.Add(Me.BTN_Add)
        Me.Controls.Add(Me.BTN_Delete)
        Me.Controls.Add(Me.Ok)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_spanEdit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Span"
        CType(Me.DGV_Sections, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Li As System.Windows.Forms.Label
    Friend WithEvents TXT_Li As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Lf As System.Windows.Forms.Label
    Friend WithEvents TXT_Lf As System.Windows.Forms.TextBox
    Friend WithEvents CHK_ContinuousStart As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ContinuousEnd As System.Windows.Forms.CheckBox
    Friend WithEvents DGV_Sections As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_Add As Elegant.Ui.Button
    Friend WithEvents BTN_Delete As Elegant.Ui.Button
    Friend WithEvents Ok As Elegant.Ui.Button
    Friend WithEvents Cancel As Elegant.Ui.Button
End Class
