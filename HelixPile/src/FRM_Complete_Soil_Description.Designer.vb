<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Complete_Soil_Description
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
        Me.PanelOk = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.TXT_minKa = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TXT_MinSh = New System.Windows.Forms.TextBox()
        Me.LAB_S5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.DGV_SoilDescr = New System.Windows.Forms.DataGridView()
        Me.PanelOk.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.DGV_SoilDescr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelOk
        '
        Me.PanelOk.Controls.Add(Me.BTNOk)
        Me.PanelOk.Controls.Add(Me.GroupBox6)
        Me.PanelOk.Controls.Add(Me.Panel7)
        Me.PanelOk.Controls.Add(Me.BTNCancel)
        Me.PanelOk.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelOk.Location = New System.Drawing.Point(0, 265)
        Me.PanelOk.Name = "PanelOk"
        Me.PanelOk.Size = New System.Drawing.Size(1264, 33)
        Me.PanelOk.TabIndex = 76
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "1af75fca-d384-4025-8af7-5bc9a1eea4e6"
        Me.BTNOk.Location = New System.Drawing.Point(1080, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 33)
        Me.BTNOk.TabIndex = 67
        Me.BTNOk.Text = "OK"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.TXT_minKa)
        Me.GroupBox6.Controls.Add(Me.Label15)
        Me.GroupBox6.Controls.Add(Me.TXT_MinSh)
        Me.GroupBox6.Controls.Add(Me.LAB_S5)
        Me.GroupBox6.Controls.Add(Me.Label2)
        Me.GroupBox6.Location = New System.Drawing.Point(22, 47)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(364, 40)
        Me.GroupBox6.TabIndex = 75
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "7. Minimum Pressures for clays (Conventional Calcs)"
        Me.GroupBox6.Visible = False
        '
        'TXT_minKa
        '
        Me.TXT_minKa.Enabled = False
        Me.TXT_minKa.Location = New System.Drawing.Point(196, 14)
        Me.TXT_minKa.Name = "TXT_minKa"
        Me.TXT_minKa.Size = New System.Drawing.Size(40, 20)
        Me.TXT_minKa.TabIndex = 29
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label15.Location = New System.Drawing.Point(5, 14)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(52, 16)
        Me.Label15.TabIndex = 25
        Me.Label15.Text = "Min sh'"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_MinSh
        '
        Me.TXT_MinSh.Enabled = False
        Me.TXT_MinSh.Location = New System.Drawing.Point(58, 14)
        Me.TXT_MinSh.Name = "TXT_MinSh"
        Me.TXT_MinSh.Size = New System.Drawing.Size(40, 20)
        Me.TXT_MinSh.TabIndex = 26
        '
        'LAB_S5
        '
        Me.LAB_S5.Location = New System.Drawing.Point(96, 11)
        Me.LAB_S5.Name = "LAB_S5"
        Me.LAB_S5.Size = New System.Drawing.Size(37, 24)
        Me.LAB_S5.TabIndex = 27
        Me.LAB_S5.Text = "ksf"
        Me.LAB_S5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label2.Location = New System.Drawing.Point(139, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 16)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Min Ka"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel7.Location = New System.Drawing.Point(1155, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(34, 33)
        Me.Panel7.TabIndex = 69
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "57b1a2cc-5067-477e-83e3-7351be7b6dc6"
        Me.BTNCancel.Location = New System.Drawing.Point(1189, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 33)
        Me.BTNCancel.TabIndex = 68
        Me.BTNCancel.Text = "Cancel"
        '
        'DGV_SoilDescr
        '
        Me.DGV_SoilDescr.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_SoilDescr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_SoilDescr.Location = New System.Drawing.Point(0, 0)
        Me.DGV_SoilDescr.Name = "DGV_SoilDescr"
        Me.DGV_SoilDescr.Size = New System.Drawing.Size(1264, 298)
        Me.DGV_SoilDescr.TabIndex = 75
        '
        'FRM_Complete_Soil_Description
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1264, 298)
        Me.Controls.Add(Me.PanelOk)
        Me.Controls.Add(Me.DGV_SoilDescr)
        Me.Name = "FRM_Complete_Soil_Description"
        Me.Text = "FRM_Complete_Soil_Description"
        Me.PanelOk.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.DGV_SoilDescr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelOk As Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents TXT_minKa As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents TXT_MinSh As TextBox
    Friend WithEvents LAB_S5 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel7 As Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents DGV_SoilDescr As DataGridView
End Class
