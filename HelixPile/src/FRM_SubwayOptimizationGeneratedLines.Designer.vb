<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SubwayOptimizationGeneratedLines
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
        Me.BTN_OK1 = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Sub_Al_DGV = New System.Windows.Forms.DataGridView()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Generated_Station_Name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Gen_Station_Stations = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Gen_Station_Cost = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SmoothedAlignment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Gen_Station_Check = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        CType(Me.Sub_Al_DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'BTN_OK1
        '
        Me.BTN_OK1.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_OK1.Location = New System.Drawing.Point(580, 0)
        Me.BTN_OK1.Margin = New System.Windows.Forms.Padding(2)
        Me.BTN_OK1.Name = "BTN_OK1"
        Me.BTN_OK1.Size = New System.Drawing.Size(76, 51)
        Me.BTN_OK1.TabIndex = 16
        Me.BTN_OK1.Text = "OK"
        Me.BTN_OK1.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel3.Location = New System.Drawing.Point(656, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(34, 51)
        Me.Panel3.TabIndex = 17
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button1.Location = New System.Drawing.Point(690, 0)
        Me.Button1.Margin = New System.Windows.Forms.Padding(2)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(110, 51)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Cancel"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Sub_Al_DGV
        '
        Me.Sub_Al_DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Sub_Al_DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Generated_Station_Name, Me.Gen_Station_Stations, Me.Gen_Station_Cost, Me.SmoothedAlignment, Me.Gen_Station_Check})
        Me.Sub_Al_DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sub_Al_DGV.Location = New System.Drawing.Point(0, 0)
        Me.Sub_Al_DGV.Name = "Sub_Al_DGV"
        Me.Sub_Al_DGV.Size = New System.Drawing.Size(800, 399)
        Me.Sub_Al_DGV.TabIndex = 27
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.BTN_OK1)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 399)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(800, 51)
        Me.Panel2.TabIndex = 26
        '
        'Generated_Station_Name
        '
        Me.Generated_Station_Name.HeaderText = "Station Name"
        Me.Generated_Station_Name.Name = "Generated_Station_Name"
        Me.Generated_Station_Name.Width = 300
        '
        'Gen_Station_Stations
        '
        Me.Gen_Station_Stations.HeaderText = "Number of stations"
        Me.Gen_Station_Stations.Name = "Gen_Station_Stations"
        Me.Gen_Station_Stations.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Gen_Station_Stations.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Gen_Station_Cost
        '
        Me.Gen_Station_Cost.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Gen_Station_Cost.HeaderText = "Cost"
        Me.Gen_Station_Cost.Name = "Gen_Station_Cost"
        Me.Gen_Station_Cost.ReadOnly = True
        Me.Gen_Station_Cost.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Gen_Station_Cost.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'SmoothedAlignment
        '
        Me.SmoothedAlignment.HeaderText = "Completely  Smoothed"
        Me.SmoothedAlignment.Name = "SmoothedAlignment"
        '
        'Gen_Station_Check
        '
        Me.Gen_Station_Check.FalseValue = "0"
        Me.Gen_Station_Check.HeaderText = "Import Line"
        Me.Gen_Station_Check.IndeterminateValue = "-1"
        Me.Gen_Station_Check.Name = "Gen_Station_Check"
        Me.Gen_Station_Check.TrueValue = "1"
        Me.Gen_Station_Check.Width = 60
        '
        'FRM_SubwayOptimizationGeneratedLines
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.Sub_Al_DGV)
        Me.Controls.Add(Me.Panel2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SubwayOptimizationGeneratedLines"
        Me.ShowIcon = False
        Me.Text = "1. Subway Optimization Generated Lines"
        CType(Me.Sub_Al_DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BTN_OK1 As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Sub_Al_DGV As System.Windows.Forms.DataGridView
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Generated_Station_Name As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Gen_Station_Stations As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Gen_Station_Cost As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SmoothedAlignment As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Gen_Station_Check As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class
