''' <summary>
''' Two classes declared without any fields or methods.
''' </summary>
Public Class Beam2DRiRj
End Class
Public Class Beam2DRj

End Class
