''' <summary>
''' Un triangolo chiuso usato per definire le superfici, definito
''' dai suoi 3 punti p1, p2 e p3.
''' </summary>
Public Class surfaceTriangle
    Public id As Integer
    ''' <summary>
    ''' Plane through the three vertices; withinTriangle uses it to reject points off the triangle's
    ''' plane before computing barycentric coordinates, and getZfromXY reads heights from it.
    ''' </summary>
    Public plane As FEplane3D
    Public p1 As surfacePoint
    Public p2 As surfacePoint
    Public p3 As surfacePoint
    ''' <summary>
    ''' Only the four-argument constructor fills these: v0 is p1, v0v1 and v0v2 are the edges to p2
    ''' and p3, n is their cross product and normN its length; the parameterless constructor leaves
    ''' them zero and plane as Nothing.
    ''' </summary>
    Private v0(0 To 2) As Double
    Private v0v1(0 To 2) As Double
    Private v0v2(0 To 2) As Double
    Private n(0 To 2) As Double
    Private normN As Double
    ''' <summary>
    ''' Centroid of the triangle, the mean of the three vertex coordinates.
    ''' </summary>
    Public xc As Double
    Public yc As Double
    Public zc As Double
    ''' <summary>
    ''' Absolute slack on the barycentric coordinates, so points lying on an edge or vertex still
    ''' count as inside despite rounding.
    ''' </summary>
    Private tol As Double = 0.00000001
    Public Sub New(ByVal id As Integer, ByVal p1 As surfacePoint, ByVal p2 As surfacePoint, ByVal p3 As surfacePoint)
        Me.id = id
        Me.p1 = p1
        Me.p2 = p2
        Me.p3 = p3
        Me.xc = (p1.x + p2.x + p3.x) / 3
        Me.yc = (p1.y + p2.y + p3.y) / 3
        Me.zc = (p1.z + p2.z + p3.z) / 3
        Me.v0 = {p1.x, p1.y, p1.z}
        Me.v0v1 = {p2.x - p1.x, p2.y - p1.y, p2.z - p1.z}
        Me.v0v2 = {p3.x - p1.x, p3.y - p1.y, p3.z - p1.z}
        Me.n = LinearAlgebra3D.crossproduct3D(v0v1, v0v2)           ' il normale al triangolo
        Me.normN = Math.Sqrt(n(0) ^ 2 + n(1) ^ 2 + n(2) ^ 2)       ' la lunghezza della normale
        Me.plane = New FEplane3D(p1.x, p1.y, p1.z, p2.x, p2.y, p2.z, p3.x, p3.y, p3.z)
    End Sub
    Public Sub New()
    End Sub
    Public Function withinTriangle(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double) As Boolean
        Dim u As Double
        Dim v As Double
        If Not Me.plane.IsInPlane(xo, yo, zo) Then
            Return False
        End If
        ' With w = P − p1 and P = p1 + u·v0v1 + v·v0v2, cross(v0v1, w) equals v·n, so dotting it
        ' with n and dividing by |n|² gives v, the weight of p3; the next line gets u, the weight
        ' of p2, the same way.
        v = LinearAlgebra3D.dotproduct3D(LinearAlgebra3D.crossproduct3D(v0v1, {xo - Me.v0(0), yo - Me.v0(1), zo - Me.v0(2)}), n) / (normN ^ 2)
        u = LinearAlgebra3D.dotproduct3D(LinearAlgebra3D.crossproduct3D({xo - Me.v0(0), yo - Me.v0(1), zo - Me.v0(2)}, v0v2), n) / (normN ^ 2)

        ' Example: p1=(0,0,0), p2=(1,0,0), p3=(0,1,0) and point (0.25,0.5,0) give u=0.25 and
        ' v=0.5, so u+v=0.75 and the point is inside.
        If u >= 0 - tol And u <= 1 + tol Then
            If v >= 0 - tol And v <= 1 + tol Then
                If u + v <= 1 + tol Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same test as the first overload, but on success it also returns the barycentric weights w1,
    ''' w2, w3 of p1, p2, p3, which sum to 1; on failure they are left unchanged.
    ''' </summary>
    Public Function withinTriangle(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double, ByRef w1 As Double, ByRef w2 As Double, ByRef w3 As Double) As Boolean
        Dim u As Double
        Dim v As Double
        If Not Me.plane.IsInPlane(xo, yo, zo) Then
            Return False
        End If
        v = LinearAlgebra3D.dotproduct3D(LinearAlgebra3D.crossproduct3D(v0v1, {xo - Me.v0(0), yo - Me.v0(1), zo - Me.v0(2)}), n) / (normN ^ 2)
        u = LinearAlgebra3D.dotproduct3D(LinearAlgebra3D.crossproduct3D({xo - Me.v0(0), yo - Me.v0(1), zo - Me.v0(2)}, v0v2), n) / (normN ^ 2)

        If u >= 0 - tol And u <= 1 + tol Then
            If v >= 0 - tol And v <= 1 + tol Then
                If u + v <= 1 + tol Then
                    w3 = v * 1
                    w2 = u * 1
                    ' For the example above, w3=0.5, w2=0.25 and so w1 = 1 − 0.5 − 0.25 = 0.25.
                    w1 = 1 - w3 - w2
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Indica se il punto di coordnate xo e yo è contenuto in una proiezione in piano del triangolo.
    ''' Notare che il punto può anche essere non complanare col triangolo.
    ''' </summary>
    Public Function withinTriangleHor(ByRef xo As Double, ByRef yo As Double) As Boolean
        ' n(2) is zero when the triangle is vertical: its projection on XY is then a segment with
        ' no area, and det below would be zero.
        If n(2) = 0 Then
            Return False
        End If
        ' 2D barycentric coordinates with p3 as origin: L1Num is the weight of p1 and L2Num that
        ' of p2, while the point's z plays no part.
        Dim det As Double = (p2.y - p3.y) * (p1.x - p3.x) + (p3.x - p2.x) * (p1.y - p3.y)
        Dim L1Num As Double = ((p2.y - p3.y) * (xo - p3.x) + (p3.x - p2.x) * (yo - p3.y)) / det
        Dim L2Num As Double = ((p3.y - p1.y) * (xo - p3.x) + (p1.x - p3.x) * (yo - p3.y)) / det
        Dim L1 As Double = ((p2.y - p3.y) * (xo - p3.x) + (p3.x - p2.x) * (yo - p3.y)) / ((p2.y - p3.y) * (p1.x - p3.x) + (p3.x - p2.x) * (p1.y - p3.y))
        Dim L2 As Double = ((p3.y - p1.y) * (xo - p3.x) + (p1.x - p3.x) * (yo - p3.y)) / ((p2.y - p3.y) * (p1.x - p3.x) + (p3.x - p2.x) * (p1.y - p3.y))
        If L2Num >= 0 - tol And L2Num <= 1 + tol Then
            If L1Num >= 0 - tol And L1Num <= 1 + tol Then
                If L1Num + L2Num <= 1 + tol Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Public Function getZfromXY(ByRef xo As Double, ByRef yo As Double) As Double
        Return Me.plane.getZ(xo, yo)
    End Function
    ''' <summary>
    ''' Recomputes (p2−p1)×(p3−p1), the same vector as n, scales it to unit length and flips it so
    ''' that nz is never negative, giving an upward-facing normal.
    ''' </summary>
    Public Sub normal(ByRef nx, ByRef ny, ByRef nz)
        nx = ((p2.y - p1.y) * (p3.z - p1.z) - (p3.y - p1.y) * (p2.z - p1.z))
        ny = ((p2.z - p1.z) * (p3.x - p1.x) - (p3.z - p1.z) * (p2.x - p1.x))
        nz = ((p2.x - p1.x) * (p3.y - p1.y) - (p3.x - p1.x) * (p2.y - p1.y))
        Dim modulo As Double = Math.Sqrt(nx ^ 2 + ny ^ 2 + nz ^ 2)
        nx = nx / modulo
        ny = ny / modulo
        nz = nz / modulo
        If nz < 0 Then
            nx = -nx
            ny = -ny
            nz = -nz
        End If
    End Sub
End Class
