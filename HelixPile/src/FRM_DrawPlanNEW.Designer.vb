<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_DrawPlanNew))
        Me.RightMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.R_ACT = New System.Windows.Forms.ToolStripMenuItem()
        Me.R_DEACT = New System.Windows.Forms.ToolStripMenuItem()
        Me.R_EDIT = New System.Windows.Forms.ToolStripMenuItem()
        Me.CTNM_Right = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CTNM_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.TLR_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TBC_Stages = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.STB = New System.Windows.Forms.StatusBar()
        Me.Stage = New System.Windows.Forms.StatusBarPanel()
        Me.X = New System.Windows.Forms.StatusBarPanel()
        Me.Y = New System.Windows.Forms.StatusBarPanel()
        Me.Command = New System.Windows.Forms.StatusBarPanel()
        Me.MouseIsOver = New System.Windows.Forms.StatusBarPanel()
        Me.UNITS = New System.Windows.Forms.StatusBarPanel()
        Me.Scale = New System.Windows.Forms.StatusBarPanel()
        Me.MTXT_Command = New System.Windows.Forms.MaskedTextBox()
        Me.SupportMenu = New System.Windows.Forms.ContextMenu()
        Me.ActivateSupport = New System.Windows.Forms.MenuItem()
        Me.DeactivateSupport = New System.Windows.Forms.MenuItem()
        Me.MNU_ActPrevious = New System.Windows.Forms.MenuItem()
        Me.MNU_DeactPreviousStage = New System.Windows.Forms.MenuItem()
        Me.EditSupport = New System.Windows.Forms.MenuItem()
        Me.PrestressSupport = New System.Windows.Forms.MenuItem()
        Me.Menu6 = New System.Windows.Forms.MenuItem()
        Me.ActivateFromStage = New System.Windows.Forms.MenuItem()
        Me.DeactivateFromStage = New System.Windows.Forms.MenuItem()
        Me.Menu7 = New System.Windows.Forms.MenuItem()
        Me.ActivateBeforeStage = New System.Windows.Forms.MenuItem()
        Me.DeactivateBeforeStage = New System.Windows.Forms.MenuItem()
        Me.Menu8 = New System.Windows.Forms.MenuItem()
        Me.ActivateAllStages = New System.Windows.Forms.MenuItem()
        Me.DeactivateAllStages = New System.Windows.Forms.MenuItem()
        Me.ShowXMLcalcs = New System.Windows.Forms.MenuItem()
        Me.MNU_ReplicateSupportLevel = New System.Windows.Forms.MenuItem()
        Me.MNU_OptStrutsFromExist = New System.Windows.Forms.MenuItem()
        Me.BTN_OptimizeCap = New System.Windows.Forms.ToolStripMenuItem()
        Me.RightMenu.SuspendLayout()
        Me.CTNM_Right.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TBC_Stages.SuspendLayout()
        CType(Me.Stage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.X, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Y, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Command, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MouseIsOver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UNITS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Scale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RightMenu
        '
        Me.RightMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.R_ACT, Me.R_DEACT, Me.R_EDIT, Me.BTN_OptimizeCap})
        Me.RightMenu.Name = "BuildingMenu"
        Me.RightMenu.Size = New System.Drawing.Size(223, 114)
        '
        'R_ACT
        '
        Me.R_ACT.Name = "R_ACT"
        Me.R_ACT.Size = New System.Drawing.Size(222, 22)
        Me.R_ACT.Text = "Activate"
        '
        'R_DEACT
        '
        Me.R_DEACT.Name = "R_DEACT"
        Me.R_DEACT.Size = New System.Drawing.Size(222, 22)
        Me.R_DEACT.Text = "Deactivate"
        '
        'R_EDIT
        '
        Me.R_EDIT.Name = "R_EDIT"
        Me.R_EDIT.Size = New System.Drawing.Size(222, 22)
        Me.R_EDIT.Text = "Edit"
        '
        'CTNM_Right
        '
        Me.CTNM_Right.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CTNM_Copy, Me.TLR_Print})
        Me.CTNM_Right.Name = "CTNM_Right"
        Me.CTNM_Right.Size = New System.Drawing.Size(139, 48)
        '
        'CTNM_Copy
        '
        Me.CTNM_Copy.Name = "CTNM_Copy"
        Me.CTNM_Copy.Size = New System.Drawing.Size(138, 22)
        Me.CTNM_Copy.Text = "Copy Image"
        '
        'TLR_Print
        '
        Me.TLR_Print.Name = "TLR_Print"
        Me.TLR_Print.Size = New System.Drawing.Size(138, 22)
        Me.TLR_Print.Text = "Print"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(258, 113)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(23, 22)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'TBC_Stages
        '
        Me.TBC_Stages.Controls.Add(Me.TabPage1)
        Me.TBC_Stages.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TBC_Stages.HotTrack = True
        Me.TBC_Stages.Location = New System.Drawing.Point(0, 404)
        Me.TBC_Stages.Name = "TBC_Stages"
        Me.TBC_Stages.SelectedIndex = 0
        Me.TBC_Stages.Size = New System.Drawing.Size(638, 21)
        Me.TBC_Stages.TabIndex = 21
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(630, 0)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Stage 0"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'STB
        '
        Me.STB.Location = New System.Drawing.Point(0, 425)
        Me.STB.Name = "STB"
        Me.STB.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.Stage, Me.X, Me.Y, Me.Command, Me.MouseIsOver, Me.UNITS, Me.Scale})
        Me.STB.ShowPanels = True
        Me.STB.Size = New System.Drawing.Size(638, 20)
        Me.STB.SizingGrip = False
        Me.STB.TabIndex = 22
        '
        'Stage
        '
        Me.Stage.Name = "Stage"
        Me.Stage.Width = 70
        '
        'X
        '
        Me.X.Name = "X"
        Me.X.Text = "X"
        Me.X.Width = 60
        '
        'Y
        '
        Me.Y.Name = "Y"
        Me.Y.Text = "Y"
        Me.Y.Width = 60
        '
        'Command
        '
        Me.Command.Name = "Command"
        Me.Command.Width = 330
        '
        'MouseIsOver
        '
        Me.MouseIsOver.Name = "MouseIsOver"
        Me.MouseIsOver.Width = 300
        '
        'UNITS
        '
        Me.UNITS.MinWidth = 30
        Me.UNITS.Name = "UNITS"
        Me.UNITS.Width = 80
        '
        'Scale
        '
        Me.Scale.MinWidth = 20
        Me.Scale.Name = "Scale"
        Me.Scale.Text = "SCL: "
        Me.Scale.Width = 60
        '
        'MTXT_Command
        '
        Me.MTXT_Command.BackColor = System.Drawing.Color.White
        Me.MTXT_Command.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MTXT_Command.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MTXT_Command.Location = New System.Drawing.Point(0, 445)
        Me.MTXT_Command.Margin = New System.Windows.Forms.Padding(0)
        Me.MTXT_Command.Name = "MTXT_Command"
        Me.MTXT_Command.Size = New System.Drawing.Size(638, 20)
        Me.MTXT_Command.TabIndex = 23
        '
        'SupportMenu
        '
        Me.SupportMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateSupport, Me.DeactivateSupport, Me.MNU_ActPrevious, Me.MNU_DeactPreviousStage, Me.EditSupport, Me.PrestressSupport, Me.Menu6, Me.Menu7, Me.Menu8, Me.ShowXMLcalcs, Me.MNU_ReplicateSupportLevel, Me.MNU_OptStrutsFromExist})
        '
        'ActivateSupport
        '
        Me.ActivateSupport.Index = 0
        Me.ActivateSupport.Text = "Activate"
        '
        'DeactivateSupport
        '
        Me.DeactivateSupport.Index = 1
        Me.DeactivateSupport.Text = "Deactivate"
        '
        'MNU_ActPrevious
        '
        Me.MNU_ActPrevious.Index = 2
        Me.MNU_ActPrevious.Text = "Activate on previous stage"
        '
        'MNU_DeactPreviousStage
        '
        Me.MNU_DeactPreviousStage.Index = 3
        Me.MNU_DeactPreviousStage.Text = "Deactivate on previous stage"
        '
        'EditSupport
        '
        Me.EditSupport.Index = 4
        Me.EditSupport.Text = "Edit Options"
        '
        'PrestressSupport
        '
        Me.PrestressSupport.Index = 5
        Me.PrestressSupport.Text = "Prestress"
        '
        'Menu6
        '
        Me.Menu6.Index = 6
        Me.Menu6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateFromStage, Me.DeactivateFromStage})
        Me.Menu6.Text = "from this Stage"
        '
        'ActivateFromStage
        '
        Me.ActivateFromStage.Index = 0
        Me.ActivateFromStage.Text = "Activate "
        '
        'DeactivateFromStage
        '
        Me.DeactivateFromStage.Index = 1
        Me.DeactivateFromStage.Text = "Deactivate"
        '
        'Menu7
        '
        Me.Menu7.Index = 7
        Me.Menu7.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateBeforeStage, Me.DeactivateBeforeStage})
        Me.Menu7.Text = "this Stage and Before"
        '
        'ActivateBeforeStage
        '
        Me.ActivateBeforeStage.Index = 0
        Me.ActivateBeforeStage.Text = "Activate"
        '
        'DeactivateBeforeStage
        '
        Me.DeactivateBeforeStage.Index = 1
        Me.DeactivateBeforeStage.Text = "Deactivate"
        '
        'Menu8
        '
        Me.Menu8.Index = 8
        Me.Menu8.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateAllStages, Me.DeactivateAllStages})
        Me.Menu8.Text = "All Stages"
        '
        'ActivateAllStages
        '
        Me.ActivateAllStages.Index = 0
        Me.ActivateAllStages.Text = "Activate"
        '
        'DeactivateAllStages
        '
        Me.DeactivateAllStages.Index = 1
        Me.DeactivateAllStages.Text = "Deactivate"
        '
        'ShowXMLcalcs
        '
        Me.ShowXMLcalcs.Index = 9
        Me.ShowXMLcalcs.Text = "Show calculations"
        '
        'MNU_ReplicateSupportLevel
        '
        Me.MNU_ReplicateSupportLevel.Index = 10
        Me.MNU_ReplicateSupportLevel.Text = "Replicate level"
        '
        'MNU_OptStrutsFromExist
        '
        Me.MNU_OptStrutsFromExist.Index = 11
        Me.MNU_OptStrutsFromExist.Text = "Optimize from existing sections"
        '
        'BTN_OptimizeCap
        '
        Me.BTN_OptimizeCap.Name = "BTN_OptimizeCap"
        Me.BTN_OptimizeCap.Size = New System.Drawing.Size(222, 22)
        Me.BTN_OptimizeCap.Text = "Optimize cap reinforcement"
        '
        'FRM_DrawPlanNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Controls.Add(Me.TBC_Stages)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.STB)
        Me.Controls.Add(Me.MTXT_Command)
        Me.Name = "FRM_DrawPlanNew"
        Me.Size = New System.Drawing.Size(638, 465)
        Me.RightMenu.ResumeLayout(False)
        Me.CTNM_Right.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TBC_Stages.ResumeLayout(False)
        CType(Me.Stage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.X, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Y, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Command, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MouseIsOver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UNITS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Scale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RightMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents R_ACT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents R_DEACT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents R_EDIT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CTNM_Right As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CTNM_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TLR_Print As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TBC_Stages As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents STB As System.Windows.Forms.StatusBar
    Friend WithEvents Stage As System.Windows.Forms.StatusBarPanel
    Friend WithEvents X As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Y As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Command As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MouseIsOver As System.Windows.Forms.StatusBarPanel
    Friend WithEvents LEVEL As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Scale As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MTXT_Command As System.Windows.Forms.MaskedTextBox
    Friend WithEvents UNITS As System.Windows.Forms.StatusBarPanel
    Friend WithEvents SupportMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ActivateSupport As System.Windows.Forms.MenuItem
    Friend WithEvents DeactivateSupport As System.Windows.Forms.MenuItem
    Friend WithEvents EditSupport As System.Windows.Forms.MenuItem
    Friend WithEvents PrestressSupport As System.Windows.Forms.MenuItem
    Friend WithEvents Menu6 As System.Windows.Forms.MenuItem
    Friend WithEvents ActivateFromStage As System.Windows.Forms.MenuItem
    Friend WithEvents DeactivateFromStage As System.Windows.Forms.MenuItem
    Friend WithEvents Menu7 As System.Windows.Forms.MenuItem
    Friend WithEvents ActivateBeforeStage As System.Windows.Forms.MenuItem
    Friend WithEvents DeactivateBeforeStage As System.Windows.Forms.MenuItem
    Friend WithEvents Menu8 As System.Windows.Forms.MenuItem
    Friend WithEvents ActivateAllStages As System.Windows.Forms.MenuItem
    Friend WithEvents DeactivateAllStages As System.Windows.Forms.MenuItem
    Friend WithEvents ShowXMLcalcs As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_ReplicateSupportLevel As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_OptStrutsFromExist As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_ActPrevious As System.Windows.Forms.MenuItem
    Friend WithEvents MNU_DeactPreviousStage As System.Windows.Forms.MenuItem
    Friend WithEvents BTN_OptimizeCap As System.Windows.Forms.ToolStripMenuItem

End Class
