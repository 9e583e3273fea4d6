<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_PilePlugging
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CHK_ALLSTAGES = New System.Windows.Forms.CheckBox()
        Me.CHK_ApplyToAll = New System.Windows.Forms.CheckBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CBX_ANALYSIS = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.PAN_LUSER = New System.Windows.Forms.Panel()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.TXT_UserPlugDepth = New System.Windows.Forms.TextBox()
        Me.CBX_PlugDepth = New System.Windows.Forms.ComboBox()
        Me.GRB_User = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_Kmult = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.PAN_LUSER.SuspendLayout()
        Me.GRB_User.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.CHK_ALLSTAGES)
        Me.Panel1.Controls.Add(Me.CHK_ApplyToAll)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 216)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(529, 29)
        Me.Panel1.TabIndex = 57
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "386e0b83-4a1e-4971-b0f7-ac26dc5ec967"
        Me.BTNOk.Location = New System.Drawing.Point(373, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 29)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "OK"
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(442, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(16, 29)
        Me.Panel2.TabIndex = 56
        '
        'CHK_ALLSTAGES
        '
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
        Me.BTNCancel.Id = "a853e382-6294-4ba6-abec-3e6119330e20"
        Me.BTNCancel.Location = New System.Drawing.Point(458, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 29)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CBX_ANALYSIS)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(529, 49)
        Me.GroupBox1.TabIndex = 58
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "1. Analysis Method"
        '
        'CBX_ANALYSIS
        '
        Me.CBX_ANALYSIS.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_ANALYSIS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ANALYSIS.FormattingEnabled = True
        Me.CBX_ANALYSIS.Items.AddRange(New Object() {"German Practice 2021 (Lueking et. al)", "Most crtical from inner skin friction and end bearing", "Luking 2012 (large diameters included)"})
        Me.CBX_ANALYSIS.Location = New System.Drawing.Point(3, 16)
        Me.CBX_ANALYSIS.Name = "CBX_ANALYSIS"
        Me.CBX_ANALYSIS.Size = New System.Drawing.Size(523, 21)
        Me.CBX_ANALYSIS.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.PAN_LUSER)
        Me.GroupBox2.Controls.Add(Me.CBX_PlugDepth)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 49)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(529, 92)
        Me.GroupBox2.TabIndex = 59
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "2. Specified Depth or Elevation"
        Me.GroupBox2.Visible = False
        '
        'PAN_LUSER
        '
        Me.PAN_LUSER.Controls.Add(Me.Label48)
        Me.PAN_LUSER.Controls.Add(Me.LAB_L1)
        Me.PAN_LUSER.Controls.Add(Me.TXT_UserPlugDepth)
        Me.PAN_LUSER.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_LUSER.Location = New System.Drawing.Point(3, 37)
        Me.PAN_LUSER.Name = "PAN_LUSER"
        Me.PAN_LUSER.Size = New System.Drawing.Size(523, 31)
        Me.PAN_LUSER.TabIndex = 1
        Me.PAN_LUSER.Visible = False
        '
        'Label48
        '
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(4, 6)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(202, 18)
        Me.Label48.TabIndex = 48
        Me.Label48.Text = "Soil plug depth"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(264, 9)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L1.TabIndex = 47
        Me.LAB_L1.Text = "%"
        '
        'TXT_UserPlugDepth
        '
        Me.TXT_UserPlugDepth.Location = New System.Drawing.Point(212, 6)
        Me.TXT_UserPlugDepth.Name = "TXT_UserPlugDepth"
        Me.TXT_UserPlugDepth.Size = New System.Drawing.Size(48, 20)
        Me.TXT_UserPlugDepth.TabIndex = 46
        Me.TXT_UserPlugDepth.Text = "1"
        '
        'CBX_PlugDepth
        '
        Me.CBX_PlugDepth.Dock = System.Windows.Forms.DockStyle.Top
        Me.CBX_PlugDepth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PlugDepth.FormattingEnabled = True
        Me.CBX_PlugDepth.Items.AddRange(New Object() {"0.2 x Pile Diameter", "User defined"})
        Me.CBX_PlugDepth.Location = New System.Drawing.Point(3, 16)
        Me.CBX_PlugDepth.Name = "CBX_PlugDepth"
        Me.CBX_PlugDepth.Size = New System.Drawing.Size(523, 21)
        Me.CBX_PlugDepth.TabIndex = 0
        '
        'GRB_User
        '
        Me.GRB_User.Controls.Add(Me.Label1)
        Me.GRB_User.Controls.Add(Me.TXT_Kmult)
        Me.GRB_User.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_User.Location = New System.Drawing.Point(0, 141)
        Me.GRB_User.Name = "GRB_User"
        Me.GRB_User.Size = New System.Drawing.Size(529, 58)
        Me.GRB_User.TabIndex = 60
        Me.GRB_User.TabStop = False
        Me.GRB_User.Text = "3. User factors"
        Me.GRB_User.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(7, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(202, 18)
        Me.Label1.TabIndex = 50
        Me.Label1.Text = "Multiplier for internal Ko"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Kmult
        '
        Me.TXT_Kmult.Location = New System.Drawing.Point(215, 19)
        Me.TXT_Kmult.Name = "TXT_Kmult"
        Me.TXT_Kmult.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Kmult.TabIndex = 49
        Me.TXT_Kmult.Text = "1"
        '
        'FRM_PilePlugging
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(529, 245)
        Me.Controls.Add(Me.GRB_User)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_PilePlugging"
        Me.ShowInTaskbar = False
        Me.Text = "Pile Plugging Settings"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.PAN_LUSER.ResumeLayout(False)
        Me.PAN_LUSER.PerformLayout()
        Me.GRB_User.ResumeLayout(False)
        Me.GRB_User.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CHK_ALLSTAGES As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ApplyToAll As System.Windows.Forms.CheckBox
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents GroupBox1 As Windows.Forms.GroupBox
    Friend WithEvents CBX_ANALYSIS As Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As Windows.Forms.GroupBox
    Friend WithEvents PAN_LUSER As Windows.Forms.Panel
    Friend WithEvents Label48 As Windows.Forms.Label
    Friend WithEvents LAB_L1 As Windows.Forms.Label
    Friend WithEvents TXT_UserPlugDepth As Windows.Forms.TextBox
    Friend WithEvents CBX_PlugDepth As Windows.Forms.ComboBox
    Friend WithEvents GRB_User As Windows.Forms.GroupBox
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents TXT_Kmult As Windows.Forms.TextBox
End Class
