''' <summary>
''' Plain data holders for a 2D mesh: nodes with an id, coordinates and a mesh size, four-node quads
''' with a centre point, and surfaces made of an outer loop id plus hole loop ids.
''' </summary>
Public Class GmshNode
    Public x As Double
    Public y As Double
    Public id As Integer
    Public meshD As Double
    Public Sub New(id, x, y, meshD)
        Me.id = id
        Me.x = x
        Me.y = y
        Me.meshD = meshD
    End Sub
    ''' <summary>
    ''' Returns a new node with the same id, coordinates and mesh size.
    ''' </summary>
    Public Function clone()
        Return New GmshNode(id, x, y, meshD)
    End Function
End Class
Public Class GmshQuad
    Public node1 As Integer
    Public node2 As Integer
    Public node3 As Integer
    Public node4 As Integer
    Public xc As Double
    Public yc As Double
    Public Sub New(node1, node2, node3, node4, xc, yc)
        Me.node1 = node1
        Me.node2 = node2
        Me.node3 = node3
        Me.node4 = node4
        Me.xc = xc
        Me.yc = yc
    End Sub

End Class

Public Class GmshSurface
    Public Lineloopid As Integer
    Public HoleLoopids As New List(Of Integer)
    Public Sub New(lineloopid)
        Me.Lineloopid = lineloopid
    End Sub
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Joins the outer loop id and each hole loop id with commas, so loop 3 with holes 7 and 9
    ''' gives "3,7,9".
    ''' </summary>
    Public Function getSt()
        Dim s = Me.Lineloopid & ""
        For i = 0 To HoleLoopids.Count - 1
            s = s & "," & HoleLoopids(i)
        Next
        Return s
    End Function
End Class
