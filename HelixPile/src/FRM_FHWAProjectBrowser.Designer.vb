<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_FHWAProjectBrowser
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New Size(800, 450)
        Text = "FRM_FHWAProjectBrowser"
    End Sub

    Private WithEvents txtConnectionString As TextBox
    Private WithEvents btnConnect As Button
    Private WithEvents btnRefresh As Button
    Private WithEvents dgvProjects As DataGridView
    Private WithEvents txtSearch As TextBox
    Private WithEvents cmbStateFilter As ComboBox
    Private WithEvents cmbPileTypeFilter As ComboBox
    Private WithEvents btnImportSelected As Button
    Private WithEvents btnClose As Button
    Private WithEvents lblStatus As Label
    Private WithEvents progressBar As ProgressBar

End Class
