' Adds a population standard deviation extension method for sequences of doubles.
Imports System.Linq
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Math
Public Module Extensions


    <System.Runtime.CompilerServices.Extension> Public Function StandardDeviation(ByVal values As IEnumerable(Of Double)) As Double
        Dim average As Double = values.Average()
        ' Divides by the count, not count minus one: for 1 and 3, the mean is 2 and the result is
        ' sqrt(2/2) = 1.
        Return Sqrt((values.Sum(Function(x) (x - average) ^ 2)) / values.Count)
    End Function

End Module
