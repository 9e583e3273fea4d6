<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_CustomPressures
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents DGR As System.Windows.Forms.DataGridView

#Region " Windows Form Designer generated code "

    'Form esegue l'override del metodo dispose per pulire l'elenco dei componenti.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_CustomPressures))
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DGR = New System.Windows.Forms.DataGridView()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 409)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(310, 32)
        Me.Panel1.TabIndex = 44
        Me.Panel1.Text = "Panel1"
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "af6a11c6-f968-4fa7-bef6-ef38e1312b00"
        Me.BTNCancel.Location = New System.Drawing.Point(226, 3)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 44
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "d8682122-324d-4faa-85e0-21be507f2374"
        Me.BTNOk.Location = New System.Drawing.Point(127, 3)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 23)
        Me.BTNOk.TabIndex = 43
        Me.BTNOk.Text = "OK"
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DGR)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(310, 409)
        Me.GroupBox1.TabIndex = 45
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "User defined pressures"
        '
        'DGR
        '
        Me.DGR.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGR.Location = New System.Drawing.Point(3, 16)
        Me.DGR.Name = "DGR"
        Me.DGR.Size = New System.Drawing.Size(304, 390)
        Me.DGR.TabIndex = 5
        '
        'FRM_CustomPressures
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(310, 441)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_CustomPressures"
        Me.ShowInTaskbar = False
        Me.Text = "User Defined Pressures"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
