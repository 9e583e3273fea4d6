''' <summary>Axis-aligned box volume (a soil layer of the 3D model) bounded by its 12 surface triangles.</summary>
Public Class FEboxvolume3D
    Inherits FEvolume3D

    Public Sub New(ByVal xi As Double, ByVal yi As Double, ByVal zi As Double, ByVal xf As Double, ByVal yf As Double, ByVal zf As Double)
        Dim P(7) As surfacePoint
        For k As Integer = 0 To 7
            P(k) = New surfacePoint(k, If((k And 1) = 0, xi, xf), If((k And 2) = 0, yi, yf), If((k And 4) = 0, zi, zf))
        Next
        ' Faces as corner quadruples (bit 0 = x, bit 1 = y, bit 2 = z), two triangles each.
        Dim Q(,) As Integer = {{0, 1, 3, 2}, {4, 5, 7, 6}, {0, 1, 5, 4}, {2, 3, 7, 6}, {0, 2, 6, 4}, {1, 3, 7, 5}}
        For f As Integer = 0 To 5
            meshTriangles.Add(New surfaceTriangle(2 * f, P(Q(f, 0)), P(Q(f, 1)), P(Q(f, 2))))
            meshTriangles.Add(New surfaceTriangle(2 * f + 1, P(Q(f, 0)), P(Q(f, 2)), P(Q(f, 3))))
        Next
        calculateMinMaxCord()
    End Sub
End Class
