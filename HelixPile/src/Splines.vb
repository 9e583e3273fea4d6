' Builds a cubic spline through points (x, y) and evaluates it, each piece using a local parameter
' t from 0 to 1 between neighbouring x values. The constructor solves once for a slope at every
' point and stores four coefficients per interval. SplineValue then only finds the interval and
' evaluates its cubic.
Imports HelixPile.linearSystemMod

Public Class Splines
    Private n As Integer
    Private acof, bcof, ccof, dcof As Single()
    Private x As Double()
    Private y As Double()

    Sub New(ByVal x As Object, ByVal y As Object)
        Me.x = x
        Me.y = y
        n = UBound(x)

        ReDim acof(n - 1)
        ReDim bcof(n - 1)
        ReDim ccof(n - 1)
        ReDim dcof(n - 1)

        ' Rows 1 to n+1 hold the system 2,1 / 1,4,1 / 1,2 for n+1 slopes; row and column 0 stay
        ' unused.
        Dim tridiagonalMatrix(n + 1, 1) As Single
        Dim triDiag(n + 1, n + 1) As Single
        triDiag(1, 1) = 2
        triDiag(1, 2) = 1
        For i = 2 To n
            triDiag(i, i - 1) = 1
            triDiag(i, i) = 4
            triDiag(i, i + 1) = 1
        Next
        triDiag(n + 1, n) = 1
        triDiag(n + 1, n + 1) = 2
        Dim vector(n + 1, 1) As Single
        vector(1, 1) = 3 * (y(1) - y(0))
        For i = 2 To n
            vector(i, 1) = 3 * (y(i) - y(i - 2))
        Next
        vector(n + 1, 1) = 3 * (y(n) - y(n - 1))
        tridiagonalMatrix = CholeskyDecomposition(triDiag, vector)
        ' Column 1 is read as the slopes D, so a+b+c+d equals y(i+1): each piece runs from y(i) at
        ' t=0 to y(i+1) at t=1.
        For i = 0 To n - 1
            acof(i) = y(i)
            bcof(i) = tridiagonalMatrix(i + 1, 1)
            ccof(i) = 3 * (y(i + 1) - y(i)) - (2 * tridiagonalMatrix(i + 1, 1)) - tridiagonalMatrix(i + 2, 1)
            dcof(i) = 2 * (y(i) - y(i + 1)) + tridiagonalMatrix(i + 1, 1) + tridiagonalMatrix(i + 2, 1)
        Next
    End Sub

    Public Function SplineValue(ByVal xo As Object)
        For i = 1 To n
            If (xo >= x(i - 1)) And (xo <= x(i)) Then
                xo = (xo - x(i - 1)) / (x(i) - x(i - 1))
                Return (dcof(i - 1) * (xo ^ 3)) + (ccof(i - 1) * (xo ^ 2)) + (bcof(i - 1) * xo) + acof(i - 1)
            End If
        Next
        ' Any xo outside x(0) to x(n) gives 0.
        Return 0
    End Function

End Class
