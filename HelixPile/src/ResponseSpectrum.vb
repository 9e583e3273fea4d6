''' <summary>
''' Builds a spectral-acceleration curve as two parallel lists, Period and Sa, from a piecewise
''' soil-dependent shape. The same index pairs a period with its acceleration in every method. It
''' can export the curve to a text file, plot it on a chart with scaling, copy it and round-trip it
''' through XML. GroundMotionBucket groups groundMotion records with a separate mean record and
''' handles them the same way for plotting, copying and XML.
''' </summary>
Public Class ResponseSpectrum
    Public Const typeA As Integer = 0
    Public Const typeB As Integer = 1
    Public Const typeC As Integer = 2
    Public Const typeD As Integer = 3
    ''' <summary>
    ''' Each soil array holds S, TB, TC and TD in that order, which is how EurocodeSpectrum reads
    ''' them.
    ''' </summary>
    Public ParsSoilA = {1, 0.15, 0.4, 2.0}
    Public ParsSoilB = {1.2, 0.15, 0.5, 2.0}
    Public ParsSoilC = {1.15, 0.2, 0.6, 2.0}
    Public ParsSoilD = {1.35, 0.2, 0.8, 2.0}
    Public parssoilE = {1.4, 0.15, 0.5, 2.0}
    Public Sa As New List(Of Double)
    Public Period As New List(Of Double)
    ''' <summary>
    ''' Applied only when plotting; exportSpectrum does not use it.
    ''' </summary>
    Public SSRSfactor As Double = 1.44


    Sub New()
    End Sub
    Public Sub UserDefinedSpectrum()

    End Sub
    ''' <summary>
    ''' SoilType 0 to 3 selects soil A to D, matching the typeA to typeD constant values.
    ''' </summary>
    Public Sub EurocodeSpectrum(SoilType As Integer, SpectrumType As Integer, importanceFactor As Double)
        ' Clearing both lists keeps them parallel and makes a repeated call replace the curve
        ' instead of appending to it.
        Period.Clear()
        Sa.Clear()
        Dim S, TB, TC, TD As Double
        If SoilType = 0 Then
            S = ParsSoilA(0)
            TB = ParsSoilA(1)
            TC = ParsSoilA(2)
            TD = ParsSoilA(3)
        ElseIf SoilType = 1 Then
            S = ParsSoilB(0)
            TB = ParsSoilB(1)
            TC = ParsSoilB(2)
            TD = ParsSoilB(3)
        ElseIf SoilType = 2 Then
            S = ParsSoilC(0)
            TB = ParsSoilC(1)
            TC = ParsSoilC(2)
            TD = ParsSoilC(3)
        ElseIf SoilType = 3 Then
            S = ParsSoilD(0)
            TB = ParsSoilD(1)
            TC = ParsSoilD(2)
            TD = ParsSoilD(3)
        End If
        Dim T As Double

        ' Takes 51 samples from T = 0 to 4 in steps of 0.08. For soil B (S=1.2, TB=0.15, TC=0.5,
        ' TD=2.0): T=0.08 gives 1.2·1.8 = 2.16; T=0.32 gives 3.0; T=1.04 gives 3.0·0.5/1.04 ≈
        ' 1.442; T=4 gives 3.0·1.0/16 = 0.1875.
        For i = 0 To 50
            T = i * 4 / 50
            Period.Add(T)
            ' The value rises linearly to 2.5·S at TB, stays flat up to TC, decays as 1/T up to TD
            ' and as 1/T² after that.
            If T <= TB Then
                Sa.Add(1 * S * (1 + T / TB * 1.5))
            ElseIf T <= TC Then
                Sa.Add(1 * S * 2.5)
            ElseIf T <= TD Then
                Sa.Add(1 * S * 2.5 * (TC / T))
            Else
                Sa.Add(1 * S * 2.5 * (TC * TD / T ^ 2))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Overwrites TargetSpectrum.txt with one "period value" line per sample, with Sa scaled by
    ''' pga. File number 1 must not already be open.
    ''' </summary>
    Public Sub exportSpectrum(url, pga)
        FileOpen(1, url & "/TargetSpectrum.txt", OpenMode.Output)
        For i = 0 To Period.Count - 1
            PrintLine(1, Period(i) & " " & pga * Sa(i))
        Next
        FileClose(1)
    End Sub
    ''' <summary>
    ''' Each call appends a new series. The index suffix keeps series names unique, since the chart
    ''' rejects duplicates. The plotted y value is SSRSfactor·factor·Sa.
    ''' </summary>
    Public Sub chartPlot(ByRef chart1 As System.Windows.Forms.DataVisualization.Charting.Chart, ByRef factor As Double, ByVal name As String, hasdash As Boolean, color As System.Drawing.Color)
        chart1.Series.Add(New DataVisualization.Charting.Series)
        Dim i As Integer = chart1.Series.Count - 1
        chart1.Series.Item(i).Name = name + CStr(i)
        chart1.Series.Item(i).ChartType = DataVisualization.Charting.SeriesChartType.Line
        chart1.Series.Item(i).MarkerStyle = DataVisualization.Charting.MarkerStyle.None
        chart1.Series.Item(i).Color = color
        If hasdash Then
            chart1.Series.Item(i).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
        Else
            chart1.Series.Item(i).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
        End If

        chart1.Series.Item(i).Points.Clear()
        For ii = 0 To Period.Count - 1
            chart1.Series.Item(i).Points.AddXY(Period(ii), SSRSfactor * factor * Sa(ii))
        Next
    End Sub
    ''' <summary>
    ''' Copies only Sa and Period. The copy keeps the default SSRSfactor and soil arrays.
    ''' </summary>
    Public Function copyme()
        Dim res As New ResponseSpectrum

        For i = 0 To Sa.Count - 1
            res.Sa.Add(Sa(i))
            res.Period.Add(Period(i))
        Next

        Return res
    End Function
    Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
        w.WriteStartElement("ResponseSpextrum")
        w.WriteStartElement("Periods")
        ' The Periods element always gets ID 0, and each Interval gets its list index.
        w.WriteAttributeString("ID", 0)

        For i = 0 To Period.Count - 1
            w.WriteStartElement("Interval")
            w.WriteAttributeString("ID", i)
            w.WriteElementString("Period", Period(i))
            w.WriteElementString("Sa", Sa(i))
            w.WriteEndElement()
        Next
        w.WriteEndElement()

        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Appends to the existing lists without clearing them. Each Interval needs both Period and Sa
    ''' to keep the lists aligned, and their text is converted to Double implicitly.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xL As Xml.XmlNode)
        For Each x As Xml.XmlNode In xL.ChildNodes
            Select Case x.LocalName
                Case "Periods"
                    Dim ID As String = x.Attributes("ID").InnerText
                    For Each xx As Xml.XmlNode In x
                        Select Case xx.LocalName
                            Case "Interval"
                                For Each xi As Xml.XmlNode In xx
                                    Select Case xi.LocalName
                                        Case "Sa"
                                            Sa.Add(xi.InnerText)
                                        Case "Period"
                                            Period.Add(xi.InnerText)
                                    End Select
                                Next
                        End Select
                    Next
            End Select
        Next

    End Sub
End Class

''' <summary>
''' The constructor fills GMlist with GMnumber empty motions.
''' </summary>
Public Class GroundMotionBucket
    Public GMlist As New List(Of groundMotion)
    Public Mean As New groundMotion

    Public Sub New(GMnumber As Integer)
        GMlist.Clear()
        For n = 1 To GMnumber
            GMlist.Add(New groundMotion)
        Next
    End Sub

    Public Sub PlotInChart(chart1)
        ' The mean is drawn solid in dark red, and each record is drawn dashed in light gray
        ' behind it.
        Mean.chartPlot(chart1, "Mean Values", False, Color.DarkRed, True)
        For i = 0 To GMlist.Count - 1
            GMlist(i).chartPlot(chart1, "individual Earthquakes", True, Color.LightGray, False)
        Next


    End Sub
    Public Function copyme()
        ' Starting from 0 means the list holds only the copied motions.
        Dim out As New GroundMotionBucket(0)
        For i = 0 To GMlist.Count - 1
            out.GMlist.Add(GMlist(i).copyme())
        Next
        out.Mean = Mean.copyme
        Return out
    End Function
    Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
        w.WriteStartElement("GMbucket")
        w.WriteAttributeString("ID", ID)
        w.WriteStartElement("GMs")
        For i = 0 To GMlist.Count - 1
            ' Each record uses its list index as its ID.
            GMlist(i).WriteToXML(w, i)
        Next
        w.WriteEndElement()

        w.WriteStartElement("Mean")
        Mean.WriteToXML(w, 0)
        w.WriteEndElement()

        w.WriteEndElement()
    End Sub
    Public Sub ReadFromXML(ByRef xL As Xml.XmlNode)
        For Each x As Xml.XmlNode In xL.ChildNodes
            Select Case x.LocalName
                Case "GMs"
                    For Each xx As Xml.XmlNode In x
                        ' Each child of GMs is appended as a new motion, so reading into a bucket
                        ' built with GMnumber > 0 keeps those empty motions in front.
                        GMlist.Add(New groundMotion)
                        GMlist(GMlist.Count - 1).ReadFromXML(xx)
                    Next
                Case "Mean"
                    For Each xx As Xml.XmlNode In x
                        ' Every child under Mean is read into the same Mean object.
                        Mean.ReadFromXML(xx)
                    Next
            End Select
        Next
    End Sub
End Class
