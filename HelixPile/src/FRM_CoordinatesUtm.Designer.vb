<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_CoordinatesUtm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_CoordinatesUtm))
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXTBOX_CADTEXT = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TXTBOX_Northing = New System.Windows.Forms.TextBox()
        Me.TXTBOX_EASTING = New System.Windows.Forms.TextBox()
        Me.TXTBOX_UTMZONE = New System.Windows.Forms.TextBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.BTN_LaunchCadmapper = New Elegant.Ui.Button()
        Me.Button3 = New Elegant.Ui.Button()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Button4 = New Elegant.Ui.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_RefElev = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.Panel5.Controls.Add(Me.Label7)
        Me.Panel5.Controls.Add(Me.TXTBOX_CADTEXT)
        Me.Panel5.Location = New System.Drawing.Point(0, 9)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(446, 55)
        Me.Panel5.TabIndex = 98
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(144, 41)
        Me.Label7.TabIndex = 89
        Me.Label7.Text = "Copy and paste text from CAD-MAPPER website here:"
        '
        'TXTBOX_CADTEXT
        '
        Me.TXTBOX_CADTEXT.AcceptsTab = True
        Me.TXTBOX_CADTEXT.AllowDrop = True
        Me.TXTBOX_CADTEXT.Location = New System.Drawing.Point(144, 3)
        Me.TXTBOX_CADTEXT.Multiline = True
        Me.TXTBOX_CADTEXT.Name = "TXTBOX_CADTEXT"
        Me.TXTBOX_CADTEXT.Size = New System.Drawing.Size(289, 20)
        Me.TXTBOX_CADTEXT.TabIndex = 88
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(68, 202)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(70, 13)
        Me.Label8.TabIndex = 106
        Me.Label8.Text = "Northing"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(65, 157)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(73, 13)
        Me.Label9.TabIndex = 105
        Me.Label9.Text = "Easting"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(62, 112)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(76, 13)
        Me.Label10.TabIndex = 104
        Me.Label10.Text = "Utm Zone"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXTBOX_Northing
        '
        Me.TXTBOX_Northing.Location = New System.Drawing.Point(144, 199)
        Me.TXTBOX_Northing.Name = "TXTBOX_Northing"
        Me.TXTBOX_Northing.Size = New System.Drawing.Size(289, 20)
        Me.TXTBOX_Northing.TabIndex = 102
        '
        'TXTBOX_EASTING
        '
        Me.TXTBOX_EASTING.Location = New System.Drawing.Point(144, 154)
        Me.TXTBOX_EASTING.Name = "TXTBOX_EASTING"
        Me.TXTBOX_EASTING.Size = New System.Drawing.Size(289, 20)
        Me.TXTBOX_EASTING.TabIndex = 101
        '
        'TXTBOX_UTMZONE
        '
        Me.TXTBOX_UTMZONE.Location = New System.Drawing.Point(144, 109)
        Me.TXTBOX_UTMZONE.Name = "TXTBOX_UTMZONE"
        Me.TXTBOX_UTMZONE.Size = New System.Drawing.Size(289, 20)
        Me.TXTBOX_UTMZONE.TabIndex = 100
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.BTN_LaunchCadmapper)
        Me.Panel4.Controls.Add(Me.Button3)
        Me.Panel4.Controls.Add(Me.Panel6)
        Me.Panel4.Controls.Add(Me.Button4)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(0, 429)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(1132, 34)
        Me.Panel4.TabIndex = 108
        '
        'BTN_LaunchCadmapper
        '
        Me.BTN_LaunchCadmapper.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_LaunchCadmapper.Id = "30300263-210d-4fba-a6a4-1130d217c505"
        Me.BTN_LaunchCadmapper.Location = New System.Drawing.Point(0, 0)
        Me.BTN_LaunchCadmapper.Name = "BTN_LaunchCadmapper"
        Me.BTN_LaunchCadmapper.Size = New System.Drawing.Size(449, 34)
        Me.BTN_LaunchCadmapper.TabIndex = 72
        Me.BTN_LaunchCadmapper.Text = "Launch Cadmapper.com"
        '
        'Button3
        '
        Me.Button3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button3.Id = "7a6006cc-e186-4abd-bf53-be3d80fe2226"
        Me.Button3.Location = New System.Drawing.Point(963, 0)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 34)
        Me.Button3.TabIndex = 68
        Me.Button3.Text = "OK"
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(1038, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(19, 34)
        Me.Panel6.TabIndex = 71
        '
        'Button4
        '
        Me.Button4.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button4.Id = "4352c2e6-de85-4792-8f4e-06ec6be38d8d"
        Me.Button4.Location = New System.Drawing.Point(1057, 0)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 34)
        Me.Button4.TabIndex = 69
        Me.Button4.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(153, 13)
        Me.Label1.TabIndex = 90
        Me.Label1.Text = "Or fill each Value from dxf map:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(31, 239)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 13)
        Me.Label2.TabIndex = 110
        Me.Label2.Text = "Reference Elev."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_RefElev
        '
        Me.TXT_RefElev.Location = New System.Drawing.Point(144, 236)
        Me.TXT_RefElev.Name = "TXT_RefElev"
        Me.TXT_RefElev.Size = New System.Drawing.Size(289, 20)
        Me.TXT_RefElev.TabIndex = 109
        Me.TXT_RefElev.Text = "0"
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(452, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(680, 429)
        Me.Panel1.TabIndex = 111
        '
        'FRM_CoordinatesUtm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1132, 463)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TXT_RefElev)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TXTBOX_Northing)
        Me.Controls.Add(Me.TXTBOX_EASTING)
        Me.Controls.Add(Me.TXTBOX_UTMZONE)
        Me.Controls.Add(Me.Panel5)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_CoordinatesUtm"
        Me.ShowIcon = False
        Me.Text = "Select coordinates UTM"
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Panel5 As Panel
    Friend WithEvents Label7 As Label
    Friend WithEvents TXTBOX_CADTEXT As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents TXTBOX_Northing As TextBox
    Friend WithEvents TXTBOX_EASTING As TextBox
    Friend WithEvents TXTBOX_UTMZONE As TextBox
    Friend WithEvents Panel4 As Panel
    Private WithEvents Button3 As Elegant.Ui.Button
    Friend WithEvents Panel6 As Panel
    Private WithEvents Button4 As Elegant.Ui.Button
    Friend WithEvents Label1 As Label
    Private WithEvents BTN_LaunchCadmapper As Elegant.Ui.Button
    Friend WithEvents Label2 As Label
    Friend WithEvents TXT_RefElev As TextBox
    Friend WithEvents Panel1 As Panel
End Class
