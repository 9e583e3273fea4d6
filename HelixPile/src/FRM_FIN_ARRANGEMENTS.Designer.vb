<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_FIN_ARRANGEMENTS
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New Elegant.Ui.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.COL_LSTART = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FROM_BOT = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_THETA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_CONFIG = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.COL_EDIT = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DGV)
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(574, 372)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data"
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_LSTART, Me.COL_FROM_BOT, Me.COL_THETA, Me.COL_CONFIG, Me.COL_EDIT})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 29)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(568, 302)
        Me.DGV.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(3, 331)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(568, 38)
        Me.Panel1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Button1.Id = "71ca9d75-3efc-4660-be81-d97b17bbd888"
        Me.Button1.Location = New System.Drawing.Point(0, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(200, 38)
        Me.Button1.TabIndex = 51
        Me.Button1.Text = "Add new external fin arrangement"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(3, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(568, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "External fins can be used to increase lateral and axial capacity. Typically these" &
    " are welded on steel pile sections."
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.BTNOk)
        Me.Panel6.Controls.Add(Me.Panel7)
        Me.Panel6.Controls.Add(Me.BTNCancel)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(0, 372)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(574, 34)
        Me.Panel6.TabIndex = 77
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "b6c08ae5-f6b7-4dcf-8016-34c8928fa426"
        Me.BTNOk.Location = New System.Drawing.Point(402, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 34)
        Me.BTNOk.TabIndex = 50
        Me.BTNOk.Text = "OK"
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel7.Location = New System.Drawing.Point(471, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(32, 34)
        Me.Panel7.TabIndex = 76
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "42b2f038-d987-465e-81c1-19cb31595367"
        Me.BTNCancel.Location = New System.Drawing.Point(503, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 34)
        Me.BTNCancel.TabIndex = 51
        Me.BTNCancel.Text = "Cancel"
        '
        'COL_LSTART
        '
        Me.COL_LSTART.HeaderText = "Start position"
        Me.COL_LSTART.Name = "COL_LSTART"
        Me.COL_LSTART.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_FROM_BOT
        '
        Me.COL_FROM_BOT.FalseValue = "0"
        Me.COL_FROM_BOT.HeaderText = "From bottom"
        Me.COL_FROM_BOT.Name = "COL_FROM_BOT"
        Me.COL_FROM_BOT.TrueValue = "1"
        '
        'COL_THETA
        '
        Me.COL_THETA.HeaderText = "Start angle (deg)"
        Me.COL_THETA.Name = "COL_THETA"
        Me.COL_THETA.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_CONFIG
        '
        Me.COL_CONFIG.HeaderText = "Fin configuration"
        Me.COL_CONFIG.Name = "COL_CONFIG"
        '
        'COL_EDIT
        '
        Me.COL_EDIT.HeaderText = "Edit configuration"
        Me.COL_EDIT.Name = "COL_EDIT"
        Me.COL_EDIT.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_EDIT.Text = "Edit/Add"
        '
        'FRM_FIN_ARRANGEMENTS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(574, 406)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.GroupBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_FIN_ARRANGEMENTS"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "External Fin Arrangements"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents DGV As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel6 As Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel7 As Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents Button1 As Elegant.Ui.Button
    Friend WithEvents COL_LSTART As DataGridViewTextBoxColumn
    Friend WithEvents COL_FROM_BOT As DataGridViewCheckBoxColumn
    Friend WithEvents COL_THETA As DataGridViewTextBoxColumn
    Friend WithEvents COL_CONFIG As DataGridViewComboBoxColumn
    Friend WithEvents COL_EDIT As DataGridViewButtonColumn
End Class
