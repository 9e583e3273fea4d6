<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_3DFEM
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
        Me.glcontrol1 = New OpenTK.GLControl(New OpenTK.Graphics.GraphicsMode(CType(32, OpenTK.Graphics.ColorFormat), 24, 8, 8))
        Me.TimerRender = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BTN_addVolume = New System.Windows.Forms.Button()
        Me.BTN_addShell = New System.Windows.Forms.Button()
        Me.BTN_addBeam = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.BTN_slabResults = New System.Windows.Forms.ToolStripMenuItem()
        Me.TBC_Stages.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TBC_Stages
        '
        Me.TBC_Stages.Controls.Add(Me.TabPage1)
        Me.TBC_Stages.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TBC_Stages.HotTrack = True
        Me.TBC_Stages.Location = New System.Drawing.Point(0, 450)
        Me.TBC_Stages.Name = "TBC_Stages"
        Me.TBC_Stages.SelectedIndex = 0
        Me.TBC_Stages.Size = New System.Drawing.Size(674, 21)
        Me.TBC_Stages.TabIndex = 27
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
        'glcontrol1
        '
        Me.glcontrol1.BackColor = System.Drawing.Color.White
        Me.glcontrol1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.glcontrol1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.glcontrol1.Location = New System.Drawing.Point(0, 0)
        Me.glcontrol1.Margin = New System.Windows.Forms.Padding(4)
        Me.glcontrol1.Name = "glcontrol1"
        Me.glcontrol1.Size = New System.Drawing.Size(674, 450)
        Me.glcontrol1.TabIndex = 30
        Me.glcontrol1.VSync = False
        '
        'TimerRender
        '
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.BTN_addVolume)
        Me.GroupBox1.Controls.Add(Me.BTN_addShell)
        Me.GroupBox1.Controls.Add(Me.BTN_addBeam)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox1.Location = New System.Drawing.Point(604, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(70, 450)
        Me.GroupBox1.TabIndex = 32
        Me.GroupBox1.TabStop = False
        '
        'BTN_addVolume
        '
        Me.BTN_addVolume.Location = New System.Drawing.Point(5, 116)
        Me.BTN_addVolume.Name = "BTN_addVolume"
        Me.BTN_addVolume.Size = New System.Drawing.Size(55, 43)
        Me.BTN_addVolume.TabIndex = 2
        Me.BTN_addVolume.Text = "add Volume"
        Me.BTN_addVolume.UseVisualStyleBackColor = True
        '
        'BTN_addShell
        '
        Me.BTN_addShell.Location = New System.Drawing.Point(6, 67)
        Me.BTN_addShell.Name = "BTN_addShell"
        Me.BTN_addShell.Size = New System.Drawing.Size(54, 43)
        Me.BTN_addShell.TabIndex = 1
        Me.BTN_addShell.Text = "add Shell"
        Me.BTN_addShell.UseVisualStyleBackColor = True
        '
        'BTN_addBeam
        '
        Me.BTN_addBeam.Location = New System.Drawing.Point(5, 18)
        Me.BTN_addBeam.Name = "BTN_addBeam"
        Me.BTN_addBeam.Size = New System.Drawing.Size(55, 43)
        Me.BTN_addBeam.TabIndex = 0
        Me.BTN_addBeam.Text = "add beam"
        Me.BTN_addBeam.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BTN_slabResults})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(133, 26)
        '
        'BTN_slabResults
        '
        Me.BTN_slabResults.Name = "BTN_slabResults"
        Me.BTN_slabResults.Size = New System.Drawing.Size(132, 22)
        Me.BTN_slabResults.Text = "slab results"
        '
        'FRM_3DFEM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.glcontrol1)
        Me.Controls.Add(Me.TBC_Stages)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "FRM_3DFEM"
        Me.Size = New System.Drawing.Size(674, 471)
        Me.TBC_Stages.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TBC_Stages As TabControl
    Friend WithEvents TabPage1 As TabPage

    Friend WithEvents glcontrol1 As OpenTK.GLControl

    Friend WithEvents TimerRender As Timer

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents BTN_addBeam As Button
    Friend WithEvents BTN_addVolume As Button
    Friend WithEvents BTN_addShell As Button
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents BTN_slabResults As ToolStripMenuItem
End Class
