Partial Module MOD_SoilCodes

    Partial Public Class PileResistanceFactors
        ''' <summary>
        ''' A set with combinations 0 to nLast (nLast + 1 of them, named R1, R2, ...), every gamma at 1.0.
        ''' </summary>
        Public Sub New(ByVal nLast As Integer)
            PileRcombs = New List(Of PileRComb)
            For k As Integer = 0 To nLast
                PileRcombs.Add(New PileRComb With {.NameR = "R" & k + 1})
            Next
        End Sub
    End Class

End Module
