''' <summary>
''' Declares no members, so instances carry no data.
''' </summary>
Public Class MeshVolume3D

End Class
