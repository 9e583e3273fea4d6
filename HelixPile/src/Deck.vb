''' <summary>
''' Models a bridge deck as spans laid end to end from station 0 to the deck length, using plan and
''' vertical geometry objects to turn a station L into a 3D point offset by initialPoint. Span
''' boundaries come from a list of interior stations: at construction, through modifyProperties
''' (which updates, trims or extends the existing spans), or when a saved deck is loaded. The same
''' station mapping produces draw points, finite-element nodes and elements, which are written as
''' OpenSees Tcl commands to file number 1, with continuous neighbouring spans tied by equalDOF. A
''' mesh-study path writes one span with fixed ends, runs an eigen analysis, reads back three
''' periods and compares them with a 40-segment reference. NumMesh is shared state: the mesh study
''' overwrites it, which changes later node generation.
''' </summary>
Public Class Deck

    ''' <summary>
    ''' Spans in order along the deck; each span's Lf is expected to equal the next span's Li.
    ''' </summary>
    Public spans As New List(Of span)
    Public DeckIsDefined As Boolean = False
    Public DeckPlanGeometry As New XYdeckGeometry
    Public DeckVerticalGeometry As New VerticalGeometry
    ''' <summary>
    ''' Global offset added to every point that getxyFromLi returns.
    ''' </summary>
    Public initialPoint As New pointLornetia(0, 0, 0, 0)
    ''' <summary>
    ''' Number of segments per span, giving NumMesh+1 nodes per span; SECOPTgetAccuracy overwrites
    ''' it.
    ''' </summary>
    Private NumMesh As Integer = 10

    Sub New()
        'start a deck
    End Sub

    Public Sub New(XYdeckGeometry As XYdeckGeometry, verticalGeometry As VerticalGeometry, SpanIntLocs As List(Of Double))
        DeckPlanGeometry = XYdeckGeometry
        DeckVerticalGeometry = verticalGeometry
        spans.Clear()
        ' Boundaries are 0, the interior stations in the order given, then decklength. For
        ' example, {30, 70} with length 100 gives the spans [0,30], [30,70] and [70,100]. The list
        ' is not sorted.
        Dim SpanLocs As New List(Of Double)
        SpanLocs.Add(0.0)
        For i = 0 To SpanIntLocs.Count - 1
            SpanLocs.Add(SpanIntLocs(i))
        Next
        SpanLocs.Add(DeckPlanGeometry.decklength)
        For j = 1 To SpanLocs.Count - 1
            spans.Add(New span(j - 1, SpanLocs(j - 1), SpanLocs(j), DeckSections.sections(0)))
        Next
        generateDrawPoints()
    End Sub

    Public Sub modifyProperties(decklength As Double, curvature As Double, elevation As Double, SpanIntLocs As List(Of Double), continueity As Boolean)
        DeckPlanGeometry = New XYdeckGeometry(curvature, decklength)
        DeckVerticalGeometry = New VerticalGeometry(elevation)

        ' The existing span count is compared with the required count (interior stations + 1).
        ' Matching spans are updated in place, so their section data is kept.
        If spans.Count = SpanIntLocs.Count + 1 Then
            DeckChangeEqualSpans(SpanIntLocs)
        ElseIf spans.Count > SpanIntLocs.Count + 1 Then 'reduce spans
            DeckChangeLessSpans(SpanIntLocs)
        ElseIf spans.Count < SpanIntLocs.Count + 1 Then 'add spans
            DeckChangeMoreSpans(SpanIntLocs)
        End If

        generateDrawPoints()
    End Sub

    Public Sub DeckChangeEqualSpans(SpanIntLocs)
        Dim SpanLocs As New List(Of Double)
        SpanLocs.Add(0.0)
        For i = 0 To SpanIntLocs.count - 1
            SpanLocs.Add(SpanIntLocs(i))
        Next
        SpanLocs.Add(DeckPlanGeometry.decklength)

        For i = 1 To SpanLocs.Count - 1
            spans(i - 1).modifyBasicProperties(i - 1, SpanLocs(i - 1), SpanLocs(i))
        Next
    End Sub

    Public Sub DeckChangeMoreSpans(SpanIntLocs)
        Dim SpanLocs As New List(Of Double)
        SpanLocs.Add(0.0)
        For i = 0 To SpanIntLocs.count - 1
            SpanLocs.Add(SpanIntLocs(i))
        Next
        SpanLocs.Add(DeckPlanGeometry.decklength)
        ' Only the existing spans are re-bounded here; spans past the old count are created below
        ' with section 0.
        For i = 1 To spans.count
            spans(i - 1).modifyBasicProperties(i - 1, SpanLocs(i - 1), SpanLocs(i))
        Next
        For i = spans.Count + 1 To SpanLocs.Count - 1
            spans.Add(New span(i - 1, SpanLocs(i - 1), SpanLocs(i)))
            spans(spans.Count - 1).modifySection(0)
        Next
    End Sub

    Public Sub DeckChangeLessSpans(SpanIntLocs)
        Dim SpanLocs As New List(Of Double)
        SpanLocs.Add(0.0)
        For i = 0 To SpanIntLocs.count - 1
            SpanLocs.Add(SpanIntLocs(i))
        Next
        SpanLocs.Add(DeckPlanGeometry.decklength)
        ' SpanLocs is shorter than spans here, so only the first spans are re-bounded before the
        ' surplus is removed.
        For i = 1 To SpanLocs.Count - 1
            spans(i - 1).modifyBasicProperties(i - 1, SpanLocs(i - 1), SpanLocs(i))
        Next
        ' Spans are removed from the end until the count equals the interior station count + 1.
        ' The surplus spans at the end are discarded together with their section data.
        For i = 0 To spans.Count - 1
            spans.RemoveAt(spans.Count - 1)
            If spans.Count = SpanIntLocs.count + 1 Then Exit Sub
        Next
    End Sub

    Public Function copyMe()
        Dim SpanIntLocs As New List(Of Double)
        ' The interior stations are rebuilt from the start of every span except the first. For
        ' example, spans [0,30], [30,70] and [70,100] give {30, 70}.
        For i = 1 To spans.Count - 1
            SpanIntLocs.Add(spans(i).Li)
        Next
        Dim copydeck As New Deck(DeckPlanGeometry.copyme, DeckVerticalGeometry.copyme, SpanIntLocs)

        ' The spans that the constructor built with section 0 are replaced by copies of the
        ' originals, so section data is carried over. Draw points are then regenerated for the
        ' copies.
        For i = 0 To spans.Count - 1
            copydeck.spans(i) = spans(i).CopyMe
        Next
        copydeck.generateDrawPoints()
        Return copydeck
    End Function

    Public Sub generateDrawPoints()
        For j = 0 To spans.Count - 1  'draw position
            spans(j).DrawPoints.Clear()
            Dim Lnet = spans(j).Lf - spans(j).Li
            If Lnet > 0 Then
                ' Eleven points are placed at tenths of the span length. For example, a span from
                ' 20 to 50 gets 20, 23, … 50. A span whose length is zero or negative gets no draw
                ' points.
                For i = 0 To 10
                    Dim p1 = getxyFromLi(spans(j).Li + Lnet * i / 10)
                    spans(j).DefineDrawPoint(p1.x, p1.y, p1.z, p1.L, p1.rz)
                Next
            End If
        Next
    End Sub

    Public Sub AddZeroSection() 'add undefined sections
        For j = 0 To spans.Count - 1
            modifySpanSection(j, 0)
        Next
    End Sub

    Public Sub modifySpanSection(i, sectionId)
        spans(i).modifySection(sectionId)
    End Sub

    Public Sub modifySpanSectionNPrismatic(ByRef i As Integer, ByRef sectionIds As List(Of Integer), ByRef l As List(Of Double), ByRef type As List(Of String))
        spans(i).modifySectionNPrismatic(sectionIds, l, type)
    End Sub

    ''' <summary>
    ''' File number 1 must already be open. Nodes must be generated before the connection step,
    ''' which reads the first and last node of each span.
    ''' </summary>
    Public Sub Export(ByRef nodeid As Integer, ByRef elementid As Integer, ByRef sectionid As Integer, ByRef materialid As Integer)
        PrintLine(1, " ")
        PrintLine(1, "####Components of Deck####")
        generateNodesSingleBernulli(nodeid)
        exportNodes()
        generateElementsSingleBernulli(elementid)
        exportElements()
        exportConnectionSingleBernulli()
    End Sub

    Public Sub generateNodesSingleBernulli(ByRef nodeid As Integer)
        ' The same nodeid variable is passed to every span in turn. Neighbouring spans each create
        ' a node at their shared boundary station, so those two nodes coincide.
        For idSpan = 0 To spans.Count - 1  'draw position
            spans(idSpan).Nodes.Clear()
            spans(idSpan).Disps.Clear()
            Dim Lnet = spans(idSpan).Lf - spans(idSpan).Li
            For i = 0 To NumMesh
                Dim p1 = getxyFromLi(spans(idSpan).Li + Lnet * i / NumMesh)
                spans(idSpan).addNodeStick(nodeid, p1.x, p1.y, p1.z, p1.L, p1.rz)
            Next
        Next
    End Sub

    Public Sub generateElementsSingleBernulli(ByRef ELEid As Integer)
        For idSpan = 0 To spans.Count - 1  'draw position
            spans(idSpan).Elements.Clear()
            spans(idSpan).generateEelementsStick(ELEid)
        Next
    End Sub

    Public Sub exportNodes()
        For idSpan = 0 To spans.Count - 1  'draw position
            PrintLine(1, "####Span " & idSpan + 1 & " Nodes ####")
            spans(idSpan).exportNodes()
        Next
    End Sub

    Public Sub exportElements()
        For idSpan = 0 To spans.Count - 1  'draw position
            PrintLine(1, " ")
            PrintLine(1, "####Span " & idSpan + 1 & " Elemenents ####")
            spans(idSpan).exportElements()
        Next
    End Sub

    Public Sub exportConnectionSingleBernulli()
        PrintLine(1, " ")
        PrintLine(1, "#### Span to Span Connection ####")
        For idSpan = 0 To spans.Count - 2  'draw position
            ' Only when both the end of one span and the start of the next are continuous are
            ' their coincident boundary nodes tied in all six DOFs.
            If spans(idSpan).contineousEnd And spans(idSpan + 1).contineousStart Then
                PrintLine(1, " equalDOF " & spans(idSpan).Nodes(spans(idSpan).Nodes.Count - 1).id & " " & spans(idSpan + 1).Nodes(0).id & " 1 2 3 4 5 6 ")
            End If
        Next
    End Sub

    Public Sub exportGravityLoad(q)
        For i = 0 To spans.Count - 1
            spans(i).exportGravityLoad(q, 2)
        Next
    End Sub

    Public Sub exportDisplacementRecorders(analysisID)
        For i = 0 To spans.Count - 1
            spans(i).exportDisplacementRecorders(analysisID)
        Next
    End Sub

    Public Sub exportModalRecorders(modalid)
        For i = 0 To spans.Count - 1
            spans(i).exportModalRecorders(modalid)
        Next
    End Sub

    ''' <summary>
    ''' The point starts out carrying only the station L. Each geometry's getPoint then updates it
    ''' in place (plan first, then vertical), and the result is shifted by initialPoint.
    ''' </summary>
    Public Function getxyFromLi(Li) As pointLornetia
        Dim p1 = New pointLornetia(0, 0, 0, 0)
        p1.L = Li
        DeckPlanGeometry.getPoint(p1)
        DeckVerticalGeometry.getPoint(p1)
        p1.x = initialPoint.x + p1.x
        p1.y = initialPoint.y + p1.y
        p1.z = initialPoint.z + p1.z
        Return p1
    End Function

    Public Function getLastNodexyz()
        Return getxyFromLi(DeckPlanGeometry.decklength)
    End Function

    ''' <summary>
    ''' When start is 0, the depth at the span's start station Li is returned; any other value gives
    ''' the depth at its end station Lf.
    ''' </summary>
    Public Function getSectionDepth(ByVal loc As Integer, ByVal start As Integer)
        If start = 0 Then
            Return spans(loc).SectionEvolution.getDepthAt(spans(loc).Li)
        Else
            Return spans(loc).SectionEvolution.getDepthAt(spans(loc).Lf)
        End If
    End Function

    ''' <summary>
    ''' nodeid is taken ByVal, so the caller's counter is not advanced. Any change addNodeStick
    ''' makes to nodeIdValue is carried to the next node through nodeid.
    ''' </summary>
    Sub GenerateNodesSPan(spanid, ByVal nodeid)
        spans(spanid).Nodes.Clear()
        spans(spanid).Disps.Clear()
        Dim Lnet = spans(spanid).Lf - spans(spanid).Li
        For i = 0 To NumMesh
            Dim p1 = getxyFromLi(spans(spanid).Li + Lnet * i / NumMesh)
            Dim nodeIdValue As Integer = nodeid
            spans(spanid).addNodeStick(nodeIdValue, p1.x, p1.y, p1.z, p1.L, p1.rz)
            nodeid = nodeIdValue
        Next
    End Sub

    Sub GenerateElementsSpan(spanid, ByVal eleid)
        spans(spanid).Elements.Clear()
        Dim eleIdValue As Integer = eleid
        spans(spanid).generateEelementsStick(eleIdValue)
        eleid = eleIdValue
    End Sub


    Public Sub optimize()

    End Sub

    ''' <summary>
    ''' A reference result is computed with 40 segments, then each mesh from 4 to 40 is written to
    ''' results.txt with its error against that reference. File 2 is closed even if a run throws.
    ''' </summary>
    Function getGridValues(url, spanid)
        'file for results
        FileOpen(2, url & "/results.txt", OpenMode.Output)
        Try
        Dim tarVal = SECOPTgetAccuracy(url, 40, spanid)
        Dim eval As New List(Of Object)

        For i = 4 To 40
            Dim v = ObjectiveFunction(url, i, tarVal, spanid)
            PrintLine(2, i & " " & v)
        Next
            Return eval
        Finally
            FileClose(2)
        End Try
    End Function

    Function ObjectiveFunction(url, Nmesh, tarVal, ByVal spanid)
        Dim T = SECOPTgetAccuracy(url, Nmesh, spanid)
        ' This is the sum of the relative errors of the three periods. For example, a reference of
        ' (1.0, 0.5, 0.2) and a result of (1.1, 0.5, 0.18) give 0.1 + 0 + 0.1 = 0.2. A zero
        ' reference period makes the sum infinite or NaN.
        Return Math.Abs((tarVal(0) - T(0)) / tarVal(0)) + Math.Abs((tarVal(1) - T(1)) / tarVal(1)) + Math.Abs((tarVal(2) - T(2)) / tarVal(2))
    End Function

    Function SECOPTgetAccuracy(url, NMesh, ByVal spanid)
        FileOpen(1, url & "\SpanOpt.tcl", OpenMode.Output)
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")

        ' This assignment persists after the study, so later calls to generateNodesSingleBernulli
        ' use the last mesh tried.
        NumMesh = NMesh
        GenerateNodesSPan(spanid, 1)
        GenerateElementsSpan(spanid, 1)

        spans(spanid).exportNodes()
        spans(spanid).exportElements()

        ' Both end nodes of the single span are fully fixed, so the eigen analysis sees an
        ' isolated span.
        PrintLine(1, "fix " & spans(spanid).Nodes(0).id & " 1 1 1 1 1 1")
        PrintLine(1, "fix " & spans(spanid).Nodes(spans(spanid).Nodes.Count - 1).id & " 1 1 1 1 1 1")

        PierOPTcreateTcl()
        FileClose(1)

        RunOpenSees(url, "SpanOpt.tcl")
        Return SECOPTgetvalueT(url)
    End Function

    Public Sub PierOPTcreateTcl()
        ' The Tcl computes T = 2π/√λ for the first three eigenvalues; for example, λ = 39.478
        ' gives T ≈ 1.0. One period per line is written to OptimSpanPeriod.txt, which
        ' SECOPTgetvalueT reads.
        PrintLine(1, "set lambda [eigen  3];")
        PrintLine(1, "set T {}")
        PrintLine(1, "set pi 3.141593")
        PrintLine(1, "foreach lam $lambda {")
        PrintLine(1, "   lappend T [expr (2*$pi)/sqrt($lam)]")
        PrintLine(1, "}")

        PrintLine(1, "set period OptimSpanPeriod.txt ")
        PrintLine(1, "set Periods [open $period w]")
        PrintLine(1, "foreach t $T {")
        PrintLine(1, "puts $Periods  $t")
        PrintLine(1, "}")
        PrintLine(1, "close $Periods")
    End Sub

    Function SECOPTgetvalueT(url)
        Dim periodFile As String = url + "/OptimSpanPeriod.txt"
        'find and read output file
        Dim sr As New IO.StreamReader(periodFile)
        Dim val As New List(Of Double)
        Dim line() As String
        Try
        ' The first token of each of the first three lines is taken, and the implicit conversion
        ' turns it into a Double. A file with fewer than three lines makes ReadLine return Nothing
        ' and the split throw, but the reader is still closed.
        For i = 1 To 3
            line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            val.Add(line(0))
        Next
        Finally
            sr.Close()
        End Try
        Return {val(0), val(1), val(2)}
    End Function

    Public Sub saveDeck()
        ' The layout written here is the header, both geometries, then the interior stations in
        ' braces; loadDeck reads back that same layout.
        PrintLine(1, "BridgeDeck:")
        DeckPlanGeometry.save()
        DeckVerticalGeometry.save()

        PrintLine(1, "SpanLocations{")
        For j = 1 To spans.Count - 1  'draw position
            PrintLine(1, spans(j).Li)
        Next
        PrintLine(1, "}")
    End Sub

    Public Sub saveSpans()
        For j = 0 To spans.Count - 1
            spans(j).save()
        Next
    End Sub

    Public Sub loadDeck(sr)
        Dim line() As String
        ' This skips the header line. The first read after the geometries consumes the
        ' "SpanLocations{" line, and each following line until "}" supplies one interior station.
        line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        DeckPlanGeometry.load(sr)
        DeckVerticalGeometry.load(sr)

        spans.Clear()
        Dim SpanLocs As New List(Of Double)
        SpanLocs.Add(0.0)

        line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        While line(0) <> "}"
            line = sr.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If line(0) = "}" Then Exit While
            SpanLocs.Add(line(0))
        End While


        SpanLocs.Add(DeckPlanGeometry.decklength)
        For j = 1 To SpanLocs.Count - 1
            ' Every rebuilt span starts with section 0; loadSpans must run next to restore the
            ' per-span data that saveSpans wrote in the same order.
            spans.Add(New span(j - 1, SpanLocs(j - 1), SpanLocs(j), DeckSections.sections(0)))
        Next
    End Sub

    Public Sub loadSpans(sr)
        For j = 0 To spans.Count - 1
            spans(j).load(sr)
        Next
    End Sub
End Class
