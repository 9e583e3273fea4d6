<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_StartPileType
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
        Me.Label27 = New System.Windows.Forms.Label()
        Me.HsectionType = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PAN_PileTypeMethod = New System.Windows.Forms.Panel()
        Me.PAN_DrivenTypes = New System.Windows.Forms.Panel()
        Me.CHK_TipIsPlugged = New System.Windows.Forms.CheckBox()
        Me.CBX_DrivenConcType = New System.Windows.Forms.ComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.CBX_PileTypeMethod = New System.Windows.Forms.ComboBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.BTN_Continue = New Elegant.Ui.Button()
        Me.PAN_PileTypeMethod.SuspendLayout()
        Me.PAN_DrivenTypes.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(54, 111)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(109, 19)
        Me.Label27.TabIndex = 17
        Me.Label27.Text = "General pile type"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'HsectionType
        '
        Me.HsectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HsectionType.Items.AddRange(New Object() {"Helical Pile", "Non Helical Pile"})
        Me.HsectionType.Location = New System.Drawing.Point(169, 111)
        Me.HsectionType.Name = "HsectionType"
        Me.HsectionType.Size = New System.Drawing.Size(204, 21)
        Me.HsectionType.TabIndex = 16
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(67, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(304, 93)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Welcome to DaldaDex!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Let's get started. What pile type would yo" &
    "u like the program to start with?"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PAN_PileTypeMethod
        '
        Me.PAN_PileTypeMethod.Controls.Add(Me.PAN_DrivenTypes)
        Me.PAN_PileTypeMethod.Controls.Add(Me.CBX_PileTypeMethod)
        Me.PAN_PileTypeMethod.Controls.Add(Me.Label34)
        Me.PAN_PileTypeMethod.Location = New System.Drawing.Point(1, 149)
        Me.PAN_PileTypeMethod.Name = "PAN_PileTypeMethod"
        Me.PAN_PileTypeMethod.Size = New System.Drawing.Size(421, 67)
        Me.PAN_PileTypeMethod.TabIndex = 19
        Me.PAN_PileTypeMethod.Visible = False
        '
        'PAN_DrivenTypes
        '
        Me.PAN_DrivenTypes.Controls.Add(Me.CHK_TipIsPlugged)
        Me.PAN_DrivenTypes.Controls.Add(Me.CBX_DrivenConcType)
        Me.PAN_DrivenTypes.Controls.Add(Me.Label36)
        Me.PAN_DrivenTypes.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_DrivenTypes.Location = New System.Drawing.Point(0, 32)
        Me.PAN_DrivenTypes.Name = "PAN_DrivenTypes"
        Me.PAN_DrivenTypes.Size = New System.Drawing.Size(421, 35)
        Me.PAN_DrivenTypes.TabIndex = 20
        Me.PAN_DrivenTypes.Visible = False
        '
        'CHK_TipIsPlugged
        '
        Me.CHK_TipIsPlugged.AutoSize = True
        Me.CHK_TipIsPlugged.Location = New System.Drawing.Point(197, 9)
        Me.CHK_TipIsPlugged.Name = "CHK_TipIsPlugged"
        Me.CHK_TipIsPlugged.Size = New System.Drawing.Size(223, 17)
        Me.CHK_TipIsPlugged.TabIndex = 20
        Me.CHK_TipIsPlugged.Text = "Pile tip is plugged (for open steel sections)"
        Me.CHK_TipIsPlugged.UseVisualStyleBackColor = True
        '
        'CBX_DrivenConcType
        '
        Me.CBX_DrivenConcType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_DrivenConcType.Items.AddRange(New Object() {"Precast concrete", "Prestressed concrete"})
        Me.CBX_DrivenConcType.Location = New System.Drawing.Point(83, 7)
        Me.CBX_DrivenConcType.Name = "CBX_DrivenConcType"
        Me.CBX_DrivenConcType.Size = New System.Drawing.Size(106, 21)
        Me.CBX_DrivenConcType.TabIndex = 19
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(3, 7)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(75, 19)
        Me.Label36.TabIndex = 18
        Me.Label36.Text = "Concrete type"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_PileTypeMethod
        '
        Me.CBX_PileTypeMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PileTypeMethod.Items.AddRange(New Object() {"DRILLED", "DRIVEN", "CAISSON", "MICROPILE", "CFA: Cont. Flight Auger", "Drilled-In-Displacement"})
        Me.CBX_PileTypeMethod.Location = New System.Drawing.Point(168, 5)
        Me.CBX_PileTypeMethod.Name = "CBX_PileTypeMethod"
        Me.CBX_PileTypeMethod.Size = New System.Drawing.Size(247, 21)
        Me.CBX_PileTypeMethod.TabIndex = 17
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(53, 7)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(109, 19)
        Me.Label34.TabIndex = 16
        Me.Label34.Text = "Installation method"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_Continue
        '
        Me.BTN_Continue.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Continue.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CType(Me.BTN_Continue, Elegant.Ui.Control).Id = "7fcddab9-7de8-4e75-9366-8e6be0f5ece1"
        Me.BTN_Continue.Location = New System.Drawing.Point(0, 253)
        Me.BTN_Continue.Name = "BTN_Continue"
        Me.BTN_Continue.Size = New System.Drawing.Size(446, 37)
        Me.BTN_Continue.TabIndex = 20
        Me.BTN_Continue.Text = "Continue to program"
        '
        'FRM_StartPileType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(446, 290)
        Me.Controls.Add(Me.BTN_Continue)
        Me.Controls.Add(Me.PAN_PileTypeMethod)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me.HsectionType)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_StartPileType"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Welcome!"
        Me.PAN_PileTypeMethod.ResumeLayout(False)
        Me.PAN_DrivenTypes.ResumeLayout(False)
        Me.PAN_DrivenTypes.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents HsectionType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PAN_PileTypeMethod As System.Windows.Forms.Panel
    Friend WithEvents PAN_DrivenTypes As System.Windows.Forms.Panel
    Friend WithEvents CHK_TipIsPlugged As System.Windows.Forms.CheckBox
    Friend WithEvents CBX_DrivenConcType As System.Windows.Forms.ComboBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents CBX_PileTypeMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents BTN_Continue As Elegant.Ui.Button
End Class
