<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_LicenseSelection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_LicenseSelection))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CkBx_DX_CLOUD = New System.Windows.Forms.CheckBox()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CkBx_DX_CLOUD2 = New System.Windows.Forms.CheckBox()
        Me.UsbOptionsPanel = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Chck_Usb_Network = New System.Windows.Forms.CheckBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Chk_Usb = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.UsbOptionsPanel.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(40, 423)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(100, 20, 100, 20)
        Me.Panel1.Size = New System.Drawing.Size(646, 74)
        Me.Panel1.TabIndex = 11
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(100, 20)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 32)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Save"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(469, 20)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 32)
        Me.Button2.TabIndex = 13
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(40, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(170, 0, 170, 0)
        Me.Panel2.Size = New System.Drawing.Size(646, 147)
        Me.Panel2.TabIndex = 14
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(170, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(306, 147)
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(40, 147)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(20, 20, 0, 20)
        Me.Panel3.Size = New System.Drawing.Size(646, 89)
        Me.Panel3.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.LightCoral
        Me.Label1.Location = New System.Drawing.Point(20, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(626, 49)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Select method for licensing software.  Contact us at sales@vendor.example for" & _
    " licensing options."
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Label2)
        Me.Panel7.Controls.Add(Me.CkBx_DX_CLOUD)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel7.Location = New System.Drawing.Point(40, 236)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Panel7.Size = New System.Drawing.Size(646, 57)
        Me.Panel7.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(29, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(625, 57)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Standard License from DeepEX Cloud (license is obtained from our server, requires" & _
    " an internet connection)"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CkBx_DX_CLOUD
        '
        Me.CkBx_DX_CLOUD.BackColor = System.Drawing.Color.Transparent
        Me.CkBx_DX_CLOUD.Checked = True
        Me.CkBx_DX_CLOUD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CkBx_DX_CLOUD.Dock = System.Windows.Forms.DockStyle.Left
        Me.CkBx_DX_CLOUD.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CkBx_DX_CLOUD.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CkBx_DX_CLOUD.ForeColor = System.Drawing.Color.White
        Me.CkBx_DX_CLOUD.Location = New System.Drawing.Point(10, 0)
        Me.CkBx_DX_CLOUD.Name = "CkBx_DX_CLOUD"
        Me.CkBx_DX_CLOUD.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.CkBx_DX_CLOUD.Size = New System.Drawing.Size(19, 57)
        Me.CkBx_DX_CLOUD.TabIndex = 1
        Me.CkBx_DX_CLOUD.UseVisualStyleBackColor = False
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Label3)
        Me.Panel8.Controls.Add(Me.CkBx_DX_CLOUD2)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel8.Location = New System.Drawing.Point(40, 293)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Padding = New System.Windows.Forms.Padding(50, 0, 0, 0)
        Me.Panel8.Size = New System.Drawing.Size(646, 48)
        Me.Panel8.TabIndex = 17
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(73, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(605, 48)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Select other licensing option"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CkBx_DX_CLOUD2
        '
        Me.CkBx_DX_CLOUD2.Dock = System.Windows.Forms.DockStyle.Left
        Me.CkBx_DX_CLOUD2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CkBx_DX_CLOUD2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CkBx_DX_CLOUD2.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.CkBx_DX_CLOUD2.Location = New System.Drawing.Point(50, 0)
        Me.CkBx_DX_CLOUD2.Name = "CkBx_DX_CLOUD2"
        Me.CkBx_DX_CLOUD2.Padding = New System.Windows.Forms.Padding(50, 0, 10, 0)
        Me.CkBx_DX_CLOUD2.Size = New System.Drawing.Size(23, 48)
        Me.CkBx_DX_CLOUD2.TabIndex = 4
        Me.CkBx_DX_CLOUD2.UseVisualStyleBackColor = True
        '
        'UsbOptionsPanel
        '
        Me.UsbOptionsPanel.Controls.Add(Me.Panel5)
        Me.UsbOptionsPanel.Controls.Add(Me.Panel4)
        Me.UsbOptionsPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.UsbOptionsPanel.Location = New System.Drawing.Point(40, 341)
        Me.UsbOptionsPanel.Name = "UsbOptionsPanel"
        Me.UsbOptionsPanel.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.UsbOptionsPanel.Size = New System.Drawing.Size(646, 103)
        Me.UsbOptionsPanel.TabIndex = 19
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label5)
        Me.Panel5.Controls.Add(Me.Chck_Usb_Network)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(10, 38)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(636, 48)
        Me.Panel5.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(19, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(723, 48)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Network USB key"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Chck_Usb_Network
        '
        Me.Chck_Usb_Network.Dock = System.Windows.Forms.DockStyle.Left
        Me.Chck_Usb_Network.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Chck_Usb_Network.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chck_Usb_Network.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Chck_Usb_Network.Location = New System.Drawing.Point(0, 0)
        Me.Chck_Usb_Network.Name = "Chck_Usb_Network"
        Me.Chck_Usb_Network.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.Chck_Usb_Network.Size = New System.Drawing.Size(19, 48)
        Me.Chck_Usb_Network.TabIndex = 6
        Me.Chck_Usb_Network.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Controls.Add(Me.Chk_Usb)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(10, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(636, 38)
        Me.Panel4.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(19, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(723, 38)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Standalone USB key"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Chk_Usb
        '
        Me.Chk_Usb.Dock = System.Windows.Forms.DockStyle.Left
        Me.Chk_Usb.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Chk_Usb.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk_Usb.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Chk_Usb.Location = New System.Drawing.Point(0, 0)
        Me.Chk_Usb.Name = "Chk_Usb"
        Me.Chk_Usb.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.Chk_Usb.Size = New System.Drawing.Size(19, 38)
        Me.Chk_Usb.TabIndex = 5
        Me.Chk_Usb.UseVisualStyleBackColor = True
        '
        'FRM_LicenseSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DimGray
        Me.ClientSize = New System.Drawing.Size(726, 497)
        Me.ControlBox = False
        Me.Controls.Add(Me.UsbOptionsPanel)
        Me.Controls.Add(Me.Panel8)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_LicenseSelection"
        Me.Padding = New System.Windows.Forms.Padding(40, 0, 40, 0)
        Me.ShowIcon = False
        Me.Text = "Advanced"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.UsbOptionsPanel.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents CkBx_DX_CLOUD As System.Windows.Forms.CheckBox
    Friend WithEvents CkBx_DX_CLOUD2 As System.Windows.Forms.CheckBox
    Friend WithEvents UsbOptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Chck_Usb_Network As System.Windows.Forms.CheckBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Chk_Usb As System.Windows.Forms.CheckBox
End Class
