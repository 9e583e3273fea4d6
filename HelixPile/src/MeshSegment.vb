Public Class MeshSegment

    Public n1 As MeshNode
    Public n2 As MeshNode
    Public Active As Boolean = True ' признак активности, если отсечен объектом сваи или иным фактором, то False
    ''' <summary>
    ''' Stores node references, not copies. The id stays 0 until it is assigned.
    ''' </summary>
    Public Sub New(n1 As MeshNode, n2 As MeshNode)
        Me.n1 = n1
        Me.n2 = n2

    End Sub
    Public id As Integer
End Class
