''' <summary>
''' Performance and fragility recording of a bent: the strains of the pier top (first element,
''' first integration point) and bottom (last element, last integration point) sections are
''' written, read back and charted through the section objects, with the pier id and element tag
''' naming the result files.
''' </summary>
Partial Public Class Bent

    Private Function SectionAtTop() As Object
        Return SectionEvolution.getSectionAt(startpoint.z)
    End Function
    Private Function SectionAtBottom() As Object
        Return SectionEvolution.getSectionAt(startpoint.z - Length)
    End Function
    Private Function TopEleTag() As Integer
        Return Elements(0).eletag
    End Function
    Private Function BottomEleTag() As Integer
        Return Elements(Elements.Count - 1).eletag
    End Function

    Public Sub exportPerformanceFileOpen(analysisID As Object)
        SectionAtTop().exportPerformanceFileOpen(analysisID, 1, id, TopEleTag())
        SectionAtBottom().exportPerformanceFileOpen(analysisID, NumIntg, id, BottomEleTag())
    End Sub
    Public Sub exportPerformanceRecorders(analysisID As Object)
        SectionAtTop().exportPerformanceRecorders(analysisID, 1, id, TopEleTag())
        SectionAtBottom().exportPerformanceRecorders(analysisID, NumIntg, id, BottomEleTag())
    End Sub
    Public Sub exportPerformanceFileClose(analysisID As Object)
        SectionAtTop().exportPerformanceFileClose(analysisID, 1, id, TopEleTag())
        SectionAtBottom().exportPerformanceFileClose(analysisID, NumIntg, id, BottomEleTag())
    End Sub
    Public Sub exportFragilityFilesOpen(analysisID As Object)
        SectionAtTop().exportFragilityFilesOpen(analysisID, 1, id, TopEleTag())
        SectionAtBottom().exportFragilityFilesOpen(analysisID, NumIntg, id, BottomEleTag())
    End Sub
    Public Sub exportFragility(analysisID As Object)
        SectionAtTop().exportFragility(analysisID, 1, id, TopEleTag())
        SectionAtBottom().exportFragility(analysisID, NumIntg, id, BottomEleTag())
    End Sub
    Public Sub exportFragilityFiles(analysisID As Object)
        SectionAtTop().exportFragilityFiles(analysisID, 1, id, TopEleTag())
        SectionAtBottom().exportFragilityFiles(analysisID, NumIntg, id, BottomEleTag())
    End Sub

    ''' <summary>Fills PierTopStrain and PierBottomStrain with the strains of the given time step.</summary>
    Public Sub ImportPerformanceRecorders(url As Object, analysisID As Object, timestep As Object)
        SectionAtTop().ImportPerformanceRecorders(url, analysisID, id, TopEleTag(), timestep, PierTopStrain)
        SectionAtBottom().ImportPerformanceRecorders(url, analysisID, id, BottomEleTag(), timestep, PierBottomStrain)
    End Sub

    ''' <summary>Pier displacements and, with a bearing connection, those of the connection.</summary>
    Public Sub ImportDisplacementRecorders(url As Object, analysisID As Object, timestep As Object)
        ImportDisplacementRecordersPier(url, analysisID, timestep)
        If Not MonolithicConnection AndAlso pierDeckConnection IsNot Nothing Then pierDeckConnection.importDisplacementRecorders(url, analysisID, timestep, id)
    End Sub

    ''' <summary>
    ''' Sample ii is analysis ii; each gives the extreme concrete (min) and steel (max) strain at
    ''' top and bottom, and the fragilities are regressed on the PGA values.
    ''' </summary>
    Public Sub importFragility(url As Object, samplePoints As Object, pga As Object)
        PgaIntervals = pga
        PierTopStStrain.clear() : PierTopConStrain.clear() : PierBottomStStrain.clear() : PierBottomConStrain.clear()
        For ii = 0 To samplePoints - 1
            Dim t() As Double = SectionAtTop().ImportFragility(url, ii, id, TopEleTag())
            Dim b() As Double = SectionAtBottom().ImportFragility(url, ii, id, BottomEleTag())
            PierTopConStrain.Data.Add(t(0)) : PierTopStStrain.Data.Add(t(1))
            PierBottomConStrain.Data.Add(b(0)) : PierBottomStStrain.Data.Add(b(1))
        Next
        PierTopSteelFragily.RegressionApproach(PgaIntervals, PierTopStStrain.Data)
        PierTopConFragily.RegressionApproach(PgaIntervals, PierTopConStrain.Data)
        PierBottomSteelFragily.RegressionApproach(PgaIntervals, PierBottomStStrain.Data)
        PierBottomConFragily.RegressionApproach(PgaIntervals, PierBottomConStrain.Data)
    End Sub

    ''' <summary>Draws the "top" or "bottom" section with its current strains; 0 for other locations.</summary>
    Public Function drawPerformanceComponent(ByRef illustration As PictureBox, ByRef graphics As Graphics, PerformanceLocation As String)
        If PerformanceLocation = "top" Then Return SectionAtTop().Draw2DSection(illustration, graphics, PierTopStrain)
        If PerformanceLocation = "bottom" Then Return SectionAtBottom().Draw2DSection(illustration, graphics, PierBottomStrain)
        Return 0
    End Function

    Public Sub ChartTHperformance(Chart2 As Object, PerformanceLocation As String, url As String, analysisid As Integer, dt As Double)
        If PerformanceLocation = "top" Then SectionAtTop().chartTHperformance(Chart2, PerformanceLocation, url, analysisid, id, TopEleTag(), dt)
        If PerformanceLocation = "bottom" Then SectionAtBottom().chartTHperformance(Chart2, PerformanceLocation, url, analysisid, id, BottomEleTag(), dt)
    End Sub

    Public Sub getChartSeries(Chart2 As Object, PerformanceLocation As String, url As String, analysisid As Integer, dt As Double, ByRef Vlist As List(Of Object), ByRef namelist As List(Of String))
        If PerformanceLocation = "top" Then SectionAtTop().getChartSeries(Chart2, PerformanceLocation, url, analysisid, id, TopEleTag(), dt, Vlist, namelist)
        If PerformanceLocation = "bottom" Then SectionAtBottom().getChartSeries(Chart2, PerformanceLocation, url, analysisid, id, BottomEleTag(), dt, Vlist, namelist)
    End Sub

    Public Sub drawDeformed(ho As Object, scale As Object, camera As Object)
        drawDeformedPier(ho, scale, camera)
    End Sub
End Class
