''' <summary>
''' Solves a single-column system A c = b for symmetric positive-definite A by Cholesky
''' factorisation in single precision, with the same steps as the Double routines in
''' InclinationFitting. CholeskyDecomposition builds the lower factor L row by row and its transpose
''' U. It then passes b through frontSolution and then backSolution, which must run in that order.
''' Arrays are 1-based with index 0 unused.
''' </summary>
Module linearSystemMod

    Public Function CholeskyDecomposition(ByRef A, ByRef b)  '' A & b are known values, b only one column
        Dim n As Integer
        Dim L(UBound(A, 1), UBound(A, 2)) As Single, U(UBound(A, 1), UBound(A, 2)) As Single
        Dim i As Integer, j As Integer, k As Integer, s As Single
        For n = 1 To UBound(A, 1)
            For m = 1 To UBound(A, 1)
                If m <= n Then
                    If n = m Then '' only calculates lower triangular part
                        s = 0
                        For k = 1 To m - 1
                            s = s + L(n, k) ^ 2
                        Next
                        ' Math.Sqrt returns Double and is narrowed to Single here, so results keep
                        ' about seven significant digits.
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

        Dim c As Single(,)
        c = frontSolution(L, b)
        c = backSolution(U, c)
        Return c
    End Function

    Public Function frontSolution(ByRef L, ByRef b) '' front and back forward substitution for Cholesky decom.
        Dim i As Integer, c(UBound(L, 1), 1) As Single, n As Integer, k As Single
        For n = 1 To UBound(L, 1)
            k = 0
            For i = 1 To n - 1
                k = k + L(n, i) * c(i, 1)
            Next
            c(n, 1) = (b(n, 1) - k) / L(n, n)
        Next
        Return c
    End Function

    Public Function backSolution(ByRef U, ByRef b) '' backward solution
        Dim n As Single, i As Integer, k As Single, m As Integer, j As Integer, col As Integer
        n = UBound(U, 1)
        Dim x(n, 1) As Single
        For j = 1 To n
            i = n + 1 - j
            k = 0
            For m = i + 1 To n
                ' col walks from column n down to i+1, so each x(col, 1) is already known.
                col = i + 1 - m + n
                k = k + U(i, col) * x(col, 1)
            Next
            x(i, 1) = (b(i, 1) - k) / U(i, i)
        Next
        Return x
    End Function


End Module
