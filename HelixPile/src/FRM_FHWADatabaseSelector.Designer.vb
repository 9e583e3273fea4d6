<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_FHWADatabaseSelector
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
        components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Text = "FRM_FHWADatabaseSelector"
    End Sub

    Private WithEvents rbAccessFile As RadioButton
    Private WithEvents rbSqlServer As RadioButton
    Private WithEvents txtFilePath As TextBox
    Private WithEvents btnBrowse As Button
    Private WithEvents txtConnectionString As TextBox
    Private WithEvents btnOK As Button
    Private WithEvents btnCancel As Button
    Private WithEvents lblInstructions As Label

End Class
