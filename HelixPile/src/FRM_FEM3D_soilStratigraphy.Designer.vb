<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_FEM3D_soilStratigraphy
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
        Me.TAB_stratTypes = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_singleBoring = New System.Windows.Forms.ComboBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBX_restructInt = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CBX_extrap = New System.Windows.Forms.ComboBox()
        Me.CBX_soilStratType = New System.Windows.Forms.ComboBox()
        Me.GRPB_generalProperties = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BTN_cancel = New System.Windows.Forms.Button()
        Me.BTN_ok = New System.Windows.Forms.Button()
        Me.TAB_stratTypes.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GRPB_generalProperties.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TAB_stratTypes
        '
        Me.TAB_stratTypes.Controls.Add(Me.TabPage1)
        Me.TAB_stratTypes.Controls.Add(Me.TabPage3)
        Me.TAB_stratTypes.Controls.Add(Me.TabPage2)
        Me.TAB_stratTypes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TAB_stratTypes.Location = New System.Drawing.Point(3, 16)
        Me.TAB_stratTypes.Name = "TAB_stratTypes"
        Me.TAB_stratTypes.SelectedIndex = 0
        Me.TAB_stratTypes.Size = New System.Drawing.Size(356, 208)
        Me.TAB_stratTypes.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.CBX_singleBoring)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(348, 182)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Single Boring"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Button1.Location = New System.Drawing.Point(92, 66)
        Me.Button1.Margin = New System.Windows.Forms.Padding(2)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(134, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Edit Borings"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 31)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(129, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "3D FEM single soil boring:"
        '
        'CBX_singleBoring
        '
        Me.CBX_singleBoring.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_singleBoring.FormattingEnabled = True
        Me.CBX_singleBoring.Location = New System.Drawing.Point(145, 28)
        Me.CBX_singleBoring.Name = "CBX_singleBoring"
        Me.CBX_singleBoring.Size = New System.Drawing.Size(175, 21)
        Me.CBX_singleBoring.TabIndex = 3
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(348, 182)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Volume layers"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.CBX_restructInt)
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.CBX_extrap)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(348, 182)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Multiple Borings"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 48)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(123, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Restructure Interpolation"
        '
        'CBX_restructInt
        '
        Me.CBX_restructInt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_restructInt.FormattingEnabled = True
        Me.CBX_restructInt.Items.AddRange(New Object() {"Linear", "Bicubic"})
        Me.CBX_restructInt.Location = New System.Drawing.Point(133, 45)
        Me.CBX_restructInt.Name = "CBX_restructInt"
        Me.CBX_restructInt.Size = New System.Drawing.Size(144, 21)
        Me.CBX_restructInt.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 14)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(116, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Extrapolation approach"
        '
        'CBX_extrap
        '
        Me.CBX_extrap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_extrap.FormattingEnabled = True
        Me.CBX_extrap.Items.AddRange(New Object() {"Nearest Neighbours", "Linear"})
        Me.CBX_extrap.Location = New System.Drawing.Point(133, 11)
        Me.CBX_extrap.Name = "CBX_extrap"
        Me.CBX_extrap.Size = New System.Drawing.Size(144, 21)
        Me.CBX_extrap.TabIndex = 3
        '
        'CBX_soilStratType
        '
        Me.CBX_soilStratType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_soilStratType.FormattingEnabled = True
        Me.CBX_soilStratType.Items.AddRange(New Object() {"Single Boring - Horizontal Layers", "Multiple Borings"})
        Me.CBX_soilStratType.Location = New System.Drawing.Point(140, 19)
        Me.CBX_soilStratType.Name = "CBX_soilStratType"
        Me.CBX_soilStratType.Size = New System.Drawing.Size(212, 21)
        Me.CBX_soilStratType.TabIndex = 1
        '
        'GRPB_generalProperties
        '
        Me.GRPB_generalProperties.Controls.Add(Me.Label1)
        Me.GRPB_generalProperties.Controls.Add(Me.CBX_soilStratType)
        Me.GRPB_generalProperties.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRPB_generalProperties.Location = New System.Drawing.Point(0, 0)
        Me.GRPB_generalProperties.Name = "GRPB_generalProperties"
        Me.GRPB_generalProperties.Size = New System.Drawing.Size(362, 66)
        Me.GRPB_generalProperties.TabIndex = 0
        Me.GRPB_generalProperties.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 21)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(113, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Soil Stratigraphy Type:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TAB_stratTypes)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 66)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(362, 227)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BTN_cancel)
        Me.GroupBox2.Controls.Add(Me.BTN_ok)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox2.Location = New System.Drawing.Point(0, 247)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(362, 46)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        '
        'BTN_cancel
        '
        Me.BTN_cancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_cancel.Location = New System.Drawing.Point(204, 14)
        Me.BTN_cancel.Margin = New System.Windows.Forms.Padding(2)
        Me.BTN_cancel.Name = "BTN_cancel"
        Me.BTN_cancel.Size = New System.Drawing.Size(71, 23)
        Me.BTN_cancel.TabIndex = 2
        Me.BTN_cancel.Text = "Cancel"
        Me.BTN_cancel.UseVisualStyleBackColor = False
        '
        'BTN_ok
        '
        Me.BTN_ok.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_ok.Location = New System.Drawing.Point(280, 15)
        Me.BTN_ok.Margin = New System.Windows.Forms.Padding(2)
        Me.BTN_ok.Name = "BTN_ok"
        Me.BTN_ok.Size = New System.Drawing.Size(71, 23)
        Me.BTN_ok.TabIndex = 1
        Me.BTN_ok.Text = "OK"
        Me.BTN_ok.UseVisualStyleBackColor = False
        '
        'FRM_FEM3D_soilStratigraphy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(362, 293)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GRPB_generalProperties)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_FEM3D_soilStratigraphy"
        Me.ShowIcon = False
        Me.Text = "Soil Stratigraphy FEM 3D"
        Me.TAB_stratTypes.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GRPB_generalProperties.ResumeLayout(False)
        Me.GRPB_generalProperties.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TAB_stratTypes As TabControl
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents CBX_soilStratType As ComboBox
    Friend WithEvents GRPB_generalProperties As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents BTN_cancel As Button
    Friend WithEvents BTN_ok As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents CBX_singleBoring As ComboBox
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents Label4 As Label
    Friend WithEvents CBX_restructInt As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CBX_extrap As ComboBox
End Class
