' The 3D load arrow (cylindrical body and conical head) drawn for footing loads.
Partial Module GraphicsSubroutines
    ''' <summary>
    ''' Builds a triangle-rendered arrow whose tip is at (xc, yc, zc) and whose body, unrotated, runs up the +z axis, so it
    ''' points down at the tip. The arrow is then turned about the tip by thetax, thetay, thetaz (rad, as rotatePoint).
    ''' Lbody is the whole arrow length; the head, of base radius rHead, takes the first Lhead of it from the tip and the
    ''' body of radius rBody the rest (a short arrow is all head).
    ''' </summary>
    Public Function FunDrawArrowbody(ByVal xc As Double, ByVal yc As Double, ByVal zc As Double, ByVal thetax As Double, ByVal thetay As Double, ByVal thetaz As Double,
                                     ByVal rBody As Double, ByVal Lbody As Double, ByVal rHead As Double, ByVal Lhead As Double, ByVal color As Color) As GraphicsObjectInt
        Const n As Integer = 16
        Dim Lh As Double = Math.Min(Lhead, Lbody), L As Double = Math.Max(Lbody, Lh)
        ' Vertex rings: 0 body top, 1 body bottom, 2 head base; then the tip (3n) and the top centre (3n + 1).
        Dim R() As Double = {rBody, rBody, rHead}, Z() As Double = {L, Lh, Lh}
        Dim nV As Integer = 3 * n + 2
        Dim v(3 * nV - 1) As Single, c(3 * nV - 1) As Single
        For k As Integer = 0 To nV - 1
            Dim x As Double = 0, y As Double = 0, zz As Double = If(k = nV - 1, L, 0)
            If k < 3 * n Then
                Dim a As Double = 2 * Math.PI * (k Mod n) / n
                x = R(k \ n) * Math.Cos(a) : y = R(k \ n) * Math.Sin(a) : zz = Z(k \ n)
            End If
            x += xc : y += yc : zz += zc
            rotatePoint(x, y, zz, xc, yc, zc, thetax, thetay, thetaz)
            v(3 * k) = CSng(x) : v(3 * k + 1) = CSng(y) : v(3 * k + 2) = CSng(zz)
            c(3 * k) = CSng(color.R / 255) : c(3 * k + 1) = CSng(color.G / 255) : c(3 * k + 2) = CSng(color.B / 255)
        Next
        Dim tri As New List(Of Integer), wire As New List(Of Integer)
        For i As Integer = 0 To n - 1
            Dim j As Integer = (i + 1) Mod n
            tri.AddRange({i, j, n + j, i, n + j, n + i})                ' body side
            tri.AddRange({3 * n + 1, j, i})                             ' top cap
            tri.AddRange({n + i, n + j, 2 * n + j, n + i, 2 * n + j, 2 * n + i}) ' head base ring
            tri.AddRange({2 * n + i, 2 * n + j, 3 * n})                 ' cone
            wire.AddRange({i, j, n + i, n + j, 2 * n + i, 2 * n + j})
            If i Mod 4 = 0 Then wire.AddRange({i, n + i, 2 * n + i, 3 * n})
        Next
        Dim G As New GraphicsObjectInt
        G.renderingStyle = GraphicsObjectInt.Trianglerendering
        G.vertices = v : G.colors = c : G.indices = tri.ToArray
        G.Wirevertices = v : G.Wirecolors = c : G.Wireindices = wire.ToArray
        Return G
    End Function
End Module
