<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_LEVEL
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_LEVEL))
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.RBTN_cancel = New Elegant.Ui.Button()
        Me.RBTN_OK = New Elegant.Ui.Button()
        Me.EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TXT_Pr2 = New Elegant.Ui.TextBox()
        Me.Label2 = New Elegant.Ui.Label()
        Me.TXT_Pr1 = New Elegant.Ui.TextBox()
        Me.RB_PrestFromTo = New Elegant.Ui.RadioButton()
        Me.RB_PrestThisStage = New Elegant.Ui.RadioButton()
        Me.RB_PrestALL = New Elegant.Ui.RadioButton()
        Me.EfgGroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CHK_Move = New System.Windows.Forms.CheckedListBox()
        Me.LAB_L1 = New Elegant.Ui.Label()
        Me.TXT_EL = New Elegant.Ui.TextBox()
        Me.Label1 = New Elegant.Ui.Label()
        Me.TXT_LABEL = New Elegant.Ui.Label()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EfgGroupBox2.SuspendLayout()
        Me.EfgGroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'RBTN_cancel
        '
        Me.RBTN_cancel.Id = "48fa93a0-7347-4499-8340-b5286d88a0d8"
        Me.RBTN_cancel.Location = New System.Drawing.Point(129, 175)
        Me.RBTN_cancel.Name = "RBTN_cancel"
        Me.RBTN_cancel.Size = New System.Drawing.Size(56, 23)
        Me.RBTN_cancel.TabIndex = 43
        Me.RBTN_cancel.Text = "Cancel"
        '
        'RBTN_OK
        '
        Me.RBTN_OK.Id = "d0b1293a-0c9b-4bf4-b3ca-97dafd932e55"
        Me.RBTN_OK.Location = New System.Drawing.Point(70, 175)
        Me.RBTN_OK.Name = "RBTN_OK"
        Me.RBTN_OK.Size = New System.Drawing.Size(56, 23)
        Me.RBTN_OK.TabIndex = 42
        Me.RBTN_OK.Text = "OK"
        '
        'EfgGroupBox2
        '
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Pr2)
        Me.EfgGroupBox2.Controls.Add(Me.Label2)
        Me.EfgGroupBox2.Controls.Add(Me.TXT_Pr1)
        Me.EfgGroupBox2.Controls.Add(Me.RB_PrestFromTo)
        Me.EfgGroupBox2.Controls.Add(Me.RB_PrestThisStage)
        Me.EfgGroupBox2.Controls.Add(Me.RB_PrestALL)
        Me.EfgGroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox2.Location = New System.Drawing.Point(6, 94)
        Me.EfgGroupBox2.Name = "EfgGroupBox2"
        Me.EfgGroupBox2.Size = New System.Drawing.Size(179, 78)
        Me.EfgGroupBox2.TabIndex = 41
        Me.EfgGroupBox2.TabStop = False
        Me.EfgGroupBox2.Text = "2. Apply Changes to Stages"
        '
        'TXT_Pr2
        '
        Me.TXT_Pr2.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Pr2.Id = "0dd43352-40e2-44a5-a906-1f7e6b584130"
        Me.TXT_Pr2.LabelText = ""
        Me.TXT_Pr2.Location = New System.Drawing.Point(123, 50)
        Me.TXT_Pr2.Name = "TXT_Pr2"
        Me.TXT_Pr2.Size = New System.Drawing.Size(29, 21)
        Me.TXT_Pr2.TabIndex = 5
        Me.TXT_Pr2.Text = "0"
        Me.TXT_Pr2.TextEditorWidth = 23
        '
        'Label2
        '
        Me.Label2.Id = "270b6f1f-a352-4fe4-bdac-5e2dd5de7819"
        Me.Label2.Location = New System.Drawing.Point(112, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(13, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "to"
        '
        'TXT_Pr1
        '
        Me.TXT_Pr1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Pr1.Id = "130d52e9-4a77-4fa5-bdfa-46d7cfa97005"
        Me.TXT_Pr1.LabelText = ""
        Me.TXT_Pr1.Location = New System.Drawing.Point(81, 50)
        Me.TXT_Pr1.Name = "TXT_Pr1"
        Me.TXT_Pr1.Size = New System.Drawing.Size(29, 21)
        Me.TXT_Pr1.TabIndex = 3
        Me.TXT_Pr1.Text = "0"
        Me.TXT_Pr1.TextEditorWidth = 23
        '
        'RB_PrestFromTo
        '
        Me.RB_PrestFromTo.Id = "103498cf-08f1-4b75-b087-cde7fbec7c98"
        Me.RB_PrestFromTo.Location = New System.Drawing.Point(7, 52)
        Me.RB_PrestFromTo.Name = "RB_PrestFromTo"
        Me.RB_PrestFromTo.RadioGroupName = "StagesRadioGroup"
        Me.RB_PrestFromTo.Size = New System.Drawing.Size(77, 16)
        Me.RB_PrestFromTo.TabIndex = 2
        Me.RB_PrestFromTo.Text = "From Stage"
        '
        'RB_PrestThisStage
        '
        Me.RB_PrestThisStage.Checked = True
        Me.RB_PrestThisStage.Id = "adaf9e51-0c37-48ab-b71e-8b8621d72b64"
        Me.RB_PrestThisStage.Location = New System.Drawing.Point(7, 34)
        Me.RB_PrestThisStage.Name = "RB_PrestThisStage"
        Me.RB_PrestThisStage.RadioGroupName = "StagesRadioGroup"
        Me.RB_PrestThisStage.Size = New System.Drawing.Size(140, 16)
        Me.RB_PrestThisStage.TabIndex = 1
        Me.RB_PrestThisStage.Text = "This Stage Only"
        '
        'RB_PrestALL
        '
        Me.RB_PrestALL.Id = "1537e06b-0559-4884-a3fe-24ea880a806d"
        Me.RB_PrestALL.Location = New System.Drawing.Point(7, 16)
        Me.RB_PrestALL.Name = "RB_PrestALL"
        Me.RB_PrestALL.RadioGroupName = "StagesRadioGroup"
        Me.RB_PrestALL.Size = New System.Drawing.Size(145, 16)
        Me.RB_PrestALL.TabIndex = 0
        Me.RB_PrestALL.Text = "All Stages"
        '
        'EfgGroupBox1
        '
        Me.EfgGroupBox1.Controls.Add(Me.CHK_Move)
        Me.EfgGroupBox1.Controls.Add(Me.LAB_L1)
        Me.EfgGroupBox1.Controls.Add(Me.TXT_EL)
        Me.EfgGroupBox1.Controls.Add(Me.Label1)
        Me.EfgGroupBox1.Controls.Add(Me.TXT_LABEL)
        Me.EfgGroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox1.Location = New System.Drawing.Point(6, 3)
        Me.EfgGroupBox1.Name = "EfgGroupBox1"
        Me.EfgGroupBox1.Size = New System.Drawing.Size(179, 89)
        Me.EfgGroupBox1.TabIndex = 40
        Me.EfgGroupBox1.TabStop = False
        Me.EfgGroupBox1.Text = "1. Set Surface Level"
        '
        'CHK_Move
        '
        Me.CHK_Move.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.CHK_Move.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CHK_Move.FormattingEnabled = True
        Me.CHK_Move.Items.AddRange(New Object() {"Design Section Coord.", "Soil Layers (Current)", "All Boreholes (Layers)", "Stage Elevations", "Wall Elevations", "Support Eleavations", "Surcharge Elevations", "Footings & Buildings"})
        Me.CHK_Move.Location = New System.Drawing.Point(7, 58)
        Me.CHK_Move.Name = "CHK_Move"
        Me.CHK_Move.Size = New System.Drawing.Size(165, 124)
        Me.CHK_Move.TabIndex = 5
        Me.CHK_Move.Visible = False
        '
        'LAB_L1
        '
        Me.LAB_L1.Id = "31f0d066-47ce-4a8c-be5b-c6563ecac480"
        Me.LAB_L1.Location = New System.Drawing.Point(126, 36)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(21, 13)
        Me.LAB_L1.TabIndex = 40
        Me.LAB_L1.Text = "ft"
        '
        'TXT_EL
        '
        Me.TXT_EL.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_EL.Id = "d84935da-c140-4657-b3b4-8f3ca82a89ff"
        Me.TXT_EL.LabelText = ""
        Me.TXT_EL.Location = New System.Drawing.Point(64, 32)
        Me.TXT_EL.Name = "TXT_EL"
        Me.TXT_EL.Size = New System.Drawing.Size(57, 21)
        Me.TXT_EL.TabIndex = 39
        Me.TXT_EL.Text = "TextBox1"
        Me.TXT_EL.TextEditorWidth = 51
        '
        'Label1
        '
        Me.Label1.Id = "4f507229-2371-4883-832a-ce19f2c3d451"
        Me.Label1.Location = New System.Drawing.Point(14, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Elevation"
        '
        'TXT_LABEL
        '
        Me.TXT_LABEL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_LABEL.Id = "6c537cbb-c7b5-41ac-871f-4e17d96af41a"
        Me.TXT_LABEL.Location = New System.Drawing.Point(12, 16)
        Me.TXT_LABEL.Name = "TXT_LABEL"
        Me.TXT_LABEL.Size = New System.Drawing.Size(140, 13)
        Me.TXT_LABEL.TabIndex = 37
        Me.TXT_LABEL.Text = "Label1"
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.AllowGlass = False
        Me.FormFrameSkinner1.Form = Me
        '
        'FRM_LEVEL
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(191, 205)
        Me.Controls.Add(Me.RBTN_cancel)
        Me.Controls.Add(Me.RBTN_OK)
        Me.Controls.Add(Me.EfgGroupBox2)
        Me.Controls.Add(Me.EfgGroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_LEVEL"
        Me.Text = "FRM_LEVEL"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EfgGroupBox2.ResumeLayout(False)
        Me.EfgGroupBox2.PerformLayout()
        Me.EfgGroupBox1.ResumeLayout(False)
        Me.EfgGroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RBTN_cancel As Elegant.Ui.Button
    Friend WithEvents RBTN_OK As Elegant.Ui.Button
    Friend WithEvents EfgGroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Pr2 As Elegant.Ui.TextBox
    Friend WithEvents Label2 As Elegant.Ui.Label
    Friend WithEvents TXT_Pr1 As Elegant.Ui.TextBox
    Friend WithEvents RB_PrestFromTo As Elegant.Ui.RadioButton
    Friend WithEvents RB_PrestThisStage As Elegant.Ui.RadioButton
    Friend WithEvents RB_PrestALL As Elegant.Ui.RadioButton
    Friend WithEvents EfgGroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_Move As CheckedListBox
    Friend WithEvents LAB_L1 As Elegant.Ui.Label
    Friend WithEvents TXT_EL As Elegant.Ui.TextBox
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents TXT_LABEL As Elegant.Ui.Label
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
End Class
