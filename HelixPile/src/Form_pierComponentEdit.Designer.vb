<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_pierComponentEdit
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
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_sectionName = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXB_pierangle = New System.Windows.Forms.TextBox()
        Me.CHBX_AlignWithDeck = New System.Windows.Forms.CheckBox()
        Me.LBL_angle = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.BTN_editCapBeam = New Elegant.Ui.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CHBX_hasCapBeam = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CHBX_fixedFoundation = New System.Windows.Forms.CheckBox()
        Me.BTN_editCommonFoundation = New Elegant.Ui.Button()
        Me.LBL_boring = New System.Windows.Forms.Label()
        Me.CBX_CommonBoring = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CHBX_commonFoundation = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BTN_editPierDeckConn = New Elegant.Ui.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.nonprismTab = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.BTN_deleteColumn = New Elegant.Ui.Button()
        Me.BTN_addColumn = New Elegant.Ui.Button()
        Me.DGV_columns = New System.Windows.Forms.DataGridView()
        Me.DeleteSection = New System.Windows.Forms.Button()
        Me.AddSection = New System.Windows.Forms.Button()
        Me.LSB_piercomponents = New System.Windows.Forms.ListBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.addpiercopy = New System.Windows.Forms.Button()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.foundation = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.nonprismTab.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        CType(Me.DGV_columns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox7
        '
        Me.GroupBox7.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox7.Controls.Add(Me.BTNCancel)
        Me.GroupBox7.Controls.Add(Me.BTNOk)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox7.Location = New System.Drawing.Point(0, 497)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(1109, 53)
        Me.GroupBox7.TabIndex = 16
        Me.GroupBox7.TabStop = False
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "44e7e1f9-5c0c-4754-93fa-8e889259e7ae"
        Me.BTNCancel.Location = New System.Drawing.Point(1025, 16)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 23)
        Me.BTNCancel.TabIndex = 47
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "7c6dba74-da98-4254-97d5-e825f13e8c91"
        Me.BTNOk.Location = New System.Drawing.Point(940, 16)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 23)
        Me.BTNOk.TabIndex = 46
        Me.BTNOk.Text = "OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox8)
        Me.GroupBox1.Controls.Add(Me.GroupBox5)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(257, 478)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Label8)
        Me.GroupBox8.Controls.Add(Me.TXT_sectionName)
        Me.GroupBox8.Controls.Add(Me.Label7)
        Me.GroupBox8.Controls.Add(Me.TXB_pierangle)
        Me.GroupBox8.Controls.Add(Me.CHBX_AlignWithDeck)
        Me.GroupBox8.Controls.Add(Me.LBL_angle)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox8.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(251, 116)
        Me.GroupBox8.TabIndex = 22
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Pier Properties"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(17, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(61, 26)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Component" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " Name:"
        Me.Label8.UseWaitCursor = True
        '
        'TXT_sectionName
        '
        Me.TXT_sectionName.Location = New System.Drawing.Point(89, 22)
        Me.TXT_sectionName.Name = "TXT_sectionName"
        Me.TXT_sectionName.Size = New System.Drawing.Size(156, 20)
        Me.TXT_sectionName.TabIndex = 22
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(17, 54)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(182, 13)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "Align Pier angle with Deck curvature:"
        Me.Label7.UseWaitCursor = True
        '
        'TXB_pierangle
        '
        Me.TXB_pierangle.Location = New System.Drawing.Point(124, 76)
        Me.TXB_pierangle.Name = "TXB_pierangle"
        Me.TXB_pierangle.Size = New System.Drawing.Size(70, 20)
        Me.TXB_pierangle.TabIndex = 18
        '
        'CHBX_AlignWithDeck
        '
        Me.CHBX_AlignWithDeck.AutoSize = True
        Me.CHBX_AlignWithDeck.Location = New System.Drawing.Point(206, 53)
        Me.CHBX_AlignWithDeck.Name = "CHBX_AlignWithDeck"
        Me.CHBX_AlignWithDeck.Size = New System.Drawing.Size(15, 14)
        Me.CHBX_AlignWithDeck.TabIndex = 20
        Me.CHBX_AlignWithDeck.UseVisualStyleBackColor = True
        '
        'LBL_angle
        '
        Me.LBL_angle.AutoSize = True
        Me.LBL_angle.Location = New System.Drawing.Point(22, 79)
        Me.LBL_angle.Name = "LBL_angle"
        Me.LBL_angle.Size = New System.Drawing.Size(85, 13)
        Me.LBL_angle.TabIndex = 19
        Me.LBL_angle.Text = "Pier Angle (rad) :"
        Me.LBL_angle.UseWaitCursor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.BTN_editCapBeam)
        Me.GroupBox5.Controls.Add(Me.Label1)
        Me.GroupBox5.Controls.Add(Me.CHBX_hasCapBeam)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox5.Location = New System.Drawing.Point(3, 132)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(251, 93)
        Me.GroupBox5.TabIndex = 17
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Cap Beam Properties"
        '
        'BTN_editCapBeam
        '
        Me.BTN_editCapBeam.Id = "68ebbcc6-dc71-4f9d-842f-43709b376a81"
        Me.BTN_editCapBeam.Location = New System.Drawing.Point(66, 55)
        Me.BTN_editCapBeam.Name = "BTN_editCapBeam"
        Me.BTN_editCapBeam.Size = New System.Drawing.Size(109, 23)
        Me.BTN_editCapBeam.TabIndex = 50
        Me.BTN_editCapBeam.Text = "Edit Capbeam"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(68, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Has cap Beam:"
        Me.Label1.UseWaitCursor = True
        '
        'CHBX_hasCapBeam
        '
        Me.CHBX_hasCapBeam.AutoSize = True
        Me.CHBX_hasCapBeam.Location = New System.Drawing.Point(154, 27)
        Me.CHBX_hasCapBeam.Name = "CHBX_hasCapBeam"
        Me.CHBX_hasCapBeam.Size = New System.Drawing.Size(15, 14)
        Me.CHBX_hasCapBeam.TabIndex = 5
        Me.CHBX_hasCapBeam.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.CHBX_fixedFoundation)
        Me.GroupBox2.Controls.Add(Me.BTN_editCommonFoundation)
        Me.GroupBox2.Controls.Add(Me.LBL_boring)
        Me.GroupBox2.Controls.Add(Me.CBX_CommonBoring)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.CHBX_commonFoundation)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox2.Location = New System.Drawing.Point(3, 225)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(251, 174)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Foundation Properties"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 13)
        Me.Label3.TabIndex = 51
        Me.Label3.Text = "Fixed Pier at bottom:"
        Me.Label3.UseWaitCursor = True
        '
        'CHBX_fixedFoundation
        '
        Me.CHBX_fixedFoundation.AutoSize = True
        Me.CHBX_fixedFoundation.Location = New System.Drawing.Point(174, 40)
        Me.CHBX_fixedFoundation.Name = "CHBX_fixedFoundation"
        Me.CHBX_fixedFoundation.Size = New System.Drawing.Size(15, 14)
        Me.CHBX_fixedFoundation.TabIndex = 50
        Me.CHBX_fixedFoundation.UseVisualStyleBackColor = True
        '
        'BTN_editCommonFoundation
        '
        Me.BTN_editCommonFoundation.Id = "7ab16b0d-abe9-42b8-89ac-093c335ce5a0"
        Me.BTN_editCommonFoundation.Location = New System.Drawing.Point(66, 106)
        Me.BTN_editCommonFoundation.Name = "BTN_editCommonFoundation"
        Me.BTN_editCommonFoundation.Size = New System.Drawing.Size(109, 23)
        Me.BTN_editCommonFoundation.TabIndex = 49
        Me.BTN_editCommonFoundation.Text = "Edit foundation"
        '
        'LBL_boring
        '
        Me.LBL_boring.AutoSize = True
        Me.LBL_boring.Location = New System.Drawing.Point(17, 141)
        Me.LBL_boring.Name = "LBL_boring"
        Me.LBL_boring.Size = New System.Drawing.Size(105, 13)
        Me.LBL_boring.TabIndex = 8
        Me.LBL_boring.Text = "Boring at foundation:"
        Me.LBL_boring.UseWaitCursor = True
        '
        'CBX_CommonBoring
        '
        Me.CBX_CommonBoring.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_CommonBoring.FormattingEnabled = True
        Me.CBX_CommonBoring.Location = New System.Drawing.Point(128, 138)
        Me.CBX_CommonBoring.Name = "CBX_CommonBoring"
        Me.CBX_CommonBoring.Size = New System.Drawing.Size(96, 21)
        Me.CBX_CommonBoring.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(124, 26)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "All columns supported in " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "a common foundation:"
        Me.Label5.UseWaitCursor = True
        '
        'CHBX_commonFoundation
        '
        Me.CHBX_commonFoundation.AutoSize = True
        Me.CHBX_commonFoundation.Location = New System.Drawing.Point(174, 72)
        Me.CHBX_commonFoundation.Name = "CHBX_commonFoundation"
        Me.CHBX_commonFoundation.Size = New System.Drawing.Size(15, 14)
        Me.CHBX_commonFoundation.TabIndex = 5
        Me.CHBX_commonFoundation.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.BTN_editPierDeckConn)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox4.Location = New System.Drawing.Point(3, 399)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(251, 76)
        Me.GroupBox4.TabIndex = 14
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Pier to Deck Connection"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 13)
        Me.Label2.TabIndex = 49
        Me.Label2.Text = "Pier-deck Connection:"
        Me.Label2.UseWaitCursor = True
        '
        'BTN_editPierDeckConn
        '
        Me.BTN_editPierDeckConn.Id = "483ab778-e763-4fd2-9925-7227d7435f51"
        Me.BTN_editPierDeckConn.Location = New System.Drawing.Point(133, 29)
        Me.BTN_editPierDeckConn.Name = "BTN_editPierDeckConn"
        Me.BTN_editPierDeckConn.Size = New System.Drawing.Size(56, 23)
        Me.BTN_editPierDeckConn.TabIndex = 48
        Me.BTN_editPierDeckConn.Text = "Edit"
        '
        'GroupBox6
        '
        Me.GroupBox6.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox6.Controls.Add(Me.GroupBox3)
        Me.GroupBox6.Controls.Add(Me.GroupBox1)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox6.Location = New System.Drawing.Point(123, 0)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(590, 497)
        Me.GroupBox6.TabIndex = 17
        Me.GroupBox6.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TabControl1)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox3.Location = New System.Drawing.Point(260, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(316, 478)
        Me.GroupBox3.TabIndex = 14
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Section Properties"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.nonprismTab)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 16)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(310, 459)
        Me.TabControl1.TabIndex = 3
        '
        'nonprismTab
        '
        Me.nonprismTab.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.nonprismTab.Controls.Add(Me.GroupBox9)
        Me.nonprismTab.Controls.Add(Me.DGV_columns)
        Me.nonprismTab.Location = New System.Drawing.Point(4, 22)
        Me.nonprismTab.Name = "nonprismTab"
        Me.nonprismTab.Padding = New System.Windows.Forms.Padding(3)
        Me.nonprismTab.Size = New System.Drawing.Size(302, 433)
        Me.nonprismTab.TabIndex = 0
        Me.nonprismTab.Text = "Columns"
        '
        'GroupBox9
        '
        Me.GroupBox9.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox9.Controls.Add(Me.BTN_deleteColumn)
        Me.GroupBox9.Controls.Add(Me.BTN_addColumn)
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox9.Location = New System.Drawing.Point(3, 375)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(296, 55)
        Me.GroupBox9.TabIndex = 3
        Me.GroupBox9.TabStop = False
        '
        'BTN_deleteColumn
        '
        Me.BTN_deleteColumn.Id = "07cfbf7d-29c9-44ed-93a3-031b709300df"
        Me.BTN_deleteColumn.Location = New System.Drawing.Point(157, 16)
        Me.BTN_deleteColumn.Name = "BTN_deleteColumn"
        Me.BTN_deleteColumn.Size = New System.Drawing.Size(109, 23)
        Me.BTN_deleteColumn.TabIndex = 60
        Me.BTN_deleteColumn.Text = "Delete Column"
        '
        'BTN_addColumn
        '
        Me.BTN_addColumn.Id = "d6dde801-8c37-4259-bb5a-1963773993e9"
        Me.BTN_addColumn.Location = New System.Drawing.Point(35, 16)
        Me.BTN_addColumn.Name = "BTN_addColumn"
        Me.BTN_addColumn.Size = New System.Drawing.Size(109, 23)
        Me.BTN_addColumn.TabIndex = 59
        Me.BTN_addColumn.Text = "Add Column"
        '
        'DGV_columns
        '
        Me.DGV_columns.AllowUserToAddRows = False
        Me.DGV_columns.AllowUserToDeleteRows = False
        Me.DGV_columns.AllowUserToResizeColumns = False
        Me.DGV_columns.AllowUserToResizeRows = False
        Me.DGV_columns.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_columns.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_columns.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.Column2, Me.foundation})
        Me.DGV_columns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_columns.Location = New System.Drawing.Point(3, 3)
        Me.DGV_columns.Name = "DGV_columns"
        Me.DGV_columns.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_columns.Size = New System.Drawing.Size(296, 427)
        Me.DGV_columns.TabIndex = 2
        '
        'DeleteSection
        '
        Me.DeleteSection.Location = New System.Drawing.Point(12, 468)
        Me.DeleteSection.Name = "DeleteSection"
        Me.DeleteSection.Size = New System.Drawing.Size(105, 23)
        Me.DeleteSection.TabIndex = 4
        Me.DeleteSection.Text = "Delete Pier"
        Me.DeleteSection.UseVisualStyleBackColor = True
        '
        'AddSection
        '
        Me.AddSection.Location = New System.Drawing.Point(12, 410)
        Me.AddSection.Name = "AddSection"
        Me.AddSection.Size = New System.Drawing.Size(105, 23)
        Me.AddSection.TabIndex = 3
        Me.AddSection.Text = "add Pier"
        Me.AddSection.UseVisualStyleBackColor = True
        '
        'LSB_piercomponents
        '
        Me.LSB_piercomponents.Dock = System.Windows.Forms.DockStyle.Top
        Me.LSB_piercomponents.FormattingEnabled = True
        Me.LSB_piercomponents.Location = New System.Drawing.Point(3, 16)
        Me.LSB_piercomponents.Name = "LSB_piercomponents"
        Me.LSB_piercomponents.Size = New System.Drawing.Size(117, 381)
        Me.LSB_piercomponents.TabIndex = 0
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.addpiercopy)
        Me.GroupBox10.Controls.Add(Me.DeleteSection)
        Me.GroupBox10.Controls.Add(Me.AddSection)
        Me.GroupBox10.Controls.Add(Me.LSB_piercomponents)
        Me.GroupBox10.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox10.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(123, 497)
        Me.GroupBox10.TabIndex = 18
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Pier Components"
        '
        'addpiercopy
        '
        Me.addpiercopy.Location = New System.Drawing.Point(12, 439)
        Me.addpiercopy.Name = "addpiercopy"
        Me.addpiercopy.Size = New System.Drawing.Size(105, 23)
        Me.addpiercopy.TabIndex = 5
        Me.addpiercopy.Text = "add Pier Copy"
        Me.addpiercopy.UseVisualStyleBackColor = True
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.PictureBox1)
        Me.GroupBox11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox11.Location = New System.Drawing.Point(713, 0)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(396, 497)
        Me.GroupBox11.TabIndex = 26
        Me.GroupBox11.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(390, 478)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Distance from mid:"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column"
        Me.Column2.Name = "Column2"
        Me.Column2.Text = "Edit"
        '
        'foundation
        '
        Me.foundation.HeaderText = "foundation"
        Me.foundation.Name = "foundation"
        Me.foundation.Text = "Edit"
        '
        'Form_pierComponentEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1109, 550)
        Me.Controls.Add(Me.GroupBox11)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox10)
        Me.Controls.Add(Me.GroupBox7)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_pierComponentEdit"
        Me.ShowIcon = False
        Me.Text = "Form_pierComponentEdit"
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.nonprismTab.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        CType(Me.DGV_columns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox11.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CHBX_commonFoundation As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents nonprismTab As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV_columns As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CHBX_hasCapBeam As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXB_pierangle As System.Windows.Forms.TextBox
    Friend WithEvents CHBX_AlignWithDeck As System.Windows.Forms.CheckBox
    Friend WithEvents LBL_angle As System.Windows.Forms.Label
    Friend WithEvents LBL_boring As System.Windows.Forms.Label
    Friend WithEvents CBX_CommonBoring As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_deleteColumn As Elegant.Ui.Button
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents BTN_editCapBeam As Elegant.Ui.Button
    Friend WithEvents BTN_editCommonFoundation As Elegant.Ui.Button
    Friend WithEvents BTN_editPierDeckConn As Elegant.Ui.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DeleteSection As System.Windows.Forms.Button
    Friend WithEvents AddSection As System.Windows.Forms.Button
    Friend WithEvents LSB_piercomponents As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CHBX_fixedFoundation As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_sectionName As System.Windows.Forms.TextBox
    Friend WithEvents BTN_addColumn As Elegant.Ui.Button
    Friend WithEvents addpiercopy As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents foundation As System.Windows.Forms.DataGridViewButtonColumn
End Class
