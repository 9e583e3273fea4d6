<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_ShowcaseSoilProfiles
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
        Me.EfgGroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SoilsList = New System.Windows.Forms.ListBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TP_LBL_Description = New System.Windows.Forms.Label()
        Me.TP_LBL_Type = New System.Windows.Forms.Label()
        Me.TP_LBL_Name = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TP_LBL_PHI = New System.Windows.Forms.Label()
        Me.TP_LBL_SU = New System.Windows.Forms.Label()
        Me.TP_LBL_E_SOIL = New System.Windows.Forms.Label()
        Me.TP_LBL_MFactor = New System.Windows.Forms.Label()
        Me.TP_LBL_GammaTot = New System.Windows.Forms.Label()
        Me.TP_LBL_Cohesion = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TP_LBL_FittedSoilRatio = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.EfgGroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.SuspendLayout()
        '
        'EfgGroupBox1
        '
        Me.EfgGroupBox1.Controls.Add(Me.SoilsList)
        Me.EfgGroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.EfgGroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox1.Name = "EfgGroupBox1"
        Me.EfgGroupBox1.Size = New System.Drawing.Size(117, 544)
        Me.EfgGroupBox1.TabIndex = 71
        Me.EfgGroupBox1.TabStop = False
        Me.EfgGroupBox1.Text = "Soil Types"
        '
        'SoilsList
        '
        Me.SoilsList.Dock = System.Windows.Forms.DockStyle.Top
        Me.SoilsList.Location = New System.Drawing.Point(3, 16)
        Me.SoilsList.Name = "SoilsList"
        Me.SoilsList.Size = New System.Drawing.Size(111, 524)
        Me.SoilsList.TabIndex = 4
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Panel2)
        Me.GroupBox3.Controls.Add(Me.Panel3)
        Me.GroupBox3.Controls.Add(Me.Panel1)
        Me.GroupBox3.Controls.Add(Me.Panel4)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.Location = New System.Drawing.Point(117, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(908, 169)
        Me.GroupBox3.TabIndex = 72
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "1. Name and Basic Soil Type"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TP_LBL_Description)
        Me.Panel2.Controls.Add(Me.TP_LBL_Type)
        Me.Panel2.Controls.Add(Me.TP_LBL_Name)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(113, 26)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(792, 140)
        Me.Panel2.TabIndex = 25
        '
        'TP_LBL_Description
        '
        Me.TP_LBL_Description.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_Description.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_Description.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_Description.Location = New System.Drawing.Point(0, 60)
        Me.TP_LBL_Description.Name = "TP_LBL_Description"
        Me.TP_LBL_Description.Size = New System.Drawing.Size(792, 30)
        Me.TP_LBL_Description.TabIndex = 25
        '
        'TP_LBL_Type
        '
        Me.TP_LBL_Type.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_Type.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_Type.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_Type.Location = New System.Drawing.Point(0, 30)
        Me.TP_LBL_Type.Name = "TP_LBL_Type"
        Me.TP_LBL_Type.Size = New System.Drawing.Size(792, 30)
        Me.TP_LBL_Type.TabIndex = 24
        '
        'TP_LBL_Name
        '
        Me.TP_LBL_Name.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_Name.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_Name.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_Name.Location = New System.Drawing.Point(0, 0)
        Me.TP_LBL_Name.Name = "TP_LBL_Name"
        Me.TP_LBL_Name.Size = New System.Drawing.Size(792, 30)
        Me.TP_LBL_Name.TabIndex = 23
        '
        'Panel3
        '
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(103, 26)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(10, 140)
        Me.Panel3.TabIndex = 26
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(3, 26)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(100, 140)
        Me.Panel1.TabIndex = 24
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label2.Location = New System.Drawing.Point(0, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 30)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Soil Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label9.Location = New System.Drawing.Point(0, 30)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 30)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "Soil Type:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 30)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Soil Name:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(3, 16)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(902, 10)
        Me.Panel4.TabIndex = 27
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.TP_LBL_MFactor)
        Me.GroupBox7.Controls.Add(Me.TP_LBL_GammaTot)
        Me.GroupBox7.Controls.Add(Me.TP_LBL_Cohesion)
        Me.GroupBox7.Controls.Add(Me.TP_LBL_PHI)
        Me.GroupBox7.Controls.Add(Me.TP_LBL_SU)
        Me.GroupBox7.Controls.Add(Me.TP_LBL_E_SOIL)
        Me.GroupBox7.Controls.Add(Me.Panel6)
        Me.GroupBox7.Controls.Add(Me.Panel5)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox7.Location = New System.Drawing.Point(117, 169)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(908, 214)
        Me.GroupBox7.TabIndex = 0
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "2. Soil Type - Behaviour"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label6)
        Me.Panel6.Controls.Add(Me.Label7)
        Me.Panel6.Controls.Add(Me.Label8)
        Me.Panel6.Controls.Add(Me.Label1)
        Me.Panel6.Controls.Add(Me.Label4)
        Me.Panel6.Controls.Add(Me.Label5)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel6.Location = New System.Drawing.Point(3, 26)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(100, 185)
        Me.Panel6.TabIndex = 29
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label1.Location = New System.Drawing.Point(0, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 30)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Soil Phi:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label4.Location = New System.Drawing.Point(0, 30)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 30)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Soil SU:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 30)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Soil E:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel5
        '
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(3, 16)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(902, 10)
        Me.Panel5.TabIndex = 28
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "9f46d43e-c719-4d0f-9a26-c0b6c02610dc"
        Me.BTNOk.Location = New System.Drawing.Point(950, 502)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 42)
        Me.BTNOk.TabIndex = 73
        Me.BTNOk.Text = "OK"
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label6.Location = New System.Drawing.Point(0, 150)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 30)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "Soil MFactor:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label7
        '
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label7.Location = New System.Drawing.Point(0, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 30)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Soil GammaTot:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label8.Location = New System.Drawing.Point(0, 90)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 30)
        Me.Label8.TabIndex = 24
        Me.Label8.Text = "Soil Cohesion:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TP_LBL_PHI
        '
        Me.TP_LBL_PHI.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_PHI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_PHI.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_PHI.Location = New System.Drawing.Point(103, 86)
        Me.TP_LBL_PHI.Name = "TP_LBL_PHI"
        Me.TP_LBL_PHI.Size = New System.Drawing.Size(802, 30)
        Me.TP_LBL_PHI.TabIndex = 32
        '
        'TP_LBL_SU
        '
        Me.TP_LBL_SU.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_SU.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_SU.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_SU.Location = New System.Drawing.Point(103, 56)
        Me.TP_LBL_SU.Name = "TP_LBL_SU"
        Me.TP_LBL_SU.Size = New System.Drawing.Size(802, 30)
        Me.TP_LBL_SU.TabIndex = 31
        '
        'TP_LBL_E_SOIL
        '
        Me.TP_LBL_E_SOIL.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_E_SOIL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_E_SOIL.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_E_SOIL.Location = New System.Drawing.Point(103, 26)
        Me.TP_LBL_E_SOIL.Name = "TP_LBL_E_SOIL"
        Me.TP_LBL_E_SOIL.Size = New System.Drawing.Size(802, 30)
        Me.TP_LBL_E_SOIL.TabIndex = 30
        '
        'TP_LBL_MFactor
        '
        Me.TP_LBL_MFactor.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_MFactor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_MFactor.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_MFactor.Location = New System.Drawing.Point(103, 176)
        Me.TP_LBL_MFactor.Name = "TP_LBL_MFactor"
        Me.TP_LBL_MFactor.Size = New System.Drawing.Size(802, 30)
        Me.TP_LBL_MFactor.TabIndex = 35
        '
        'TP_LBL_GammaTot
        '
        Me.TP_LBL_GammaTot.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_GammaTot.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_GammaTot.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_GammaTot.Location = New System.Drawing.Point(103, 146)
        Me.TP_LBL_GammaTot.Name = "TP_LBL_GammaTot"
        Me.TP_LBL_GammaTot.Size = New System.Drawing.Size(802, 30)
        Me.TP_LBL_GammaTot.TabIndex = 34
        '
        'TP_LBL_Cohesion
        '
        Me.TP_LBL_Cohesion.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_Cohesion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_Cohesion.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_Cohesion.Location = New System.Drawing.Point(103, 116)
        Me.TP_LBL_Cohesion.Name = "TP_LBL_Cohesion"
        Me.TP_LBL_Cohesion.Size = New System.Drawing.Size(802, 30)
        Me.TP_LBL_Cohesion.TabIndex = 33
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TP_LBL_FittedSoilRatio)
        Me.GroupBox1.Controls.Add(Me.Panel7)
        Me.GroupBox1.Controls.Add(Me.Panel8)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(117, 383)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(908, 119)
        Me.GroupBox1.TabIndex = 74
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "3. Fitted Soil ratio"
        '
        'TP_LBL_FittedSoilRatio
        '
        Me.TP_LBL_FittedSoilRatio.Dock = System.Windows.Forms.DockStyle.Top
        Me.TP_LBL_FittedSoilRatio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.TP_LBL_FittedSoilRatio.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TP_LBL_FittedSoilRatio.Location = New System.Drawing.Point(103, 26)
        Me.TP_LBL_FittedSoilRatio.Name = "TP_LBL_FittedSoilRatio"
        Me.TP_LBL_FittedSoilRatio.Size = New System.Drawing.Size(802, 30)
        Me.TP_LBL_FittedSoilRatio.TabIndex = 31
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Label21)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel7.Location = New System.Drawing.Point(3, 26)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(100, 90)
        Me.Panel7.TabIndex = 29
        '
        'Label21
        '
        Me.Label21.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label21.Location = New System.Drawing.Point(0, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(100, 30)
        Me.Label21.TabIndex = 5
        Me.Label21.Text = "Fitted soil ratio"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel8
        '
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel8.Location = New System.Drawing.Point(3, 16)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(902, 10)
        Me.Panel8.TabIndex = 28
        '
        'FRM_ShowcaseSoilProfiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1025, 544)
        Me.Controls.Add(Me.BTNOk)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.EfgGroupBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_ShowcaseSoilProfiles"
        Me.ShowIcon = False
        Me.Text = "Project Soil Profile"
        Me.EfgGroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents EfgGroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SoilsList As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TP_LBL_Description As System.Windows.Forms.Label
    Friend WithEvents TP_LBL_Type As System.Windows.Forms.Label
    Friend WithEvents TP_LBL_Name As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents TP_LBL_MFactor As System.Windows.Forms.Label
    Friend WithEvents TP_LBL_GammaTot As System.Windows.Forms.Label
    Friend WithEvents TP_LBL_Cohesion As System.Windows.Forms.Label
    Friend WithEvents TP_LBL_PHI As System.Windows.Forms.Label
    Friend WithEvents TP_LBL_SU As System.Windows.Forms.Label
    Friend WithEvents TP_LBL_E_SOIL As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TP_LBL_FittedSoilRatio As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
End Class
