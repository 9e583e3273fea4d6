''' <summary>
''' Software (online) activation of this computer. The form only collects the account and
''' activation code and hands them to the licence client (DXremote.GetLicense); it holds no licence
''' logic of its own. VALlicensed is what the licence client answered, checked once when the form
''' is created and again on Activate; it is False whenever the client refuses or fails.
''' </summary>
Public Class FRM_ActivatePC_Guard
    Private Licensed As Boolean

    Public ReadOnly Property VALlicensed As Boolean
        Get
            Return Licensed
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        TXT_User.Text = DXremote.UserName
        TXT_Code.Text = DXremote.actCode
        Licensed = AskLicenceClient()
        LAB_Status.Text = If(Licensed, "This computer is activated.", "This computer is not activated.")
    End Sub

    Private Function AskLicenceClient() As Boolean
        ' Without account data there is nothing to ask.
        If String.IsNullOrEmpty(DXremote.UserName) OrElse String.IsNullOrEmpty(DXremote.actCode) Then Return False
        Try
            Return DXremote.GetLicense()
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub BTN_Activate_Click(sender As Object, e As EventArgs) Handles BTN_Activate.Click
        DXremote.UserName = TXT_User.Text.Trim
        DXremote.Pass = TXT_Password.Text
        DXremote.actCode = TXT_Code.Text.Trim
        Me.Cursor = Cursors.WaitCursor
        Licensed = AskLicenceClient()
        Me.Cursor = Cursors.Default
        LAB_Status.Text = If(Licensed, "This computer is activated.", "Activation refused: check the account and activation code.")
    End Sub

    Private Sub BTN_Close_Click(sender As Object, e As EventArgs) Handles BTN_Close.Click
        Me.Close()
    End Sub
End Class
