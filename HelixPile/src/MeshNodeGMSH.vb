''' <summary>
''' Stores one 2D mesh node's id, coordinates and meshD value; clone returns a new node with the
''' same four fields.
''' </summary>
Public Class MeshNodeGMSH
    Public x As Double
    Public y As Double

    Public id As Integer
    Public meshD As Double

    Sub New(ByVal id, ByVal x, ByVal y, ByVal meshD)
        Me.id = id
        Me.x = x
        Me.y = y
        Me.meshD = meshD
    End Sub
    Public Function clone()
        Return New MeshNodeGMSH(Me.id, Me.x, Me.y, Me.meshD)

    End Function

End Class
