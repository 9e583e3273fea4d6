<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_TipResponseFactors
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
        Me.CHK_ALLSTAGES = New System.Windows.Forms.CheckBox()
        Me.CHK_ApplyToAll = New System.Windows.Forms.CheckBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CHK_ConsiderFactors = New System.Windows.Forms.CheckBox()
        Me.PAN_VALS = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_mCAP = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_mEL = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PAN_VALS.SuspendLayout()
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
        Me.Panel1.Location = New System.Drawing.Point(0, 142)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(469, 35)
        Me.Panel1.TabIndex = 57
        '
        'CHK_ALLSTAGES
        '
        Me.CHK_ALLSTAGES.Checked = True
        Me.CHK_ALLSTAGES.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_ALLSTAGES.Location = New System.Drawing.Point(175, 7)
        Me.CHK_ALLSTAGES.Name = "CHK_ALLSTAGES"
        Me.CHK_ALLSTAGES.Size = New System.Drawing.Size(113, 22)
        Me.CHK_ALLSTAGES.TabIndex = 55
        Me.CHK_ALLSTAGES.Text = "All stages"
        '
        'CHK_ApplyToAll
        '
        Me.CHK_ApplyToAll.Location = New System.Drawing.Point(7, 6)
        Me.CHK_ApplyToAll.Name = "CHK_ApplyToAll"
        Me.CHK_ApplyToAll.Size = New System.Drawing.Size(165, 22)
        Me.CHK_ApplyToAll.TabIndex = 54
        Me.CHK_ApplyToAll.Text = "Apply to all design sections"
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "14bcb089-013a-4557-8ea4-8469531d18db"
        Me.BTNCancel.Location = New System.Drawing.Point(398, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 35)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "d819d6ef-0277-47d2-b9c2-0d0b5b9eb6f5"
        Me.BTNOk.Location = New System.Drawing.Point(299, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 35)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "OK"
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(368, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(30, 35)
        Me.Panel2.TabIndex = 56
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PAN_VALS)
        Me.GroupBox1.Controls.Add(Me.CHK_ConsiderFactors)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(469, 142)
        Me.GroupBox1.TabIndex = 58
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Edit options"
        '
        'CHK_ConsiderFactors
        '
        Me.CHK_ConsiderFactors.AutoSize = True
        Me.CHK_ConsiderFactors.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_ConsiderFactors.Location = New System.Drawing.Point(3, 16)
        Me.CHK_ConsiderFactors.Name = "CHK_ConsiderFactors"
        Me.CHK_ConsiderFactors.Size = New System.Drawing.Size(463, 17)
        Me.CHK_ConsiderFactors.TabIndex = 0
        Me.CHK_ConsiderFactors.Text = "Use modification factors for tip response (this option overrides the consider di" & _
            "sturbance)"
        Me.CHK_ConsiderFactors.UseVisualStyleBackColor = True
        '
        'PAN_VALS
        '
        Me.PAN_VALS.Controls.Add(Me.Label1)
        Me.PAN_VALS.Controls.Add(Me.TXT_mEL)
        Me.PAN_VALS.Controls.Add(Me.Label3)
        Me.PAN_VALS.Controls.Add(Me.TXT_mCAP)
        Me.PAN_VALS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_VALS.Location = New System.Drawing.Point(3, 33)
        Me.PAN_VALS.Name = "PAN_VALS"
        Me.PAN_VALS.Size = New System.Drawing.Size(463, 106)
        Me.PAN_VALS.TabIndex = 1
        Me.PAN_VALS.Visible = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(111, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(199, 23)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Capacity modification factor m.Q"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_mCAP
        '
        Me.TXT_mCAP.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_mCAP.Location = New System.Drawing.Point(316, 6)
        Me.TXT_mCAP.Name = "TXT_mCAP"
        Me.TXT_mCAP.Size = New System.Drawing.Size(69, 20)
        Me.TXT_mCAP.TabIndex = 16
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(111, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(199, 23)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Stiffness modification factor m.EL"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_mEL
        '
        Me.TXT_mEL.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_mEL.Location = New System.Drawing.Point(316, 32)
        Me.TXT_mEL.Name = "TXT_mEL"
        Me.TXT_mEL.Size = New System.Drawing.Size(69, 20)
        Me.TXT_mEL.TabIndex = 18
        '
        'FRM_TipResponseFactors
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(469, 177)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_TipResponseFactors"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Edit tip response factors for capacity and stiffness"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PAN_VALS.ResumeLayout(False)
        Me.PAN_VALS.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CHK_ALLSTAGES As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ApplyToAll As System.Windows.Forms.CheckBox
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_ConsiderFactors As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_VALS As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_mEL As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TXT_mCAP As System.Windows.Forms.TextBox
End Class
