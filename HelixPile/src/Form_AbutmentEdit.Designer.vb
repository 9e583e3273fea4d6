<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_AbutmentEdit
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
        Me.LAB_X = New System.Windows.Forms.Label()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.LAB_Y = New System.Windows.Forms.Label()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.LAB_Z = New System.Windows.Forms.Label()
        Me.TXT_Z = New System.Windows.Forms.TextBox()
        Me.LAB_Dir = New System.Windows.Forms.Label()
        Me.CBX_Dir = New System.Windows.Forms.ComboBox()
        Me.CHK_Draw = New System.Windows.Forms.CheckBox()
        Me.LAB_Bearing = New System.Windows.Forms.Label()
        Me.CBX_Bearing = New System.Windows.Forms.ComboBox()
        Me.LAB_nx = New System.Windows.Forms.Label()
        Me.TXT_nx = New System.Windows.Forms.TextBox()
        Me.LAB_ny = New System.Windows.Forms.Label()
        Me.TXT_ny = New System.Windows.Forms.TextBox()
        Me.LAB_Sx = New System.Windows.Forms.Label()
        Me.TXT_Sx = New System.Windows.Forms.TextBox()
        Me.LAB_Sy = New System.Windows.Forms.Label()
        Me.TXT_Sy = New System.Windows.Forms.TextBox()
        Me.CHK_GapX = New System.Windows.Forms.CheckBox()
        Me.TXT_GapX = New System.Windows.Forms.TextBox()
        Me.CHK_GapY = New System.Windows.Forms.CheckBox()
        Me.TXT_GapY = New System.Windows.Forms.TextBox()
        Me.Ok = New Elegant.Ui.Button()
        Me.Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_X.Location = New System.Drawing.Point(12, 15)
        Me.LAB_X.Name = "LAB_X"
        Me.LAB_X.Size = New System.Drawing.Size(90, 16)
        Me.LAB_X.Text = "Position X"
        Me.TXT_X.Location = New System.Drawing.Point(108, 12)
        Me.TXT_X.Name = "TXT_X"
        Me.TXT_X.Size = New System.Drawing.Size(90, 20)
        Me.TXT_X.TabIndex = 1
        Me.LAB_Y.Location = New System.Drawing.Point(12, 41)
        Me.LAB_Y.Name = "LAB_Y"
        Me.LAB_Y.Size = New System.Drawing.Size(90, 16)
        Me.LAB_Y.Text = "Position Y"
        Me.TXT_Y.Location = New System.Drawing.Point(108, 38)
        Me.TXT_Y.Name = "TXT_Y"
        Me.TXT_Y.Size = New System.Drawing.Size(90, 20)
        Me.TXT_Y.TabIndex = 3
        Me.LAB_Z.Location = New System.Drawing.Point(12, 67)
        Me.LAB_Z.Name = "LAB_Z"
        Me.LAB_Z.Size = New System.Drawing.Size(90, 16)
        Me.LAB_Z.Text = "Position Z"
        Me.TXT_Z.Location = New System.Drawing.Point(108, 64)
        Me.TXT_Z.Name = "TXT_Z"
        Me.TXT_Z.Size = New System.Drawing.Size(90, 20)
        Me.TXT_Z.TabIndex = 5
        Me.LAB_Dir.Location = New System.Drawing.Point(12, 93)
        Me.LAB_Dir.Name = "LAB_Dir"
        Me.LAB_Dir.Size = New System.Drawing.Size(90, 16)
        Me.LAB_Dir.Text = "Direction"
        Me.CBX_Dir.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Dir.Location = New System.Drawing.Point(108, 90)
        Me.CBX_Dir.Name = "CBX_Dir"
        Me.CBX_Dir.Size = New System.Drawing.Size(150, 21)
        Me.CBX_Dir.TabIndex = 7
        Me.CBX_Dir.Items.AddRange(New Object() {"Start of deck (+1)", "End of deck (-1)"})
        Me.CHK_Draw.AutoSize = True
        Me.CHK_Draw.Location = New System.Drawing.Point(12, 120)
        Me.CHK_Draw.Name = "CHK_Draw"
        Me.CHK_Draw.Size = New System.Drawing.Size(150, 17)
        Me.CHK_Draw.TabIndex = 8
        Me.CHK_Draw.Text = "Draw abutment"
        Me.LAB_Bearing.Location = New System.Drawing.Point(270, 15)
        Me.LAB_Bearing.Name = "LAB_Bearing"
        Me.LAB_Bearing.Size = New System.Drawing.Size(110, 16)
        Me.LAB_Bearing.Text = "Bearing type"
        Me.CBX_Bearing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Bearing.Location = New System.Drawing.Point(386, 12)
        Me.CBX_Bearing.Name = "CBX_Bearing"
        Me.CBX_Bearing.Size = New System.Drawing.Size(150, 21)
        Me.CBX_Bearing.TabIndex = 10
        Me.LAB_nx.Location = New System.Drawing.Point(270, 41)
        Me.LAB_nx.Name = "LAB_nx"
        Me.LAB_nx.Size = New System.Drawing.Size(110, 16)
        Me.LAB_nx.Text = "Bearings along X"
        Me.TXT_nx.Location = New System.Drawing.Point(386, 38)
        Me.TXT_nx.Name = "TXT_nx"
        Me.TXT_nx.Size = New System.Drawing.Size(60, 20)
        Me.TXT_nx.TabIndex = 12
        Me.LAB_ny.Location = New System.Drawing.Point(270, 67)
        Me.LAB_ny.Name = "LAB_ny"
        Me.LAB_ny.Size = New System.Drawing.Size(110, 16)
        Me.LAB_ny.Text = "Bearings along Y"
        Me.TXT_ny.Location = New System.Drawing.Point(386, 64)
        Me.TXT_ny.Name = "TXT_ny"
        Me.TXT_ny.Size = New System.Drawing.Size(60, 20)
        Me.TXT_ny.TabIndex = 14
        Me.LAB_Sx.Location = New System.Drawing.Point(270, 93)
        Me.LAB_Sx.Name = "LAB_Sx"
        Me.LAB_Sx.Size = New System.Drawing.Size(110, 16)
        Me.LAB_Sx.Text = "Spacing X"
        Me.TXT_Sx.Location = New System.Drawing.Point(386, 90)
        Me.TXT_Sx.Name = "TXT_Sx"
        Me.TXT_Sx.Size = New System.Drawing.Size(60, 20)
        Me.TXT_Sx.TabIndex = 16
        Me.LAB_Sy.Location = New System.Drawing.Point(270, 119)
        Me.LAB_Sy.Name = "LAB_Sy"
        Me.LAB_Sy.Size = New System.Drawing.Size(110, 16)
        Me.LAB_Sy.Text = "Spacing Y"
        Me.TXT_Sy.Location = New System.Drawing.Point(386, 116)
        Me.TXT_Sy.Name = "TXT_Sy"
        Me.TXT_Sy.Size = New System.Drawing.Size(60, 20)
        Me.TXT_Sy.TabIndex = 18
        Me.CHK_GapX.AutoSize = True
        Me.CHK_GapX.Location = New System.Drawing.Point(270, 144)
        Me.CHK_GapX.Name = "CHK_GapX"
        Me.CHK_GapX.Size = New System.Drawing.Size(110, 17)
        Me.CHK_GapX.TabIndex = 19
        Me.CHK_GapX.Text = "Gap along X"
        Me.TXT_GapX.Location = New System.Drawing.Point(386, 142)
        Me.TXT_GapX.Name = "TXT_GapX"
        Me.TXT_GapX.Size = New System.Drawing.Size(60, 20)
        Me.TXT_GapX.TabIndex = 20
        Me.CHK_GapY.AutoSize = True
        Me.CHK_GapY.Location = New System.Drawing.Point(270, 170)
        Me.CHK_GapY.Name = "CHK_GapY"
        Me.CHK_GapY.Size = New System.Drawing.Size(110, 17)
        Me.CHK_GapY.TabIndex = 21
        Me.CHK_GapY.Text = "Gap along Y"
        Me.TXT_GapY.Location = New System.Drawing.Point(386, 168)
        Me.TXT_GapY.Name = "TXT_GapY"
        Me.TXT_GapY.Size = New System.Drawing.Size(60, 20)
        Me.TXT_GapY.TabIndex = 22
        Me.Ok.Id = "4b441c1c-65fb-528e-9afa-0ddab937e9e0"
        Me.Ok.Location = New System.Drawing.Point(364, 204)
        Me.Ok.Name = "Ok"
        Me.Ok.Size = New System.Drawing.Size(86, 26)
        Me.Ok.TabIndex = 23
        Me.Ok.Text = "OK"
        Me.Cancel.Id = "b545b639-8235-5b4c-b0ad-2a1487cb9ea9"
        Me.Cancel.Location = New System.Drawing.Point(456, 204)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(86, 26)
        Me.Cancel.TabIndex = 24
        Me.Cancel.Text = "Cancel"
        '
        'Form_AbutmentEdit
        '
        Me.AcceptButton = Me.Ok
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(548, 240)
        Me.Controls.Add(Me.LAB_X)
        Me.Controls.Add(Me.TXT_X)
        Me.Controls.Add(Me.LAB_Y)
        Me.Controls.Add(Me.TXT_Y)
        Me.Controls.Add(Me.LAB_Z)
        Me.Controls.Add(Me.TXT_Z)
        Me.Controls.Add(Me.LAB_Dir)
        Me.Controls.Add(Me.CBX_Dir)
        Me.Controls.Add(Me.CHK_Draw)
        Me.Controls.Add(Me.LAB_Bearing)
        Me.Controls.Add(Me.CBX_Bearing)
        Me.Controls.Add(Me.LAB_nx)
        Me.Controls.Add(Me.TXT_nx)
        Me.Controls.Add(Me.LAB_ny)
        Me.Controls.Add(Me.TXT_ny)
        Me.Controls.Add(Me.LAB_Sx)
        Me.Controls.Add(Me.TXT_Sx)
        Me.Controls.Add(Me.LAB_Sy)
        Me.Controls.Add(Me.TXT_Sy)
        Me.Controls.Add(Me.CHK_GapX)
        Me.Controls.Add(Me.TXT_GapX)
        Me.Controls.Add(Me.CHK_GapY)
        Me.Controls.Add(Me.TXT_GapY)
        Me.Controls.Add(Me.Ok)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_AbutmentEdit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Abutment"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_X As System.Windows.Forms.Label
    Friend WithEvents TXT_X As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Y As System.Windows.Forms.Label
    Friend WithEvents TXT_Y As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Z As System.Windows.Forms.Label
    Friend WithEvents TXT_Z As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Dir As System.Windows.Forms.Label
    Friend WithEvents CBX_Dir As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_Draw As System.Windows.Forms.CheckBox
    Friend WithEvents LAB_Bearing As System.Windows.Forms.Label
    Friend WithEvents CBX_Bearing As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_nx As System.Windows.Forms.Label
    Friend WithEvents TXT_nx As System.Windows.Forms.TextBox
    Friend WithEvents LAB_ny As System.Windows.Forms.Label
    Friend WithEvents TXT_ny As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Sx As System.Windows.Forms.Label
    Friend WithEvents TXT_Sx As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Sy As System.Windows.Forms.Label
    Friend WithEvents TXT_Sy As System.Windows.Forms.TextBox
    Friend WithEvents CHK_GapX As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_GapX As System.Windows.Forms.TextBox
    Friend WithEvents CHK_GapY As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_GapY As System.Windows.Forms.TextBox
    Friend WithEvents Ok As Elegant.Ui.Button
    Friend WithEvents Cancel As Elegant.Ui.Button
End Class
