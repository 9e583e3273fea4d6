''' <summary>
''' Declares an empty Spectrum class with no members.
''' </summary>
Module MOD_Spectrum
    Public Class Spectrum
    End Class
End Module
