''' <summary>
''' Builds a cubic spline through the points (x, y) and evaluates it at a given x. The constructor
''' solves a 1-based tridiagonal system for the slope at each point and turns those slopes into one
''' cubic per segment, with s running from 0 to 1. SplineValue finds the segment that holds x and
''' evaluates its cubic.
''' </summary>
Public Class SplinesLORNETIA
    'this function creates the spline interpolation fuction. the curve passes from the given points
    Dim n As Integer
    Dim acof() As Single 'coeffs
    Dim bcof() As Single
    Dim ccof() As Single
    Dim dcof() As Single
    Public x() As Double
    Public y() As Double

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Needs at least two points, with consecutive x distinct. The end rows 2,1 and 1,2 make c = 0
    ''' at the first point and zero curvature at the last, so both ends are flat in curvature.
    ''' </summary>
    Public Sub New(x, y)
        Me.x = x
        Me.y = y
        Dim i As Integer
        n = UBound(x)
        ReDim acof(n - 1)
        ReDim bcof(n - 1)
        ReDim ccof(n - 1)
        ReDim dcof(n - 1)

        Dim tridiagonal(,) As Single
        Dim eqv(n + 1, 1) As Single
        ReDim tridiagonal(n + 1, n + 1)
        tridiagonal(1, 1) = 2
        tridiagonal(1, 2) = 1

        For i = 2 To n
            tridiagonal(i, i - 1) = 1
            tridiagonal(i, i) = 4
            tridiagonal(i, i + 1) = 1
        Next
        tridiagonal(n + 1, n) = 1
        tridiagonal(n + 1, n + 1) = 2

        ReDim eqv(n + 1, 1)
        eqv(1, 1) = 3 * (y(1) - y(0))
        For i = 2 To n
            eqv(i, 1) = 3 * (y(i) - y(i - 2))
        Next
        eqv(n + 1, 1) = 3 * (y(n) - y(n - 1))

        Dim sol(,) As Single
        sol = CholeskyDecomposition(tridiagonal, eqv)
        For i = 0 To n - 1
            acof(i) = y(i)
            bcof(i) = sol(i + 1, 1)
            ccof(i) = 3 * (y(i + 1) - y(i)) - (2 * sol(i + 1, 1)) - sol(i + 2, 1)
            dcof(i) = 2 * (y(i) - y(i + 1)) + sol(i + 1, 1) + sol(i + 2, 1)
        Next
    End Sub
    ''' <summary>
    ''' Only ascending segments can match, because the test requires x(i-1) &lt;= xo &lt;= x(i); an
    ''' xo outside every segment returns 0.
    ''' </summary>
    Function SplineValue(xo)
        Dim i As Integer
        For i = 1 To n
            If xo >= x(i - 1) And xo <= x(i) Then
                xo = (xo - x(i - 1)) / (x(i) - x(i - 1))
                SplineValue = dcof(i - 1) * xo ^ 3 + ccof(i - 1) * xo ^ 2 + bcof(i - 1) * xo + acof(i - 1)
                Exit Function
            End If
        Next
        Return 0
    End Function
    Function getXYfromL(ByRef L)
        For i = 0 To UBound(Me.x)
        Next
    End Function

    'copyme
    Public Function copyme()
        ' Copies every array element by element into a new instance, so no arrays are shared.
        Dim a As New SplinesLORNETIA
        a.n = Me.n
        ReDim a.acof(n - 1)
        ReDim a.bcof(n - 1)
        ReDim a.ccof(n - 1)
        ReDim a.dcof(n - 1)

        ReDim a.x(n)
        ReDim a.y(n)

        For i = 0 To n - 1
            a.acof(i) = acof(i)
            a.bcof(i) = bcof(i)
            a.ccof(i) = ccof(i)
            a.dcof(i) = dcof(i)
        Next
        For i = 0 To n
            a.x(i) = x(i)
            a.y(i) = y(i)
        Next

        copyme = a
    End Function

End Class
