''' <summary>
''' Holds numbered points with coordinates and a mesh value, and segments that reference two such
''' points and can be switched inactive.
''' </summary>
Public Class dpNode
    Public x As Double
    Public y As Double
    Public id As Integer
    Public meshD As Double
    Public Sub New(id, x, y, meshD)
        ' Untyped arguments are converted here, so non-numeric input fails at construction.
        Me.id = CInt(id)
        Me.x = CDbl(x)
        Me.y = CDbl(y)
        Me.meshD = CDbl(meshD)
    End Sub
    Public Function clone()
        ' Copies all four fields into a separate node.
        Return New dpNode(id, x, y, meshD)
    End Function
End Class

Public Class dpSegment
    Public n1 As dpNode
    Public n2 As dpNode
    Public Active As Boolean = True
    Public id As Integer
    Public angle As Double

    Sub New(n1 As dpNode, n2 As dpNode)
        ' Stores references, so later edits to either node show through this segment.
        Me.n1 = n1
        Me.n2 = n2
    End Sub
End Class
