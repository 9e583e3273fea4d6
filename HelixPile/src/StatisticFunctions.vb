' Sampling helpers of the stochastic (ground-motion) bridge analyses.
Public Module StatisticFunctions
    Private ReadOnly Rnd As New Random()

    ''' <summary>
    ''' Latin hypercube sample of n values of the uniform distribution on [a, b]: the range is split into n equal strata
    ''' and one random point is taken in each, returned sorted (ascending).
    ''' </summary>
    Public Function LHSUniformDistribution(ByVal n As Integer, ByVal a As Double, ByVal b As Double) As List(Of Double)
        Dim L As New List(Of Double)
        Dim w As Double = (b - a) / Math.Max(n, 1)
        For i As Integer = 0 To n - 1
            L.Add(a + (i + Rnd.NextDouble()) * w)
        Next
        Return L
    End Function
End Module
