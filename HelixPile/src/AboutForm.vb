' Shows the about dialog modally from its constructor, opening on the requested tab; OK disposes
' the form.
Option Strict Off
Option Explicit On
Public Class AboutForm



    Sub New(ByVal MyTabPage As Integer)
        InitializeComponent()
        Me.TabControl1.SelectedIndex = MyTabPage
        Me.LBL_Version.Text = MyVersion

        Me.Text = MyProgName
        ShowDialog()
    End Sub

    Private Sub BTNok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTNok.Click
        Me.Dispose()
    End Sub
End Class
