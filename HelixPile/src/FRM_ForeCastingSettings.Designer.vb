<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_ForeCastingSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_ForeCastingSettings))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CBX_SoilCertainty = New System.Windows.Forms.ComboBox()
        Me.PAN_DIST = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_LimDistance = New System.Windows.Forms.TextBox()
        Me.CHK_LimitDistance = New System.Windows.Forms.CheckBox()
        Me.CHK_AllowOtherPileTypes = New System.Windows.Forms.CheckBox()
        Me.PAN_SU = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_TOL = New System.Windows.Forms.TextBox()
        Me.CHK_LimitStrenths = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_SIM = New System.Windows.Forms.ComboBox()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PAN_DIST.SuspendLayout()
        Me.PAN_SU.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 394)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1075, 29)
        Me.Panel1.TabIndex = 57
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "b038b90c-e3ce-494e-b661-3258f1f8ad0e"
        Me.BTNOk.Location = New System.Drawing.Point(914, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 29)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "OK"
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(983, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(21, 29)
        Me.Panel2.TabIndex = 54
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "4e4860f9-a32d-4e25-8a64-61363f569162"
        Me.BTNCancel.Location = New System.Drawing.Point(1004, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 29)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1075, 196)
        Me.Label1.TabIndex = 58
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.CBX_SoilCertainty)
        Me.GroupBox1.Controls.Add(Me.PAN_DIST)
        Me.GroupBox1.Controls.Add(Me.CHK_LimitDistance)
        Me.GroupBox1.Controls.Add(Me.CHK_AllowOtherPileTypes)
        Me.GroupBox1.Controls.Add(Me.PAN_SU)
        Me.GroupBox1.Controls.Add(Me.CHK_LimitStrenths)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.CBX_SIM)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 196)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1075, 198)
        Me.GroupBox1.TabIndex = 59
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(60, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(164, 27)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Level of certainty for existing soil properties"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_SoilCertainty
        '
        Me.CBX_SoilCertainty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SoilCertainty.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CBX_SoilCertainty.FormattingEnabled = True
        Me.CBX_SoilCertainty.Items.AddRange(New Object() {"Totally uncertain: Use soil descriptions only for determinations (0% confidence)", "Slightly uncertain: Use soil descriptions only (25% confidence)", "Somewhat certain: Soil strengths could be off by more than 75% (50% confidence)", "Certain - Soil strengths are relatively well defined (75% confidence)"})
        Me.CBX_SoilCertainty.Location = New System.Drawing.Point(230, 51)
        Me.CBX_SoilCertainty.Name = "CBX_SoilCertainty"
        Me.CBX_SoilCertainty.Size = New System.Drawing.Size(597, 24)
        Me.CBX_SoilCertainty.TabIndex = 7
        '
        'PAN_DIST
        '
        Me.PAN_DIST.Controls.Add(Me.Label4)
        Me.PAN_DIST.Controls.Add(Me.TXT_LimDistance)
        Me.PAN_DIST.Location = New System.Drawing.Point(455, 158)
        Me.PAN_DIST.Name = "PAN_DIST"
        Me.PAN_DIST.Size = New System.Drawing.Size(315, 30)
        Me.PAN_DIST.TabIndex = 6
        Me.PAN_DIST.Visible = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(46, 2)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(164, 20)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "Max distance"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_LimDistance
        '
        Me.TXT_LimDistance.Location = New System.Drawing.Point(216, 3)
        Me.TXT_LimDistance.Name = "TXT_LimDistance"
        Me.TXT_LimDistance.Size = New System.Drawing.Size(48, 20)
        Me.TXT_LimDistance.TabIndex = 45
        Me.TXT_LimDistance.Text = "120"
        '
        'CHK_LimitDistance
        '
        Me.CHK_LimitDistance.AutoSize = True
        Me.CHK_LimitDistance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_LimitDistance.Location = New System.Drawing.Point(97, 166)
        Me.CHK_LimitDistance.Name = "CHK_LimitDistance"
        Me.CHK_LimitDistance.Size = New System.Drawing.Size(298, 17)
        Me.CHK_LimitDistance.TabIndex = 5
        Me.CHK_LimitDistance.Text = "Only accept projects within a specified distance"
        Me.CHK_LimitDistance.UseVisualStyleBackColor = True
        '
        'CHK_AllowOtherPileTypes
        '
        Me.CHK_AllowOtherPileTypes.AutoSize = True
        Me.CHK_AllowOtherPileTypes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_AllowOtherPileTypes.Location = New System.Drawing.Point(98, 128)
        Me.CHK_AllowOtherPileTypes.Name = "CHK_AllowOtherPileTypes"
        Me.CHK_AllowOtherPileTypes.Size = New System.Drawing.Size(191, 17)
        Me.CHK_AllowOtherPileTypes.TabIndex = 4
        Me.CHK_AllowOtherPileTypes.Text = "Only accept similar pile types"
        Me.CHK_AllowOtherPileTypes.UseVisualStyleBackColor = True
        '
        'PAN_SU
        '
        Me.PAN_SU.Controls.Add(Me.Label3)
        Me.PAN_SU.Controls.Add(Me.TXT_TOL)
        Me.PAN_SU.Location = New System.Drawing.Point(455, 81)
        Me.PAN_SU.Name = "PAN_SU"
        Me.PAN_SU.Size = New System.Drawing.Size(294, 30)
        Me.PAN_SU.TabIndex = 3
        Me.PAN_SU.Visible = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(46, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(164, 20)
        Me.Label3.TabIndex = 46
        Me.Label3.Text = "Max Su tolerance"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_TOL
        '
        Me.TXT_TOL.Location = New System.Drawing.Point(216, 3)
        Me.TXT_TOL.Name = "TXT_TOL"
        Me.TXT_TOL.Size = New System.Drawing.Size(48, 20)
        Me.TXT_TOL.TabIndex = 45
        Me.TXT_TOL.Text = "0.33"
        '
        'CHK_LimitStrenths
        '
        Me.CHK_LimitStrenths.AutoSize = True
        Me.CHK_LimitStrenths.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_LimitStrenths.Location = New System.Drawing.Point(98, 87)
        Me.CHK_LimitStrenths.Name = "CHK_LimitStrenths"
        Me.CHK_LimitStrenths.Size = New System.Drawing.Size(166, 17)
        Me.CHK_LimitStrenths.TabIndex = 2
        Me.CHK_LimitStrenths.Text = "Limit estimated strengths"
        Me.CHK_LimitStrenths.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(60, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(164, 27)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "General search settings"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_SIM
        '
        Me.CBX_SIM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SIM.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CBX_SIM.FormattingEnabled = True
        Me.CBX_SIM.Items.AddRange(New Object() {"Only compare geomaterial descriptions (basic)", "Compare descriptions and similar strengths"})
        Me.CBX_SIM.Location = New System.Drawing.Point(230, 19)
        Me.CBX_SIM.Name = "CBX_SIM"
        Me.CBX_SIM.Size = New System.Drawing.Size(597, 24)
        Me.CBX_SIM.TabIndex = 0
        '
        'FRM_ForeCastingSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1075, 423)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_ForeCastingSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "AI forecasting settings"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PAN_DIST.ResumeLayout(False)
        Me.PAN_DIST.PerformLayout()
        Me.PAN_SU.ResumeLayout(False)
        Me.PAN_SU.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents BTNOk As Elegant.Ui.Button
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents BTNCancel As Elegant.Ui.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents CBX_SIM As System.Windows.Forms.ComboBox
	Friend WithEvents PAN_SU As System.Windows.Forms.Panel
	Friend WithEvents CHK_LimitStrenths As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TXT_TOL As System.Windows.Forms.TextBox
    Friend WithEvents CHK_AllowOtherPileTypes As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_DIST As System.Windows.Forms.Panel
    Friend WithEvents TXT_LimDistance As System.Windows.Forms.TextBox
    Friend WithEvents CHK_LimitDistance As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CBX_SoilCertainty As System.Windows.Forms.ComboBox
End Class
