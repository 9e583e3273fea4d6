''' <summary>
''' Dense matrix helpers over Single arrays indexed from 1, leaving row and column 0 unused; each
''' only reads its inputs and returns a new array. LSfitting chains TransposeMatrix, multiplyMatrix
''' and addMatrix to build and apply its normal-equation step.
''' </summary>
Module MatrixMod
    Function MatrixRange(ByRef A, ByVal xi, ByVal xf, ByVal yi, ByVal yf)
        'X = [xi,xf]
        'Y = [yi,yf]
        Dim nx As Integer = xf - xi + 1
        Dim ny As Integer = yf - yi + 1
        Dim i, j As Integer

        Dim Matr(nx, ny) As Single
        For i = 1 To nx
            For j = 1 To ny
                ' Copies the inclusive block rows xi..xf, columns yi..yf; e.g. xi=2, xf=4 gives
                ' nx=3, with row 1 taken from row 2 of A.
                Matr(i, j) = A(xi + i - 1, yi + j - 1)
            Next
        Next
        MatrixRange = Matr
    End Function

    Function TransposeMatrix(ByRef A)
        Dim i, j As Integer
        Dim Matr(UBound(A, 2), UBound(A, 1)) As Single


        For i = 1 To UBound(A, 1)
            For j = 1 To UBound(A, 2)
                Matr(j, i) = A(i, j)
            Next
        Next
        TransposeMatrix = Matr
    End Function

    Function multiplyMatrix(ByRef A, ByRef B)
        Dim n As Single = UBound(A, 1), m As Single = UBound(A, 2), k As Single = UBound(B, 2)
        Dim i, j, l As Integer
        Dim Matr(n, k) As Single
        For i = 1 To n
            For j = 1 To k
                For l = 1 To m
                    ' The new array starts at zero, so the sum over l needs no reset; A's column
                    ' count must match B's row count.
                    Matr(i, j) = Matr(i, j) + A(i, l) * B(l, j)
                Next
            Next
        Next
        multiplyMatrix = Matr
    End Function

    Function addMatrix(ByRef A, ByRef B)
        Dim i, j As Integer
        ' Sizes come from A, so B must be at least as large.
        Dim Matr(UBound(A, 1), UBound(A, 2)) As Single
        For i = 1 To UBound(A, 1)
            For j = 1 To UBound(A, 2)
                Matr(i, j) = A(i, j) + B(i, j)
            Next
        Next
        addMatrix = Matr
    End Function

    Function diffMatrix(ByRef A, ByRef B)
        Dim i, j As Integer
        Dim Matr(UBound(A, 1), UBound(A, 2)) As Single
        For i = 1 To UBound(A, 1)
            For j = 1 To UBound(A, 2)
                Matr(i, j) = A(i, j) - B(i, j)
            Next
        Next
        diffMatrix = Matr
    End Function
End Module
