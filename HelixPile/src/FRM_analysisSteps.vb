''' <summary>
''' Shows a modal dialog while an external process runs. The constructor starts a 100 ms timer and
''' blocks in ShowDialog; a tick closes the dialog once the process exits, and the button kills the
''' process first.
''' </summary>
Public Class FRM_analysisSteps

    Dim procref As Process
    Public Sub New(ByRef proc As Process)

        ' This call is required by the designer.
        InitializeComponent()
        procref = proc
        ' Add any initialization after the InitializeComponent() call.
        Timer1.Interval = TimeSpan.FromSeconds(0.1).TotalMilliseconds
        Timer1.Start()
        ' ShowDialog blocks until the dialog closes, so the timer stop and Dispose run only after
        ' the process ends or is killed.
        Me.ShowDialog()
        Timer1.Stop()
        Me.Dispose()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Not procref.HasExited Then
            procref.Kill()
        End If
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If procref.HasExited Then

            Me.Close()
        End If
    End Sub

End Class
