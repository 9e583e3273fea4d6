''' <summary>
''' Runs OpenSees.exe from the given folder with a hidden window, using that folder as the working
''' directory. The call blocks until the process exits and then shows the exit code in a message box
''' if it is nonzero.
''' </summary>
Module GeneralOpensees
    Sub RunOpenSees(ByVal url, ByVal nameargument)
        Dim runOpensee = Process.Start(New ProcessStartInfo With {
               .FileName = url + "\OpenSees.exe",
               .Arguments = nameargument,
               .WorkingDirectory = url,
                .WindowStyle = ProcessWindowStyle.Hidden})
        runOpensee.WaitForExit()

        Dim errorCode As Integer = runOpensee.ExitCode
        If Not errorCode = 0 Then
            MsgBox("Analysis - error code: " & errorCode)
        End If
        runOpensee.Dispose()
    End Sub

    Sub OpenSeesLocalDir(ByVal z1 As Double, ByVal z2 As Double, ByVal z3 As Double)

    End Sub
End Module
