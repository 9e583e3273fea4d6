''' <summary>
''' Evaluates a polynomial whose coefficients run from the highest power down, so {2,3,1} at x=2
''' gives 8+6+1 = 15.
''' </summary>
Module Polynomial

    Function PolyVal(ByRef P() As Double, ByRef x As Double)

        Dim sum As Double = 0
        For i As Integer = 0 To UBound(P)
            sum = sum + P(i) * (x ^ (UBound(P) - i))
        Next
        Return sum
    End Function

End Module
