''' <summary>Six-node (quadratic) triangle of a 3D surface mesh: corners N1-N3, mid-sides N4 (1-2), N5 (2-3), N6 (3-1).</summary>
Public Class FEquadTriangle3D
    Public N1, N2, N3, N4, N5, N6 As FEnode3D
    Public eleId As Integer
    Public xc, yc, zc As Double

    Public Sub New(ByRef N1 As FEnode3D, ByRef N2 As FEnode3D, ByRef N3 As FEnode3D, ByRef N4 As FEnode3D, ByRef N5 As FEnode3D, ByRef N6 As FEnode3D)
        Me.N1 = N1 : Me.N2 = N2 : Me.N3 = N3 : Me.N4 = N4 : Me.N5 = N5 : Me.N6 = N6
        xc = (N1.x + N2.x + N3.x) / 3.0 : yc = (N1.y + N2.y + N3.y) / 3.0 : zc = (N1.z + N2.z + N3.z) / 3.0
    End Sub
End Class
