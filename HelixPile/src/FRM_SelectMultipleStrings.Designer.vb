<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SelectMultipleStrings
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.BTNCancel = New Elegant.Ui.Button
        Me.BTNOk = New Elegant.Ui.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.CHK = New System.Windows.Forms.CheckedListBox
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 421)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(531, 29)
        Me.Panel1.TabIndex = 57
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "804da7fb-e478-43a9-84e8-d2622941a958"
        Me.BTNCancel.Location = New System.Drawing.Point(460, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 29)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "2b7dd891-80ed-4f15-8600-80f70b1d0492"
        Me.BTNOk.Location = New System.Drawing.Point(370, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 29)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "OK"
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(439, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(21, 29)
        Me.Panel2.TabIndex = 54
        '
        'CHK
        '
        Me.CHK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHK.FormattingEnabled = True
        Me.CHK.Location = New System.Drawing.Point(0, 0)
        Me.CHK.Name = "CHK"
        Me.CHK.Size = New System.Drawing.Size(531, 421)
        Me.CHK.TabIndex = 58
        '
        'FRM_SelectMultipleStrings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(531, 450)
        Me.Controls.Add(Me.CHK)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SelectMultipleStrings"
        Me.ShowInTaskbar = False
        Me.Text = "Select items from list"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents CHK As System.Windows.Forms.CheckedListBox
End Class
