Partial Module MOD_DesignSection

    Partial Public Class DesignSection
        ''' <summary>
        ''' Two-argument form of Return_TempUserCode: the soil code of stage i2 for the current user soil code.
        ''' </summary>
        Public Sub Return_TempUserCode(ByRef i2 As Integer, ByRef tempUserCode As General_SoilCode)
            Dim s1 As Integer = Return_CurrentUserSoilCode()
            Return_TempUserCode(i2, s1, tempUserCode)
        End Sub
    End Class

End Module
