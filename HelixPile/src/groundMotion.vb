''' <summary>
''' Holds one ground-motion record: its response spectrum as paired Period/Pga lists, its
''' acceleration history as paired time/ag lists, and selection data such as scale, time step and
''' point count. GMselection fills the scalar fields and spectrum points; ReadNGAdatabase loads the
''' history from a file using dt. The chart methods draw either pair onto a chart, and copyme
''' duplicates all of it. The XML pair persists the scalar fields except FileName, plus the spectrum
''' points.
''' </summary>
Public Class groundMotion
    Public Period As New List(Of Double)
    Public Pga As New List(Of Double)
    Public scale As Double
    Public id As Double
    Public Name As Integer
    Public FileName As String
    Public dt As Double
    Public N As Integer
    Public time As New List(Of Double)
    Public ag As New List(Of Double)

    ''' <summary>
    ''' Adding one value to each list keeps Period and Pga the same length; the copy, chart and XML
    ''' loops index Pga using Period's count.
    ''' </summary>
    Public Sub addPoints(periodValue, pgaValue)
        Period.Add(periodValue)
        Pga.Add(pgaValue)
    End Sub
    ''' <summary>
    ''' Returns a new record with new lists; ag and time are copied together using ag's count, so
    ''' they must be the same length, as ReadNGAdatabase leaves them.
    ''' </summary>
    Public Function copyme()
        Dim gmo As New groundMotion
        gmo.id = id
        gmo.Name = Name
        gmo.scale = scale
        gmo.FileName = FileName
        gmo.dt = dt
        gmo.N = N
        For i = 0 To Period.Count - 1
            gmo.Period.Add(Period(i) * 1.0)
            gmo.Pga.Add(Pga(i) * 1.0)
        Next
        For i = 0 To ag.Count - 1
            gmo.ag.Add(ag(i) * 1.0)
            gmo.time.Add(time(i) * 1.0)
        Next
        Return gmo
    End Function
    ''' <summary>
    ''' Writes into an existing record; list entries are appended, so GM's lists should start empty
    ''' for the result to match this record.
    ''' </summary>
    Public Sub copyme(ByRef GM As groundMotion)
        GM.id = id
        GM.Name = Name
        GM.scale = scale
        GM.FileName = FileName
        GM.dt = dt
        GM.N = N
        For i = 0 To Period.Count - 1
            GM.Period.Add(Period(i) * 1.0)
            GM.Pga.Add(Pga(i) * 1.0)
        Next
        For i = 0 To ag.Count - 1
            GM.ag.Add(ag(i) * 1.0)
            GM.time.Add(time(i) * 1.0)
        Next
    End Sub
    ''' <summary>
    ''' dt must be set before calling, because each sample's time is the previous one plus dt. Every
    ''' whitespace-separated token is a sample regardless of line breaks, e.g. dt 0.01 with lines
    ''' "0.1 0.2" and "0.3" gives times 0, 0.01 and 0.02.
    ''' </summary>
    Public Sub ReadNGAdatabase(path As String)
        ag.Clear()
        time.Clear()
        Using reader As New System.IO.StreamReader(path)
        Dim line() As String = {}
        Dim t As Double = 0.0
        While Not reader.EndOfStream
            line = reader.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            For j = 0 To line.GetUpperBound(0)
                ag.Add(line(j))
                time.Add(t)
                t = t + dt
            Next
        End While
        End Using
    End Sub
    ''' <summary>
    ''' Adds a new line series of the spectrum, Period on X and Pga on Y. The series name is name
    ''' plus its index, e.g. "GM" with two series already present becomes "GM2", so repeated calls
    ''' with the same name give distinct names.
    ''' </summary>
    Public Sub chartPlot(ByRef chart1 As System.Windows.Forms.DataVisualization.Charting.Chart, name As String, hasdash As Boolean, color As Color, visiblelegend As Boolean)
        chart1.Series.Add(New DataVisualization.Charting.Series)
        Dim seriescount As Integer = chart1.Series.Count - 1
        chart1.Series(seriescount).Name = name & seriescount
        chart1.Series(seriescount).ChartType = DataVisualization.Charting.SeriesChartType.Line
        chart1.Series(seriescount).MarkerStyle = DataVisualization.Charting.MarkerStyle.None
        chart1.Series(seriescount).Color = color
        If visiblelegend = False Then chart1.Series(seriescount).IsVisibleInLegend = False
        If hasdash = True Then
            chart1.Series(seriescount).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
        Else
            chart1.Series(seriescount).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
        End If
        chart1.Series(seriescount).Points.Clear()
        For i = 0 To Period.Count - 1
            chart1.Series(seriescount).Points.AddXY(Period(i), Pga(i))
        Next
    End Sub

    ''' <summary>
    ''' Same styling as chartPlot but draws the acceleration history, time on X and ag on Y; the
    ''' series is empty unless ReadNGAdatabase has run.
    ''' </summary>
    Public Sub chartplotTH(ByRef chart1 As System.Windows.Forms.DataVisualization.Charting.Chart, name As String, hasdash As Boolean, color As Color, visiblelegend As Boolean)
        chart1.Series.Add(New DataVisualization.Charting.Series)
        Dim seriescount As Integer = chart1.Series.Count - 1
        chart1.Series(seriescount).Name = name & seriescount
        chart1.Series(seriescount).ChartType = DataVisualization.Charting.SeriesChartType.Line
        chart1.Series(seriescount).MarkerStyle = DataVisualization.Charting.MarkerStyle.None
        chart1.Series(seriescount).Color = color
        If visiblelegend = False Then chart1.Series(seriescount).IsVisibleInLegend = False
        If hasdash = True Then
            chart1.Series(seriescount).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
        Else
            chart1.Series(seriescount).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
        End If
        chart1.Series(seriescount).Points.Clear()
        For i = 0 To time.Count - 1
            chart1.Series(seriescount).Points.AddXY(time(i), ag(i))
        Next
    End Sub

    ''' <summary>
    ''' Name packs a record number and a component: the digits above the last three are the number,
    ''' and a remainder of 100 or 200 selects x or y. For 12100, number1 = 12.1 - 0.1 = 12 and
    ''' number2 = 100, giving "12x". Any other remainder shows a message and returns an empty
    ''' string.
    ''' </summary>
    Public Function getName()
        Dim gmname As String = ""
        Dim number1 As Integer
        Dim number2 As Integer
        number1 = Name / 1000 - (Name Mod 1000) / 1000
        number2 = Name Mod 1000
        If number2 = 100 Then
            gmname = number1 & "x"
        ElseIf number2 = 200 Then
            gmname = number1 & "y"
        Else
            MsgBox("error in GM name from database")
        End If
        Return gmname
    End Function

    ''' <summary>
    ''' Writes the scalar fields and one Interval per spectrum index holding its Period and Pga;
    ''' FileName, time and ag are not written.
    ''' </summary>
    Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
        w.WriteStartElement("GroundMotion")
        w.WriteAttributeString("ID", ID)

        w.WriteElementString("scale", scale)
        w.WriteElementString("id", Me.id)
        w.WriteElementString("Name", Name)
        w.WriteElementString("dt", dt)
        w.WriteElementString("N", N)

        w.WriteStartElement("Periods")
        w.WriteAttributeString("ID", 0)
        For i = 0 To Period.Count - 1
            w.WriteStartElement("Interval")
            w.WriteAttributeString("ID", i)
            w.WriteElementString("Period", Period(i))
            w.WriteElementString("Pga", Pga(i))
            w.WriteEndElement()
        Next
        w.WriteEndElement()

        w.WriteEndElement()
    End Sub


    ''' <summary>
    ''' Text is converted implicitly to each field's type. Pga and Period are appended in document
    ''' order, so they stay paired when each Interval holds one of each, and reading into a record
    ''' that already has points adds to them.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xL As System.Xml.XmlNode)
        For Each xNL3 As Xml.XmlNode In xL.ChildNodes()

            Select Case xNL3.LocalName

                Case Is = "scale"
                    scale = xNL3.InnerText
                Case Is = "id"
                    id = xNL3.InnerText
                Case Is = "Name"
                    Name = xNL3.InnerText
                Case Is = "dt"
                    dt = xNL3.InnerText
                Case Is = "N"
                    N = xNL3.InnerText
                Case Is = "Periods"
                    Dim attrID As String = xNL3.Attributes("ID").InnerText
                    For Each xNL4 As Xml.XmlNode In xNL3
                        Select Case xNL4.LocalName
                            Case Is = "Interval"
                                For Each xNL5 As Xml.XmlNode In xNL4
                                    Select Case xNL5.LocalName
                                        Case Is = "Pga"
                                            Pga.Add(xNL5.InnerText)
                                        Case Is = "Period"
                                            Period.Add(xNL5.InnerText)
                                    End Select
                                Next
                        End Select
                    Next

            End Select
        Next
    End Sub

End Class
