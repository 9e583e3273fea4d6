''' <summary>
''' A mesh point with id and coordinates, plus three flags, all False until set.
''' </summary>
Public Class MeshNode3D
    Public x As Double
    Public y As Double
    Public z As Double
    Public id As Integer
    Public addInVolume As Boolean = False
    Public addInLines As Boolean = False
    Public addInSurfaces As Boolean = False

    Public Sub New(ByVal id, ByVal x, ByVal y, ByVal z)
        Me.id = id
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub

    ''' <summary>
    ''' The copy gets only id and coordinates, so all three flags reset to False.
    ''' </summary>
    Public Function clone()
        Dim node As New MeshNode3D(id, x, y, z)
        clone = node
    End Function

End Class
