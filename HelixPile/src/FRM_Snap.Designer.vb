Partial Class FRM_Snap
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TXT_Snap As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BTNcancel As Elegant.Ui.Button
    Friend WithEvents BTNok As Elegant.Ui.Button
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Snap))
        Me.TXT_Snap = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.BTNok = New Elegant.Ui.Button()
        Me.BTNcancel = New Elegant.Ui.Button()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TXT_Snap
        '
        Me.TXT_Snap.Location = New System.Drawing.Point(16, 24)
        Me.TXT_Snap.Name = "TXT_Snap"
        Me.TXT_Snap.Size = New System.Drawing.Size(80, 20)
        Me.TXT_Snap.TabIndex = 0
        Me.TXT_Snap.Text = "0.5"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 24)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Snap Dimension"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'BTNok
        '
        Me.BTNok.Id = "2f707df4-293b-4669-afdb-b03783810a07"
        Me.BTNok.Location = New System.Drawing.Point(9, 56)
        Me.BTNok.Name = "BTNok"
        Me.BTNok.Size = New System.Drawing.Size(40, 23)
        Me.BTNok.TabIndex = 33
        Me.BTNok.Text = "OK"
        '
        'BTNcancel
        '
        Me.BTNcancel.Id = "144f51e5-b867-4663-a528-274e8c423d4a"
        Me.BTNcancel.Location = New System.Drawing.Point(56, 56)
        Me.BTNcancel.Name = "BTNcancel"
        Me.BTNcancel.Size = New System.Drawing.Size(48, 23)
        Me.BTNcancel.TabIndex = 34
        Me.BTNcancel.Text = "Cancel"
        '
        'FRM_Snap
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(110, 80)
        Me.Controls.Add(Me.BTNcancel)
        Me.Controls.Add(Me.BTNok)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TXT_Snap)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Snap"
        Me.ShowInTaskbar = False
        Me.Text = "Snap Options"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
