<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_SlabStrip
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNOk = New System.Windows.Forms.Button()
        Me.Panel6 = New Elegant.Ui.Panel()
        Me.BTNCancel = New System.Windows.Forms.Button()
        Me.GRB_PROP = New System.Windows.Forms.GroupBox()
        Me.BTN_SET_NEW = New Elegant.Ui.Button()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_Placement = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.COL_RTOP = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.COL_RBOT = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.COL_L1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_L2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        Me.GRB_PROP.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.Panel1.Size = New System.Drawing.Size(720, 32)
        Me.Panel1.TabIndex = 4
        '
        'BTNOk
        '
        Me.BTNOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Location = New System.Drawing.Point(551, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 32)
        Me.BTNOk.TabIndex = 45
        Me.BTNOk.Text = "OK"
        Me.BTNOk.UseVisualStyleBackColor = False
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(626, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(19, 32)
        Me.Panel6.TabIndex = 44
        Me.Panel6.Text = "Panel6"
        '
        'BTNCancel
        '
        Me.BTNCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Location = New System.Drawing.Point(645, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 32)
        Me.BTNCancel.TabIndex = 46
        Me.BTNCancel.Text = "Cancel"
        Me.BTNCancel.UseVisualStyleBackColor = False
        '
        'GRB_PROP
        '
        Me.GRB_PROP.Controls.Add(Me.BTN_SET_NEW)
        Me.GRB_PROP.Controls.Add(Me.DGV)
        Me.GRB_PROP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_PROP.Location = New System.Drawing.Point(0, 0)
        Me.GRB_PROP.Name = "GRB_PROP"
        Me.GRB_PROP.Size = New System.Drawing.Size(720, 418)
        Me.GRB_PROP.TabIndex = 6
        Me.GRB_PROP.TabStop = False
        Me.GRB_PROP.Text = "Reinforcement sets"
        '
        'BTN_SET_NEW
        '
        Me.BTN_SET_NEW.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_SET_NEW.Id = "dacf178c-60c4-4f4a-b2f3-bfc6d53bb875"
        Me.BTN_SET_NEW.Location = New System.Drawing.Point(3, 372)
        Me.BTN_SET_NEW.Name = "BTN_SET_NEW"
        Me.BTN_SET_NEW.Size = New System.Drawing.Size(714, 43)
        Me.BTN_SET_NEW.TabIndex = 22
        Me.BTN_SET_NEW.Text = "Add new reinforcement set"
        Me.BTN_SET_NEW.WordWrap = True
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_Placement, Me.COL_RTOP, Me.COL_RBOT, Me.COL_L1, Me.COL_L2})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Top
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(714, 313)
        Me.DGV.TabIndex = 0
        '
        'COL_Placement
        '
        Me.COL_Placement.HeaderText = "Placement"
        Me.COL_Placement.Items.AddRange(New Object() {"Full length", "User defined"})
        Me.COL_Placement.Name = "COL_Placement"
        '
        'COL_RTOP
        '
        Me.COL_RTOP.HeaderText = "Top reinforcements"
        Me.COL_RTOP.Name = "COL_RTOP"
        Me.COL_RTOP.Text = "Edit"
        '
        'COL_RBOT
        '
        Me.COL_RBOT.HeaderText = "Bottom reinforcements"
        Me.COL_RBOT.Name = "COL_RBOT"
        Me.COL_RBOT.Text = "Edit"
        '
        'COL_L1
        '
        Me.COL_L1.HeaderText = "Start Position L"
        Me.COL_L1.Name = "COL_L1"
        Me.COL_L1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_L2
        '
        Me.COL_L2.HeaderText = "End position L2"
        Me.COL_L2.Name = "COL_L2"
        Me.COL_L2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'FRM_SlabStrip
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(720, 450)
        Me.Controls.Add(Me.GRB_PROP)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SlabStrip"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Edit Slab Strip Reinforcement"
        Me.Panel1.ResumeLayout(False)
        Me.GRB_PROP.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents BTNOk As Button
    Friend WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As Button
    Friend WithEvents GRB_PROP As GroupBox
    Friend WithEvents DGV As DataGridView
    Friend WithEvents BTN_SET_NEW As Elegant.Ui.Button
    Friend WithEvents COL_Placement As DataGridViewComboBoxColumn
    Friend WithEvents COL_RTOP As DataGridViewButtonColumn
    Friend WithEvents COL_RBOT As DataGridViewButtonColumn
    Friend WithEvents COL_L1 As DataGridViewTextBoxColumn
    Friend WithEvents COL_L2 As DataGridViewTextBoxColumn
End Class
