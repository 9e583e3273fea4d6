<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_stageProperties3DfEM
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
        Me.Pnl_dynamic = New System.Windows.Forms.Panel()
        Me.Label8 = New Elegant.Ui.Label()
        Me.TXT_dynaDt = New Elegant.Ui.TextBox()
        Me.Label7 = New Elegant.Ui.Label()
        Me.TXT_dynaN = New Elegant.Ui.TextBox()
        Me.Label3 = New Elegant.Ui.Label()
        Me.Pnl_consolidation = New System.Windows.Forms.Panel()
        Me.Label9 = New Elegant.Ui.Label()
        Me.TXT_consolidationDT = New Elegant.Ui.TextBox()
        Me.Label10 = New Elegant.Ui.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CHK_ArcLength = New System.Windows.Forms.CheckBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.TXT_overRelaxation = New Elegant.Ui.TextBox()
        Me.Label16 = New Elegant.Ui.Label()
        Me.TXT_MaxIt = New Elegant.Ui.TextBox()
        Me.Label15 = New Elegant.Ui.Label()
        Me.TXT_DesiredMinIt = New Elegant.Ui.TextBox()
        Me.Label14 = New Elegant.Ui.Label()
        Me.TXT_DesiredMaxIt = New Elegant.Ui.TextBox()
        Me.Label12 = New Elegant.Ui.Label()
        Me.CBX_substepmethod = New System.Windows.Forms.ComboBox()
        Me.Label11 = New Elegant.Ui.Label()
        Me.CHK_combineAlgos = New System.Windows.Forms.CheckBox()
        Me.CBX_Algorithm = New System.Windows.Forms.ComboBox()
        Me.Label13 = New Elegant.Ui.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.TXT_SubstepRelativeTol = New Elegant.Ui.TextBox()
        Me.Label5 = New Elegant.Ui.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TXT_InitialSubstepIncrement = New Elegant.Ui.TextBox()
        Me.Label4 = New Elegant.Ui.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CBX_AnalysisType = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.CBX_ApplyStage = New System.Windows.Forms.ComboBox()
        Me.PAN_ApplyToStages = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_Stage2 = New System.Windows.Forms.ComboBox()
        Me.CBX_Stage1 = New System.Windows.Forms.ComboBox()
        Me.RB_Apply_FromStageToStage = New System.Windows.Forms.RadioButton()
        Me.RB_Apply_ToStage = New System.Windows.Forms.RadioButton()
        Me.RB_ApplyToAll = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.CHK_UseMinC = New System.Windows.Forms.CheckBox()
        Me.GRB_MIN_C = New System.Windows.Forms.GroupBox()
        Me.LAB_c1 = New Elegant.Ui.Label()
        Me.TXT_minC = New Elegant.Ui.TextBox()
        Me.Label18 = New Elegant.Ui.Label()
        Me.Pnl_dynamic.SuspendLayout()
        Me.Pnl_consolidation.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PAN_ApplyToStages.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GRB_MIN_C.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pnl_dynamic
        '
        Me.Pnl_dynamic.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Pnl_dynamic.Controls.Add(Me.Label8)
        Me.Pnl_dynamic.Controls.Add(Me.TXT_dynaDt)
        Me.Pnl_dynamic.Controls.Add(Me.Label7)
        Me.Pnl_dynamic.Controls.Add(Me.TXT_dynaN)
        Me.Pnl_dynamic.Controls.Add(Me.Label3)
        Me.Pnl_dynamic.Dock = System.Windows.Forms.DockStyle.Top
        Me.Pnl_dynamic.Location = New System.Drawing.Point(0, 404)
        Me.Pnl_dynamic.Name = "Pnl_dynamic"
        Me.Pnl_dynamic.Size = New System.Drawing.Size(607, 45)
        Me.Pnl_dynamic.TabIndex = 58
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(517, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(22, 18)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "sec"
        Me.Label8.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_dynaDt
        '
        Me.TXT_dynaDt.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_dynaDt.Id = "fd9f0ad3-7ac9-4294-81a5-3049ef6a3386"
        Me.TXT_dynaDt.Location = New System.Drawing.Point(455, 13)
        Me.TXT_dynaDt.Name = "TXT_dynaDt"
        Me.TXT_dynaDt.Size = New System.Drawing.Size(56, 21)
        Me.TXT_dynaDt.TabIndex = 20
        Me.TXT_dynaDt.TextEditorWidth = 50
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(316, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(134, 18)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Time step duration dt:"
        Me.Label7.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_dynaN
        '
        Me.TXT_dynaN.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_dynaN.Id = "258ae576-10d0-4213-808c-ed9b05c2dd8f"
        Me.TXT_dynaN.Location = New System.Drawing.Point(233, 13)
        Me.TXT_dynaN.Name = "TXT_dynaN"
        Me.TXT_dynaN.Size = New System.Drawing.Size(56, 21)
        Me.TXT_dynaN.TabIndex = 18
        Me.TXT_dynaN.TextEditorWidth = 50
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(47, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(181, 18)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Number of Time steps N:"
        Me.Label3.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Pnl_consolidation
        '
        Me.Pnl_consolidation.BackColor = System.Drawing.Color.Transparent
        Me.Pnl_consolidation.Controls.Add(Me.Label9)
        Me.Pnl_consolidation.Controls.Add(Me.TXT_consolidationDT)
        Me.Pnl_consolidation.Controls.Add(Me.Label10)
        Me.Pnl_consolidation.Dock = System.Windows.Forms.DockStyle.Top
        Me.Pnl_consolidation.Location = New System.Drawing.Point(0, 362)
        Me.Pnl_consolidation.Name = "Pnl_consolidation"
        Me.Pnl_consolidation.Size = New System.Drawing.Size(607, 42)
        Me.Pnl_consolidation.TabIndex = 59
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(295, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(32, 18)
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "Days"
        Me.Label9.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_consolidationDT
        '
        Me.TXT_consolidationDT.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_consolidationDT.Id = "8cdcbd78-8024-4a51-9fa2-df1d04bfe6d9"
        Me.TXT_consolidationDT.Location = New System.Drawing.Point(233, 13)
        Me.TXT_consolidationDT.Name = "TXT_consolidationDT"
        Me.TXT_consolidationDT.Size = New System.Drawing.Size(56, 21)
        Me.TXT_consolidationDT.TabIndex = 20
        Me.TXT_consolidationDT.TextEditorWidth = 50
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(47, 16)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(181, 18)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "Time step duration dt:"
        Me.Label10.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.CHK_ArcLength)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 332)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(607, 30)
        Me.Panel2.TabIndex = 57
        '
        'CHK_ArcLength
        '
        Me.CHK_ArcLength.BackColor = System.Drawing.Color.Transparent
        Me.CHK_ArcLength.Location = New System.Drawing.Point(108, 5)
        Me.CHK_ArcLength.Name = "CHK_ArcLength"
        Me.CHK_ArcLength.Size = New System.Drawing.Size(181, 22)
        Me.CHK_ArcLength.TabIndex = 0
        Me.CHK_ArcLength.Text = "Enable arc length control"
        Me.CHK_ArcLength.UseVisualStyleBackColor = False
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.Transparent
        Me.Panel6.Controls.Add(Me.GRB_MIN_C)
        Me.Panel6.Controls.Add(Me.CHK_UseMinC)
        Me.Panel6.Controls.Add(Me.TXT_overRelaxation)
        Me.Panel6.Controls.Add(Me.Label16)
        Me.Panel6.Controls.Add(Me.TXT_MaxIt)
        Me.Panel6.Controls.Add(Me.Label15)
        Me.Panel6.Controls.Add(Me.TXT_DesiredMinIt)
        Me.Panel6.Controls.Add(Me.Label14)
        Me.Panel6.Controls.Add(Me.TXT_DesiredMaxIt)
        Me.Panel6.Controls.Add(Me.Label12)
        Me.Panel6.Controls.Add(Me.CBX_substepmethod)
        Me.Panel6.Controls.Add(Me.Label11)
        Me.Panel6.Controls.Add(Me.CHK_combineAlgos)
        Me.Panel6.Controls.Add(Me.CBX_Algorithm)
        Me.Panel6.Controls.Add(Me.Label13)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 110)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(607, 222)
        Me.Panel6.TabIndex = 60
        '
        'TXT_overRelaxation
        '
        Me.TXT_overRelaxation.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_overRelaxation.Id = "09169fd4-2a42-4adb-8ef2-50545cc0fb3b"
        Me.TXT_overRelaxation.Location = New System.Drawing.Point(233, 192)
        Me.TXT_overRelaxation.Name = "TXT_overRelaxation"
        Me.TXT_overRelaxation.Size = New System.Drawing.Size(78, 21)
        Me.TXT_overRelaxation.TabIndex = 31
        Me.TXT_overRelaxation.TextEditorWidth = 72
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(101, 192)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(131, 18)
        Me.Label16.TabIndex = 30
        Me.Label16.Text = "Over-relaxation factor:"
        Me.Label16.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_MaxIt
        '
        Me.TXT_MaxIt.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_MaxIt.Id = "3afdc702-a473-49b5-9552-06d2db243beb"
        Me.TXT_MaxIt.Location = New System.Drawing.Point(233, 106)
        Me.TXT_MaxIt.Name = "TXT_MaxIt"
        Me.TXT_MaxIt.Size = New System.Drawing.Size(78, 21)
        Me.TXT_MaxIt.TabIndex = 29
        Me.TXT_MaxIt.TextEditorWidth = 72
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(70, 108)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(162, 18)
        Me.Label15.TabIndex = 28
        Me.Label15.Text = "Max. iterations per substep:"
        Me.Label15.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DesiredMinIt
        '
        Me.TXT_DesiredMinIt.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_DesiredMinIt.Id = "b2e60579-0c48-4ed5-8767-13cf677d72d9"
        Me.TXT_DesiredMinIt.Location = New System.Drawing.Point(233, 166)
        Me.TXT_DesiredMinIt.Name = "TXT_DesiredMinIt"
        Me.TXT_DesiredMinIt.Size = New System.Drawing.Size(78, 21)
        Me.TXT_DesiredMinIt.TabIndex = 27
        Me.TXT_DesiredMinIt.TextEditorWidth = 72
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(68, 166)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(164, 18)
        Me.Label14.TabIndex = 26
        Me.Label14.Text = "Desired Minimum iterations:"
        Me.Label14.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DesiredMaxIt
        '
        Me.TXT_DesiredMaxIt.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_DesiredMaxIt.Id = "93d462d3-7164-4ad5-bb60-1aa16d79148c"
        Me.TXT_DesiredMaxIt.Location = New System.Drawing.Point(233, 137)
        Me.TXT_DesiredMaxIt.Name = "TXT_DesiredMaxIt"
        Me.TXT_DesiredMaxIt.Size = New System.Drawing.Size(78, 21)
        Me.TXT_DesiredMaxIt.TabIndex = 25
        Me.TXT_DesiredMaxIt.TextEditorWidth = 72
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(64, 139)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(168, 18)
        Me.Label12.TabIndex = 24
        Me.Label12.Text = "Desired Maximum iterations:"
        Me.Label12.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_substepmethod
        '
        Me.CBX_substepmethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_substepmethod.FormattingEnabled = True
        Me.CBX_substepmethod.Items.AddRange(New Object() {"constant substep with decrease option", "out of iteration adaptive substeping", "within iteration adaptive substeping"})
        Me.CBX_substepmethod.Location = New System.Drawing.Point(233, 78)
        Me.CBX_substepmethod.Name = "CBX_substepmethod"
        Me.CBX_substepmethod.Size = New System.Drawing.Size(272, 21)
        Me.CBX_substepmethod.TabIndex = 23
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(100, 79)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(127, 18)
        Me.Label11.TabIndex = 22
        Me.Label11.Text = "Substepping method:"
        Me.Label11.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_combineAlgos
        '
        Me.CHK_combineAlgos.BackColor = System.Drawing.Color.Transparent
        Me.CHK_combineAlgos.Location = New System.Drawing.Point(101, 50)
        Me.CHK_combineAlgos.Name = "CHK_combineAlgos"
        Me.CHK_combineAlgos.Size = New System.Drawing.Size(181, 22)
        Me.CHK_combineAlgos.TabIndex = 21
        Me.CHK_combineAlgos.Text = "Combine different Algorithms"
        Me.CHK_combineAlgos.UseVisualStyleBackColor = False
        '
        'CBX_Algorithm
        '
        Me.CBX_Algorithm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Algorithm.FormattingEnabled = True
        Me.CBX_Algorithm.Items.AddRange(New Object() {"Linesearch Newton", "Modified Newton", "Krylov Newton"})
        Me.CBX_Algorithm.Location = New System.Drawing.Point(233, 15)
        Me.CBX_Algorithm.Name = "CBX_Algorithm"
        Me.CBX_Algorithm.Size = New System.Drawing.Size(191, 21)
        Me.CBX_Algorithm.TabIndex = 20
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(44, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(181, 18)
        Me.Label13.TabIndex = 17
        Me.Label13.Text = "Non linear solver algorithm:"
        Me.Label13.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.Transparent
        Me.Panel4.Controls.Add(Me.TXT_SubstepRelativeTol)
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 80)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(607, 30)
        Me.Panel4.TabIndex = 55
        '
        'TXT_SubstepRelativeTol
        '
        Me.TXT_SubstepRelativeTol.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_SubstepRelativeTol.Id = "2101d58a-e1ff-4165-b849-be98faed72e2"
        Me.TXT_SubstepRelativeTol.Location = New System.Drawing.Point(233, 4)
        Me.TXT_SubstepRelativeTol.Name = "TXT_SubstepRelativeTol"
        Me.TXT_SubstepRelativeTol.Size = New System.Drawing.Size(56, 21)
        Me.TXT_SubstepRelativeTol.TabIndex = 11
        Me.TXT_SubstepRelativeTol.TextEditorWidth = 50
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(10, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(218, 16)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Substep relative tolerance"
        Me.Label5.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.TXT_InitialSubstepIncrement)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 50)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(607, 30)
        Me.Panel3.TabIndex = 54
        '
        'TXT_InitialSubstepIncrement
        '
        Me.TXT_InitialSubstepIncrement.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_InitialSubstepIncrement.Id = "9e0d4b50-bc0f-4ee5-be22-7c6f04d4a4aa"
        Me.TXT_InitialSubstepIncrement.Location = New System.Drawing.Point(233, 4)
        Me.TXT_InitialSubstepIncrement.Name = "TXT_InitialSubstepIncrement"
        Me.TXT_InitialSubstepIncrement.Size = New System.Drawing.Size(56, 21)
        Me.TXT_InitialSubstepIncrement.TabIndex = 11
        Me.TXT_InitialSubstepIncrement.TextEditorWidth = 50
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(10, 7)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(218, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Initial substep increment"
        Me.Label4.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label6)
        Me.Panel5.Controls.Add(Me.CBX_AnalysisType)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(607, 50)
        Me.Panel5.TabIndex = 56
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(103, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Stage Analysis Type"
        '
        'CBX_AnalysisType
        '
        Me.CBX_AnalysisType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_AnalysisType.FormattingEnabled = True
        Me.CBX_AnalysisType.Items.AddRange(New Object() {"Plastic Analysis", "Consolidation Analysis", "c-phi Reduction Analysis", "Time History Analysis"})
        Me.CBX_AnalysisType.Location = New System.Drawing.Point(9, 19)
        Me.CBX_AnalysisType.Name = "CBX_AnalysisType"
        Me.CBX_AnalysisType.Size = New System.Drawing.Size(417, 21)
        Me.CBX_AnalysisType.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.CBX_ApplyStage)
        Me.GroupBox1.Controls.Add(Me.PAN_ApplyToStages)
        Me.GroupBox1.Controls.Add(Me.RB_Apply_FromStageToStage)
        Me.GroupBox1.Controls.Add(Me.RB_Apply_ToStage)
        Me.GroupBox1.Controls.Add(Me.RB_ApplyToAll)
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 457)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(607, 164)
        Me.GroupBox1.TabIndex = 61
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Apply settings to stages"
        '
        'BTN_Cancel
        '
        Me.BTN_Cancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_Cancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_Cancel.Location = New System.Drawing.Point(526, 0)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(75, 38)
        Me.BTN_Cancel.TabIndex = 6
        Me.BTN_Cancel.Text = "Cancel"
        Me.BTN_Cancel.UseVisualStyleBackColor = False
        '
        'BTN_OK
        '
        Me.BTN_OK.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_OK.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_OK.Location = New System.Drawing.Point(433, 0)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(75, 38)
        Me.BTN_OK.TabIndex = 5
        Me.BTN_OK.Text = "OK"
        Me.BTN_OK.UseVisualStyleBackColor = False
        '
        'CBX_ApplyStage
        '
        Me.CBX_ApplyStage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_ApplyStage.Enabled = False
        Me.CBX_ApplyStage.FormattingEnabled = True
        Me.CBX_ApplyStage.Location = New System.Drawing.Point(140, 40)
        Me.CBX_ApplyStage.Name = "CBX_ApplyStage"
        Me.CBX_ApplyStage.Size = New System.Drawing.Size(289, 21)
        Me.CBX_ApplyStage.TabIndex = 4
        '
        'PAN_ApplyToStages
        '
        Me.PAN_ApplyToStages.Controls.Add(Me.Label2)
        Me.PAN_ApplyToStages.Controls.Add(Me.Label1)
        Me.PAN_ApplyToStages.Controls.Add(Me.CBX_Stage2)
        Me.PAN_ApplyToStages.Controls.Add(Me.CBX_Stage1)
        Me.PAN_ApplyToStages.Enabled = False
        Me.PAN_ApplyToStages.Location = New System.Drawing.Point(121, 67)
        Me.PAN_ApplyToStages.Name = "PAN_ApplyToStages"
        Me.PAN_ApplyToStages.Size = New System.Drawing.Size(320, 50)
        Me.PAN_ApplyToStages.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(3, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 19)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "To stage"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 19)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "From stage"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Stage2
        '
        Me.CBX_Stage2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage2.FormattingEnabled = True
        Me.CBX_Stage2.Location = New System.Drawing.Point(89, 30)
        Me.CBX_Stage2.Name = "CBX_Stage2"
        Me.CBX_Stage2.Size = New System.Drawing.Size(219, 21)
        Me.CBX_Stage2.TabIndex = 6
        '
        'CBX_Stage1
        '
        Me.CBX_Stage1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Stage1.FormattingEnabled = True
        Me.CBX_Stage1.Location = New System.Drawing.Point(89, 3)
        Me.CBX_Stage1.Name = "CBX_Stage1"
        Me.CBX_Stage1.Size = New System.Drawing.Size(220, 21)
        Me.CBX_Stage1.TabIndex = 5
        '
        'RB_Apply_FromStageToStage
        '
        Me.RB_Apply_FromStageToStage.Location = New System.Drawing.Point(6, 67)
        Me.RB_Apply_FromStageToStage.Name = "RB_Apply_FromStageToStage"
        Me.RB_Apply_FromStageToStage.Size = New System.Drawing.Size(185, 20)
        Me.RB_Apply_FromStageToStage.TabIndex = 2
        Me.RB_Apply_FromStageToStage.Text = "Apply to stages"
        Me.RB_Apply_FromStageToStage.UseVisualStyleBackColor = True
        '
        'RB_Apply_ToStage
        '
        Me.RB_Apply_ToStage.Checked = True
        Me.RB_Apply_ToStage.Location = New System.Drawing.Point(6, 39)
        Me.RB_Apply_ToStage.Name = "RB_Apply_ToStage"
        Me.RB_Apply_ToStage.Size = New System.Drawing.Size(185, 21)
        Me.RB_Apply_ToStage.TabIndex = 1
        Me.RB_Apply_ToStage.TabStop = True
        Me.RB_Apply_ToStage.Text = "Apply to one stage"
        Me.RB_Apply_ToStage.UseVisualStyleBackColor = True
        '
        'RB_ApplyToAll
        '
        Me.RB_ApplyToAll.AutoSize = True
        Me.RB_ApplyToAll.Location = New System.Drawing.Point(6, 19)
        Me.RB_ApplyToAll.Name = "RB_ApplyToAll"
        Me.RB_ApplyToAll.Size = New System.Drawing.Size(110, 17)
        Me.RB_ApplyToAll.TabIndex = 0
        Me.RB_ApplyToAll.Text = "Apply to all stages"
        Me.RB_ApplyToAll.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTN_OK)
        Me.Panel1.Controls.Add(Me.Panel7)
        Me.Panel1.Controls.Add(Me.BTN_Cancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(3, 123)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(601, 38)
        Me.Panel1.TabIndex = 7
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel7.Location = New System.Drawing.Point(508, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(18, 38)
        Me.Panel7.TabIndex = 7
        '
        'CHK_UseMinC
        '
        Me.CHK_UseMinC.BackColor = System.Drawing.Color.Transparent
        Me.CHK_UseMinC.Location = New System.Drawing.Point(369, 104)
        Me.CHK_UseMinC.Name = "CHK_UseMinC"
        Me.CHK_UseMinC.Size = New System.Drawing.Size(226, 30)
        Me.CHK_UseMinC.TabIndex = 32
        Me.CHK_UseMinC.Text = "Specify min. cohesion for better convergence"
        Me.CHK_UseMinC.UseVisualStyleBackColor = False
        '
        'GRB_MIN_C
        '
        Me.GRB_MIN_C.Controls.Add(Me.LAB_c1)
        Me.GRB_MIN_C.Controls.Add(Me.TXT_minC)
        Me.GRB_MIN_C.Controls.Add(Me.Label18)
        Me.GRB_MIN_C.Location = New System.Drawing.Point(369, 140)
        Me.GRB_MIN_C.Name = "GRB_MIN_C"
        Me.GRB_MIN_C.Size = New System.Drawing.Size(235, 69)
        Me.GRB_MIN_C.TabIndex = 33
        Me.GRB_MIN_C.TabStop = False
        Me.GRB_MIN_C.Text = "Minimum cohesion (all stages)"
        Me.GRB_MIN_C.Visible = False
        '
        'LAB_c1
        '
        Me.LAB_c1.Location = New System.Drawing.Point(141, 28)
        Me.LAB_c1.Name = "LAB_c1"
        Me.LAB_c1.Size = New System.Drawing.Size(32, 18)
        Me.LAB_c1.TabIndex = 24
        Me.LAB_c1.Text = "Days"
        Me.LAB_c1.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_minC
        '
        Me.TXT_minC.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_minC.Id = "ad866cc9-94d7-4476-8b39-5b9f4aab2375"
        Me.TXT_minC.Location = New System.Drawing.Point(80, 27)
        Me.TXT_minC.Name = "TXT_minC"
        Me.TXT_minC.Size = New System.Drawing.Size(56, 21)
        Me.TXT_minC.TabIndex = 23
        Me.TXT_minC.TextEditorWidth = 50
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(-23, 27)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(95, 18)
        Me.Label18.TabIndex = 22
        Me.Label18.Text = "min c="
        Me.Label18.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'FRM_stageProperties3DfEM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(607, 621)
        Me.Controls.Add(Me.Pnl_dynamic)
        Me.Controls.Add(Me.Pnl_consolidation)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_stageProperties3DfEM"
        Me.ShowIcon = False
        Me.Text = "Stage properties 3D FEM"
        Me.Pnl_dynamic.ResumeLayout(False)
        Me.Pnl_dynamic.PerformLayout()
        Me.Pnl_consolidation.ResumeLayout(False)
        Me.Pnl_consolidation.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PAN_ApplyToStages.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GRB_MIN_C.ResumeLayout(False)
        Me.GRB_MIN_C.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Pnl_dynamic As Panel
    Friend WithEvents Label8 As Elegant.Ui.Label
    Friend WithEvents TXT_dynaDt As Elegant.Ui.TextBox
    Friend WithEvents Label7 As Elegant.Ui.Label
    Friend WithEvents TXT_dynaN As Elegant.Ui.TextBox
    Friend WithEvents Label3 As Elegant.Ui.Label
    Friend WithEvents Pnl_consolidation As Panel
    Friend WithEvents Label9 As Elegant.Ui.Label
    Friend WithEvents TXT_consolidationDT As Elegant.Ui.TextBox
    Friend WithEvents Label10 As Elegant.Ui.Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents CHK_ArcLength As CheckBox
    Friend WithEvents Panel6 As Panel
    Friend WithEvents TXT_overRelaxation As Elegant.Ui.TextBox
    Friend WithEvents Label16 As Elegant.Ui.Label
    Friend WithEvents TXT_MaxIt As Elegant.Ui.TextBox
    Friend WithEvents Label15 As Elegant.Ui.Label
    Friend WithEvents TXT_DesiredMinIt As Elegant.Ui.TextBox
    Friend WithEvents Label14 As Elegant.Ui.Label
    Friend WithEvents TXT_DesiredMaxIt As Elegant.Ui.TextBox
    Friend WithEvents Label12 As Elegant.Ui.Label
    Friend WithEvents CBX_substepmethod As ComboBox
    Friend WithEvents Label11 As Elegant.Ui.Label
    Friend WithEvents CHK_combineAlgos As CheckBox
    Friend WithEvents CBX_Algorithm As ComboBox
    Friend WithEvents Label13 As Elegant.Ui.Label
    Friend WithEvents Panel4 As Panel
    Friend WithEvents TXT_SubstepRelativeTol As Elegant.Ui.TextBox
    Friend WithEvents Label5 As Elegant.Ui.Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents TXT_InitialSubstepIncrement As Elegant.Ui.TextBox
    Friend WithEvents Label4 As Elegant.Ui.Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Label6 As Label
    Friend WithEvents CBX_AnalysisType As ComboBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents CBX_ApplyStage As ComboBox
    Friend WithEvents PAN_ApplyToStages As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents CBX_Stage2 As ComboBox
    Friend WithEvents CBX_Stage1 As ComboBox
    Friend WithEvents RB_Apply_FromStageToStage As RadioButton
    Friend WithEvents RB_Apply_ToStage As RadioButton
    Friend WithEvents RB_ApplyToAll As RadioButton
    Friend WithEvents BTN_Cancel As Button
    Friend WithEvents BTN_OK As Button
    Friend WithEvents GRB_MIN_C As GroupBox
    Friend WithEvents LAB_c1 As Elegant.Ui.Label
    Friend WithEvents TXT_minC As Elegant.Ui.TextBox
    Friend WithEvents Label18 As Elegant.Ui.Label
    Friend WithEvents CHK_UseMinC As CheckBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel7 As Panel
End Class
