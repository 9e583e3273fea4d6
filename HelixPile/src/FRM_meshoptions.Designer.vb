<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_meshoptions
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
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CHKB_UserMesh = New System.Windows.Forms.CheckBox()
        Me.CBX_meshrefinement = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_DLsoilFEM = New Elegant.Ui.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_NpileFEM = New Elegant.Ui.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_NpilePY = New Elegant.Ui.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LBL_L1 = New System.Windows.Forms.Label()
        Me.LBL_L2 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TXT_DLraftFEM = New Elegant.Ui.TextBox()
        Me.EfgGroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "a21c0a6a-9a4f-4151-af71-66d8471483df"
        Me.BTNCancel.Location = New System.Drawing.Point(313, 270)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 49
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "7d4eb9fd-e9a8-4394-a281-f0d63157ffcc"
        Me.BTNOk.Location = New System.Drawing.Point(226, 270)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 23)
        Me.BTNOk.TabIndex = 48
        Me.BTNOk.Text = "OK"
        '
        'EfgGroupBox2
        '
        Me.EfgGroupBox2.Controls.Add(Me.CHKB_UserMesh)
        Me.EfgGroupBox2.Controls.Add(Me.CBX_meshrefinement)
        Me.EfgGroupBox2.Controls.Add(Me.Label3)
        Me.EfgGroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox2.Name = "EfgGroupBox2"
        Me.EfgGroupBox2.Size = New System.Drawing.Size(397, 74)
        Me.EfgGroupBox2.TabIndex = 47
        Me.EfgGroupBox2.TabStop = False
        '
        'CHKB_UserMesh
        '
        Me.CHKB_UserMesh.AutoSize = True
        Me.CHKB_UserMesh.Location = New System.Drawing.Point(20, 45)
        Me.CHKB_UserMesh.Name = "CHKB_UserMesh"
        Me.CHKB_UserMesh.Size = New System.Drawing.Size(172, 17)
        Me.CHKB_UserMesh.TabIndex = 13
        Me.CHKB_UserMesh.Text = "User defined Mesh Refinement"
        Me.CHKB_UserMesh.UseVisualStyleBackColor = True
        '
        'CBX_meshrefinement
        '
        Me.CBX_meshrefinement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_meshrefinement.FormattingEnabled = True
        Me.CBX_meshrefinement.Items.AddRange(New Object() {"very coarse", "coarse", "medium", "fine", "very fine"})
        Me.CBX_meshrefinement.Location = New System.Drawing.Point(111, 18)
        Me.CBX_meshrefinement.Name = "CBX_meshrefinement"
        Me.CBX_meshrefinement.Size = New System.Drawing.Size(162, 21)
        Me.CBX_meshrefinement.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Mesh Refinement:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(36, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(123, 13)
        Me.Label2.TabIndex = 55
        Me.Label2.Text = "soil element relative size:"
        '
        'TXT_DLsoilFEM
        '
        Me.TXT_DLsoilFEM.Id = "fd49e46d-2010-49fe-95c9-646587883bcd"
        Me.TXT_DLsoilFEM.Location = New System.Drawing.Point(174, 53)
        Me.TXT_DLsoilFEM.Name = "TXT_DLsoilFEM"
        Me.TXT_DLsoilFEM.Size = New System.Drawing.Size(47, 21)
        Me.TXT_DLsoilFEM.TabIndex = 54
        Me.TXT_DLsoilFEM.Text = "1"
        Me.TXT_DLsoilFEM.TextEditorWidth = 41
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(30, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(129, 13)
        Me.Label5.TabIndex = 53
        Me.Label5.Text = "Number of Pile Segments:"
        '
        'TXT_NpileFEM
        '
        Me.TXT_NpileFEM.Id = "d2d83d94-096a-472b-b6cf-781c93066395"
        Me.TXT_NpileFEM.Location = New System.Drawing.Point(174, 22)
        Me.TXT_NpileFEM.Name = "TXT_NpileFEM"
        Me.TXT_NpileFEM.Size = New System.Drawing.Size(47, 21)
        Me.TXT_NpileFEM.TabIndex = 52
        Me.TXT_NpileFEM.Text = "10"
        Me.TXT_NpileFEM.TextEditorWidth = 41
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(176, 13)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "Maximum Number of Pile Segments:"
        '
        'TXT_NpilePY
        '
        Me.TXT_NpilePY.Id = "f1e222dd-aebc-424c-a248-635c55b3ef60"
        Me.TXT_NpilePY.Location = New System.Drawing.Point(215, 16)
        Me.TXT_NpilePY.Name = "TXT_NpilePY"
        Me.TXT_NpilePY.Size = New System.Drawing.Size(47, 21)
        Me.TXT_NpilePY.TabIndex = 50
        Me.TXT_NpilePY.Text = "60"
        Me.TXT_NpilePY.TextEditorWidth = 41
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.TXT_NpilePY)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 74)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(397, 48)
        Me.GroupBox1.TabIndex = 56
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "P-Y method - user defined mesh"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.LBL_L2)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.TXT_DLraftFEM)
        Me.GroupBox2.Controls.Add(Me.LBL_L1)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.TXT_NpileFEM)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.TXT_DLsoilFEM)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Enabled = False
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(0, 122)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(397, 113)
        Me.GroupBox2.TabIndex = 57
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "FEM method - user defined mesh"
        '
        'LBL_L1
        '
        Me.LBL_L1.AutoSize = True
        Me.LBL_L1.Location = New System.Drawing.Point(225, 57)
        Me.LBL_L1.Name = "LBL_L1"
        Me.LBL_L1.Size = New System.Drawing.Size(15, 13)
        Me.LBL_L1.TabIndex = 56
        Me.LBL_L1.Text = "m"
        '
        'LBL_L2
        '
        Me.LBL_L2.AutoSize = True
        Me.LBL_L2.Location = New System.Drawing.Point(225, 85)
        Me.LBL_L2.Name = "LBL_L2"
        Me.LBL_L2.Size = New System.Drawing.Size(15, 13)
        Me.LBL_L2.TabIndex = 59
        Me.LBL_L2.Text = "m"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(36, 85)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(123, 13)
        Me.Label6.TabIndex = 58
        Me.Label6.Text = "raft element relative size:"
        '
        'TXT_DLraftFEM
        '
        Me.TXT_DLraftFEM.Id = "a42fbcd0-f0e3-49cb-8544-af49fa3e496e"
        Me.TXT_DLraftFEM.Location = New System.Drawing.Point(174, 81)
        Me.TXT_DLraftFEM.Name = "TXT_DLraftFEM"
        Me.TXT_DLraftFEM.Size = New System.Drawing.Size(47, 21)
        Me.TXT_DLraftFEM.TabIndex = 57
        Me.TXT_DLraftFEM.Text = "1"
        Me.TXT_DLraftFEM.TextEditorWidth = 41
        '
        'FRM_meshoptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(397, 307)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BTNCancel)
        Me.Controls.Add(Me.BTNOk)
        Me.Controls.Add(Me.EfgGroupBox2)
        Me.Name = "FRM_meshoptions"
        Me.ShowIcon = False
        Me.Text = "Mesh Options"
        Me.EfgGroupBox2.ResumeLayout(False)
        Me.EfgGroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents EfgGroupBox2 As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CBX_meshrefinement As ComboBox
    Friend WithEvents CHKB_UserMesh As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TXT_DLsoilFEM As Elegant.Ui.TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TXT_NpileFEM As Elegant.Ui.TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TXT_NpilePY As Elegant.Ui.TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents LBL_L1 As Label
    Friend WithEvents LBL_L2 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents TXT_DLraftFEM As Elegant.Ui.TextBox
End Class
