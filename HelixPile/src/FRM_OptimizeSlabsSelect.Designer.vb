<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_OptimizeSlabsSelect
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LAB_Describe = New System.Windows.Forms.Label()
        Me.LAB_List1 = New System.Windows.Forms.Label()
        Me.LST_Options = New System.Windows.Forms.ListBox()
        Me.LAB_List2 = New System.Windows.Forms.Label()
        Me.LST_Options2 = New System.Windows.Forms.ListBox()
        Me.BTN_OK = New Elegant.Ui.Button()
        Me.BTN_Cancel = New Elegant.Ui.Button()
        Me.SuspendLayout()
        Me.LAB_Describe.Location = New System.Drawing.Point(12, 10)
        Me.LAB_Describe.Name = "LAB_Describe"
        Me.LAB_Describe.Size = New System.Drawing.Size(560, 32)
        Me.LAB_Describe.Text = ""
        Me.LAB_List1.Location = New System.Drawing.Point(12, 46)
        Me.LAB_List1.Name = "LAB_List1"
        Me.LAB_List1.Size = New System.Drawing.Size(560, 16)
        Me.LAB_List1.Text = ""
        Me.LST_Options.Location = New System.Drawing.Point(12, 64)
        Me.LST_Options.Name = "LST_Options"
        Me.LST_Options.Size = New System.Drawing.Size(560, 150)
        Me.LST_Options.TabIndex = 2
        Me.LST_Options.HorizontalScrollbar = True
        Me.LAB_List2.Location = New System.Drawing.Point(12, 220)
        Me.LAB_List2.Name = "LAB_List2"
        Me.LAB_List2.Size = New System.Drawing.Size(560, 16)
        Me.LAB_List2.Text = ""
        Me.LST_Options2.Location = New System.Drawing.Point(12, 238)
        Me.LST_Options2.Name = "LST_Options2"
        Me.LST_Options2.Size = New System.Drawing.Size(560, 150)
        Me.LST_Options2.TabIndex = 4
        Me.LST_Options2.HorizontalScrollbar = True
        Me.BTN_OK.Id = "d3b25c67-a1fb-5049-9f5c-61fa60451eac"
        Me.BTN_OK.Location = New System.Drawing.Point(400, 396)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(86, 26)
        Me.BTN_OK.TabIndex = 5
        Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Id = "d554ebb1-c973-5ca9-a503-584d9b013e2e"
        Me.BTN_Cancel.Location = New System.Drawing.Point(492, 396)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.BTN_Cancel.TabIndex = 6
        Me.BTN_Cancel.Text = "Cancel"
        '
        'FRM_OptimizeSlabsSelect
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(584, 432)
        Me.Controls.Add(Me.LAB_Describe)
        Me.Controls.Add(Me.LAB_List1)
        Me.Controls.Add(Me.LST_Options)
        Me.Controls.Add(Me.LAB_List2)
        Me.Controls.Add(Me.LST_Options2)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.Name = "FRM_OptimizeSlabsSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Optimization: select option"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LAB_Describe As System.Windows.Forms.Label
    Friend WithEvents LAB_List1 As System.Windows.Forms.Label
    Friend WithEvents LST_Options As System.Windows.Forms.ListBox
    Friend WithEvents LAB_List2 As System.Windows.Forms.Label
    Friend WithEvents LST_Options2 As System.Windows.Forms.ListBox
    Friend WithEvents BTN_OK As Elegant.Ui.Button
    Friend WithEvents BTN_Cancel As Elegant.Ui.Button
End Class
