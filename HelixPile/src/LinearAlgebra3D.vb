''' <summary>Small 3D vector and 3x3 matrix helpers used by the finite-element and graphics code.</summary>
Public Module LinearAlgebra3D
    Public Function dotproduct3D(ByVal a() As Double, ByVal b() As Double) As Double
        Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
    End Function

    Public Function crossproduct3D(ByVal a() As Double, ByVal b() As Double) As Double()
        Return {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
    End Function

    ''' <summary>Unit vector along a (a itself when its length is zero).</summary>
    Public Function norm3D(ByVal a() As Double) As Double()
        Dim L As Double = Math.Sqrt(dotproduct3D(a, a))
        If L = 0 Then Return {a(0), a(1), a(2)}
        Return {a(0) / L, a(1) / L, a(2) / L}
    End Function

    Public Function det3x3(ByVal A(,) As Double) As Double
        Return A(0, 0) * (A(1, 1) * A(2, 2) - A(1, 2) * A(2, 1)) - A(0, 1) * (A(1, 0) * A(2, 2) - A(1, 2) * A(2, 0)) + A(0, 2) * (A(1, 0) * A(2, 1) - A(1, 1) * A(2, 0))
    End Function

    ''' <summary>Solution of A·x = b by Cramer's rule (A must not be singular).</summary>
    Public Function solve3x3(ByVal A(,) As Double, ByVal b() As Double) As Double()
        Dim D As Double = det3x3(A)
        Dim x(2) As Double
        For k As Integer = 0 To 2
            Dim Ak(2, 2) As Double
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    Ak(i, j) = If(j = k, b(i), A(i, j))
                Next
            Next
            x(k) = det3x3(Ak) / D
        Next
        Return x
    End Function
End Module
