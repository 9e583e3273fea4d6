<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_PositionedSteelBeam
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LAB_DX1 = New System.Windows.Forms.Label()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LAB_DX2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TXT_Rotation = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_HYDinn = New System.Windows.Forms.TextBox()
        Me.BTN_HYDinner = New Elegant.Ui.Button()
        Me.CHK_IsInternal = New System.Windows.Forms.CheckBox()
        Me.BTN_Import = New Elegant.Ui.Button()
        Me.BTN_IMPORT_DIP = New Elegant.Ui.Button()
        Me.GroupBox1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TXT_X
        '
        Me.TXT_X.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_X.Location = New System.Drawing.Point(51, 20)
        Me.TXT_X.Name = "TXT_X"
        Me.TXT_X.Size = New System.Drawing.Size(48, 20)
        Me.TXT_X.TabIndex = 102
        Me.TXT_X.Text = "0"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(26, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 16)
        Me.Label4.TabIndex = 101
        Me.Label4.Text = "X"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX1
        '
        Me.LAB_DX1.Location = New System.Drawing.Point(99, 22)
        Me.LAB_DX1.Name = "LAB_DX1"
        Me.LAB_DX1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX1.TabIndex = 103
        Me.LAB_DX1.Text = "in"
        '
        'TXT_Y
        '
        Me.TXT_Y.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Y.Location = New System.Drawing.Point(156, 19)
        Me.TXT_Y.Name = "TXT_Y"
        Me.TXT_Y.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Y.TabIndex = 105
        Me.TXT_Y.Text = "0"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(131, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 16)
        Me.Label1.TabIndex = 104
        Me.Label1.Text = "Y"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_DX2
        '
        Me.LAB_DX2.Location = New System.Drawing.Point(204, 21)
        Me.LAB_DX2.Name = "LAB_DX2"
        Me.LAB_DX2.Size = New System.Drawing.Size(24, 16)
        Me.LAB_DX2.TabIndex = 106
        Me.LAB_DX2.Text = "in"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TXT_Rotation)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.TXT_Y)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.LAB_DX2)
        Me.GroupBox1.Controls.Add(Me.TXT_X)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.LAB_DX1)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(315, 76)
        Me.GroupBox1.TabIndex = 107
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Steel section position and rotation"
        '
        'TXT_Rotation
        '
        Me.TXT_Rotation.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Rotation.Location = New System.Drawing.Point(156, 45)
        Me.TXT_Rotation.Name = "TXT_Rotation"
        Me.TXT_Rotation.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Rotation.TabIndex = 108
        Me.TXT_Rotation.Text = "0"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(72, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 19)
        Me.Label2.TabIndex = 107
        Me.Label2.Text = "Rotation"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(204, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 18)
        Me.Label3.TabIndex = 109
        Me.Label3.Text = "deg"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTNOk)
        Me.Panel3.Controls.Add(Me.Panel8)
        Me.Panel3.Controls.Add(Me.BTNCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 190)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(303, 34)
        Me.Panel3.TabIndex = 108
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "65008c9f-0061-428f-a929-986f0b9d8f6d"
        Me.BTNOk.Location = New System.Drawing.Point(134, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 34)
        Me.BTNOk.TabIndex = 68
        Me.BTNOk.Text = "OK"
        '
        'Panel8
        '
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel8.Location = New System.Drawing.Point(209, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(19, 34)
        Me.Panel8.TabIndex = 71
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "6e0ea8a8-8bd7-4a42-99e8-80afb28747b0"
        Me.BTNCancel.Location = New System.Drawing.Point(228, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 34)
        Me.BTNCancel.TabIndex = 69
        Me.BTNCancel.Text = "Cancel"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(13, 83)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 18)
        Me.Label5.TabIndex = 111
        Me.Label5.Text = "Section"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_HYDinn
        '
        Me.TXT_HYDinn.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.TXT_HYDinn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_HYDinn.Enabled = False
        Me.TXT_HYDinn.Location = New System.Drawing.Point(78, 82)
        Me.TXT_HYDinn.Name = "TXT_HYDinn"
        Me.TXT_HYDinn.Size = New System.Drawing.Size(151, 20)
        Me.TXT_HYDinn.TabIndex = 110
        '
        'BTN_HYDinner
        '
        Me.BTN_HYDinner.Id = "a73d1bed-1f92-49a4-865b-a45fb421ef95"
        Me.BTN_HYDinner.Location = New System.Drawing.Point(231, 83)
        Me.BTN_HYDinner.Name = "BTN_HYDinner"
        Me.BTN_HYDinner.Size = New System.Drawing.Size(63, 20)
        Me.BTN_HYDinner.TabIndex = 109
        Me.BTN_HYDinner.Text = "Edit"
        '
        'CHK_IsInternal
        '
        Me.CHK_IsInternal.AutoSize = True
        Me.CHK_IsInternal.Location = New System.Drawing.Point(4, 165)
        Me.CHK_IsInternal.Name = "CHK_IsInternal"
        Me.CHK_IsInternal.Size = New System.Drawing.Size(109, 17)
        Me.CHK_IsInternal.TabIndex = 112
        Me.CHK_IsInternal.Text = "Section is internal"
        Me.CHK_IsInternal.UseVisualStyleBackColor = True
        '
        'BTN_Import
        '
        Me.BTN_Import.Id = "6dd0e8c2-7312-4b1d-81bf-0c3985b9855e"
        Me.BTN_Import.Location = New System.Drawing.Point(78, 108)
        Me.BTN_Import.Name = "BTN_Import"
        Me.BTN_Import.Size = New System.Drawing.Size(215, 27)
        Me.BTN_Import.TabIndex = 113
        Me.BTN_Import.Text = "Import hollow bar"
        '
        'BTN_IMPORT_DIP
        '
        Me.BTN_IMPORT_DIP.Id = "806dda35-f7c9-45e5-a19e-cd7a914c5d97"
        Me.BTN_IMPORT_DIP.Location = New System.Drawing.Point(78, 135)
        Me.BTN_IMPORT_DIP.Name = "BTN_IMPORT_DIP"
        Me.BTN_IMPORT_DIP.Size = New System.Drawing.Size(215, 27)
        Me.BTN_IMPORT_DIP.TabIndex = 114
        Me.BTN_IMPORT_DIP.Text = "Import Ductile Iron Pile (TRM, etc.)"
        '
        'FRM_PositionedSteelBeam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(303, 224)
        Me.Controls.Add(Me.BTN_IMPORT_DIP)
        Me.Controls.Add(Me.BTN_Import)
        Me.Controls.Add(Me.CHK_IsInternal)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TXT_HYDinn)
        Me.Controls.Add(Me.BTN_HYDinner)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_PositionedSteelBeam"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Steel beam section"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TXT_X As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX1 As System.Windows.Forms.Label
    Friend WithEvents TXT_Y As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LAB_DX2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Rotation As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_HYDinn As System.Windows.Forms.TextBox
    Friend WithEvents BTN_HYDinner As Elegant.Ui.Button
    Friend WithEvents CHK_IsInternal As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_Import As Elegant.Ui.Button
    Friend WithEvents BTN_IMPORT_DIP As Elegant.Ui.Button
End Class
