<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_Select_SoilCode
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Select_SoilCode))
        Me.EfgGroup13_SCODES = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_SoilCodeCase = New Elegant.Ui.ComboBox()
        Me.CBX_SoilCode = New Elegant.Ui.ComboBox()
        Me.RBTN_SCODES_EDIT = New Elegant.Ui.Button()
        Me.RB_Code_Multi = New Elegant.Ui.RadioButton()
        Me.RB_Code_OneCase = New Elegant.Ui.RadioButton()
        Me.RB_Code_No = New Elegant.Ui.RadioButton()
        Me.LAB_SoilCase = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RBTN_Cancel_ = New Elegant.Ui.Button()
        Me.RBTN_OK_ = New Elegant.Ui.Button()
        Me.EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label17 = New Elegant.Ui.Label()
        Me.TXT_Pr2 = New Elegant.Ui.TextBox()
        Me.RB_PrestFromTo = New Elegant.Ui.RadioButton()
        Me.TXT_Pr1 = New Elegant.Ui.TextBox()
        Me.RB_PrestAll = New Elegant.Ui.RadioButton()
        Me.RB_PrestThisStage = New Elegant.Ui.RadioButton()
        Me.EfgGroup13_SCODES.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.EfgGroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'EfgGroup13_SCODES
        '
        Me.EfgGroup13_SCODES.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.EfgGroup13_SCODES.Controls.Add(Me.Label1)
        Me.EfgGroup13_SCODES.Controls.Add(Me.CBX_SoilCodeCase)
        Me.EfgGroup13_SCODES.Controls.Add(Me.CBX_SoilCode)
        Me.EfgGroup13_SCODES.Controls.Add(Me.RBTN_SCODES_EDIT)
        Me.EfgGroup13_SCODES.Controls.Add(Me.RB_Code_Multi)
        Me.EfgGroup13_SCODES.Controls.Add(Me.RB_Code_OneCase)
        Me.EfgGroup13_SCODES.Controls.Add(Me.RB_Code_No)
        Me.EfgGroup13_SCODES.Controls.Add(Me.LAB_SoilCase)
        Me.EfgGroup13_SCODES.Controls.Add(Me.Label16)
        Me.EfgGroup13_SCODES.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroup13_SCODES.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EfgGroup13_SCODES.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroup13_SCODES.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroup13_SCODES.Name = "EfgGroup13_SCODES"
        Me.EfgGroup13_SCODES.Size = New System.Drawing.Size(382, 295)
        Me.EfgGroup13_SCODES.TabIndex = 29
        Me.EfgGroup13_SCODES.TabStop = False
        Me.EfgGroup13_SCODES.Text = "Design Approach"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 219)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(376, 73)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = resources.GetString("Label1.Text")
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'CBX_SoilCodeCase
        '
        Me.CBX_SoilCodeCase.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_SoilCodeCase.Editable = False
        Me.CBX_SoilCodeCase.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CBX_SoilCodeCase.FormattingEnabled = False
        Me.CBX_SoilCodeCase.Id = "88a2dbd9-bdae-420e-961e-6b525ccc3fec"
        Me.CBX_SoilCodeCase.Location = New System.Drawing.Point(8, 180)
        Me.CBX_SoilCodeCase.Name = "CBX_SoilCodeCase"
        Me.CBX_SoilCodeCase.Size = New System.Drawing.Size(364, 26)
        Me.CBX_SoilCodeCase.TabIndex = 5
        Me.CBX_SoilCodeCase.TextEditorWidth = 345
        Me.CBX_SoilCodeCase.Visible = False
        '
        'CBX_SoilCode
        '
        Me.CBX_SoilCode.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_SoilCode.Editable = False
        Me.CBX_SoilCode.Enabled = False
        Me.CBX_SoilCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CBX_SoilCode.FormattingEnabled = False
        Me.CBX_SoilCode.Id = "67ab1e05-da8a-4b33-a965-10cd447c308d"
        Me.CBX_SoilCode.Location = New System.Drawing.Point(8, 134)
        Me.CBX_SoilCode.Name = "CBX_SoilCode"
        Me.CBX_SoilCode.Size = New System.Drawing.Size(364, 26)
        Me.CBX_SoilCode.TabIndex = 4
        Me.CBX_SoilCode.TextEditorWidth = 345
        '
        'RBTN_SCODES_EDIT
        '
        Me.RBTN_SCODES_EDIT.Enabled = False
        Me.RBTN_SCODES_EDIT.Id = "64b85f47-a17c-49dc-8bad-2192152cb0c7"
        Me.RBTN_SCODES_EDIT.Location = New System.Drawing.Point(225, 72)
        Me.RBTN_SCODES_EDIT.Name = "RBTN_SCODES_EDIT"
        Me.RBTN_SCODES_EDIT.Size = New System.Drawing.Size(147, 40)
        Me.RBTN_SCODES_EDIT.TabIndex = 3
        Me.RBTN_SCODES_EDIT.Text = "Edit multiple cases."
        Me.RBTN_SCODES_EDIT.Visible = False
        '
        'RB_Code_Multi
        '
        Me.RB_Code_Multi.Enabled = False
        Me.RB_Code_Multi.Id = "44f2bdd6-39e7-48eb-a741-838a9b37ad1c"
        Me.RB_Code_Multi.Location = New System.Drawing.Point(8, 72)
        Me.RB_Code_Multi.Name = "RB_Code_Multi"
        Me.RB_Code_Multi.RadioGroupName = "RDA"
        Me.RB_Code_Multi.Size = New System.Drawing.Size(193, 23)
        Me.RB_Code_Multi.TabIndex = 2
        Me.RB_Code_Multi.Text = "Analyze Multiple Cases"
        Me.RB_Code_Multi.Visible = False
        '
        'RB_Code_OneCase
        '
        Me.RB_Code_OneCase.Id = "f1f0fdd6-a5b3-4aae-bed2-7dc4fec2a615"
        Me.RB_Code_OneCase.Location = New System.Drawing.Point(8, 45)
        Me.RB_Code_OneCase.Name = "RB_Code_OneCase"
        Me.RB_Code_OneCase.RadioGroupName = "RDA"
        Me.RB_Code_OneCase.Size = New System.Drawing.Size(205, 23)
        Me.RB_Code_OneCase.TabIndex = 1
        Me.RB_Code_OneCase.Text = "Analyze only one Code Case"
        '
        'RB_Code_No
        '
        Me.RB_Code_No.Id = "f06cd3e8-893d-4fed-8e26-0dc7d9ca974b"
        Me.RB_Code_No.Location = New System.Drawing.Point(8, 21)
        Me.RB_Code_No.Name = "RB_Code_No"
        Me.RB_Code_No.RadioGroupName = "RDA"
        Me.RB_Code_No.Size = New System.Drawing.Size(205, 23)
        Me.RB_Code_No.TabIndex = 0
        Me.RB_Code_No.Text = "Do Not Use A Code"
        '
        'LAB_SoilCase
        '
        Me.LAB_SoilCase.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LAB_SoilCase.Location = New System.Drawing.Point(7, 163)
        Me.LAB_SoilCase.Name = "LAB_SoilCase"
        Me.LAB_SoilCase.Size = New System.Drawing.Size(200, 19)
        Me.LAB_SoilCase.TabIndex = 22
        Me.LAB_SoilCase.Text = "Load Case"
        Me.LAB_SoilCase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LAB_SoilCase.Visible = False
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(7, 115)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(124, 19)
        Me.Label16.TabIndex = 21
        Me.Label16.Text = "Design Code"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel1.Controls.Add(Me.RBTN_Cancel_)
        Me.Panel1.Controls.Add(Me.RBTN_OK_)
        Me.Panel1.Controls.Add(Me.EfgGroupBox2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 295)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(382, 134)
        Me.Panel1.TabIndex = 30
        '
        'RBTN_Cancel_
        '
        Me.RBTN_Cancel_.Id = "64269ff1-3d43-4b13-9413-b89584f897c0"
        Me.RBTN_Cancel_.Location = New System.Drawing.Point(310, 99)
        Me.RBTN_Cancel_.Name = "RBTN_Cancel_"
        Me.RBTN_Cancel_.Size = New System.Drawing.Size(62, 27)
        Me.RBTN_Cancel_.TabIndex = 33
        Me.RBTN_Cancel_.Text = "Cancel"
        '
        'RBTN_OK_
        '
        Me.RBTN_OK_.Id = "2afbc8bb-0fe1-481a-bb06-7aadaf092c86"
        Me.RBTN_OK_.Location = New System.Drawing.Point(225, 100)
        Me.RBTN_OK_.Name = "RBTN_OK_"
        Me.RBTN_OK_.Size = New System.Drawing.Size(62, 27)
        Me.RBTN_OK_.TabIndex = 32
        Me.RBTN_OK_.Text = "OK"
        '
        'EfgGroupBox2
        '
        Me.EfgGroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.EfgGroupBox2.Controls.Add(Me.Label17)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Pr2)
        Me.EfgGroupBox2.Controls.Add(Me.RB_PrestFromTo)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Pr1)
        Me.EfgGroupBox2.Controls.Add(Me.RB_PrestAll)
        Me.EfgGroupBox2.Controls.Add(Me.RB_PrestThisStage)
        Me.EfgGroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox2.Name = "EfgGroupBox2"
        Me.EfgGroupBox2.Size = New System.Drawing.Size(382, 90)
        Me.EfgGroupBox2.TabIndex = 31
        Me.EfgGroupBox2.TabStop = False
        Me.EfgGroupBox2.Text = "Apply changes to stages"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(151, 70)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(18, 13)
        Me.Label17.TabIndex = 10
        Me.Label17.Text = "to"
        '
        'TXT_Pr2
        '
        Me.TXT_Pr2.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Pr2.Id = "b586f122-5d3c-44a7-9e5e-21fd5ebbf562"
        Me.TXT_Pr2.Location = New System.Drawing.Point(170, 65)
        Me.TXT_Pr2.Name = "TXT_Pr2"
        Me.TXT_Pr2.Size = New System.Drawing.Size(36, 21)
        Me.TXT_Pr2.TabIndex = 9
        Me.TXT_Pr2.Text = "TextBox2"
        Me.TXT_Pr2.TextEditorWidth = 30
        '
        'RB_PrestFromTo
        '
        Me.RB_PrestFromTo.Id = "fedc252d-a0cd-4516-907a-541a869d0352"
        Me.RB_PrestFromTo.Location = New System.Drawing.Point(13, 65)
        Me.RB_PrestFromTo.Name = "RB_PrestFromTo"
        Me.RB_PrestFromTo.RadioGroupName = "StageSelect"
        Me.RB_PrestFromTo.Size = New System.Drawing.Size(82, 23)
        Me.RB_PrestFromTo.TabIndex = 2
        Me.RB_PrestFromTo.Text = "From stage"
        '
        'TXT_Pr1
        '
        Me.TXT_Pr1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Pr1.Id = "13e67e20-7eb9-4cd1-ab26-9e17e7bc2e65"
        Me.TXT_Pr1.Location = New System.Drawing.Point(96, 65)
        Me.TXT_Pr1.Name = "TXT_Pr1"
        Me.TXT_Pr1.Size = New System.Drawing.Size(42, 21)
        Me.TXT_Pr1.TabIndex = 8
        Me.TXT_Pr1.Text = "TextBox1"
        Me.TXT_Pr1.TextEditorWidth = 36
        '
        'RB_PrestAll
        '
        Me.RB_PrestAll.Id = "fcc4f46e-0668-4241-bca0-b86d11b40779"
        Me.RB_PrestAll.Location = New System.Drawing.Point(13, 44)
        Me.RB_PrestAll.Name = "RB_PrestAll"
        Me.RB_PrestAll.RadioGroupName = "StageSelect"
        Me.RB_PrestAll.Size = New System.Drawing.Size(204, 23)
        Me.RB_PrestAll.TabIndex = 1
        Me.RB_PrestAll.Text = "All stages"
        '
        'RB_PrestThisStage
        '
        Me.RB_PrestThisStage.Checked = True
        Me.RB_PrestThisStage.Id = "8633ab75-b078-4598-bf17-021a1aef1d98"
        Me.RB_PrestThisStage.Location = New System.Drawing.Point(13, 22)
        Me.RB_PrestThisStage.Name = "RB_PrestThisStage"
        Me.RB_PrestThisStage.RadioGroupName = "StageSelect"
        Me.RB_PrestThisStage.Size = New System.Drawing.Size(204, 23)
        Me.RB_PrestThisStage.TabIndex = 0
        Me.RB_PrestThisStage.Text = "To current stage only: "
        '
        'FRM_Select_SoilCode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(382, 429)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.EfgGroup13_SCODES)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Select_SoilCode"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Select Load Combination or Design Approach"
        Me.EfgGroup13_SCODES.ResumeLayout(False)
        Me.EfgGroup13_SCODES.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.EfgGroupBox2.ResumeLayout(False)
        Me.EfgGroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents EfgGroup13_SCODES As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_SoilCodeCase As Elegant.Ui.ComboBox
    Friend WithEvents CBX_SoilCode As Elegant.Ui.ComboBox
    Friend WithEvents RBTN_SCODES_EDIT As Elegant.Ui.Button
    Friend WithEvents RB_Code_Multi As Elegant.Ui.RadioButton
    Friend WithEvents RB_Code_OneCase As Elegant.Ui.RadioButton
    Friend WithEvents RB_Code_No As Elegant.Ui.RadioButton
    Friend WithEvents LAB_SoilCase As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RBTN_Cancel_ As Elegant.Ui.Button
    Friend WithEvents RBTN_OK_ As Elegant.Ui.Button
    Friend WithEvents EfgGroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label17 As Elegant.Ui.Label
    Friend WithEvents TXT_Pr2 As Elegant.Ui.TextBox
    Friend WithEvents RB_PrestFromTo As Elegant.Ui.RadioButton
    Friend WithEvents TXT_Pr1 As Elegant.Ui.TextBox
    Friend WithEvents RB_PrestAll As Elegant.Ui.RadioButton
    Friend WithEvents RB_PrestThisStage As Elegant.Ui.RadioButton
End Class
