''' <summary>
''' Builds a cubic spline through the points (x, y) and tabulates arc length from the first point,
''' so positions can be found by length instead of by x. The constructor solves a tridiagonal system
''' for the slope at each point and derives one cubic per segment. It then fills L by Simpson
''' integration and theta by differentiating those cubics. Lookups scan L for the segment that holds
''' a length and evaluate that segment's cubic at x normalized to 0..1. SplineXvalue inverts length
''' to x by Newton iteration over SplineL.
''' </summary>
Public Class SplineArcLength
    'this function creates the spline interpolation fuction. the curve passes from the given points
    Dim n As Integer
    ''' <summary>
    ''' Segment i runs from x(i) to x(i+1) as y = a + b s + c s^2 + d s^3, with s going from 0 to 1
    ''' across it.
    ''' </summary>
    Dim acof() As Single 'coeffs
    Dim bcof() As Single
    Dim ccof() As Single
    Dim dcof() As Single
    Public t() As Double
    Public x() As Double
    Public y() As Double
    Public L() As Double ' arc length
    Public theta() As Double ' tangent slope angle

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Needs at least two points, with no two consecutive x equal, since every segment divides by
    ''' its x width; x may run up or down.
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

        ' The system is 1-based, with one row per point, and it solves for the slopes dy/ds. Two
        ' points give [[2,1],[1,2]] with both right sides 3(y1-y0), so both slopes are y1-y0 and c
        ' = d = 0, a straight line.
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

        'length interpolation first version
        'defining L - up to L points
        ReDim L(n)
        ' L(0) stays 0 and each L(i) adds the length of segment i, so L never decreases; every
        ' length lookup relies on this.
        For i = 1 To n
            L(i) = L(i - 1) + simpsonRuleL(8, x(i - 1), x(i), i)
        Next
        'theta - tangent slope angle
        ReDim theta(n)
        Dim xorel ' coordinate value relative within the current index-segment from 0 to 1
        xorel = (x(0) - x(0)) / (x(1) - x(0))
        ' theta holds the slope dy/dx, not an angle. Point 0 uses segment 0 at s = 0, and each
        ' later point uses the segment ending there at s = 1.
        theta(0) = (3 * dcof(0) * xorel ^ 2 + 2 * ccof(0) * xorel + bcof(0)) / (x(1) - x(0))
        For i = 1 To n
            xorel = (x(i) - x(i - 1)) / (x(i) - x(i - 1))
            theta(i) = (3 * dcof(i - 1) * xorel ^ 2 + 2 * ccof(i - 1) * xorel + bcof(i - 1)) / (x(i) - x(i - 1))
        Next
    End Sub
    ''' <summary>
    ''' Li only chooses the segment, the first whose length range holds it, while xo is where that
    ''' segment's cubic is evaluated; an Li outside 0..L(n) returns 0.
    ''' </summary>
    Function SplineValue(xo, Li)
        Dim i As Integer
        For i = 1 To n
            If (Li >= Me.L(i - 1)) And (Li <= Me.L(i)) Then
                xo = (xo - x(i - 1)) / (x(i) - x(i - 1))
                SplineValue = dcof(i - 1) * xo ^ 3 + ccof(i - 1) * xo ^ 2 + bcof(i - 1) * xo + acof(i - 1)
                Exit Function
            End If
        Next
        Return 0
    End Function
    Function SplineAngle(xo, Li)
        Dim i As Integer
        Dim posneg As Double
        For i = 1 To n
            If (Li >= Me.L(i - 1)) And (Li <= Me.L(i)) Then
                posneg = 1
                If x(i) < x(i - 1) Then posneg = -1


                xo = (xo - x(i - 1)) / (x(i) - x(i - 1))
                SplineAngle = posneg * (3 * dcof(i - 1) * xo ^ 2 + 2 * ccof(i - 1) * xo + bcof(i - 1)) / (x(i) - x(i - 1))
                Exit Function
            End If
        Next
        Return 0
    End Function
    Function SplineL(ByVal xo)
        Dim i As Integer
        For i = 1 To n
            If (xo >= x(i - 1) And xo <= x(i)) Or (xo <= x(i - 1) And xo >= x(i)) Then
                SplineL = L(i - 1) + simpsonRuleL(8, x(i - 1), xo, i)
                Exit Function
            End If
        Next
        Return 0
    End Function
    'length from the starting points  
    'the point is already inside the correct index
    Function SplineL(ByVal xo, ByVal i)
        ' Does no search, because the caller fixes segment i; this keeps the Newton steps in
        ' SplineXvalue on one cubic even when they pass its ends.
        SplineL = L(i - 1) + simpsonRuleL(8, x(i - 1), xo, i)
    End Function
    ''' <summary>
    ''' Runs Newton iteration from the segment's first x with a forward-difference slope, negating
    ''' dx on descending segments. It stops once the length error is below 0.0001 and returns the
    ''' next estimate. After 101 tries it shows a message and returns the last estimate.
    ''' </summary>
    Function SplineXvalue(ByVal Li)
        Dim i As Integer
        Dim xnew As Double
        Dim d As Double
        Dim dx As Double = 0.000001
        Dim df As Double
        For i = 1 To n
            If (Li >= Me.L(i - 1)) And (Li <= Me.L(i)) Then
                xnew = Me.x(i - 1)
                If Me.x(i) < Me.x(i - 1) Then dx = -dx
                For j = 0 To 100
                    d = SplineL(xnew, i) - Li
                    df = (SplineL((xnew + dx), i) - Li - (SplineL(xnew, i) - Li)) / dx
                    xnew = xnew - (d / df)
                    If Math.Abs(d) < 0.0001 Then
                        Return xnew
                    End If
                Next
                MsgBox("Geometry issue in Interpolation!!")
                Return xnew
            End If
        Next
        Return 0
    End Function
    Function getXYfromL(ByRef L)
        For i = 0 To UBound(Me.x)
        Next
    End Function


    'simpson method of integration using n intervals of the function we are trying to integrate
    'integrates from x1 to x2
    '
    Function simpsonRuleL(ByVal n, ByVal x1, ByVal x2, ByVal index)
        Dim coefficient As Integer = 4

        Dim h = (x2 - x1) / n 'width of each interval 

        Dim t As Double = (CDbl(x1) - x(index - 1)) / (x(index) - x(index - 1))
        Dim f_of_t = Math.Sqrt(1 + ((3 * dcof(index - 1) * t ^ 2 + 2 * ccof(index - 1) * t + bcof(index - 1)) / (x(index) - x(index - 1))) ^ 2)

        For i = 1 To n - 1 'we should loop for every sub interval (n-1)

            t = (CDbl(x1 + (i * h)) - x(index - 1)) / (x(index) - x(index - 1))
            f_of_t += coefficient * Math.Sqrt(1 + ((3 * dcof(index - 1) * t ^ 2 + 2 * ccof(index - 1) * t + bcof(index - 1)) / (x(index) - x(index - 1))) ^ 2)

            ' With n = 8 the weights run 1,4,2,4,2,4,2,4,1 and sum to 24, so a constant integrand
            ' f gives 24 f |h| / 3 = f |x2 - x1|; Abs keeps the length of descending segments
            ' positive.
            If coefficient = 4 Then
                coefficient = 2
            Else
                coefficient = 4
            End If
        Next

        t = (CDbl(x2) - x(index - 1)) / (x(index) - x(index - 1))
        f_of_t += Math.Sqrt(1 + ((3 * dcof(index - 1) * t ^ 2 + 2 * ccof(index - 1) * t + bcof(index - 1)) / (x(index) - x(index - 1))) ^ 2)

        'simpson rule formula 
        Return f_of_t * Math.Abs(h) / 3
    End Function
    'copyme
    Public Function copyme()
        ' Each array is rebuilt and copied element by element, so the copy shares no arrays with
        ' this instance.
        Dim a As New SplineArcLength
        a.n = Me.n
        ReDim a.acof(n - 1)
        ReDim a.bcof(n - 1)
        ReDim a.ccof(n - 1)
        ReDim a.dcof(n - 1)

        ReDim a.x(n)
        ReDim a.y(n)
        ReDim a.L(n)
        ReDim a.theta(n)

        For i = 0 To n - 1
            a.acof(i) = acof(i)
            a.bcof(i) = bcof(i)
            a.ccof(i) = ccof(i)
            a.dcof(i) = dcof(i)
        Next
        For i = 0 To n
            a.x(i) = x(i)
            a.y(i) = y(i)
            a.L(i) = L(i)
            a.theta(i) = theta(i)
        Next

        copyme = a
    End Function

End Class
