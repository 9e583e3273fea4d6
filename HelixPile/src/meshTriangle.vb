''' <summary>
''' Holds a triangle as three integer node indices plus one point xc, yc; the constructor converts
''' untyped arguments with CInt and CDbl, and clone copies all five.
''' </summary>
Public Class meshTriangle
    Public node1 As Integer
    Public node2 As Integer
    Public node3 As Integer
    Public xc As Double
    Public yc As Double

    Sub New(node1, node2, node3, xc, yc)

        Me.node1 = CInt(node1)
        Me.node2 = CInt(node2)
        Me.node3 = CInt(node3)
        Me.xc = CDbl(xc)
        Me.yc = CDbl(yc)

    End Sub
    Function clone()
        Dim locTriangle As New meshTriangle(node1, node2, node3, xc, yc)

        Return locTriangle
    End Function
End Class
