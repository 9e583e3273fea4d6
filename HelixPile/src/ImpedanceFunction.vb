' Stores one named impedance function as three parallel lists and plots it into a Windows Forms
' chart. The same position in Frequency, RealValues and ImaginaryValues is one sample. AddPoint
' appends to all three lists together and clear empties them together, which keeps the indexes
' matched. Each call to PlotInChart adds two new series to the chart: the real part in black and
' the imaginary part in light gray. Repeated calls therefore stack more series instead of
' replacing earlier ones.
Imports System.Windows.Forms.DataVisualization.Charting
Imports Tendon_Section_OO_Library
Public Class ImpedanceFunction

    Public RealValues As List(Of Double)
    Public ImaginaryValues As List(Of Double)
    Public Frequency As List(Of Double)
    Public name As String
    Public Sub New(ByVal Name)
        RealValues = New List(Of Double)
        ImaginaryValues = New List(Of Double)
        Frequency = New List(Of Double)
        Me.name = Name
    End Sub
    Public Sub clear()
        RealValues.Clear()
        ImaginaryValues.Clear()
        Frequency.Clear()
    End Sub
    ''' <summary>
    ''' The untyped arguments are converted as they go into the Double lists. Changing the lists
    ''' other than through AddPoint and clear can leave them different lengths, and plotting then
    ''' fails on the shorter list.
    ''' </summary>
    Public Sub AddPoint(ByVal freq, ByVal real, ByVal imag)
        RealValues.Add(real)
        ImaginaryValues.Add(imag)
        Frequency.Add(freq)
    End Sub

    ''' <summary>
    ''' The name parameter, not the stored name field, labels both series. WithLines draws plain
    ''' lines; otherwise the series are drawn with size-10 circle markers.
    ''' </summary>
    Public Sub PlotInChart(ByRef Chart1 As Chart, ByVal WithLines As Boolean, ByVal name As String)
        'this routine plots the imported impedance function
        If WithLines = True Then

            Chart1.Series.Add(New Series())
            Dim seriesind As Integer = Chart1.Series.Count - 1
            Chart1.Series(seriesind).Name = name + "- Real Part"
            Chart1.Series(seriesind).ChartType = SeriesChartType.Line
            Chart1.Series(seriesind).MarkerStyle = MarkerStyle.None
            Chart1.Series(seriesind).Color = Color.Black
            Chart1.Series(seriesind).BorderDashStyle = ChartDashStyle.Solid
            Chart1.Series(seriesind).Points.Clear()

            ' The loop stops at the first frequency above 10, so it assumes the frequencies are
            ' ascending; with frequencies 2, 5, 12 and 8, only 2 and 5 are plotted.
            For i = 0 To Frequency.Count - 1
                If Frequency(i) > 10 Then
                    Exit For
                End If
                Chart1.Series(seriesind).Points.AddXY(Frequency(i), RealValues(i))
            Next


            Chart1.Series.Add(New Series())
            seriesind = Chart1.Series.Count - 1
            Chart1.Series(seriesind).Name = name + "- Imag Part"
            Chart1.Series(seriesind).ChartType = SeriesChartType.Line
            Chart1.Series(seriesind).MarkerStyle = MarkerStyle.None
            Chart1.Series(seriesind).Color = Color.LightGray
            Chart1.Series(seriesind).BorderDashStyle = ChartDashStyle.Solid
            Chart1.Series(seriesind).Points.Clear()

            ' The imaginary part uses the same cut-off at frequency 10, so both series end at the
            ' same sample.
            For i = 0 To Frequency.Count - 1
                If Frequency(i) > 10 Then
                    Exit For
                End If
                Chart1.Series(seriesind).Points.AddXY(Frequency(i), ImaginaryValues(i))
            Next
        Else 'with symbols
            ' This branch still uses the Line chart type; only the markers and border settings
            ' differ from the lines branch.
            Chart1.Series.Add(New Series())
            Dim seriesind As Integer = Chart1.Series.Count - 1
            Chart1.Series(seriesind).Name = name + "- Real Part"
            Chart1.Series(seriesind).ChartType = SeriesChartType.Line
            Chart1.Series(seriesind).MarkerStyle = MarkerStyle.Circle
            Chart1.Series(seriesind).MarkerSize = 10
            Chart1.Series(seriesind).MarkerColor = Color.Black
            Chart1.Series(seriesind).MarkerBorderColor = Color.Black
            Chart1.Series(seriesind).Color = Color.Black
            Chart1.Series(seriesind).BorderDashStyle = ChartDashStyle.NotSet
            Chart1.Series(seriesind).Points.Clear()

            For i = 0 To Frequency.Count - 1
                If Frequency(i) > 10 Then
                    Exit For
                End If
                Chart1.Series(seriesind).Points.AddXY(Frequency(i), RealValues(i))
            Next


            Chart1.Series.Add(New Series())
            seriesind = Chart1.Series.Count - 1
            Chart1.Series(seriesind).Name = name + "- Imag Part"
            Chart1.Series(seriesind).ChartType = SeriesChartType.Line
            Chart1.Series(seriesind).MarkerStyle = MarkerStyle.Circle
            Chart1.Series(seriesind).MarkerSize = 10
            Chart1.Series(seriesind).MarkerColor = Color.LightGray
            Chart1.Series(seriesind).MarkerBorderColor = Color.Black
            Chart1.Series(seriesind).Color = Color.LightGray
            Chart1.Series(seriesind).BorderDashStyle = ChartDashStyle.NotSet
            Chart1.Series(seriesind).Points.Clear()

            For i = 0 To Frequency.Count - 1
                If Frequency(i) > 10 Then
                    Exit For
                End If
                Chart1.Series(seriesind).Points.AddXY(Frequency(i), ImaginaryValues(i))
            Next
        End If
    End Sub

End Class
