' Estimates curvature along a subgrade profile. For each point it fits a cubic through five
' neighbouring samples of displacement ux against depth z, then takes the fitted polynomial's
' second derivative at that point. CalculateCurvature picks the window and the model. LSfitting
' gets residuals from rEval and the Jacobian from Jeval, both at zero coefficients, and forms the
' normal equations with TransposeMatrix and multiplyMatrix. It solves them with
' CholeskyDecomposition, which does forward then back substitution, and adds the step to the start
' with addMatrix. All matrices are 1-based, with row and column 0 allocated but unused.
Imports Vector = System.Collections.Generic.List(Of Double)
Imports Matrix = System.Collections.Generic.List(Of System.Collections.Generic.List(Of Double))


Public Class InclinationFitting

    ''' <summary>calculate curvature for each point of the given subgrade</summary>
    Public Shared Function CalculateCurvature(ByVal z As List(Of Double), ByVal ux As List(Of Double)) As List(Of Double)
        ' z and ux must be the same length with at least five entries, since every branch reads
        ' five consecutive samples; the result holds one curvature per input point, in order.
        Dim Curvature As New List(Of Double)
        For i As Integer = 0 To z.Count - 1
            ' X and Y are 1-based 5x1 columns (index 0 unused); D receives the fitted coefficients
            ' with the cubic coefficient in D(1,1).
            Dim X(5, 1) As Double, Y(5, 1) As Double, optType As String, D As Double(,)
            ' The first two points (i = 0, 1) fit the first five samples with a x^3 - 3 a x1 x^2 +
            ' b x + c, whose second derivative 6a(x - x1) is zero at x1 = z(0).
            If i - 2 < 0 Then '' initial point
                For j As Integer = 1 To 5
                    X(j, 1) = z(j - 1)
                    Y(j, 1) = ux(j - 1)
                Next
                optType = "cubicSplineLi"
                D = LSfitting(optType, X, Y)
                ' This is 6a z(i) - 6a z(0), so for i = 0 the curvature is always 0.
                Curvature.Add(z(i) * 6 * D(1, 1) + 2 * (-3 * D(1, 1) * X(1, 1)))

            ElseIf i + 2 > z.Count - 1 Then  '' end point
                For j As Integer = 1 To 5
                    X(j, 1) = z(z.Count - 1 + j - 5)
                    Y(j, 1) = ux(z.Count - 1 + j - 5)
                Next
                optType = "cubicSpline"
                D = LSfitting(optType, X, Y)
                ' Second derivative 6a x + 2b of the free cubic a x^3 + b x^2 + c x + d, evaluated
                ' at z(i).
                Curvature.Add(z(i) * 6 * D(1, 1) + 2 * D(2, 1))
            Else '' intermediate points
                For j As Integer = 1 To 5
                    ' Centred window: j = 1..5 maps to z(i-2)..z(i+2), e.g. i = 5 uses z(3)..z(7).
                    X(j, 1) = z(i - 3 + j)
                    Y(j, 1) = ux(i - 3 + j)
                Next
                optType = "cubicSpline"
                D = LSfitting(optType, X, Y)
                Curvature.Add(z(i) * 6 * D(1, 1) + 2 * D(2, 1))
            End If
        Next

        Return Curvature

    End Function

    ''' <summary>
    ''' Takes one Gauss-Newton step from all-zero coefficients by solving (J^T J) d = J^T r,
    ''' returning 3 coefficients for "cubicSplineLi" or 4 for "cubicSpline" in rows 1..n; both
    ''' models are linear in their coefficients, so this single step is the least-squares fit,
    ''' provided the window has at least as many distinct z values as coefficients so J^T J is
    ''' positive definite.
    ''' </summary>
    Public Shared Function LSfitting(ByRef type As String, ByRef X As Double(,), ByRef Y As Double(,))
        Dim B(,) As Double, At(,) As Double, AtA(,) As Double, R(,) As Double, Ar(,) As Double, D(,) As Double
        If type = "cubicSplineLi" Then
            ReDim D(3, 1) '' number of unknown variables
        ElseIf type = "cubicSpline" Then
            ReDim D(4, 1)
        End If
        Dim i As Integer
        ' Starting from zero makes R equal to Y, so the returned D is just the solved step.
        For i = 1 To UBound(D)
            D(i, 1) = 0
        Next

        B = Jeval(type, D, X)
        At = TransposeMatrix(B)
        R = rEval(type, D, X, Y)
        ' AtA and Ar are the left and right sides of the normal equations.
        AtA = multiplyMatrix(At, B)
        Ar = multiplyMatrix(At, R)
        D = addMatrix(D, CholeskyDecomposition(AtA, Ar))
        Return D
    End Function


    ''' <summary>
    ''' Residual y minus model prediction for each of the UBound(x) points, using the same
    ''' coefficient order as Jeval's columns.
    ''' </summary>
    Public Shared Function rEval(ByRef functiontype, ByRef b, ByRef x, ByRef y)
        Dim r(UBound(x), 1) As Double
        If functiontype = "cubicSplineLi" Then '' return based on given polynomial function
            For i As Integer = 1 To UBound(x)  '' number of responses
                ' x(1,1), the window's first abscissa, fixes where this model's second derivative
                ' is zero.
                r(i, 1) = y(i, 1) - (b(1, 1) * x(i, 1) ^ 3 + (-3 * b(1, 1) * x(1, 1) * x(i, 1) ^ 2) + b(2, 1) * x(i, 1) + b(3, 1))
            Next

        ElseIf functiontype = "cubicSpline" Then
            For i As Integer = 1 To UBound(x)  '' number of responses
                r(i, 1) = y(i, 1) - (b(1, 1) * x(i, 1) ^ 3 + b(2, 1) * x(i, 1) ^ 2 + b(3, 1) * x(i, 1) + b(4, 1))
            Next

        End If
        Return r
    End Function

    ''' <summary>
    ''' Jacobian of the model with respect to its coefficients, one row per point and one column per
    ''' coefficient; column 1 of the constrained model is the derivative of a x^3 - 3 a x1 x^2 with
    ''' respect to a.
    ''' </summary>
    Public Shared Function Jeval(ByRef functiontype, ByRef b, ByRef x)
        Dim J As Double(,)
        Dim n As Integer
        n = UBound(x)
        If functiontype = "cubicSplineLi" Then '' return based on given polynomial function   '' internal nodes specially divide incline into subsections to see if there is sudden changes
            ReDim J(n, 3)  '' number of responses, number of unknown variables
            For i As Integer = 1 To n  '' number of responses
                J(i, 1) = x(i, 1) ^ 3 - (3 * x(1, 1) * x(i, 1) ^ 2)
                J(i, 2) = x(i, 1)
                J(i, 3) = 1
            Next
        ElseIf functiontype = "cubicSpline" Then '' return based on given polynomial function   '' internal nodes specially divide incline into subsections to see if there is sudden changes
            ReDim J(n, 4)  '' number of responses, number of unknown variables
            For i As Integer = 1 To n  '' number of responses
                J(i, 1) = x(i, 1) ^ 3  '' better to combine different displacement together
                J(i, 2) = x(i, 1) ^ 2
                J(i, 3) = x(i, 1)
                J(i, 4) = 1
            Next
        End If

        Return J
    End Function

    ''' <summary>
    ''' Solves A c = b for symmetric positive-definite A by factoring A = L L^T, keeping U = L^T,
    ''' then solving L y = b forward and U c = y backward.
    ''' </summary>
    Public Shared Function CholeskyDecomposition(ByRef A, ByRef b)  '' A & b are known values, b only one column
        Dim n As Integer, L(UBound(A, 1), UBound(A, 2)) As Double, U(UBound(A, 1), UBound(A, 2)) As Double
        Dim i As Integer, j As Integer, k As Integer, s As Double
        For n = 1 To UBound(A, 1)
            For m = 1 To UBound(A, 1)
                ' Once m passes n the row is finished, so only the lower triangle is filled, row
                ' by row.
                If m <= n Then
                    If n = m Then '' only calculates lower triangular part
                        s = 0
                        For k = 1 To m - 1
                            s = s + L(n, k) ^ 2
                        Next
                        ' A pivot that is not positive yields NaN here or a zero divisor in later
                        ' rows.
                        L(n, m) = Math.Sqrt(A(n, m) - s)
                        U(m, n) = L(n, m)
                    Else
                        s = 0
                        For k = 1 To m - 1
                            s = s + L(n, k) * L(m, k)
                        Next
                        L(n, m) = (A(n, m) - s) / L(m, m)
                        U(m, n) = L(n, m)
                    End If
                Else
                    Exit For
                End If
            Next
        Next
        Dim c As Double(,)
        c = frontSolution(L, b)
        c = backSolution(U, c)
        Return c
    End Function

    Public Shared Function frontSolution(ByRef L, ByRef b) '' front and back forward substitution for Cholesky decom.
        Dim i As Integer, c(UBound(L, 1), 1) As Double, n As Integer, k As Double
        For n = 1 To UBound(L, 1)
            k = 0
            For i = 1 To n - 1
                k = k + L(n, i) * c(i, 1)
            Next
            c(n, 1) = (b(n, 1) - k) / L(n, n)
        Next
        Return c
    End Function

    Public Shared Function backSolution(ByRef U, ByRef b) '' backward solution
        Dim n As Double, i As Integer, k As Double, m As Integer, j As Integer, col As Integer
        n = UBound(U, 1)
        Dim x(n, 1) As Double
        For j = 1 To n
            i = n + 1 - j
            k = 0
            For m = i + 1 To n
                ' As m runs i+1..n, col runs n down to i+1, e.g. n = 4, i = 2 gives col 4 then 3,
                ' all already solved.
                col = i + 1 - m + n
                k = k + U(i, col) * x(col, 1)
            Next
            x(i, 1) = (b(i, 1) - k) / U(i, i)
        Next
        Return x
    End Function

    Public Shared Function TransposeMatrix(ByRef A)
        Dim TA(UBound(A, 2), UBound(A, 1)) As Double, i As Integer, j As Integer
        For i = 1 To UBound(A, 1)
            For j = 1 To UBound(A, 2)
                TA(j, i) = A(i, j)
            Next
        Next
        Return TA
    End Function

    ''' <summary>
    ''' The inner dimension comes from A's columns, so B needs at least that many rows; C takes A's
    ''' rows and B's columns and its entries start at zero.
    ''' </summary>
    Public Shared Function multiplyMatrix(ByRef A, ByRef B)
        Dim i As Double, j As Double, q As Double, s As Double, k As Double
        Dim i1 As Integer, j1 As Integer, q1 As Integer
        i = UBound(A, 1)
        k = UBound(A, 2)
        s = UBound(B, 2)
        Dim C(i, s) As Double
        For i1 = 1 To i
            For j1 = 1 To s
                For q1 = 1 To k
                    C(i1, j1) = C(i1, j1) + A(i1, q1) * B(q1, j1)
                Next
            Next
        Next
        Return C
    End Function

    ''' <summary>
    ''' Element-wise sum, shaped like A; B must be at least as large.
    ''' </summary>
    Public Shared Function addMatrix(ByRef A, ByRef B)
        Dim C(UBound(A, 1), UBound(A, 2)) As Double, i As Integer, j As Integer
        For i = 1 To UBound(A, 1)
            For j = 1 To UBound(A, 2)
                C(i, j) = A(i, j) + B(i, j)
            Next
        Next
        Return C
    End Function

End Class
