''' <summary>
''' Holds one quadrilateral mesh cell as four integer node numbers and a centre point (xc, yc). The
''' constructor copies each argument into its matching field unchanged.
''' </summary>
Public Class MeshQuad
    Public node1 As Integer
    Public node2 As Integer
    Public node3 As Integer
    Public node4 As Integer
    Public xc As Double
    Public yc As Double
    Public Sub New(node1,
                   node2,
                   node3,
                   node4,
                   xc,
                     yc)
        Me.node1 = node1
        Me.node2 = node2
        Me.node3 = node3
        Me.node4 = node4
        Me.xc = xc
        Me.yc = yc

    End Sub
End Class
