'See Gierson "Linear and Nonlinear Computer Models", 2005, p.372

Module OptimizationMod
    Function LSfitting(ByRef type, ByRef X, ByRef Y)
        'type= "power" or "ln"
        'fit data to:
        'y(x)=b1(x)^(b2) if type="power"
        'OR
        'y(x)=b1+b2*ln(x) if type="ln"
        'X =  input matrix (column)
        'Y = input matrix(column)
        Dim B, JM, JMT, R, residuals As Single(,)
        Dim JMTJ, JMTR
        Dim i As Integer

        ' Both models are linear in b after logs, so one Gauss-Newton step from the start 1, 1
        ' lands on the least-squares fit.
        B = New Single(2, 1) {}
        For i = 1 To UBound(B, 1)
            B(i, 1) = 1
        Next

        JM = Jeval(type, B, X)
        JMT = MatrixMod.TransposeMatrix(JM)
        R = rEval(type, B, X, Y)

        ' Normal equations (J^T J) DeltaB = J^T R: a symmetric 2x2 system handed to
        ' CholeskyDecomposition.
        JMTJ = MatrixMod.multiplyMatrix(JMT, JM)
        JMTR = MatrixMod.multiplyMatrix(JMT, R)
        Dim DeltaB = linearSystemMod.CholeskyDecomposition(JMTJ, JMTR)
        residuals = MatrixMod.addMatrix(B, DeltaB)
        ' The result shares this array, so the exponential applied below still reaches the caller.
        LSfitting = residuals
        ' Power fits ln b1; e.g. points (1,2),(2,8) give ln b1 = ln 2 and b2 = 2, so y = 2x^2.
        If type = "power" Then
            residuals(1, 1) = Math.Exp(residuals(1, 1))
        End If
    End Function

    Function rEval(ByRef functiontype, ByRef b, ByRef x, ByRef y)
        'b = fitting coefficients
        Dim R As Single(,) = New Single((UBound(x, 1)), 1) {}
        Dim i As Integer
        If functiontype = "power" Then
            For i = 1 To UBound(x, 1)
                ' Residuals are taken in log space, so Y and X must be positive; an unmatched type
                ' leaves R all zero.
                R(i, 1) = Math.Log(y(i, 1)) - (b(1, 1) + b(2, 1) * Math.Log(x(i, 1)))
            Next
        ElseIf functiontype = "ln" Then
            For i = 1 To UBound(x, 1)
                R(i, 1) = y(i, 1) - (b(1, 1) + b(2, 1) * Math.Log(x(i, 1)))
            Next
        End If
        rEval = R


    End Function

    Function Jeval(ByRef functiontype, ByRef b, ByRef x)
        Dim nx As Integer = UBound(x, 1)
        Dim J As Single(,) = New Single(nx, 2) {}
        Dim i As Integer
        If functiontype = "power" Then
            ' Rows are [1, ln x] for both types and do not depend on b.
            For i = 1 To nx
                J(i, 1) = 1
                J(i, 2) = Math.Log(x(i, 1))
            Next
        ElseIf functiontype = "ln" Then
            For i = 1 To nx
                J(i, 1) = 1
                J(i, 2) = Math.Log(x(i, 1))
            Next
        End If
        Jeval = J

    End Function
End Module
