<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_3DVIEW
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.glcontrol1 = New OpenTK.GLControl(New OpenTK.Graphics.GraphicsMode(CType(32, OpenTK.Graphics.ColorFormat), 24, 8, 8))
        Me.TimerRender = New System.Windows.Forms.Timer(Me.components)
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
        'TBC_Stages
        '
        Me.TBC_Stages.Controls.Add(Me.TabPage1)
        Me.TBC_Stages.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TBC_Stages.HotTrack = True
        Me.TBC_Stages.Location = New System.Drawing.Point(0, 410)
        Me.TBC_Stages.Name = "TBC_Stages"
        Me.TBC_Stages.SelectedIndex = 0
        Me.TBC_Stages.Size = New System.Drawing.Size(674, 21)
        Me.TBC_Stages.TabIndex = 24
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(666, 0)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Stage 0"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'STB
        '
        Me.STB.Location = New System.Drawing.Point(0, 431)
        Me.STB.Name = "STB"
        Me.STB.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.Stage, Me.X, Me.Y, Me.Command, Me.MouseIsOver, Me.UNITS, Me.Scale})
        Me.STB.ShowPanels = True
        Me.STB.Size = New System.Drawing.Size(674, 20)
        Me.STB.SizingGrip = False
        Me.STB.TabIndex = 25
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
        Me.MTXT_Command.Location = New System.Drawing.Point(0, 451)
        Me.MTXT_Command.Margin = New System.Windows.Forms.Padding(0)
        Me.MTXT_Command.Name = "MTXT_Command"
        Me.MTXT_Command.Size = New System.Drawing.Size(674, 20)
        Me.MTXT_Command.TabIndex = 26
        '
        'glcontrol1
        '
        Me.glcontrol1.BackColor = System.Drawing.Color.White
        Me.glcontrol1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.glcontrol1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.glcontrol1.Location = New System.Drawing.Point(0, 0)
        Me.glcontrol1.Name = "glcontrol1"
        Me.glcontrol1.Size = New System.Drawing.Size(674, 410)
        Me.glcontrol1.TabIndex = 27
        Me.glcontrol1.VSync = False
        '
        'FRM_3DVIEW
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.glcontrol1)
        Me.Controls.Add(Me.TBC_Stages)
        Me.Controls.Add(Me.STB)
        Me.Controls.Add(Me.MTXT_Command)
        Me.Name = "FRM_3DVIEW"
        Me.Size = New System.Drawing.Size(674, 471)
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

    Friend WithEvents TBC_Stages As TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents STB As System.Windows.Forms.StatusBar
    Friend WithEvents Stage As System.Windows.Forms.StatusBarPanel
    Friend WithEvents X As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Y As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Command As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MouseIsOver As System.Windows.Forms.StatusBarPanel
    Friend WithEvents UNITS As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Scale As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MTXT_Command As System.Windows.Forms.MaskedTextBox
    Friend WithEvents glcontrol1 As OpenTK.GLControl = New OpenTK.GLControl(New OpenTK.Graphics.GraphicsMode(New OpenTK.Graphics.ColorFormat(32), 24, 0, 4, New OpenTK.Graphics.ColorFormat(64), 2))
    Friend WithEvents TimerRender As System.Windows.Forms.Timer


End Class
