''' <summary>
''' Update check at start-up. The program carries no update service address, so the automatic
''' check finds no update and only logs that it ran.
''' </summary>
Public Class Deep_Updates
    Public Sub AutoCheckUpdates()
        AppLog.WriteMSG("Update check: no update service available")
    End Sub
End Class
