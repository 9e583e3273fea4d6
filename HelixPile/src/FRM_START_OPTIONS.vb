''' <summary>
''' Start-up dialog that records which of three options the user picks, or none, so the caller can
''' read OptSelected after construction.
''' </summary>
Public Class FRM_START_OPTIONS

    ''' <summary>
    ''' Continue and closing the window both leave it at -1.
    ''' </summary>
    Public OptSelected As Integer = -1  '0 == Wizard, 1==open file; 2==knowledge base

    ''' <summary>
    ''' New ends with ShowDialog, so constructing the form blocks until a button hides it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        If VersionNonHelical Then
            Panel_DaldaDexlogo.Visible = True
            PanelHelixLogo.Visible = False
            Me.Text = "Welcome to DaldaDex - Deep Foundation Program!"
        End If
        ' The demo suffix is appended after the title choice, so it marks either title.
        If VersionDemo Then
            Me.Text = Me.Text & " (Limited demo version)"
        End If


        ' Add any initialization after the InitializeComponent() call.
        Me.ShowDialog()
    End Sub

    Private Sub RBTN_Wizard_Click(sender As Object, e As EventArgs) Handles RBTN_Wizard.Click
        OptSelected = 0
        ' Hiding ends the modal ShowDialog, returning control to the constructor's caller.
        Me.Hide()
    End Sub

    Private Sub BTN_Open_Click(sender As Object, e As EventArgs) Handles BTN_Open.Click
        OptSelected = 1
        Me.Hide()
    End Sub

    Private Sub BTN_KnowledgeBase_Click(sender As Object, e As EventArgs) Handles BTN_KnowledgeBase.Click
        OptSelected = 2
        Me.Hide()
    End Sub

    Private Sub BTN_Continue_Click(sender As Object, e As EventArgs) Handles BTN_Continue.Click
        Me.Hide()
    End Sub
End Class
