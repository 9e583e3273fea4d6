''' <summary>
''' Selects ground-motion records for a range of PGA levels by running an external gmSelection.exe
''' in a working folder and storing what it returns. PerformGMselectionBuckets builds the PGA list
''' and adds one bucket per level. For each level it exports a spectrum and calls
''' PerformGMselection, which writes InputProperties.txt, runs the program and parses
''' SelectionResults.txt into that bucket's records and mean. Records then get sequential ids across
''' all buckets, and SelectionCompleted is set at the end. copyMe, ModifyTo and the XML pair copy or
''' persist the same state: the flag, the count per PGA, the intervals, the buckets and the
''' spectrum.
''' </summary>
Public Class GMselection

    Public SelectionCompleted As Boolean = False
    Public GMbuckets As New List(Of GroundMotionBucket)
    Public responseSpectrum As New ResponseSpectrum
    Public PgaIntervals As New List(Of Double)
    ''' <summary>
    ''' Stored as Double; PerformGMselection writes it to the input file as the record count per PGA
    ''' level.
    ''' </summary>
    Public NumberofGMsPerPga As Double

    'Predefined Boundaries'
    Private PgaBoundaries = {{0.0, 0.4}, {4.0, 0.8}, {0.8, 1.2}}
    Private MwBoundaries = {{0.0, 6.5}, {6.5, 10.0}, {6.5, 10.0}}
    Private EpicRBoundaries =
     {{0, 30},
     {30, 300},
     {0, 30}}

    ''' <summary>
    ''' Builds a separate instance with new lists, taking buckets and spectrum from their own
    ''' copyme, so adding or removing items on the copy leaves this object's lists unchanged.
    ''' </summary>
    Public Function copyMe()
        Dim gms As New GMselection
        gms.SelectionCompleted = SelectionCompleted
        gms.NumberofGMsPerPga = NumberofGMsPerPga
        For i = 0 To PgaIntervals.Count - 1
            gms.PgaIntervals.Add(1.0 * PgaIntervals(i))
        Next
        For i = 0 To GMbuckets.Count - 1
            gms.GMbuckets.Add(GMbuckets(i).copyme())
        Next
        gms.responseSpectrum = responseSpectrum.copyme()
        Return gms
    End Function
    ''' <summary>
    ''' Makes this instance mirror the argument: intervals and buckets are cleared and rebuilt from
    ''' copies, and the spectrum is replaced by a copy, so later changes to the argument's lists
    ''' don't appear here.
    ''' </summary>
    Public Sub ModifyTo(ByRef gmselection As GMselection)
        SelectionCompleted = gmselection.SelectionCompleted
        NumberofGMsPerPga = gmselection.NumberofGMsPerPga
        PgaIntervals.Clear()
        For i = 0 To gmselection.PgaIntervals.Count - 1
            PgaIntervals.Add(1.0 * gmselection.PgaIntervals(i))
        Next
        GMbuckets.Clear()
        For i = 0 To gmselection.GMbuckets.Count - 1
            GMbuckets.Add(gmselection.GMbuckets(i).copyme())
        Next
        responseSpectrum = gmselection.responseSpectrum.copyme()
    End Sub

    ''' <summary>
    ''' Fills PgaIntervals with intervals+1 evenly spaced values including both ends, e.g. min 0.2,
    ''' max 1.0 and intervals 4 give 0.2, 0.4, 0.6, 0.8, 1.0; intervals of 0 gives a single NaN
    ''' entry from 0/0.
    ''' </summary>
    Public Sub DefinePGAintervals(minPga As Double, maxPga As Double, intervals As Integer)
        PgaIntervals.Clear()
        For i = 0 To intervals
            PgaIntervals.Add(minPga + (maxPga - minPga) * i / intervals)
        Next
    End Sub


    ''' <summary>
    ''' Runs the selection once per PGA level with fixed bounds: magnitude 0 to 7, distance 0 to 150
    ''' and scale factor 0.5 to 2.
    ''' </summary>
    Public Sub PerformGMselectionBuckets(url, soil, minpga, maxpga, intervals, numGMs)

        Dim gmnumber As Integer = 1

        NumberofGMsPerPga = numGMs
        DefinePGAintervals(minpga, maxpga, intervals)
        ' One bucket per PGA value, so bucket index i matches PgaIntervals(i); PerformGMselection
        ' addresses the bucket by that same loop index.
        For i = 0 To PgaIntervals.Count - 1
            GMbuckets.Add(New GroundMotionBucket(numGMs))
        Next


        For i = 0 To PgaIntervals.Count - 1
            responseSpectrum.exportSpectrum(url, PgaIntervals(i))
            PerformGMselection(url, i, soil, 0, 7, 0, 150, 0.5, 2)
            ' Numbers records across all buckets in order, e.g. 3 levels with 2 records each get
            ' ids 1 to 6.
            For j = 0 To GMbuckets(i).GMlist.Count - 1
                GMbuckets(i).GMlist(j).id = gmnumber
                gmnumber = gmnumber + 1
            Next
        Next
        SelectionCompleted = True
    End Sub

    ''' <summary>
    ''' GMbuckets(PgaIteration).GMlist must already hold an entry for every record column in the
    ''' results, because entries are addressed by index and never added here.
    ''' </summary>
    Public Sub PerformGMselection(url, PgaIteration, soil, Mwmin, Mwmax, Rmin, Rmax, scalemin, scalemax)
        ' generate an input text file used for GM record selection
        FileOpen(1, url & "/InputProperties.txt", OpenMode.Output)
        ' The eight values form the external program's input in this fixed order; file number 1
        ' must not be held open by another file at this point.
        WriteLine(1, soil)
        WriteLine(1, NumberofGMsPerPga)
        WriteLine(1, Mwmin)
        WriteLine(1, Mwmax)
        WriteLine(1, Rmin)
        WriteLine(1, Rmax)
        WriteLine(1, scalemin)
        WriteLine(1, scalemax)
        FileClose(1)
        ' start a new process that runs gmSelection.exe
        Dim aProcess As Process = Process.Start(New System.Diagnostics.ProcessStartInfo With {
                                                               .FileName = url + "\gmSelection.exe",
                                                               .WorkingDirectory = url,
                                                               .WindowStyle = ProcessWindowStyle.Hidden})
        ' Blocks until the program exits; a nonzero exit code only shows a message, and parsing of
        ' SelectionResults.txt still follows.
        aProcess.WaitForExit()

        Dim retVal As Integer 'ExitCode of the process stores the error code of an exit
        retVal = aProcess.ExitCode
        aProcess.Dispose()
        If retVal <> 0 Then MsgBox("error code: " & retVal)

        ' Read the results and write the output information into GM class
        Dim fileresults As String = url + "\SelectionResults.txt"
        Dim sr As New System.IO.StreamReader(fileresults)
        Dim Line() As String = {}
        Dim j As Integer
        Dim inv = Globalization.CultureInfo.InvariantCulture

        ' The first four rows are names, time steps, point counts and scale factors, in that
        ' order. Each holds a leading label, one value per record and a final column that the
        ' loops skip, so record k takes column k+1.
        Line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

        For j = 1 To Line.Count - 2
            GMbuckets(PgaIteration).GMlist(j - 1).Name = Line(j)
        Next

        Line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For j = 1 To Line.Count - 2
            GMbuckets(PgaIteration).GMlist(j - 1).dt = Double.Parse(Line(j), inv)
        Next

        Line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

        For j = 1 To Line.Count - 2
            GMbuckets(PgaIteration).GMlist(j - 1).N = Line(j)
        Next

        Line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        For j = 1 To Line.Count - 2
            GMbuckets(PgaIteration).GMlist(j - 1).scale = Double.Parse(Line(j), inv)
        Next

        ' Each remaining row is a period, one spectral value per record, then the bucket mean,
        ' e.g. "0.2 0.5 0.7 0.6" with two records gives 0.5 and 0.7 to the records and 0.6 to Mean
        ' at period 0.2.
        While Not sr.EndOfStream
            Line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

            ' String values are converted to Double using the invariant culture.
            Dim period As Double = Double.Parse(Line(0), inv)
            For j = 1 To Line.Count - 2
                GMbuckets(PgaIteration).GMlist(j - 1).addPoints(period, Double.Parse(Line(j), inv))
            Next
            GMbuckets(PgaIteration).Mean.addPoints(period, Double.Parse(Line(Line.Count - 1), inv))
        End While
        sr.Close()
    End Sub

    ''' <summary>
    ''' Element names here are the ones ReadFromXML matches; the spectrum is written with ID 0
    ''' between the buckets and the intervals.
    ''' </summary>
    Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
        w.WriteStartElement("GroundMotionSelection")
        w.WriteAttributeString("ID", ID)

        w.WriteElementString("SelectionCompleted", SelectionCompleted)
        w.WriteElementString("NumberofGMsPerPga", NumberofGMsPerPga)

        w.WriteStartElement("GMbuckets")
        For j1 = 0 To GMbuckets.Count - 1
            GMbuckets(j1).WriteToXML(w, j1)
        Next
        w.WriteEndElement()

        responseSpectrum.WriteToXML(w, 0)

        w.WriteStartElement("PgaIntervals")
        w.WriteAttributeString("ID", 0)
        For j1 = 0 To PgaIntervals.Count - 1
            w.WriteStartElement("Interval")
            w.WriteAttributeString("ID", j1)
            w.WriteElementString("Pga", PgaIntervals(j1))
            w.WriteEndElement()
        Next
        w.WriteEndElement()


        w.WriteEndElement()
    End Sub


    ''' <summary>
    ''' Values are appended to PgaIntervals and GMbuckets, so reading into an instance that already
    ''' holds entries adds to them. Element text is converted implicitly to Boolean and Double.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xL As System.Xml.XmlNode)
        For Each xNL3 As Xml.XmlNode In xL.ChildNodes()

            Select Case xNL3.LocalName

                Case Is = "SelectionCompleted"
                    SelectionCompleted = xNL3.InnerText
                Case Is = "NumberofGMsPerPga"
                    NumberofGMsPerPga = xNL3.InnerText
                Case Is = "PgaIntervals"
                    Dim ID As String = xNL3.Attributes("ID").InnerText
                    For Each xNL4 As Xml.XmlNode In xNL3
                        Select Case xNL4.LocalName
                            Case Is = "Interval"
                                For Each xNL5 As Xml.XmlNode In xNL4
                                    Select Case xNL5.LocalName
                                        Case Is = "Pga"
                                            PgaIntervals.Add(xNL5.InnerText)
                                    End Select
                                Next
                        End Select
                    Next

                Case Is = "GMbuckets"
                    For Each xNL4 As Xml.XmlNode In xNL3
                        ' Each child node becomes a new bucket created with count 0 and then
                        ' filled from that node.
                        GMbuckets.Add(New GroundMotionBucket(0))
                        GMbuckets(GMbuckets.Count - 1).ReadFromXML(xNL4)
                    Next

                ' The spectrum is restored only when its element's local name equals this case
                ' label exactly.
                Case Is = "ResponseSpextrum"
                    responseSpectrum.ReadFromXML(xNL3)

            End Select
        Next
    End Sub

End Class
