''' <summary>
''' An empty class that holds no state and defines no members.
''' </summary>
Public Class ConnectionCableToBeam

End Class
