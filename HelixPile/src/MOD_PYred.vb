''' <summary>
''' Keeps a list of reduction values per entry; GetShareOfLoad sums the values at index MyN across
''' all entries and returns entry iCheck's fraction, e.g. 2, 3 and 5 give 0.3 for the second.
''' </summary>
Module MOD_PYred
    Public Class PYred
        Public Pred As New List(Of Double)
        Public IsYreduction As Boolean
        Public Sub Copy(ByRef P2 As PYred)
            P2 = New PYred
            For Each P In Pred
                P2.Pred.Add(P)
            Next
        End Sub

        Public Shared Function GetShareOfLoad(ByRef P() As PYred, ByRef MyN As Integer, ByRef iCheck As Integer) As Double
            Dim SumLoads As Double

            For iP = 0 To P.GetUpperBound(0)
                SumLoads += P(iP).Pred(MyN)
            Next
            Dim P11 As Double = P(iCheck).Pred(MyN)
            Return P11 / SumLoads

        End Function

    End Class

End Module
