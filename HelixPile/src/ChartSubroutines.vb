''' <summary>
''' Adds line series to a Windows Forms chart, styles them and appends points to them. ChartDefine
''' and NewPointChart each append a series and then style the one at the last index. After either
''' call, the new series' index is Series.Count - 1, which is the value ChartaddLine needs to add
''' points to it.
''' </summary>
Module ChartSubroutines
    Public Sub ChartDefine(ByRef chart1 As System.Windows.Forms.DataVisualization.Charting.Chart, ByVal name As String, ByVal hasdash As Boolean, ByVal color As System.Drawing.Color, ByVal visiblelegend As Boolean)
        chart1.Series.Add(New System.Windows.Forms.DataVisualization.Charting.Series)
        Dim id = chart1.Series.Count - 1
        ' The index is appended to the given name, so with two series already present, name
        ' "Drift" becomes "Drift2", and repeated calls with one name still give distinct series
        ' names.
        chart1.Series(id).Name = name & id
        chart1.Series(id).ChartType = DataVisualization.Charting.SeriesChartType.Line
        chart1.Series(id).MarkerStyle = DataVisualization.Charting.MarkerStyle.None
        chart1.Series(id).Color = color
        If Not visiblelegend Then chart1.Series(id).IsVisibleInLegend = False
        If hasdash Then
            chart1.Series(id).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
        Else
            chart1.Series(id).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
        End If

    End Sub
    ''' <summary>
    ''' seriesId is a position in chart1.Series, not a name; each call adds one point after those
    ''' already in the series.
    ''' </summary>
    Public Sub ChartaddLine(ByRef chart1 As System.Windows.Forms.DataVisualization.Charting.Chart, ByRef seriesId As Integer, ByVal x As Double, ByVal y As Double)
        chart1.Series(seriesId).Points.AddXY(x, y)
    End Sub
    Public Sub NewPointChart(ByRef chart1 As System.Windows.Forms.DataVisualization.Charting.Chart)
        chart1.Series.Add(New System.Windows.Forms.DataVisualization.Charting.Series)
        Dim id = chart1.Series.Count - 1
        chart1.Series(id).Name = "Current Timestep"
        chart1.Series(id).ChartType = DataVisualization.Charting.SeriesChartType.Line
        chart1.Series(id).MarkerStyle = DataVisualization.Charting.MarkerStyle.Circle
        chart1.Series(id).MarkerSize = 10
        chart1.Series(id).MarkerColor = System.Drawing.Color.IndianRed
        chart1.Series(id).MarkerBorderColor = Drawing.Color.Black
        chart1.Series(id).Color = System.Drawing.Color.Black
        chart1.Series(id).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.NotSet
    End Sub
End Module
