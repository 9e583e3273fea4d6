<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_ExternalLoadImporter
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
        Me.BTNOk = New System.Windows.Forms.Button()
        Me.Panel6 = New Elegant.Ui.Panel()
        Me.BTNCancel = New System.Windows.Forms.Button()
        Me.GRB_GENERAL = New System.Windows.Forms.GroupBox()
        Me.CHK_PassAlltoSingleMat = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BTN_IMPORT = New Elegant.Ui.Button()
        Me.BTN_FILE = New Elegant.Ui.Button()
        Me.TXT_FILENAME = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_TYPE = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GRB_CONNECT = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_J = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_CASE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_CaseType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_STEPTYPE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_F1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_F2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_F3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_M1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_M2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_M3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DS_Index = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.COL_X = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Y = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Z = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DaldaDexTYPE = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.COL_DX = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        Me.GRB_GENERAL.SuspendLayout()
        Me.GRB_CONNECT.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 497)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1485, 32)
        Me.Panel1.TabIndex = 50
        '
        'BTNOk
        '
        Me.BTNOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Location = New System.Drawing.Point(1316, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 32)
        Me.BTNOk.TabIndex = 45
        Me.BTNOk.Text = "OK"
        Me.BTNOk.UseVisualStyleBackColor = False
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(1391, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(19, 32)
        Me.Panel6.TabIndex = 44
        Me.Panel6.Text = "Panel6"
        '
        'BTNCancel
        '
        Me.BTNCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Location = New System.Drawing.Point(1410, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 32)
        Me.BTNCancel.TabIndex = 46
        Me.BTNCancel.Text = "Cancel"
        Me.BTNCancel.UseVisualStyleBackColor = False
        '
        'GRB_GENERAL
        '
        Me.GRB_GENERAL.Controls.Add(Me.CHK_PassAlltoSingleMat)
        Me.GRB_GENERAL.Controls.Add(Me.Label3)
        Me.GRB_GENERAL.Controls.Add(Me.BTN_IMPORT)
        Me.GRB_GENERAL.Controls.Add(Me.BTN_FILE)
        Me.GRB_GENERAL.Controls.Add(Me.TXT_FILENAME)
        Me.GRB_GENERAL.Controls.Add(Me.Label2)
        Me.GRB_GENERAL.Controls.Add(Me.CBX_TYPE)
        Me.GRB_GENERAL.Controls.Add(Me.Label1)
        Me.GRB_GENERAL.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_GENERAL.Location = New System.Drawing.Point(0, 0)
        Me.GRB_GENERAL.Name = "GRB_GENERAL"
        Me.GRB_GENERAL.Size = New System.Drawing.Size(1485, 80)
        Me.GRB_GENERAL.TabIndex = 51
        Me.GRB_GENERAL.TabStop = False
        Me.GRB_GENERAL.Tag = ""
        Me.GRB_GENERAL.Text = "1. Specify how to import loads (file, SAP2000 API, ETABS etc)"
        '
        'CHK_PassAlltoSingleMat
        '
        Me.CHK_PassAlltoSingleMat.Location = New System.Drawing.Point(835, 50)
        Me.CHK_PassAlltoSingleMat.Name = "CHK_PassAlltoSingleMat"
        Me.CHK_PassAlltoSingleMat.Size = New System.Drawing.Size(273, 21)
        Me.CHK_PassAlltoSingleMat.TabIndex = 48
        Me.CHK_PassAlltoSingleMat.Text = "Pass all loads to single mat foundation"
        Me.CHK_PassAlltoSingleMat.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(1211, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(262, 42)
        Me.Label3.TabIndex = 47
        Me.Label3.Text = "DX and DY are offsets for matching coordinates to pile caps (footings). Thus the " &
    "local coordinates on the footing will be x+DX"
        '
        'BTN_IMPORT
        '
        Me.BTN_IMPORT.Id = "59026de1-5663-41fe-a541-d95dc81412bf"
        Me.BTN_IMPORT.Location = New System.Drawing.Point(732, 50)
        Me.BTN_IMPORT.Name = "BTN_IMPORT"
        Me.BTN_IMPORT.Size = New System.Drawing.Size(84, 20)
        Me.BTN_IMPORT.TabIndex = 5
        Me.BTN_IMPORT.Text = "Import"
        '
        'BTN_FILE
        '
        Me.BTN_FILE.Id = "665f0b68-419e-4dc2-b2a9-36d960e83e68"
        Me.BTN_FILE.Location = New System.Drawing.Point(629, 51)
        Me.BTN_FILE.Name = "BTN_FILE"
        Me.BTN_FILE.Size = New System.Drawing.Size(84, 18)
        Me.BTN_FILE.TabIndex = 4
        Me.BTN_FILE.Text = "Select file"
        '
        'TXT_FILENAME
        '
        Me.TXT_FILENAME.Location = New System.Drawing.Point(117, 50)
        Me.TXT_FILENAME.Name = "TXT_FILENAME"
        Me.TXT_FILENAME.Size = New System.Drawing.Size(505, 20)
        Me.TXT_FILENAME.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(99, 18)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Filename"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_TYPE
        '
        Me.CBX_TYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_TYPE.FormattingEnabled = True
        Me.CBX_TYPE.Items.AddRange(New Object() {"General TAB file", "SAP2000 API (V26)", "SAP2000 Exported tab delimited", "ETABS API (v22)", "ETABS Exported tab delimited", "Robot API (V2026)"})
        Me.CBX_TYPE.Location = New System.Drawing.Point(117, 23)
        Me.CBX_TYPE.Name = "CBX_TYPE"
        Me.CBX_TYPE.Size = New System.Drawing.Size(255, 21)
        Me.CBX_TYPE.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Import type"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GRB_CONNECT
        '
        Me.GRB_CONNECT.Controls.Add(Me.DGV)
        Me.GRB_CONNECT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_CONNECT.Location = New System.Drawing.Point(0, 80)
        Me.GRB_CONNECT.Name = "GRB_CONNECT"
        Me.GRB_CONNECT.Size = New System.Drawing.Size(1485, 417)
        Me.GRB_CONNECT.TabIndex = 52
        Me.GRB_CONNECT.TabStop = False
        Me.GRB_CONNECT.Text = "2. Imported data"
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.AllowUserToDeleteRows = False
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_J, Me.COL_CASE, Me.COL_CaseType, Me.COL_STEPTYPE, Me.COL_F1, Me.COL_F2, Me.COL_F3, Me.COL_M1, Me.COL_M2, Me.COL_M3, Me.COL_DS_Index, Me.COL_X, Me.COL_Y, Me.COL_Z, Me.COL_DaldaDexTYPE, Me.COL_DX, Me.COL_DY})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(1479, 398)
        Me.DGV.TabIndex = 0
        '
        'COL_J
        '
        Me.COL_J.HeaderText = "Joint"
        Me.COL_J.Name = "COL_J"
        Me.COL_J.ReadOnly = True
        Me.COL_J.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.COL_J.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_J.Width = 80
        '
        'COL_CASE
        '
        Me.COL_CASE.HeaderText = "Output case"
        Me.COL_CASE.Name = "COL_CASE"
        Me.COL_CASE.ReadOnly = True
        Me.COL_CASE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_CaseType
        '
        Me.COL_CaseType.HeaderText = "Case type"
        Me.COL_CaseType.Name = "COL_CaseType"
        Me.COL_CaseType.ReadOnly = True
        Me.COL_CaseType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_STEPTYPE
        '
        Me.COL_STEPTYPE.HeaderText = "Step type"
        Me.COL_STEPTYPE.Name = "COL_STEPTYPE"
        Me.COL_STEPTYPE.ReadOnly = True
        Me.COL_STEPTYPE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_STEPTYPE.Width = 80
        '
        'COL_F1
        '
        Me.COL_F1.HeaderText = "F1"
        Me.COL_F1.Name = "COL_F1"
        Me.COL_F1.ReadOnly = True
        Me.COL_F1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_F1.Width = 80
        '
        'COL_F2
        '
        Me.COL_F2.HeaderText = "F2"
        Me.COL_F2.Name = "COL_F2"
        Me.COL_F2.ReadOnly = True
        Me.COL_F2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_F2.Width = 80
        '
        'COL_F3
        '
        Me.COL_F3.HeaderText = "F3"
        Me.COL_F3.Name = "COL_F3"
        Me.COL_F3.ReadOnly = True
        Me.COL_F3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_F3.Width = 80
        '
        'COL_M1
        '
        Me.COL_M1.HeaderText = "M1"
        Me.COL_M1.Name = "COL_M1"
        Me.COL_M1.ReadOnly = True
        Me.COL_M1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_M1.Width = 80
        '
        'COL_M2
        '
        Me.COL_M2.HeaderText = "M2"
        Me.COL_M2.Name = "COL_M2"
        Me.COL_M2.ReadOnly = True
        Me.COL_M2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_M2.Width = 80
        '
        'COL_M3
        '
        Me.COL_M3.HeaderText = "M3"
        Me.COL_M3.Name = "COL_M3"
        Me.COL_M3.ReadOnly = True
        Me.COL_M3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_M3.Width = 80
        '
        'COL_DS_Index
        '
        Me.COL_DS_Index.HeaderText = "Import to"
        Me.COL_DS_Index.Name = "COL_DS_Index"
        '
        'COL_X
        '
        Me.COL_X.HeaderText = "X"
        Me.COL_X.Name = "COL_X"
        Me.COL_X.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_X.Width = 80
        '
        'COL_Y
        '
        Me.COL_Y.HeaderText = "Y"
        Me.COL_Y.Name = "COL_Y"
        Me.COL_Y.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Y.Width = 80
        '
        'COL_Z
        '
        Me.COL_Z.HeaderText = "Z"
        Me.COL_Z.Name = "COL_Z"
        Me.COL_Z.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Z.Width = 80
        '
        'COL_DaldaDexTYPE
        '
        Me.COL_DaldaDexTYPE.HeaderText = "Load applied to"
        Me.COL_DaldaDexTYPE.Items.AddRange(New Object() {"Single pile", "Pile cap (footing)"})
        Me.COL_DaldaDexTYPE.Name = "COL_DaldaDexTYPE"
        Me.COL_DaldaDexTYPE.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'COL_DX
        '
        Me.COL_DX.HeaderText = "DX"
        Me.COL_DX.Name = "COL_DX"
        Me.COL_DX.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_DX.Width = 60
        '
        'COL_DY
        '
        Me.COL_DY.HeaderText = "DY"
        Me.COL_DY.Name = "COL_DY"
        Me.COL_DY.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_DY.Width = 60
        '
        'FRM_ExternalLoadImporter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1485, 529)
        Me.Controls.Add(Me.GRB_CONNECT)
        Me.Controls.Add(Me.GRB_GENERAL)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "FRM_ExternalLoadImporter"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "External Load Importer"
        Me.Panel1.ResumeLayout(False)
        Me.GRB_GENERAL.ResumeLayout(False)
        Me.GRB_GENERAL.PerformLayout()
        Me.GRB_CONNECT.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents BTNOk As Button
    Friend WithEvents Panel6 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As Button
    Friend WithEvents GRB_GENERAL As GroupBox
    Friend WithEvents BTN_FILE As Elegant.Ui.Button
    Friend WithEvents TXT_FILENAME As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CBX_TYPE As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents BTN_IMPORT As Elegant.Ui.Button
    Friend WithEvents GRB_CONNECT As GroupBox
    Friend WithEvents DGV As DataGridView
    Friend WithEvents Label3 As Label
    Friend WithEvents COL_J As DataGridViewTextBoxColumn
    Friend WithEvents COL_CASE As DataGridViewTextBoxColumn
    Friend WithEvents COL_CaseType As DataGridViewTextBoxColumn
    Friend WithEvents COL_STEPTYPE As DataGridViewTextBoxColumn
    Friend WithEvents COL_F1 As DataGridViewTextBoxColumn
    Friend WithEvents COL_F2 As DataGridViewTextBoxColumn
    Friend WithEvents COL_F3 As DataGridViewTextBoxColumn
    Friend WithEvents COL_M1 As DataGridViewTextBoxColumn
    Friend WithEvents COL_M2 As DataGridViewTextBoxColumn
    Friend WithEvents COL_M3 As DataGridViewTextBoxColumn
    Friend WithEvents COL_DS_Index As DataGridViewComboBoxColumn
    Friend WithEvents COL_X As DataGridViewTextBoxColumn
    Friend WithEvents COL_Y As DataGridViewTextBoxColumn
    Friend WithEvents COL_Z As DataGridViewTextBoxColumn
    Friend WithEvents COL_DaldaDexTYPE As DataGridViewComboBoxColumn
    Friend WithEvents COL_DX As DataGridViewTextBoxColumn
    Friend WithEvents COL_DY As DataGridViewTextBoxColumn
    Friend WithEvents CHK_PassAlltoSingleMat As CheckBox
End Class
