<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_HelicalTableResults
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
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PAN_CAPS = New System.Windows.Forms.Panel()
        Me.CBX_PIle = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBX_PileCap = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_StageN = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_DS = New System.Windows.Forms.ComboBox()
        Me.LAB_TITL = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.DGV_LAT = New System.Windows.Forms.DataGridView()
        Me.CNTM_Right = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TAB_AXIAL = New System.Windows.Forms.TabPage()
        Me.DGV_Axial = New System.Windows.Forms.DataGridView()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PAN_CAPS.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.DGV_LAT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CNTM_Right.SuspendLayout()
        Me.TAB_AXIAL.SuspendLayout()
        CType(Me.DGV_Axial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.LAB_TITL)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1006, 67)
        Me.Panel1.TabIndex = 6
        Me.Panel1.Text = "Panel1"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.PAN_CAPS)
        Me.GroupBox1.Controls.Add(Me.CBX_StageN)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.CBX_DS)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 21)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1006, 39)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        '
        'PAN_CAPS
        '
        Me.PAN_CAPS.Controls.Add(Me.CBX_PIle)
        Me.PAN_CAPS.Controls.Add(Me.Label4)
        Me.PAN_CAPS.Controls.Add(Me.CBX_PileCap)
        Me.PAN_CAPS.Controls.Add(Me.Label2)
        Me.PAN_CAPS.Location = New System.Drawing.Point(582, 9)
        Me.PAN_CAPS.Name = "PAN_CAPS"
        Me.PAN_CAPS.Size = New System.Drawing.Size(421, 30)
        Me.PAN_CAPS.TabIndex = 8
        '
        'CBX_PIle
        '
        Me.CBX_PIle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PIle.FormattingEnabled = True
        Me.CBX_PIle.Location = New System.Drawing.Point(256, 3)
        Me.CBX_PIle.Name = "CBX_PIle"
        Me.CBX_PIle.Size = New System.Drawing.Size(115, 21)
        Me.CBX_PIle.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(210, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 18)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Pile"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_PileCap
        '
        Me.CBX_PileCap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_PileCap.FormattingEnabled = True
        Me.CBX_PileCap.Location = New System.Drawing.Point(57, 3)
        Me.CBX_PileCap.Name = "CBX_PileCap"
        Me.CBX_PileCap.Size = New System.Drawing.Size(115, 21)
        Me.CBX_PileCap.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(11, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 18)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Pile Cap"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_StageN
        '
        Me.CBX_StageN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_StageN.FormattingEnabled = True
        Me.CBX_StageN.Location = New System.Drawing.Point(388, 10)
        Me.CBX_StageN.Name = "CBX_StageN"
        Me.CBX_StageN.Size = New System.Drawing.Size(170, 21)
        Me.CBX_StageN.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(342, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 18)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Stage"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 20)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Design Section"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_DS
        '
        Me.CBX_DS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_DS.FormattingEnabled = True
        Me.CBX_DS.Location = New System.Drawing.Point(93, 10)
        Me.CBX_DS.Name = "CBX_DS"
        Me.CBX_DS.Size = New System.Drawing.Size(180, 21)
        Me.CBX_DS.TabIndex = 2
        '
        'LAB_TITL
        '
        Me.LAB_TITL.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LAB_TITL.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LAB_TITL.Dock = System.Windows.Forms.DockStyle.Top
        Me.LAB_TITL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.LAB_TITL.Location = New System.Drawing.Point(0, 0)
        Me.LAB_TITL.Name = "LAB_TITL"
        Me.LAB_TITL.Size = New System.Drawing.Size(1006, 21)
        Me.LAB_TITL.TabIndex = 0
        Me.LAB_TITL.Text = "Table of Helical Pile Individual Stress Point Results"
        Me.LAB_TITL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TabControl1)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 67)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1006, 477)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Results"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TAB_AXIAL)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 16)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1000, 458)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DGV)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Size = New System.Drawing.Size(992, 432)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "1. General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DGV
        '
        Me.DGV.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(2, 2)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(988, 428)
        Me.DGV.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DGV_LAT)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Size = New System.Drawing.Size(992, 432)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "2. Lateral"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DGV_LAT
        '
        Me.DGV_LAT.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        Me.DGV_LAT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_LAT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_LAT.Location = New System.Drawing.Point(2, 2)
        Me.DGV_LAT.Name = "DGV_LAT"
        Me.DGV_LAT.Size = New System.Drawing.Size(988, 428)
        Me.DGV_LAT.TabIndex = 1
        '
        'CNTM_Right
        '
        Me.CNTM_Right.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.CNTM_Right.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyTableToolStripMenuItem})
        Me.CNTM_Right.Name = "CNTM_Right"
        Me.CNTM_Right.Size = New System.Drawing.Size(153, 26)
        '
        'CopyTableToolStripMenuItem
        '
        Me.CopyTableToolStripMenuItem.Name = "CopyTableToolStripMenuItem"
        Me.CopyTableToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CopyTableToolStripMenuItem.Text = "Copy selection"
        '
        'TAB_AXIAL
        '
        Me.TAB_AXIAL.Controls.Add(Me.DGV_Axial)
        Me.TAB_AXIAL.Location = New System.Drawing.Point(4, 22)
        Me.TAB_AXIAL.Name = "TAB_AXIAL"
        Me.TAB_AXIAL.Padding = New System.Windows.Forms.Padding(3)
        Me.TAB_AXIAL.Size = New System.Drawing.Size(992, 432)
        Me.TAB_AXIAL.TabIndex = 2
        Me.TAB_AXIAL.Text = "3. Axial Geotech Capacity vs. depth"
        Me.TAB_AXIAL.UseVisualStyleBackColor = True
        '
        'DGV_Axial
        '
        Me.DGV_Axial.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        Me.DGV_Axial.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Axial.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_Axial.Location = New System.Drawing.Point(3, 3)
        Me.DGV_Axial.Name = "DGV_Axial"
        Me.DGV_Axial.Size = New System.Drawing.Size(986, 426)
        Me.DGV_Axial.TabIndex = 2
        '
        'FRM_HelicalTableResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1006, 544)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "FRM_HelicalTableResults"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Stress point analysis results"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.PAN_CAPS.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DGV_LAT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CNTM_Right.ResumeLayout(False)
        Me.TAB_AXIAL.ResumeLayout(False)
        CType(Me.DGV_Axial, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_StageN As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CBX_DS As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_TITL As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents CNTM_Right As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyTableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DGV_LAT As System.Windows.Forms.DataGridView
    Friend WithEvents PAN_CAPS As System.Windows.Forms.Panel
    Friend WithEvents CBX_PIle As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CBX_PileCap As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TAB_AXIAL As System.Windows.Forms.TabPage
    Friend WithEvents DGV_Axial As System.Windows.Forms.DataGridView
End Class
