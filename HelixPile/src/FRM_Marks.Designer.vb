<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Marks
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
        Me.BTN_Check_MainLicense = New System.Windows.Forms.Button()
        Me.BTN_CheckModule1 = New System.Windows.Forms.Button()
        Me.BTN_CheckModule2 = New System.Windows.Forms.Button()
        Me.BTN_CheckModule_3 = New System.Windows.Forms.Button()
        Me.BTN_CheckNetworkUSB = New System.Windows.Forms.Button()
        Me.TXT_Status = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BTN_CheckALL = New System.Windows.Forms.Button()
        Me.BTN_PCGUARD = New System.Windows.Forms.Button()
        Me.BTN_Check_License_Status = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'BTN_Check_MainLicense
        '
        Me.BTN_Check_MainLicense.Location = New System.Drawing.Point(10, 9)
        Me.BTN_Check_MainLicense.Name = "BTN_Check_MainLicense"
        Me.BTN_Check_MainLicense.Size = New System.Drawing.Size(228, 40)
        Me.BTN_Check_MainLicense.TabIndex = 0
        Me.BTN_Check_MainLicense.Text = "Check if USB is activated"
        Me.BTN_Check_MainLicense.UseVisualStyleBackColor = True
        '
        'BTN_CheckModule1
        '
        Me.BTN_CheckModule1.Location = New System.Drawing.Point(10, 54)
        Me.BTN_CheckModule1.Name = "BTN_CheckModule1"
        Me.BTN_CheckModule1.Size = New System.Drawing.Size(228, 40)
        Me.BTN_CheckModule1.TabIndex = 1
        Me.BTN_CheckModule1.Text = "Check iF helical piles are enabled"
        Me.BTN_CheckModule1.UseVisualStyleBackColor = True
        '
        'BTN_CheckModule2
        '
        Me.BTN_CheckModule2.Location = New System.Drawing.Point(10, 100)
        Me.BTN_CheckModule2.Name = "BTN_CheckModule2"
        Me.BTN_CheckModule2.Size = New System.Drawing.Size(228, 40)
        Me.BTN_CheckModule2.TabIndex = 2
        Me.BTN_CheckModule2.Text = "Check if regular piles are enabled"
        Me.BTN_CheckModule2.UseVisualStyleBackColor = True
        '
        'BTN_CheckModule_3
        '
        Me.BTN_CheckModule_3.Location = New System.Drawing.Point(10, 148)
        Me.BTN_CheckModule_3.Name = "BTN_CheckModule_3"
        Me.BTN_CheckModule_3.Size = New System.Drawing.Size(228, 40)
        Me.BTN_CheckModule_3.TabIndex = 3
        Me.BTN_CheckModule_3.Text = "Check if lateral analysis is enabled"
        Me.BTN_CheckModule_3.UseVisualStyleBackColor = True
        '
        'BTN_CheckNetworkUSB
        '
        Me.BTN_CheckNetworkUSB.Location = New System.Drawing.Point(10, 285)
        Me.BTN_CheckNetworkUSB.Name = "BTN_CheckNetworkUSB"
        Me.BTN_CheckNetworkUSB.Size = New System.Drawing.Size(228, 40)
        Me.BTN_CheckNetworkUSB.TabIndex = 5
        Me.BTN_CheckNetworkUSB.Text = "Check if USB is a network license"
        Me.BTN_CheckNetworkUSB.UseVisualStyleBackColor = True
        '
        'TXT_Status
        '
        Me.TXT_Status.Location = New System.Drawing.Point(277, 179)
        Me.TXT_Status.Multiline = True
        Me.TXT_Status.Name = "TXT_Status"
        Me.TXT_Status.Size = New System.Drawing.Size(287, 206)
        Me.TXT_Status.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(278, 155)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(286, 21)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "License status"
        '
        'BTN_CheckALL
        '
        Me.BTN_CheckALL.Location = New System.Drawing.Point(277, 9)
        Me.BTN_CheckALL.Name = "BTN_CheckALL"
        Me.BTN_CheckALL.Size = New System.Drawing.Size(287, 40)
        Me.BTN_CheckALL.TabIndex = 8
        Me.BTN_CheckALL.Text = "Check current USB status"
        Me.BTN_CheckALL.UseVisualStyleBackColor = True
        '
        'BTN_PCGUARD
        '
        Me.BTN_PCGUARD.Location = New System.Drawing.Point(10, 345)
        Me.BTN_PCGUARD.Name = "BTN_PCGUARD"
        Me.BTN_PCGUARD.Size = New System.Drawing.Size(228, 40)
        Me.BTN_PCGUARD.TabIndex = 9
        Me.BTN_PCGUARD.Text = "Launch software based activation"
        Me.BTN_PCGUARD.UseVisualStyleBackColor = True
        '
        'BTN_Check_License_Status
        '
        Me.BTN_Check_License_Status.Location = New System.Drawing.Point(277, 65)
        Me.BTN_Check_License_Status.Name = "BTN_Check_License_Status"
        Me.BTN_Check_License_Status.Size = New System.Drawing.Size(287, 40)
        Me.BTN_Check_License_Status.TabIndex = 10
        Me.BTN_Check_License_Status.Text = "Check current License Status"
        Me.BTN_Check_License_Status.UseVisualStyleBackColor = True
        '
        'FRM_Marks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(578, 398)
        Me.Controls.Add(Me.BTN_Check_License_Status)
        Me.Controls.Add(Me.BTN_PCGUARD)
        Me.Controls.Add(Me.BTN_CheckALL)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TXT_Status)
        Me.Controls.Add(Me.BTN_CheckNetworkUSB)
        Me.Controls.Add(Me.BTN_CheckModule_3)
        Me.Controls.Add(Me.BTN_CheckModule2)
        Me.Controls.Add(Me.BTN_CheckModule1)
        Me.Controls.Add(Me.BTN_Check_MainLicense)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Marks"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "License management"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BTN_Check_MainLicense As Button
    Friend WithEvents BTN_CheckModule1 As Button
    Friend WithEvents BTN_CheckModule2 As Button
    Friend WithEvents BTN_CheckModule_3 As Button
    Friend WithEvents BTN_CheckNetworkUSB As Button
    Friend WithEvents TXT_Status As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents BTN_CheckALL As Button
    Friend WithEvents BTN_PCGUARD As Button
    Friend WithEvents BTN_Check_License_Status As Button
End Class
