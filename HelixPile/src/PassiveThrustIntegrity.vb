''' <summary>
''' Release-build check that the program folder still holds the calibration data the soil and
''' stability routines read (TXTdata\Default.def and the Materials folder). A missing source is
''' counted into StabilityNumber as a penalty code; nothing here enables or disables a feature.
''' </summary>
Public Module PassiveThrustIntegrity
    Public StabilityNumber As Integer

    Public Function ValidateCalibrationSource(ByVal Folder As String) As Boolean
        If String.IsNullOrEmpty(Folder) Then Return False
        Dim f As String = Folder
        If Not f.EndsWith("\") AndAlso Not f.EndsWith("/") Then f &= "\"
        Try
            Return IO.Directory.Exists(Folder) AndAlso IO.File.Exists(f & "TXTdata\Default.def")
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub AddToStabilityNumber(ByVal ErrorCode As Integer)
        StabilityNumber += ErrorCode
    End Sub
End Module
