<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_PileFins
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
        Me.components = New System.ComponentModel.Container
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.BTNOk = New System.Windows.Forms.Button
        Me.Panel6 = New Elegant.Ui.Panel
        Me.BTNCancel = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.RBTN_New1 = New Elegant.Ui.Button
        Me.Button1 = New Elegant.Ui.Button
        Me.RBTN_Delete1 = New Elegant.Ui.Button
        Me.LST = New System.Windows.Forms.ListBox
        Me.GRB = New System.Windows.Forms.GroupBox
        Me.GRB_USER = New System.Windows.Forms.GroupBox
        Me.DGV = New System.Windows.Forms.DataGridView
        Me.COL_X = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.COL_Z = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.GRB_RECT = New System.Windows.Forms.GroupBox
        Me.TXT_L = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.LAB_D3 = New System.Windows.Forms.Label
        Me.TXT_Dp = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.LAB_D1 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.PAN_FLANGE = New System.Windows.Forms.Panel
        Me.TXT_Bf = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.LAB_D4 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.CBX_SHAPE = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.CBX_TYPE = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.CBX_PLATES = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TXT_Name = New System.Windows.Forms.TextBox
        Me.TXT_Tp = New System.Windows.Forms.TextBox
        Me.LAB_D2 = New System.Windows.Forms.Label
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GRB.SuspendLayout()
        Me.GRB_USER.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_RECT.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PAN_FLANGE.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 418)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(701, 32)
        Me.Panel1.TabIndex = 2
        '
        'BTNOk
        '
        Me.BTNOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Location = New System.Drawing.Point(532, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 32)
        Me.BTNOk.TabIndex = 45
        Me.BTNOk.Text = "OK"
        Me.BTNOk.UseVisualStyleBackColor = False
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(607, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(19, 32)
        Me.Panel6.TabIndex = 44
        Me.Panel6.Text = "Panel6"
        '
        'BTNCancel
        '
        Me.BTNCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Location = New System.Drawing.Point(626, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 32)
        Me.BTNCancel.TabIndex = 46
        Me.BTNCancel.Text = "Cancel"
        Me.BTNCancel.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(187, 418)
        Me.GroupBox1.TabIndex = 44
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Configurations"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.RBTN_New1)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.RBTN_Delete1)
        Me.Panel2.Controls.Add(Me.LST)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 16)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(181, 399)
        Me.Panel2.TabIndex = 21
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "e7f80719-4506-48c8-93ca-2959b4cc6ca5"
        Me.RBTN_New1.Location = New System.Drawing.Point(0, 296)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(181, 30)
        Me.RBTN_New1.TabIndex = 19
        Me.RBTN_New1.Text = "Add new configuration"
        Me.RBTN_New1.WordWrap = True
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button1.Id = "b20ddb04-9ab2-46f1-bf9d-0cdd084309cf"
        Me.Button1.Location = New System.Drawing.Point(0, 326)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(181, 30)
        Me.Button1.TabIndex = 25
        Me.Button1.Text = "Delete all"
        Me.Button1.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "ad030e76-9ee4-4420-9115-90b4918dfe48"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(0, 356)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(181, 43)
        Me.RBTN_Delete1.TabIndex = 20
        Me.RBTN_Delete1.Text = "Delete selected configuration"
        Me.RBTN_Delete1.WordWrap = True
        '
        'LST
        '
        Me.LST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST.FormattingEnabled = True
        Me.LST.Location = New System.Drawing.Point(0, 0)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(181, 399)
        Me.LST.TabIndex = 17
        '
        'GRB
        '
        Me.GRB.Controls.Add(Me.GRB_USER)
        Me.GRB.Controls.Add(Me.GRB_RECT)
        Me.GRB.Controls.Add(Me.Panel3)
        Me.GRB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB.Enabled = False
        Me.GRB.Location = New System.Drawing.Point(187, 0)
        Me.GRB.Name = "GRB"
        Me.GRB.Size = New System.Drawing.Size(514, 418)
        Me.GRB.TabIndex = 45
        Me.GRB.TabStop = False
        Me.GRB.Text = "Fin Configuration Data"
        '
        'GRB_USER
        '
        Me.GRB_USER.Controls.Add(Me.DGV)
        Me.GRB_USER.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_USER.Location = New System.Drawing.Point(3, 243)
        Me.GRB_USER.Name = "GRB_USER"
        Me.GRB_USER.Size = New System.Drawing.Size(508, 172)
        Me.GRB_USER.TabIndex = 67
        Me.GRB_USER.TabStop = False
        Me.GRB_USER.Text = "User defined"
        Me.GRB_USER.Visible = False
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_X, Me.COL_Z})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Left
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(316, 153)
        Me.DGV.TabIndex = 0
        '
        'COL_X
        '
        Me.COL_X.HeaderText = "Distance along pile"
        Me.COL_X.Name = "COL_X"
        Me.COL_X.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_Z
        '
        Me.COL_Z.HeaderText = "Fin depth"
        Me.COL_Z.Name = "COL_Z"
        Me.COL_Z.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GRB_RECT
        '
        Me.GRB_RECT.Controls.Add(Me.TXT_L)
        Me.GRB_RECT.Controls.Add(Me.Label4)
        Me.GRB_RECT.Controls.Add(Me.LAB_D3)
        Me.GRB_RECT.Controls.Add(Me.TXT_Dp)
        Me.GRB_RECT.Controls.Add(Me.Label17)
        Me.GRB_RECT.Controls.Add(Me.LAB_D1)
        Me.GRB_RECT.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_RECT.Location = New System.Drawing.Point(3, 168)
        Me.GRB_RECT.Name = "GRB_RECT"
        Me.GRB_RECT.Size = New System.Drawing.Size(508, 75)
        Me.GRB_RECT.TabIndex = 65
        Me.GRB_RECT.TabStop = False
        Me.GRB_RECT.Text = "Rectangular Fin Dimensions"
        '
        'TXT_L
        '
        Me.TXT_L.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_L.Location = New System.Drawing.Point(87, 46)
        Me.TXT_L.Name = "TXT_L"
        Me.TXT_L.Size = New System.Drawing.Size(55, 20)
        Me.TXT_L.TabIndex = 61
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(9, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.TabIndex = 60
        Me.Label4.Text = "Fin Length"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_D3
        '
        Me.LAB_D3.Location = New System.Drawing.Point(146, 49)
        Me.LAB_D3.Name = "LAB_D3"
        Me.LAB_D3.Size = New System.Drawing.Size(32, 14)
        Me.LAB_D3.TabIndex = 59
        Me.LAB_D3.Text = "in"
        '
        'TXT_Dp
        '
        Me.TXT_Dp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Dp.Location = New System.Drawing.Point(87, 20)
        Me.TXT_Dp.Name = "TXT_Dp"
        Me.TXT_Dp.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Dp.TabIndex = 58
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(9, 21)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(72, 16)
        Me.Label17.TabIndex = 57
        Me.Label17.Text = "Fin depth"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_D1
        '
        Me.LAB_D1.Location = New System.Drawing.Point(146, 23)
        Me.LAB_D1.Name = "LAB_D1"
        Me.LAB_D1.Size = New System.Drawing.Size(32, 14)
        Me.LAB_D1.TabIndex = 56
        Me.LAB_D1.Text = "in"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.PAN_FLANGE)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.CBX_SHAPE)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Controls.Add(Me.CBX_TYPE)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.CBX_PLATES)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.TXT_Name)
        Me.Panel3.Controls.Add(Me.TXT_Tp)
        Me.Panel3.Controls.Add(Me.LAB_D2)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(3, 16)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(508, 152)
        Me.Panel3.TabIndex = 66
        '
        'PAN_FLANGE
        '
        Me.PAN_FLANGE.Controls.Add(Me.TXT_Bf)
        Me.PAN_FLANGE.Controls.Add(Me.Label7)
        Me.PAN_FLANGE.Controls.Add(Me.LAB_D4)
        Me.PAN_FLANGE.Location = New System.Drawing.Point(23, 117)
        Me.PAN_FLANGE.Name = "PAN_FLANGE"
        Me.PAN_FLANGE.Size = New System.Drawing.Size(295, 32)
        Me.PAN_FLANGE.TabIndex = 72
        Me.PAN_FLANGE.Visible = False
        '
        'TXT_Bf
        '
        Me.TXT_Bf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Bf.Location = New System.Drawing.Point(75, 2)
        Me.TXT_Bf.Name = "TXT_Bf"
        Me.TXT_Bf.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Bf.TabIndex = 71
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(0, 5)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(69, 16)
        Me.Label7.TabIndex = 70
        Me.Label7.Text = "Flange bf"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_D4
        '
        Me.LAB_D4.Location = New System.Drawing.Point(134, 5)
        Me.LAB_D4.Name = "LAB_D4"
        Me.LAB_D4.Size = New System.Drawing.Size(32, 14)
        Me.LAB_D4.TabIndex = 69
        Me.LAB_D4.Text = "in"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(89, 16)
        Me.Label6.TabIndex = 68
        Me.Label6.Text = "Shape"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_SHAPE
        '
        Me.CBX_SHAPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SHAPE.FormattingEnabled = True
        Me.CBX_SHAPE.Items.AddRange(New Object() {"Plate", "T-Section"})
        Me.CBX_SHAPE.Location = New System.Drawing.Point(98, 91)
        Me.CBX_SHAPE.Name = "CBX_SHAPE"
        Me.CBX_SHAPE.Size = New System.Drawing.Size(221, 21)
        Me.CBX_SHAPE.TabIndex = 67
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 69)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 16)
        Me.Label5.TabIndex = 66
        Me.Label5.Text = "Type"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_TYPE
        '
        Me.CBX_TYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_TYPE.FormattingEnabled = True
        Me.CBX_TYPE.Items.AddRange(New Object() {"Rectangular fins", "User defined with depth"})
        Me.CBX_TYPE.Location = New System.Drawing.Point(98, 64)
        Me.CBX_TYPE.Name = "CBX_TYPE"
        Me.CBX_TYPE.Size = New System.Drawing.Size(221, 21)
        Me.CBX_TYPE.TabIndex = 65
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(230, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 16)
        Me.Label3.TabIndex = 64
        Me.Label3.Text = "Number of fins"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_PLATES
        '
        Me.CBX_PLATES.FormattingEnabled = True
        Me.CBX_PLATES.Items.AddRange(New Object() {"2", "3", "4", "5", "6", "8"})
        Me.CBX_PLATES.Location = New System.Drawing.Point(325, 37)
        Me.CBX_PLATES.Name = "CBX_PLATES"
        Me.CBX_PLATES.Size = New System.Drawing.Size(138, 21)
        Me.CBX_PLATES.TabIndex = 63
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 16)
        Me.Label2.TabIndex = 60
        Me.Label2.Text = "Fin thickness"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(20, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 62
        Me.Label1.Text = "Name"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(98, 12)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(228, 20)
        Me.TXT_Name.TabIndex = 55
        '
        'TXT_Tp
        '
        Me.TXT_Tp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Tp.Location = New System.Drawing.Point(98, 38)
        Me.TXT_Tp.Name = "TXT_Tp"
        Me.TXT_Tp.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Tp.TabIndex = 61
        '
        'LAB_D2
        '
        Me.LAB_D2.Location = New System.Drawing.Point(157, 41)
        Me.LAB_D2.Name = "LAB_D2"
        Me.LAB_D2.Size = New System.Drawing.Size(32, 14)
        Me.LAB_D2.TabIndex = 59
        Me.LAB_D2.Text = "in"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FRM_PileFins
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(701, 450)
        Me.Controls.Add(Me.GRB)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_PileFins"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Pile Fins Configurations"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.GRB.ResumeLayout(False)
        Me.GRB_USER.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_RECT.ResumeLayout(False)
        Me.GRB_RECT.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.PAN_FLANGE.ResumeLayout(False)
        Me.PAN_FLANGE.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As System.Windows.Forms.Button
    Private WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    Friend WithEvents Button1 As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents LST As System.Windows.Forms.ListBox
    Friend WithEvents GRB As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Tp As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LAB_D2 As System.Windows.Forms.Label
    Friend WithEvents TXT_Dp As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents LAB_D1 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CBX_TYPE As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CBX_PLATES As System.Windows.Forms.ComboBox
    Friend WithEvents GRB_RECT As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_L As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LAB_D3 As System.Windows.Forms.Label
    Friend WithEvents GRB_USER As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents COL_X As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Z As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_Bf As System.Windows.Forms.TextBox
    Friend WithEvents LAB_D4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CBX_SHAPE As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_FLANGE As System.Windows.Forms.Panel
End Class
