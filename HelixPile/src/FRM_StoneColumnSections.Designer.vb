<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_StoneColumnSections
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
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LST = New System.Windows.Forms.ListBox()
        Me.RBTN_New1 = New Elegant.Ui.Button()
        Me.RBTN_Delete1 = New Elegant.Ui.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.TXT_D = New System.Windows.Forms.TextBox()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.GRB = New System.Windows.Forms.GroupBox()
        Me.PAN_J = New System.Windows.Forms.Panel()
        Me.TXT_J = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LAB_FL1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBX_JMODE = New System.Windows.Forms.ComboBox()
        Me.BTN_EDIT = New Elegant.Ui.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CBX_GEOSYNTHETIC = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_SOIL = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CBX_StrengthMode = New System.Windows.Forms.ComboBox()
        Me.GroupBox1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GRB.SuspendLayout()
        Me.PAN_J.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.LST)
        Me.GroupBox1.Controls.Add(Me.RBTN_New1)
        Me.GroupBox1.Controls.Add(Me.RBTN_Delete1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(6)
        Me.GroupBox1.Size = New System.Drawing.Size(142, 306)
        Me.GroupBox1.TabIndex = 82
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sections"
        '
        'LST
        '
        Me.LST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST.Location = New System.Drawing.Point(6, 19)
        Me.LST.Margin = New System.Windows.Forms.Padding(6)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(130, 208)
        Me.LST.TabIndex = 5
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "b5023ef3-7cf4-433c-a407-f07d203b4e0d"
        Me.RBTN_New1.Location = New System.Drawing.Point(6, 227)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(130, 34)
        Me.RBTN_New1.TabIndex = 6
        Me.RBTN_New1.Text = "Add New Section"
        Me.RBTN_New1.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "26a6cd38-ffa2-4072-a305-2bb7afd2f17c"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(6, 261)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(130, 39)
        Me.RBTN_Delete1.TabIndex = 7
        Me.RBTN_Delete1.Text = "Delete Selected Section"
        Me.RBTN_Delete1.WordWrap = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTNOk)
        Me.Panel3.Controls.Add(Me.Panel8)
        Me.Panel3.Controls.Add(Me.BTNCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 306)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(581, 34)
        Me.Panel3.TabIndex = 83
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "d630eff0-e636-4a51-b09f-332e0ea114da"
        Me.BTNOk.Location = New System.Drawing.Point(412, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 34)
        Me.BTNOk.TabIndex = 68
        Me.BTNOk.Text = "OK"
        '
        'Panel8
        '
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel8.Location = New System.Drawing.Point(487, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(19, 34)
        Me.Panel8.TabIndex = 71
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "bf309107-c943-4e77-8ec1-e770c50b949d"
        Me.BTNCancel.Location = New System.Drawing.Point(506, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 34)
        Me.BTNCancel.TabIndex = 69
        Me.BTNCancel.Text = "Cancel"
        '
        'TXT_D
        '
        Me.TXT_D.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_D.Location = New System.Drawing.Point(121, 42)
        Me.TXT_D.Name = "TXT_D"
        Me.TXT_D.Size = New System.Drawing.Size(40, 20)
        Me.TXT_D.TabIndex = 146
        Me.TXT_D.Text = "3"
        '
        'Label79
        '
        Me.Label79.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label79.Location = New System.Drawing.Point(37, 43)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(79, 16)
        Me.Label79.TabIndex = 144
        Me.Label79.Text = "Diameter"
        Me.Label79.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(164, 44)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L1.TabIndex = 147
        Me.LAB_L1.Text = "in"
        '
        'GRB
        '
        Me.GRB.Controls.Add(Me.Label6)
        Me.GRB.Controls.Add(Me.CBX_StrengthMode)
        Me.GRB.Controls.Add(Me.PAN_J)
        Me.GRB.Controls.Add(Me.Label4)
        Me.GRB.Controls.Add(Me.CBX_JMODE)
        Me.GRB.Controls.Add(Me.BTN_EDIT)
        Me.GRB.Controls.Add(Me.Label3)
        Me.GRB.Controls.Add(Me.CBX_GEOSYNTHETIC)
        Me.GRB.Controls.Add(Me.Label1)
        Me.GRB.Controls.Add(Me.CBX_SOIL)
        Me.GRB.Controls.Add(Me.TXT_D)
        Me.GRB.Controls.Add(Me.Label79)
        Me.GRB.Controls.Add(Me.Label2)
        Me.GRB.Controls.Add(Me.LAB_L1)
        Me.GRB.Controls.Add(Me.TXT_Name)
        Me.GRB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB.Enabled = False
        Me.GRB.Location = New System.Drawing.Point(142, 0)
        Me.GRB.Name = "GRB"
        Me.GRB.Size = New System.Drawing.Size(439, 306)
        Me.GRB.TabIndex = 84
        Me.GRB.TabStop = False
        Me.GRB.Text = "Section data"
        '
        'PAN_J
        '
        Me.PAN_J.Controls.Add(Me.TXT_J)
        Me.PAN_J.Controls.Add(Me.Label5)
        Me.PAN_J.Controls.Add(Me.LAB_FL1)
        Me.PAN_J.Location = New System.Drawing.Point(11, 202)
        Me.PAN_J.Name = "PAN_J"
        Me.PAN_J.Size = New System.Drawing.Size(320, 26)
        Me.PAN_J.TabIndex = 155
        '
        'TXT_J
        '
        Me.TXT_J.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_J.Location = New System.Drawing.Point(111, 3)
        Me.TXT_J.Name = "TXT_J"
        Me.TXT_J.Size = New System.Drawing.Size(66, 20)
        Me.TXT_J.TabIndex = 149
        Me.TXT_J.Text = "3"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(27, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 16)
        Me.Label5.TabIndex = 148
        Me.Label5.Text = "Stiffness J"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_FL1
        '
        Me.LAB_FL1.Location = New System.Drawing.Point(180, 5)
        Me.LAB_FL1.Name = "LAB_FL1"
        Me.LAB_FL1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_FL1.TabIndex = 150
        Me.LAB_FL1.Text = "in"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 175)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(113, 16)
        Me.Label4.TabIndex = 154
        Me.Label4.Text = "Stiffness mode"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_JMODE
        '
        Me.CBX_JMODE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_JMODE.FormattingEnabled = True
        Me.CBX_JMODE.Items.AddRange(New Object() {"User defined stiffness", "From geosynthetic section"})
        Me.CBX_JMODE.Location = New System.Drawing.Point(122, 170)
        Me.CBX_JMODE.Name = "CBX_JMODE"
        Me.CBX_JMODE.Size = New System.Drawing.Size(194, 21)
        Me.CBX_JMODE.TabIndex = 153
        '
        'BTN_EDIT
        '
        Me.BTN_EDIT.Id = "f59dda4a-8b20-4341-b774-4ae617b7412f"
        Me.BTN_EDIT.Location = New System.Drawing.Point(318, 109)
        Me.BTN_EDIT.Name = "BTN_EDIT"
        Me.BTN_EDIT.Size = New System.Drawing.Size(75, 21)
        Me.BTN_EDIT.TabIndex = 152
        Me.BTN_EDIT.Text = "Edit/Add"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(22, 103)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 30)
        Me.Label3.TabIndex = 151
        Me.Label3.Text = "Geosynthetic encasement"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_GEOSYNTHETIC
        '
        Me.CBX_GEOSYNTHETIC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_GEOSYNTHETIC.FormattingEnabled = True
        Me.CBX_GEOSYNTHETIC.Location = New System.Drawing.Point(121, 109)
        Me.CBX_GEOSYNTHETIC.Name = "CBX_GEOSYNTHETIC"
        Me.CBX_GEOSYNTHETIC.Size = New System.Drawing.Size(194, 21)
        Me.CBX_GEOSYNTHETIC.TabIndex = 150
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(37, 76)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 16)
        Me.Label1.TabIndex = 149
        Me.Label1.Text = "Infill soil"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_SOIL
        '
        Me.CBX_SOIL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SOIL.FormattingEnabled = True
        Me.CBX_SOIL.Location = New System.Drawing.Point(122, 73)
        Me.CBX_SOIL.Name = "CBX_SOIL"
        Me.CBX_SOIL.Size = New System.Drawing.Size(194, 21)
        Me.CBX_SOIL.TabIndex = 148
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 16)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Section name"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(121, 16)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(196, 20)
        Me.TXT_Name.TabIndex = 9
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(22, 137)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 30)
        Me.Label6.TabIndex = 157
        Me.Label6.Text = "Geosynthetic strength"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_StrengthMode
        '
        Me.CBX_StrengthMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_StrengthMode.FormattingEnabled = True
        Me.CBX_StrengthMode.Items.AddRange(New Object() {"Min. from long-transverse", "Longitudinal strength", "Transverse strength", "Creep strength"})
        Me.CBX_StrengthMode.Location = New System.Drawing.Point(121, 143)
        Me.CBX_StrengthMode.Name = "CBX_StrengthMode"
        Me.CBX_StrengthMode.Size = New System.Drawing.Size(194, 21)
        Me.CBX_StrengthMode.TabIndex = 156
        '
        'FRM_StoneColumnSections
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(581, 340)
        Me.Controls.Add(Me.GRB)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_StoneColumnSections"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Stone column sections"
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.GRB.ResumeLayout(False)
        Me.GRB.PerformLayout()
        Me.PAN_J.ResumeLayout(False)
        Me.PAN_J.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LST As System.Windows.Forms.ListBox
    Private WithEvents RBTN_New1 As Elegant.Ui.Button
    Private WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Private WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Private WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents TXT_D As System.Windows.Forms.TextBox
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents LAB_L1 As System.Windows.Forms.Label
    Friend WithEvents GRB As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Private WithEvents BTN_EDIT As Elegant.Ui.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CBX_GEOSYNTHETIC As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CBX_SOIL As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_J As System.Windows.Forms.Panel
    Friend WithEvents TXT_J As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LAB_FL1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CBX_JMODE As System.Windows.Forms.ComboBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label6 As Label
    Friend WithEvents CBX_StrengthMode As ComboBox
End Class
