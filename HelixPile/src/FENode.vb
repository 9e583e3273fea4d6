''' <summary>
''' Holds a mesh node's id, coordinates and DOF count; copyme carries only these four, resetting the
''' flags and SortValue to defaults.
''' </summary>
Public Class FENode
    Public id As Integer, x As Double, y As Double, ndofs As Integer
    Public SuperStructure As Boolean = False
    Public active As Boolean = True
    Public SortValue As Double
    Sub New(ByRef id, ByRef x, ByRef y, ByRef NDOFs)
        Me.id = id
        Me.x = x
        Me.y = y
        Me.ndofs = NDOFs
    End Sub
    Public Function copyme()
        Return New FENode(id, x, y, ndofs)
    End Function
End Class
