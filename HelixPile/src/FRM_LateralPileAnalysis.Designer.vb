<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_LateralPileAnalysis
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CHK_ALLSTAGES = New System.Windows.Forms.CheckBox()
        Me.CHK_ApplyToAll = New System.Windows.Forms.CheckBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CHK_UseCustomTol = New System.Windows.Forms.CheckBox()
        Me.PAN_TOL = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_CustomTol = New System.Windows.Forms.TextBox()
        Me.CHK_DebugActive = New System.Windows.Forms.CheckBox()
        Me.CHK_IgnoreGeorgiadis = New System.Windows.Forms.CheckBox()
        Me.CHK_SPT = New System.Windows.Forms.CheckBox()
        Me.GRB_DX = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_DX = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BTN_RESET_DX = New Elegant.Ui.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.LAB_DX1 = New System.Windows.Forms.Label()
        Me.TXT_DXreport = New System.Windows.Forms.TextBox()
        Me.CHK_ReportDX = New System.Windows.Forms.CheckBox()
        Me.PAN_CYCLIC = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_NoCycles = New System.Windows.Forms.TextBox()
        Me.CHK_NonLinearPile = New System.Windows.Forms.CheckBox()
        Me.CHK_Cyclic = New System.Windows.Forms.CheckBox()
        Me.CHK_ROTATION = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GRB_PY_MULT = New System.Windows.Forms.GroupBox()
        Me.DGV_MULT = New System.Windows.Forms.DataGridView()
        Me.COL_DEPTH = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_P = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_y = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BTN_ResetPYmult = New Elegant.Ui.Button()
        Me.CHK_UsePYmult = New System.Windows.Forms.CheckBox()
        Me.CHK_Pdelta = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.PAN_TOL.SuspendLayout()
        Me.GRB_DX.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.PAN_CYCLIC.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GRB_PY_MULT.SuspendLayout()
        CType(Me.DGV_MULT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CHK_ALLSTAGES)
        Me.Panel1.Controls.Add(Me.CHK_ApplyToAll)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 519)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(751, 43)
        Me.Panel1.TabIndex = 56
        '
        'CHK_ALLSTAGES
        '
        Me.CHK_ALLSTAGES.Checked = True
        Me.CHK_ALLSTAGES.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_ALLSTAGES.Location = New System.Drawing.Point(233, 5)
        Me.CHK_ALLSTAGES.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_ALLSTAGES.Name = "CHK_ALLSTAGES"
        Me.CHK_ALLSTAGES.Size = New System.Drawing.Size(151, 27)
        Me.CHK_ALLSTAGES.TabIndex = 55
        Me.CHK_ALLSTAGES.Text = "All stages"
        '
        'CHK_ApplyToAll
        '
        Me.CHK_ApplyToAll.Location = New System.Drawing.Point(9, 4)
        Me.CHK_ApplyToAll.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_ApplyToAll.Name = "CHK_ApplyToAll"
        Me.CHK_ApplyToAll.Size = New System.Drawing.Size(220, 27)
        Me.CHK_ApplyToAll.TabIndex = 54
        Me.CHK_ApplyToAll.Text = "Apply to all design sections"
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "593c82bf-d95d-4ae8-b5d6-9fb0d24c06d0"
        Me.BTNCancel.Location = New System.Drawing.Point(617, 4)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(95, 28)
        Me.BTNCancel.TabIndex = 53
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "4d7907ff-ecf9-49f7-9c92-8b88c0a9eb51"
        Me.BTNOk.Location = New System.Drawing.Point(489, 4)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(92, 28)
        Me.BTNOk.TabIndex = 52
        Me.BTNOk.Text = "OK"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox2.Controls.Add(Me.CHK_Pdelta)
        Me.GroupBox2.Controls.Add(Me.CHK_UseCustomTol)
        Me.GroupBox2.Controls.Add(Me.PAN_TOL)
        Me.GroupBox2.Controls.Add(Me.CHK_DebugActive)
        Me.GroupBox2.Controls.Add(Me.CHK_IgnoreGeorgiadis)
        Me.GroupBox2.Controls.Add(Me.CHK_SPT)
        Me.GroupBox2.Controls.Add(Me.GRB_DX)
        Me.GroupBox2.Controls.Add(Me.PAN_CYCLIC)
        Me.GroupBox2.Controls.Add(Me.CHK_NonLinearPile)
        Me.GroupBox2.Controls.Add(Me.CHK_Cyclic)
        Me.GroupBox2.Controls.Add(Me.CHK_ROTATION)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Size = New System.Drawing.Size(735, 482)
        Me.GroupBox2.TabIndex = 58
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "2. Analysis Options"
        '
        'CHK_UseCustomTol
        '
        Me.CHK_UseCustomTol.AutoSize = True
        Me.CHK_UseCustomTol.Location = New System.Drawing.Point(17, 320)
        Me.CHK_UseCustomTol.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_UseCustomTol.Name = "CHK_UseCustomTol"
        Me.CHK_UseCustomTol.Size = New System.Drawing.Size(167, 21)
        Me.CHK_UseCustomTol.TabIndex = 19
        Me.CHK_UseCustomTol.Text = "Use custom tolerance"
        Me.CHK_UseCustomTol.UseVisualStyleBackColor = True
        '
        'PAN_TOL
        '
        Me.PAN_TOL.Controls.Add(Me.Label2)
        Me.PAN_TOL.Controls.Add(Me.Label1)
        Me.PAN_TOL.Controls.Add(Me.TXT_CustomTol)
        Me.PAN_TOL.Location = New System.Drawing.Point(17, 343)
        Me.PAN_TOL.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PAN_TOL.Name = "PAN_TOL"
        Me.PAN_TOL.Size = New System.Drawing.Size(361, 34)
        Me.PAN_TOL.TabIndex = 18
        Me.PAN_TOL.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(297, 11)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(20, 17)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "%"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(47, 6)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(147, 26)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Tolerance"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_CustomTol
        '
        Me.TXT_CustomTol.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_CustomTol.Location = New System.Drawing.Point(199, 6)
        Me.TXT_CustomTol.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_CustomTol.Name = "TXT_CustomTol"
        Me.TXT_CustomTol.Size = New System.Drawing.Size(91, 22)
        Me.TXT_CustomTol.TabIndex = 14
        '
        'CHK_DebugActive
        '
        Me.CHK_DebugActive.Location = New System.Drawing.Point(17, 385)
        Me.CHK_DebugActive.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_DebugActive.Name = "CHK_DebugActive"
        Me.CHK_DebugActive.Size = New System.Drawing.Size(340, 25)
        Me.CHK_DebugActive.TabIndex = 17
        Me.CHK_DebugActive.Text = "Do not delete temporary files"
        Me.CHK_DebugActive.UseVisualStyleBackColor = True
        '
        'CHK_IgnoreGeorgiadis
        '
        Me.CHK_IgnoreGeorgiadis.Location = New System.Drawing.Point(17, 126)
        Me.CHK_IgnoreGeorgiadis.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_IgnoreGeorgiadis.Name = "CHK_IgnoreGeorgiadis"
        Me.CHK_IgnoreGeorgiadis.Size = New System.Drawing.Size(248, 39)
        Me.CHK_IgnoreGeorgiadis.TabIndex = 6
        Me.CHK_IgnoreGeorgiadis.Text = "Ignore Georgiadis Corrections for multilayered soils"
        Me.CHK_IgnoreGeorgiadis.UseVisualStyleBackColor = True
        '
        'CHK_SPT
        '
        Me.CHK_SPT.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_SPT.Location = New System.Drawing.Point(17, 263)
        Me.CHK_SPT.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_SPT.Name = "CHK_SPT"
        Me.CHK_SPT.Size = New System.Drawing.Size(357, 68)
        Me.CHK_SPT.TabIndex = 5
        Me.CHK_SPT.Text = "Estimate Lateral Analysis Properties from SPT or CPT test data when possible"
        Me.CHK_SPT.UseVisualStyleBackColor = True
        '
        'GRB_DX
        '
        Me.GRB_DX.Controls.Add(Me.DGV)
        Me.GRB_DX.Controls.Add(Me.BTN_RESET_DX)
        Me.GRB_DX.Controls.Add(Me.GroupBox3)
        Me.GRB_DX.Dock = System.Windows.Forms.DockStyle.Right
        Me.GRB_DX.Location = New System.Drawing.Point(386, 19)
        Me.GRB_DX.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRB_DX.Name = "GRB_DX"
        Me.GRB_DX.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRB_DX.Size = New System.Drawing.Size(345, 459)
        Me.GRB_DX.TabIndex = 4
        Me.GRB_DX.TabStop = False
        Me.GRB_DX.Text = "Displacements for pushover analysis"
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_DX})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(4, 19)
        Me.DGV.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DGV.Name = "DGV"
        Me.DGV.RowHeadersWidth = 51
        Me.DGV.Size = New System.Drawing.Size(337, 332)
        Me.DGV.TabIndex = 54
        '
        'COL_DX
        '
        Me.COL_DX.HeaderText = "DX"
        Me.COL_DX.MinimumWidth = 6
        Me.COL_DX.Name = "COL_DX"
        Me.COL_DX.Width = 125
        '
        'BTN_RESET_DX
        '
        Me.BTN_RESET_DX.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_RESET_DX.Id = "cc9ea69d-dc4b-4dc1-81ac-5f5946dd987c"
        Me.BTN_RESET_DX.Location = New System.Drawing.Point(4, 351)
        Me.BTN_RESET_DX.Name = "BTN_RESET_DX"
        Me.BTN_RESET_DX.Size = New System.Drawing.Size(337, 28)
        Me.BTN_RESET_DX.TabIndex = 53
        Me.BTN_RESET_DX.Text = "Reset defined displacements"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.LAB_DX1)
        Me.GroupBox3.Controls.Add(Me.TXT_DXreport)
        Me.GroupBox3.Controls.Add(Me.CHK_ReportDX)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox3.Location = New System.Drawing.Point(4, 379)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox3.Size = New System.Drawing.Size(337, 76)
        Me.GroupBox3.TabIndex = 55
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Summary result option"
        '
        'LAB_DX1
        '
        Me.LAB_DX1.AutoSize = True
        Me.LAB_DX1.Location = New System.Drawing.Point(276, 39)
        Me.LAB_DX1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_DX1.Name = "LAB_DX1"
        Me.LAB_DX1.Size = New System.Drawing.Size(51, 17)
        Me.LAB_DX1.TabIndex = 17
        Me.LAB_DX1.Text = "Label1"
        '
        'TXT_DXreport
        '
        Me.TXT_DXreport.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_DXreport.Location = New System.Drawing.Point(192, 36)
        Me.TXT_DXreport.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_DXreport.Name = "TXT_DXreport"
        Me.TXT_DXreport.Size = New System.Drawing.Size(76, 22)
        Me.TXT_DXreport.TabIndex = 15
        '
        'CHK_ReportDX
        '
        Me.CHK_ReportDX.Location = New System.Drawing.Point(12, 21)
        Me.CHK_ReportDX.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_ReportDX.Name = "CHK_ReportDX"
        Me.CHK_ReportDX.Size = New System.Drawing.Size(172, 55)
        Me.CHK_ReportDX.TabIndex = 16
        Me.CHK_ReportDX.Text = "Report critical results at displacement"
        Me.CHK_ReportDX.UseVisualStyleBackColor = True
        '
        'PAN_CYCLIC
        '
        Me.PAN_CYCLIC.Controls.Add(Me.Label3)
        Me.PAN_CYCLIC.Controls.Add(Me.TXT_NoCycles)
        Me.PAN_CYCLIC.Location = New System.Drawing.Point(15, 204)
        Me.PAN_CYCLIC.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PAN_CYCLIC.Name = "PAN_CYCLIC"
        Me.PAN_CYCLIC.Size = New System.Drawing.Size(312, 59)
        Me.PAN_CYCLIC.TabIndex = 3
        Me.PAN_CYCLIC.Visible = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(7, 15)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(187, 28)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Number of cycles"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_NoCycles
        '
        Me.TXT_NoCycles.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_NoCycles.Location = New System.Drawing.Point(199, 16)
        Me.TXT_NoCycles.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_NoCycles.Name = "TXT_NoCycles"
        Me.TXT_NoCycles.Size = New System.Drawing.Size(91, 22)
        Me.TXT_NoCycles.TabIndex = 14
        '
        'CHK_NonLinearPile
        '
        Me.CHK_NonLinearPile.Location = New System.Drawing.Point(16, 64)
        Me.CHK_NonLinearPile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_NonLinearPile.Name = "CHK_NonLinearPile"
        Me.CHK_NonLinearPile.Size = New System.Drawing.Size(272, 43)
        Me.CHK_NonLinearPile.TabIndex = 2
        Me.CHK_NonLinearPile.Text = "Consider non-linear pile material response (concrete and steel)"
        Me.CHK_NonLinearPile.UseVisualStyleBackColor = True
        '
        'CHK_Cyclic
        '
        Me.CHK_Cyclic.AutoSize = True
        Me.CHK_Cyclic.Location = New System.Drawing.Point(17, 178)
        Me.CHK_Cyclic.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_Cyclic.Name = "CHK_Cyclic"
        Me.CHK_Cyclic.Size = New System.Drawing.Size(174, 21)
        Me.CHK_Cyclic.TabIndex = 1
        Me.CHK_Cyclic.Text = "Consider cyclic loading"
        Me.CHK_Cyclic.UseVisualStyleBackColor = True
        '
        'CHK_ROTATION
        '
        Me.CHK_ROTATION.AutoSize = True
        Me.CHK_ROTATION.Location = New System.Drawing.Point(16, 23)
        Me.CHK_ROTATION.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_ROTATION.Name = "CHK_ROTATION"
        Me.CHK_ROTATION.Size = New System.Drawing.Size(273, 21)
        Me.CHK_ROTATION.TabIndex = 0
        Me.CHK_ROTATION.Text = "Pile head is restrained against rotation"
        Me.CHK_ROTATION.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(751, 519)
        Me.TabControl1.TabIndex = 59
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Size = New System.Drawing.Size(743, 490)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "1. General"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.GRB_PY_MULT)
        Me.TabPage2.Controls.Add(Me.CHK_UsePYmult)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage2.Size = New System.Drawing.Size(743, 490)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "2. P-Y multipliers"
        '
        'GRB_PY_MULT
        '
        Me.GRB_PY_MULT.Controls.Add(Me.DGV_MULT)
        Me.GRB_PY_MULT.Controls.Add(Me.BTN_ResetPYmult)
        Me.GRB_PY_MULT.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_PY_MULT.Location = New System.Drawing.Point(4, 94)
        Me.GRB_PY_MULT.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRB_PY_MULT.Name = "GRB_PY_MULT"
        Me.GRB_PY_MULT.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRB_PY_MULT.Size = New System.Drawing.Size(735, 353)
        Me.GRB_PY_MULT.TabIndex = 5
        Me.GRB_PY_MULT.TabStop = False
        Me.GRB_PY_MULT.Text = "P-y multipliers for lateral analysis"
        Me.GRB_PY_MULT.Visible = False
        '
        'DGV_MULT
        '
        Me.DGV_MULT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_MULT.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_DEPTH, Me.COL_P, Me.COL_y})
        Me.DGV_MULT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_MULT.Location = New System.Drawing.Point(4, 19)
        Me.DGV_MULT.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DGV_MULT.Name = "DGV_MULT"
        Me.DGV_MULT.RowHeadersWidth = 51
        Me.DGV_MULT.Size = New System.Drawing.Size(727, 302)
        Me.DGV_MULT.TabIndex = 54
        '
        'COL_DEPTH
        '
        Me.COL_DEPTH.HeaderText = "Depth"
        Me.COL_DEPTH.MinimumWidth = 6
        Me.COL_DEPTH.Name = "COL_DEPTH"
        Me.COL_DEPTH.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_DEPTH.Width = 125
        '
        'COL_P
        '
        Me.COL_P.HeaderText = "P"
        Me.COL_P.MinimumWidth = 6
        Me.COL_P.Name = "COL_P"
        Me.COL_P.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_P.Width = 125
        '
        'COL_y
        '
        Me.COL_y.HeaderText = "y"
        Me.COL_y.MinimumWidth = 6
        Me.COL_y.Name = "COL_y"
        Me.COL_y.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_y.Width = 125
        '
        'BTN_ResetPYmult
        '
        Me.BTN_ResetPYmult.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_ResetPYmult.Id = "01e5cc27-b323-433f-8fcf-4baf4e108727"
        Me.BTN_ResetPYmult.Location = New System.Drawing.Point(4, 321)
        Me.BTN_ResetPYmult.Name = "BTN_ResetPYmult"
        Me.BTN_ResetPYmult.Size = New System.Drawing.Size(727, 28)
        Me.BTN_ResetPYmult.TabIndex = 53
        Me.BTN_ResetPYmult.Text = "Reset multipliers"
        '
        'CHK_UsePYmult
        '
        Me.CHK_UsePYmult.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_UsePYmult.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_UsePYmult.Location = New System.Drawing.Point(4, 4)
        Me.CHK_UsePYmult.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_UsePYmult.Name = "CHK_UsePYmult"
        Me.CHK_UsePYmult.Size = New System.Drawing.Size(735, 90)
        Me.CHK_UsePYmult.TabIndex = 56
        Me.CHK_UsePYmult.Text = "Use user defined P-y multipliers for lateral analysis"
        '
        'CHK_Pdelta
        '
        Me.CHK_Pdelta.Location = New System.Drawing.Point(15, 425)
        Me.CHK_Pdelta.Margin = New System.Windows.Forms.Padding(4)
        Me.CHK_Pdelta.Name = "CHK_Pdelta"
        Me.CHK_Pdelta.Size = New System.Drawing.Size(272, 43)
        Me.CHK_Pdelta.TabIndex = 20
        Me.CHK_Pdelta.Text = "Consider P-Delta effects"
        Me.CHK_Pdelta.UseVisualStyleBackColor = True
        '
        'FRM_LateralPileAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(751, 562)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_LateralPileAnalysis"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Lateral Pile Analysis Settings"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.PAN_TOL.ResumeLayout(False)
        Me.PAN_TOL.PerformLayout()
        Me.GRB_DX.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.PAN_CYCLIC.ResumeLayout(False)
        Me.PAN_CYCLIC.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GRB_PY_MULT.ResumeLayout(False)
        CType(Me.DGV_MULT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CHK_ALLSTAGES As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ApplyToAll As System.Windows.Forms.CheckBox
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_NonLinearPile As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_Cyclic As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_ROTATION As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_CYCLIC As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TXT_NoCycles As System.Windows.Forms.TextBox
    Friend WithEvents GRB_DX As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents COL_DX As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BTN_RESET_DX As Elegant.Ui.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GRB_PY_MULT As System.Windows.Forms.GroupBox
    Friend WithEvents DGV_MULT As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_ResetPYmult As Elegant.Ui.Button
    Friend WithEvents CHK_UsePYmult As System.Windows.Forms.CheckBox
    Friend WithEvents COL_DEPTH As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_P As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_y As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CHK_SPT As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LAB_DX1 As System.Windows.Forms.Label
    Friend WithEvents TXT_DXreport As System.Windows.Forms.TextBox
    Friend WithEvents CHK_ReportDX As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_IgnoreGeorgiadis As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_DebugActive As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_UseCustomTol As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_TOL As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_CustomTol As System.Windows.Forms.TextBox
    Friend WithEvents CHK_Pdelta As CheckBox
End Class
