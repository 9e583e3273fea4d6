Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' Analytical fragility by the regression (cloud) approach: the demand model
''' ln D = a + b·ln PGA fitted to the sample, with dispersion beta of the residuals, gives
''' P(D > C | PGA) = Φ((a + b·ln PGA − ln C) / beta).
''' </summary>
Public Class Fragility
    Public a As Double, b As Double, beta As Double

    Public Sub clear()
        a = 0 : b = 0 : beta = 0
    End Sub

    ''' <summary>Least-squares fit of ln|D| on ln PGA over the pairs (pga(i), data(i)) with both non-zero.</summary>
    Public Sub RegressionApproach(ByVal pga As List(Of Double), ByVal data As List(Of Double))
        Dim X As New List(Of Double), Y As New List(Of Double)
        For i As Integer = 0 To Math.Min(pga.Count, data.Count) - 1
            If pga(i) > 0 AndAlso data(i) <> 0 Then X.Add(Math.Log(pga(i))) : Y.Add(Math.Log(Math.Abs(data(i))))
        Next
        clear()
        If X.Count < 2 Then Return
        Dim mx As Double = X.Average(), my As Double = Y.Average(), sxy As Double, sxx As Double
        For i As Integer = 0 To X.Count - 1
            sxy += (X(i) - mx) * (Y(i) - my) : sxx += (X(i) - mx) ^ 2
        Next
        b = If(sxx > 0, sxy / sxx, 0) : a = my - b * mx
        Dim ss As Double
        For i As Integer = 0 To X.Count - 1
            ss += (Y(i) - a - b * X(i)) ^ 2
        Next
        beta = Math.Sqrt(ss / Math.Max(1, X.Count - 2))
    End Sub

    Public Function MedianDemand(ByVal pga As Double) As Double
        Return Math.Exp(a + b * Math.Log(pga))
    End Function

    Public Function Probability(ByVal pga As Double, ByVal capacity As Double) As Double
        If pga <= 0 OrElse capacity = 0 Then Return 0
        Dim z As Double = Math.Log(MedianDemand(pga)) - Math.Log(Math.Abs(capacity))
        If beta <= 0 Then Return If(z >= 0, 1.0, 0.0)
        Return NormalCdf(z / beta)
    End Function

    ''' <summary>Standard normal distribution (Abramowitz-Stegun 26.2.17, error below 7.5e-8).</summary>
    Private Shared Function NormalCdf(ByVal z As Double) As Double
        Dim t As Double = 1 / (1 + 0.2316419 * Math.Abs(z))
        Dim p As Double = Math.Exp(-z * z / 2) / Math.Sqrt(2 * Math.PI) * t * (0.31938153 + t * (-0.356563782 + t * (1.781477937 + t * (-1.821255978 + t * 1.330274429))))
        Return If(z >= 0, 1 - p, p)
    End Function

    Private Shared Function NewSeries(ByVal chart As Chart, ByVal name As String) As Series
        Dim s As New Series(name) With {.ChartType = SeriesChartType.Line, .BorderWidth = 2}
        chart.Series.Add(s)
        Return s
    End Function

    ''' <summary>Fragility curve P(D > capacity) over the PGA values.</summary>
    Public Sub ChartPlotFragility(ByVal chart As Chart, ByVal title As String, ByVal intervals As List(Of Double), ByVal capacity As Double)
        chart.Series.Clear() : chart.Titles.Clear() : chart.Titles.Add(title)
        Dim s As Series = NewSeries(chart, "P")
        For Each pga As Double In intervals
            s.Points.AddXY(pga, Probability(pga, capacity))
        Next
    End Sub

    ''' <summary>Median demand and the limit (capacity) over the PGA values.</summary>
    Public Sub ChartPlotDistribution(ByVal chart As Chart, ByVal title As String, ByVal intervals As List(Of Double), ByVal capacity As Double)
        chart.Series.Clear() : chart.Titles.Clear() : chart.Titles.Add(title)
        Dim d As Series = NewSeries(chart, "Median demand"), c As Series = NewSeries(chart, "Limit")
        For Each pga As Double In intervals
            d.Points.AddXY(pga, MedianDemand(pga)) : c.Points.AddXY(pga, Math.Abs(capacity))
        Next
    End Sub
End Class
