''' <summary>
''' Asks for the licence server of a network key (name or address, and port) when none is saved.
''' OK returns DialogResult.OK with ServerName and ServerPort as entered.
''' </summary>
Public Class FRM_IP
    Public Property ServerName As String
    Public Property ServerPort As String

    Public Sub New(ByVal Name As String, ByVal Port As String)
        InitializeComponent()
        TXT_Server.Text = Name
        TXT_Port.Text = Port
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ServerName = TXT_Server.Text.Trim
        ServerPort = TXT_Port.Text.Trim
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
