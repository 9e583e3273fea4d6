<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_UpliftConeMethods
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CBX_METHOD = New System.Windows.Forms.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CHK_ALLSTAGES = New System.Windows.Forms.CheckBox()
        Me.CHK_ApplyToAll = New System.Windows.Forms.CheckBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.PAN_LIM = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_LIMIT = New System.Windows.Forms.ComboBox()
        Me.PAN_LIM2 = New System.Windows.Forms.Panel()
        Me.TXT_LIM = New System.Windows.Forms.TextBox()
        Me.LAB_S2 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.PAN_LIM.SuspendLayout()
        Me.PAN_LIM2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CBX_METHOD
        '
        Me.CBX_METHOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_METHOD.FormattingEnabled = True
        Me.CBX_METHOD.Items.AddRange(New Object() {"Ignore uplift cone mechanism", "PHI/2 from vertical , 45 degrees for undrained clays"})
        Me.CBX_METHOD.Location = New System.Drawing.Point(130, 12)
        Me.CBX_METHOD.Name = "CBX_METHOD"
        Me.CBX_METHOD.Size = New System.Drawing.Size(297, 21)
        Me.CBX_METHOD.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CHK_ALLSTAGES)
        Me.Panel1.Controls.Add(Me.CHK_ApplyToAll)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 132)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(448, 29)
        Me.Panel1.TabIndex = 56
        '
        'CHK_ALLSTAGES
        '
        Me.CHK_ALLSTAGES.Checked = True
        Me.CHK_ALLSTAGES.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_ALLSTAGES.Location = New System.Drawing.Point(175, 4)
        Me.CHK_ALLSTAGES.Name = "CHK_ALLSTAGES"
        Me.CHK_ALLSTAGES.Size = New System.Drawing.Size(113, 22)
        Me.CHK_ALLSTAGES.TabIndex = 55
        Me.CHK_ALLSTAGES.Text = "All stages"
        '
        'CHK_ApplyToAll
        '
        Me.CHK_ApplyToAll.Location = New System.Drawing.Point(7, 3)
        Me.CHK_ApplyToAll.Name = "CHK_ApplyToAll"
        Me.CHK_ApplyToAll.Size = New System.Drawing.Size(165, 22)
        Me.CHK_ApplyToAll.TabIndex = 54
        Me.CHK_ApplyToAll.Text = "Apply to all design sections"
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "81ca11b0-831f-42d4-81d2-e053de276502"
        Me.BTNCancel.Location = New System.Drawing.Point(377, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 29)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "5785d4dc-6f39-4f11-ab01-98acb1d31a79"
        Me.BTNOk.Location = New System.Drawing.Point(289, 3)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 23)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "OK"
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(17, 13)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(107, 16)
        Me.Label52.TabIndex = 57
        Me.Label52.Text = "Method"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PAN_LIM
        '
        Me.PAN_LIM.Controls.Add(Me.PAN_LIM2)
        Me.PAN_LIM.Controls.Add(Me.Label1)
        Me.PAN_LIM.Controls.Add(Me.CBX_LIMIT)
        Me.PAN_LIM.Location = New System.Drawing.Point(0, 39)
        Me.PAN_LIM.Name = "PAN_LIM"
        Me.PAN_LIM.Size = New System.Drawing.Size(448, 81)
        Me.PAN_LIM.TabIndex = 58
        Me.PAN_LIM.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(17, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 16)
        Me.Label1.TabIndex = 59
        Me.Label1.Text = "Limit Cone Size"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_LIMIT
        '
        Me.CBX_LIMIT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_LIMIT.FormattingEnabled = True
        Me.CBX_LIMIT.Items.AddRange(New Object() {"No limits", "User specified times diameter"})
        Me.CBX_LIMIT.Location = New System.Drawing.Point(130, 13)
        Me.CBX_LIMIT.Name = "CBX_LIMIT"
        Me.CBX_LIMIT.Size = New System.Drawing.Size(297, 21)
        Me.CBX_LIMIT.TabIndex = 58
        '
        'PAN_LIM2
        '
        Me.PAN_LIM2.Controls.Add(Me.TXT_LIM)
        Me.PAN_LIM2.Controls.Add(Me.LAB_S2)
        Me.PAN_LIM2.Location = New System.Drawing.Point(86, 49)
        Me.PAN_LIM2.Name = "PAN_LIM2"
        Me.PAN_LIM2.Size = New System.Drawing.Size(350, 31)
        Me.PAN_LIM2.TabIndex = 60
        Me.PAN_LIM2.Visible = False
        '
        'TXT_LIM
        '
        Me.TXT_LIM.Location = New System.Drawing.Point(44, 8)
        Me.TXT_LIM.Name = "TXT_LIM"
        Me.TXT_LIM.Size = New System.Drawing.Size(48, 20)
        Me.TXT_LIM.TabIndex = 44
        Me.TXT_LIM.Text = "1"
        '
        'LAB_S2
        '
        Me.LAB_S2.Location = New System.Drawing.Point(96, 10)
        Me.LAB_S2.Name = "LAB_S2"
        Me.LAB_S2.Size = New System.Drawing.Size(96, 18)
        Me.LAB_S2.TabIndex = 45
        Me.LAB_S2.Text = "x Plate Diameter"
        '
        'FRM_UpliftConeMethods
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(448, 161)
        Me.Controls.Add(Me.PAN_LIM)
        Me.Controls.Add(Me.Label52)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.CBX_METHOD)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_UpliftConeMethods"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Uplift Cone Analysis Methods"
        Me.Panel1.ResumeLayout(False)
        Me.PAN_LIM.ResumeLayout(False)
        Me.PAN_LIM2.ResumeLayout(False)
        Me.PAN_LIM2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CBX_METHOD As ComboBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents CHK_ALLSTAGES As CheckBox
    Friend WithEvents CHK_ApplyToAll As CheckBox
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Label52 As Label
    Friend WithEvents PAN_LIM As Panel
    Friend WithEvents PAN_LIM2 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents CBX_LIMIT As ComboBox
    Friend WithEvents TXT_LIM As TextBox
    Friend WithEvents LAB_S2 As Label
End Class
