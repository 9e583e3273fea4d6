<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_BelledCaisson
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
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.EfgGroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GRB_3 = New System.Windows.Forms.GroupBox()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_H = New System.Windows.Forms.TextBox()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TXT_Wo = New System.Windows.Forms.TextBox()
        Me.LAB_L3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_W = New System.Windows.Forms.TextBox()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_Ho = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNOk = New System.Windows.Forms.Button()
        Me.Panel6 = New Elegant.Ui.Panel()
        Me.BTNCancel = New System.Windows.Forms.Button()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox4.SuspendLayout()
        Me.EfgGroupBox1.SuspendLayout()
        Me.GRB_3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.EfgGroupBox1)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox4.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(257, 262)
        Me.GroupBox4.TabIndex = 79
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Caisson Properties"
        '
        'EfgGroupBox1
        '
        Me.EfgGroupBox1.Controls.Add(Me.GRB_3)
        Me.EfgGroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox1.Location = New System.Drawing.Point(3, 16)
        Me.EfgGroupBox1.Name = "EfgGroupBox1"
        Me.EfgGroupBox1.Size = New System.Drawing.Size(251, 185)
        Me.EfgGroupBox1.TabIndex = 2
        Me.EfgGroupBox1.TabStop = False
        Me.EfgGroupBox1.Text = "1. Dimensions"
        '
        'GRB_3
        '
        Me.GRB_3.Controls.Add(Me.LAB_L1)
        Me.GRB_3.Controls.Add(Me.Label7)
        Me.GRB_3.Controls.Add(Me.TXT_H)
        Me.GRB_3.Controls.Add(Me.LAB_L4)
        Me.GRB_3.Controls.Add(Me.Label6)
        Me.GRB_3.Controls.Add(Me.TXT_Wo)
        Me.GRB_3.Controls.Add(Me.LAB_L3)
        Me.GRB_3.Controls.Add(Me.Label4)
        Me.GRB_3.Controls.Add(Me.TXT_W)
        Me.GRB_3.Controls.Add(Me.LAB_L2)
        Me.GRB_3.Controls.Add(Me.Label2)
        Me.GRB_3.Controls.Add(Me.TXT_Ho)
        Me.GRB_3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_3.Location = New System.Drawing.Point(3, 16)
        Me.GRB_3.Name = "GRB_3"
        Me.GRB_3.Size = New System.Drawing.Size(245, 163)
        Me.GRB_3.TabIndex = 3
        Me.GRB_3.TabStop = False
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(189, 20)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(50, 17)
        Me.LAB_L1.TabIndex = 31
        Me.LAB_L1.Text = "% Lfix"
        Me.LAB_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(98, 19)
        Me.Label7.TabIndex = 30
        Me.Label7.Text = "H Belled Height"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_H
        '
        Me.TXT_H.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_H.Location = New System.Drawing.Point(106, 17)
        Me.TXT_H.Name = "TXT_H"
        Me.TXT_H.Size = New System.Drawing.Size(72, 20)
        Me.TXT_H.TabIndex = 29
        '
        'LAB_L4
        '
        Me.LAB_L4.Location = New System.Drawing.Point(189, 133)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(50, 17)
        Me.LAB_L4.TabIndex = 28
        Me.LAB_L4.Text = "% Lfix"
        Me.LAB_L4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 130)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 20)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = "Dinit (Top)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Wo
        '
        Me.TXT_Wo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Wo.Enabled = False
        Me.TXT_Wo.Location = New System.Drawing.Point(106, 131)
        Me.TXT_Wo.Name = "TXT_Wo"
        Me.TXT_Wo.Size = New System.Drawing.Size(72, 20)
        Me.TXT_Wo.TabIndex = 26
        '
        'LAB_L3
        '
        Me.LAB_L3.Location = New System.Drawing.Point(189, 73)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(50, 17)
        Me.LAB_L3.TabIndex = 25
        Me.LAB_L3.Text = "% Lfix"
        Me.LAB_L3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(98, 29)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Dbase (bottom)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_W
        '
        Me.TXT_W.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_W.Location = New System.Drawing.Point(106, 70)
        Me.TXT_W.Name = "TXT_W"
        Me.TXT_W.Size = New System.Drawing.Size(72, 20)
        Me.TXT_W.TabIndex = 23
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(189, 46)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(50, 17)
        Me.LAB_L2.TabIndex = 22
        Me.LAB_L2.Text = "% Lfix"
        Me.LAB_L2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 19)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Ho Base height"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Ho
        '
        Me.TXT_Ho.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Ho.Location = New System.Drawing.Point(106, 42)
        Me.TXT_Ho.Name = "TXT_Ho"
        Me.TXT_Ho.Size = New System.Drawing.Size(72, 20)
        Me.TXT_Ho.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 262)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(611, 32)
        Me.Panel1.TabIndex = 80
        '
        'BTNOk
        '
        Me.BTNOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Location = New System.Drawing.Point(442, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 32)
        Me.BTNOk.TabIndex = 45
        Me.BTNOk.Text = "OK"
        Me.BTNOk.UseVisualStyleBackColor = False
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(517, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(19, 32)
        Me.Panel6.TabIndex = 44
        Me.Panel6.Text = "Panel6"
        '
        'BTNCancel
        '
        Me.BTNCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Location = New System.Drawing.Point(536, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 32)
        Me.BTNCancel.TabIndex = 46
        Me.BTNCancel.Text = "Cancel"
        Me.BTNCancel.UseVisualStyleBackColor = False
        '
        'GroupBox7
        '
        Me.GroupBox7.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox7.Controls.Add(Me.PictureBox1)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox7.Location = New System.Drawing.Point(263, 0)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(348, 262)
        Me.GroupBox7.TabIndex = 81
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Caisson Side View"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(342, 243)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'FRM_BelledCaisson
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(611, 294)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "FRM_BelledCaisson"
        Me.ShowIcon = False
        Me.Text = "Edit Belled Caisson"
        Me.GroupBox4.ResumeLayout(False)
        Me.EfgGroupBox1.ResumeLayout(False)
        Me.GRB_3.ResumeLayout(False)
        Me.GRB_3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents EfgGroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GRB_3 As System.Windows.Forms.GroupBox
    Friend WithEvents LAB_L2 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_Ho As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As System.Windows.Forms.Button
    Private WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As System.Windows.Forms.Button
    Friend WithEvents LAB_L4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TXT_Wo As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_W As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LAB_L1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_H As System.Windows.Forms.TextBox
End Class
