<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Settings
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
        Me.LAB_Company = New System.Windows.Forms.Label()
        Me.TXT_Company = New System.Windows.Forms.TextBox()
        Me.LAB_Engineer = New System.Windows.Forms.Label()
        Me.TXT_Engineer = New System.Windows.Forms.TextBox()
        Me.LAB_Logo = New System.Windows.Forms.Label()
        Me.TXT_Logo = New System.Windows.Forms.TextBox()
        Me.BTN_Logo = New Elegant.Ui.Button()
        Me.LAB_Language = New System.Windows.Forms.Label()
        Me.CBX_Language = New System.Windows.Forms.ComboBox()
        Me.CHK_AutoSave = New System.Windows.Forms.CheckBox()
        Me.NUM_AutoSaveTime = New System.Windows.Forms.NumericUpDown()
        Me.LAB_Minutes = New System.Windows.Forms.Label()
        Me.CHK_ShowAxes = New System.Windows.Forms.CheckBox()
        Me.CHK_ShowBoringOnSide = New System.Windows.Forms.CheckBox()
        Me.CHK_ResetDefault = New System.Windows.Forms.CheckBox()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        CType(Me.NUM_AutoSaveTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.LAB_Company.Location = New System.Drawing.Point(12, 15)
        Me.LAB_Company.Name = "LAB_Company"
        Me.LAB_Company.Size = New System.Drawing.Size(120, 16)
        Me.LAB_Company.Text = "Default company"
        Me.TXT_Company.Location = New System.Drawing.Point(138, 12)
        Me.TXT_Company.Name = "TXT_Company"
        Me.TXT_Company.Size = New System.Drawing.Size(230, 20)
        Me.TXT_Company.TabIndex = 1
        Me.LAB_Engineer.Location = New System.Drawing.Point(12, 41)
        Me.LAB_Engineer.Name = "LAB_Engineer"
        Me.LAB_Engineer.Size = New System.Drawing.Size(120, 16)
        Me.LAB_Engineer.Text = "Default engineer"
        Me.TXT_Engineer.Location = New System.Drawing.Point(138, 38)
        Me.TXT_Engineer.Name = "TXT_Engineer"
        Me.TXT_Engineer.Size = New System.Drawing.Size(230, 20)
        Me.TXT_Engineer.TabIndex = 3
        Me.LAB_Logo.Location = New System.Drawing.Point(12, 67)
        Me.LAB_Logo.Name = "LAB_Logo"
        Me.LAB_Logo.Size = New System.Drawing.Size(120, 16)
        Me.LAB_Logo.Text = "Report logo file"
        Me.TXT_Logo.Location = New System.Drawing.Point(138, 64)
        Me.TXT_Logo.Name = "TXT_Logo"
        Me.TXT_Logo.Size = New System.Drawing.Size(230, 20)
        Me.TXT_Logo.TabIndex = 5
        Me.BTN_Logo.Id = "7e37ace8-eadb-5da6-8608-883d5977e301"
        Me.BTN_Logo.Location = New System.Drawing.Point(370, 63)
        Me.BTN_Logo.Name = "BTN_Logo"
        Me.BTN_Logo.Size = New System.Drawing.Size(30, 22)
        Me.BTN_Logo.TabIndex = 6
        Me.BTN_Logo.Text = "..."
        Me.LAB_Language.Location = New System.Drawing.Point(12, 93)
        Me.LAB_Language.Name = "LAB_Language"
        Me.LAB_Language.Size = New System.Drawing.Size(120, 16)
        Me.LAB_Language.Text = "Language"
        Me.CBX_Language.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Language.Location = New System.Drawing.Point(138, 90)
        Me.CBX_Language.Name = "CBX_Language"
        Me.CBX_Language.Size = New System.Drawing.Size(230, 21)
        Me.CBX_Language.TabIndex = 8
        Me.CHK_AutoSave.AutoSize = True
        Me.CHK_AutoSave.Location = New System.Drawing.Point(12, 122)
        Me.CHK_AutoSave.Name = "CHK_AutoSave"
        Me.CHK_AutoSave.Size = New System.Drawing.Size(120, 17)
        Me.CHK_AutoSave.TabIndex = 9
        Me.CHK_AutoSave.Text = "Autosave every"
        Me.NUM_AutoSaveTime.Location = New System.Drawing.Point(138, 120)
        Me.NUM_AutoSaveTime.Name = "NUM_AutoSaveTime"
        Me.NUM_AutoSaveTime.Size = New System.Drawing.Size(60, 20)
        Me.NUM_AutoSaveTime.TabIndex = 10
        Me.NUM_AutoSaveTime.Minimum = 1
        Me.NUM_AutoSaveTime.Maximum = 240
        Me.LAB_Minutes.Location = New System.Drawing.Point(204, 123)
        Me.LAB_Minutes.Name = "LAB_Minutes"
        Me.LAB_Minutes.Size = New System.Drawing.Size(80, 16)
        Me.LAB_Minutes.Text = "minutes"
        Me.CHK_ShowAxes.AutoSize = True
        Me.CHK_ShowAxes.Location = New System.Drawing.Point(12, 150)
        Me.CHK_ShowAxes.Name = "CHK_ShowAxes"
        Me.CHK_ShowAxes.Size = New System.Drawing.Size(200, 17)
        Me.CHK_ShowAxes.TabIndex = 12
        Me.CHK_ShowAxes.Text = "Show axes"
        Me.CHK_ShowBoringOnSide.AutoSize = True
        Me.CHK_ShowBoringOnSide.Location = New System.Drawing.Point(12, 174)
        Me.CHK_ShowBoringOnSide.Name = "CHK_ShowBoringOnSide"
        Me.CHK_ShowBoringOnSide.Size = New System.Drawing.Size(250, 17)
        Me.CHK_ShowBoringOnSide.TabIndex = 13
        Me.CHK_ShowBoringOnSide.Text = "Show boring on side of the model"
        Me.CHK_ResetDefault.AutoSize = True
        Me.CHK_ResetDefault.Location = New System.Drawing.Point(12, 198)
        Me.CHK_ResetDefault.Name = "CHK_ResetDefault"
        Me.CHK_ResetDefault.Size = New System.Drawing.Size(380, 17)
        Me.CHK_ResetDefault.TabIndex = 14
        Me.CHK_ResetDefault.Text = "Save the current project as the default for new projects"
        Me.BTN_OK.Id = "dcb3a486-bfd4-5c7d-82b4-0482701a9d79"
        Me.BTN_OK.Location = New System.Drawing.Point(228, 228)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 15
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "8f0b336d-1da4-5734-a9c4-920ef17b101e"
        Me.BTN_Cancel.Location = New System.Drawing.Point(320, 228)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 16
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_Settings
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(412, 266)
        Me.Controls.Add(Me.LAB_Company)
        Me.Controls.Add(Me.TXT_Company)
        Me.Controls.Add(Me.LAB_Engineer)
        Me.Controls.Add(Me.TXT_Engineer)
        Me.Controls.Add(Me.LAB_Logo)
        Me.Controls.Add(Me.TXT_Logo)
        Me.Controls.Add(Me.BTN_Logo)
        Me.Controls.Add(Me.LAB_Language)
        Me.Controls.Add(Me.CBX_Language)
        Me.Controls.Add(Me.CHK_AutoSave)
        Me.Controls.Add(Me.NUM_AutoSaveTime)
        Me.Controls.Add(Me.LAB_Minutes)
        Me.Controls.Add(Me.CHK_ShowAxes)
        Me.Controls.Add(Me.CHK_ShowBoringOnSide)
        Me.Controls.Add(Me.CHK_ResetDefault)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Settings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        CType(Me.NUM_AutoSaveTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Company As System.Windows.Forms.Label
    Friend WithEvents TXT_Company As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Engineer As System.Windows.Forms.Label
    Friend WithEvents TXT_Engineer As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Logo As System.Windows.Forms.Label
    Friend WithEvents TXT_Logo As System.Windows.Forms.TextBox
    Friend WithEvents BTN_Logo As Elegant.Ui.Button
    Friend WithEvents LAB_Language As System.Windows.Forms.Label
    Friend WithEvents CBX_Language As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_AutoSave As System.Windows.Forms.CheckBox
    Friend WithEvents NUM_AutoSaveTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents LAB_Minutes As System.Windows.Forms.Label
    Friend WithEvents CHK_ShowAxes As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ShowBoringOnSide As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ResetDefault As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
