''' <summary>
''' Bearing arrangemnt of a superstructure at the abutment
''' </summary>
Public Class AbutmentDeckConnection
    ''' <summary>
    ''' Bearing grid size: nx positions along x and ny along y, so nx*ny bearings are created when
    ''' the layout is predefined.
    ''' </summary>
    Public nx As Integer
    Public ny As Integer
    Public Sx As Double
    Public Sy As Double
    ''' <summary>
    ''' Plan rotation applied to every grid offset; load stores the negative of the value it is
    ''' given.
    ''' </summary>
    Public rzo As Double
    Public bearid As Integer
    Public gapdx, gapdy As Double
    ''' <summary>
    ''' True when the layout comes from the nx/ny/Sx/Sy grid; only then can save write it and copyMe
    ''' rebuild it from the grid values.
    ''' </summary>
    Public predefined As Boolean = True
    Public hasGapX As Boolean = True
    Public hasgapy As Boolean = True
    Public dir As Integer
    ''' <summary>
    ''' Parallel lists: bearings, bearLocation, bearingStatSet and bearingFragility always grow
    ''' together, one entry per bearing, so index k refers to the same bearing in all four.
    ''' </summary>
    Public bearings As New List(Of Integer)
    Public bearLocation As New List(Of pointLornetia)
    Public TopNodes As New List(Of NodeLORNETIA)
    Public BottomNodes As New List(Of NodeLORNETIA)
    ''' <summary>
    ''' Filled elsewhere; exportElements calls record on each, and importFragility reads eletag from
    ''' elements(i) for bearing i, so its order must match bearings.
    ''' </summary>
    Public elements As New List(Of Object)
    ' elements transverse gap
    Public gapLeft As GapElement
    Public gapRight As GapElement
    ' element longitudinal gap
    Public gapFront As GapElement
    Public TopDisps As New List(Of Displacement)
    Public BottomDisps As New List(Of Displacement)
    Public bearingStatSet As New List(Of StatisticSet)
    Public bearingFragility As New List(Of Fragility)
    Private PgaIntervals As New List(Of Double)

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Bearings are laid out on a grid centred on the origin. With nx=3 and sx=2, spanx=4 and the x
    ''' offsets are -2, 0 and 2. The i loop is outer, so bearing k=(i-1)*ny+(j-1). Gap flags keep
    ''' their default True here.
    ''' </summary>
    Public Sub New(sx As Double, sy As Double, nx As Integer, ny As Integer, bearId As Integer, rzo As Double, Optional gaptransverse As Double = 0, Optional gapFront As Double = 0)
        predefined = True
        Me.nx = nx
        Me.ny = ny
        Me.Sx = sx
        Me.Sy = sy
        Me.bearid = bearId
        Me.rzo = rzo
        Dim bx As New List(Of Double)
        Dim by As New List(Of Double)
        Dim spanx, spany As Double
        spanx = (nx - 1) * sx
        spany = (ny - 1) * sy
        For i As Integer = 1 To nx
            For j As Integer = 1 To ny
                bearings.Add(bearId)
                Dim xb As Double = -spanx / 2 + (i - 1) * sx
                Dim yb As Double = -spany / 2 + (j - 1) * sy
                ' Each offset is passed through rotatePointLORNETIA with rzo before the point is
                ' stored, so stored locations already include the plan rotation.
                rotatePointLORNETIA(xb, yb, 0, 0, 0, 0, 0, 0, rzo)
                bearLocation.Add(New pointLornetia(xb, yb, 0, 0))
                bearingStatSet.Add(New StatisticSet)
                bearingFragility.Add(New Fragility)
            Next
        Next

        gapdx = gapFront
        Me.gapdy = gaptransverse
    End Sub
    ''' <summary>
    ''' Same grid construction as the constructor above, but the caller sets whether each gap
    ''' exists.
    ''' </summary>
    Public Sub New(sx As Double, sy As Double, nx As Integer, ny As Integer, bearId As Integer, rzo As Double, hasgapy As Boolean, gaptransverse As Double, hasgapx As Boolean, gapFront As Double)
        predefined = True
        Me.nx = nx
        Me.ny = ny
        Me.Sx = sx
        Me.Sy = sy
        Me.bearid = bearId
        Me.rzo = rzo
        Dim bx As New List(Of Double)
        Dim by As New List(Of Double)
        Dim spanx, spany As Double
        spanx = (nx - 1) * sx
        spany = (ny - 1) * sy
        For i As Integer = 1 To nx
            For j As Integer = 1 To ny
                bearings.Add(bearId)
                Dim xb As Double = -spanx / 2 + (i - 1) * sx
                Dim yb As Double = -spany / 2 + (j - 1) * sy
                rotatePointLORNETIA(xb, yb, 0, 0, 0, 0, 0, 0, rzo)
                bearLocation.Add(New pointLornetia(xb, yb, 0, 0))
                bearingStatSet.Add(New StatisticSet)
                bearingFragility.Add(New Fragility)

            Next
        Next
        Me.hasGapX = hasgapx
        Me.hasgapy = hasgapy
        gapdx = gapFront
        Me.gapdy = gaptransverse
    End Sub
    ''' <summary>
    ''' Custom layout: bearing ids and locations are copied pairwise by index, so bearlocation needs
    ''' at least as many entries as bearingsId. Gap sizes stay zero and the flags keep their
    ''' defaults.
    ''' </summary>
    Public Sub New(bearingsId As List(Of Integer), bearlocation As List(Of pointLornetia))
        predefined = False
        For i As Integer = 0 To bearingsId.Count - 1
            bearings.Add(bearingsId(i))
            Me.bearLocation.Add(bearlocation(i))
            bearingStatSet.Add(New StatisticSet)
            bearingFragility.Add(New Fragility)
        Next
    End Sub
    ''' <summary>
    ''' Clones an object of this class
    ''' </summary>
    Public Function copyMe() As Object
        ' A predefined copy rebuilds the grid from its parameters; gapdy and gapdx go to the
        ' transverse and front gap arguments in that order. Nodes, elements and results are not
        ' carried over.
        If predefined Then
            Dim out As Object = New AbutmentDeckConnection(Sx, Sy, nx, ny, bearid, rzo, gapdy, gapdx)
            out.hasGapX = Me.hasGapX
            out.hasgapy = Me.hasgapy
            Return out
        Else
            Return New AbutmentDeckConnection(bearings, Me.bearLocation)
        End If

    End Function
    ''' <param name="xo">origin of x coordinates</param>
    ''' <param name="yo">origin of y coordinates</param>
    ''' <param name="zo">origin of Z coordinates</param>
    Public Sub generateNodes(ByRef nodeid As Integer, ByRef xo As Double, ByRef yo As Double, ByRef zo As Double)
        TopNodes.Clear()
        BottomNodes.Clear()
        'define displacement set
        TopDisps.Clear()
        BottomDisps.Clear()
        For j As Integer = 0 To bearings.Count - 1
            BottomDisps.Add(New Displacement)
            BottomNodes.Add(New NodeLORNETIA(nodeid, bearLocation(j).x + xo, bearLocation(j).y + yo, bearLocation(j).z + zo, 0, 0, 0, 0))
            nodeid += 1
        Next

        For j As Integer = 0 To bearings.Count - 1
            ' The top node sits above the bottom node by the bearing component's height h.
            Dim hb As Object = BearingComponents.bearings(bearings(j)).h
            TopDisps.Add(New Displacement)
            TopNodes.Add(New NodeLORNETIA(nodeid, bearLocation(j).x + xo, bearLocation(j).y + yo, bearLocation(j).z + hb + zo, 0, 0, 0, 0))
            nodeid += 1
        Next
    End Sub
    Public Sub exportElements()
        For j As Integer = 0 To elements.Count - 1
            elements(j).record()
        Next
    End Sub
    Public Sub exportNodes()
        For j As Integer = 0 To BottomNodes.Count - 1
            BottomNodes(j).record()
        Next
        For j As Integer = 0 To TopNodes.Count - 1
            TopNodes(j).record()
        Next
    End Sub
    ''' <summary>
    ''' The node range from the first bottom id to the last top id covers every connection node only
    ''' because generateNodes numbers them consecutively. It needs at least one generated node and
    ''' output channel 1 open.
    ''' </summary>
    Public Sub exportDisplacementRecorders(analysisID, AbutId)
        PrintLine(1, "recorder Node -file AnalysisResults/eq" & analysisID & "abutment" & AbutId & "conn.out -time -nodeRange " & BottomNodes(0).id & " " & TopNodes(TopNodes.Count - 1).id & " -dof 1 2 3 4 5 6 disp")
    End Sub
    ''' <summary>
    ''' Links the top abutment nodes to the deck
    ''' </summary>
    Public Sub InterfaceDeck(ByRef eleid, DeckNodesBW, DeckNodesTable, AbutBackWall, AbutTableNode, ByRef matid)
        PrintLine(1, "#abutment bearing rigid connections :")
        'top table with the bottom of the abutment. At the top we wont have frames but shell element so 
        If DeckNodesBW.count = 1 And DeckNodesTable.count = 1 Then
            For j As Integer = 0 To BottomNodes.Count - 1
                'bottom deck made of frames.
                PrintLine(1, " rigidLink beam " & AbutTableNode(0).id & "  " & BottomNodes(j).id)
            Next
            ' This loop counts BottomNodes but indexes TopNodes; generateNodes makes both lists
            ' the same length.
            For j As Integer = 0 To BottomNodes.Count - 1
                'bottom deck made of frames.
                PrintLine(1, " rigidLink beam " & DeckNodesTable(0).id & "  " & TopNodes(j).id)
            Next
            If hasgapy Then
                PrintLine(1, "#abutments gap elements:")
                ' The transverse pair uses the same two nodes in opposite order, one element per
                ' side, with the transverse gap size gapdy.
                gapLeft = New GapElement(eleid, AbutTableNode(0).id, DeckNodesBW(0).id, matid, 1.0E+06, 1.0E+05, gapdy, 2)
                eleid += 1
                matid += 1
                gapLeft.record()
                'creates the corresponding gap element
                gapRight = New GapElement(eleid, DeckNodesBW(0).id, AbutTableNode(0).id, matid, 1.0E+06, 1.0E+05, gapdy, 2)
                eleid += 1
                matid += 1
                gapRight.record()
            End If

            If hasGapX Then
                ' dir=1 puts the abutment backwall node first. Any other value puts the deck node
                ' first.
                If dir = 1 Then
                    'creates the corresponding gap element for the width  use to the left backwall
                    gapFront = New GapElement(eleid, AbutBackWall(0).id, DeckNodesBW(0).id, matid, 1.0E+06, 1.0E+05, gapdx, 1)
                Else
                    'creates the corresponding gap element for the width  use to the left backwall
                    gapFront = New GapElement(eleid, DeckNodesBW(0).id, AbutBackWall(0).id, matid, 1.0E+06, 1.0E+05, gapdx, 1)
                End If
                eleid += 1
                matid += 1
                gapFront.record()
            End If
        End If


    End Sub
    ''' <summary>
    ''' Writes, for each bearing, the x displacement of the top node minus that of the bottom node
    ''' to a file handle. exportPerformanceFileOpen must run before this and
    ''' exportPerformanceFileclose after it, all with the same analysisID.
    ''' </summary>
    Public Sub exportPerformancerecorders(analysisID As Object)
        For i As Integer = 0 To TopNodes.Count - 1
            PrintLine(1, "puts $fileAn" & analysisID & "AbutBearingNode" & TopNodes(i).id & "  [expr [ nodeDisp " & TopNodes(i).id & "  1 ] - [ nodeDisp " & BottomNodes(i).id & "  1 ]]")
        Next
    End Sub

    Public Sub exportPerformanceFileOpen(analysisID As Object)
        For i As Integer = 0 To TopNodes.Count - 1
            Dim filename As Object = "AnalysisResults/eq" & analysisID & "AbutBearingNode" & TopNodes(i).id & ".out"
            PrintLine(1, "set fileAn" & analysisID & "AbutBearingNode" & TopNodes(i).id & "  [ open " & filename & " w+]")
        Next
    End Sub
    Public Sub exportPerformanceFileclose(analysisID As Object)
        For i As Integer = 0 To TopNodes.Count - 1
            PrintLine(1, "close $fileAn" & analysisID & "AbutBearingNode" & TopNodes(i).id)
        Next
    End Sub
    ''' <summary>
    ''' The fragility wrappers delegate to the performance writers; their abutid argument is not
    ''' used.
    ''' </summary>
    Public Sub exportFragility(analysisID As Object)
        exportPerformancerecorders(analysisID)
    End Sub
    Public Sub exportFragilityFilesOpen(analysisID As Object, abutid As Object)
        exportPerformanceFileOpen(analysisID)
    End Sub
    Public Sub exportFragilityFiles(analysisID As Object, abutid As Object)
        exportPerformanceFileclose(analysisID)
    End Sub
    ''' <summary>
    ''' Reads the file written by the recorder from exportDisplacementRecorders. timestep 0 is the
    ''' first line. Each line holds the time, then six values per node, bottom nodes first and then
    ''' top nodes, matching the node id order. If timestep is beyond the file, the displacements are
    ''' left unchanged.
    ''' </summary>
    Public Sub importDisplacementRecorders(url, analysisID, timestep, abutid)
        Dim filename As String = url + "/AnalysisResults/eq" & analysisID & "abutment" & abutid & "conn.out"
        Dim reader As New IO.StreamReader(filename)
        Dim linecount As Integer = 0
        Dim words As String()
        While Not reader.EndOfStream
            words = reader.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            linecount += 1
            If linecount - 1 = timestep Then
                Dim ii As Integer = 1
                'I substract one because time is the first element in the words and I defined the line -1
                For i As Integer = 0 To BottomNodes.Count - 1
                    BottomDisps(i).ux = words(ii)
                    BottomDisps(i).uy = words(ii + 1)
                    BottomDisps(i).uz = words(ii + 2)
                    BottomDisps(i).rx = words(ii + 3)
                    ' The y rotation is stored with its sign reversed, for both bottom and top
                    ' nodes.
                    BottomDisps(i).ry = -words(ii + 4)
                    BottomDisps(i).rz = words(ii + 5)
                    ii += 6
                Next
                For i As Integer = 0 To TopNodes.Count - 1
                    TopDisps(i).ux = words(ii)
                    TopDisps(i).uy = words(ii + 1)
                    TopDisps(i).uz = words(ii + 2)
                    TopDisps(i).rx = words(ii + 3)
                    TopDisps(i).ry = -words(ii + 4)
                    TopDisps(i).rz = words(ii + 5)
                    ii += 6
                Next
                Exit While
            End If
        End While
        reader.Close()
    End Sub
    ''' <summary>
    ''' For each bearing, gathers one response value per sample from its bearing component, using
    ''' the tag of the matching element. It then fits the fragility against the given pga values,
    ''' after clearing the earlier statistics and fit.
    ''' </summary>
    Public Sub importFragility(url, samplePoints, pga)

        PgaIntervals = pga
        For i As Integer = 0 To bearings.Count - 1
            bearingStatSet(i).clear()
            Dim delta() As Double
            For ii = 0 To samplePoints - 1
                delta = BearingComponents.bearings(bearings(i)).importFragility(url, ii, elements(i).eletag)
                bearingStatSet(i).Data.Add(delta(0))
            Next
            bearingFragility(i).clear()
            bearingFragility(i).RegressionApproach(PgaIntervals, bearingStatSet(i).Data)
        Next
    End Sub

    ''' <summary>
    ''' Tallest bearing height in the connection. The running maximum starts at zero, so an empty
    ''' list or all non-positive heights return 0.
    ''' </summary>
    Public Function ho() As Object
        Dim hoo As Double
        For j As Integer = 0 To bearings.Count - 1
            hoo = Math.Max(hoo, CDbl(BearingComponents.bearings(bearings(j)).h))
        Next
        Return hoo
    End Function
    ''' <summary>
    ''' Drawing method
    ''' </summary>
    Public Sub draw(xp, yp, zp, camera)
        ' Each bearing is drawn as a segment from zp up to zp+h at its plan offset from (xp, yp).
        For j As Integer = 0 To bearings.Count - 1
            Dim hb As Double = BearingComponents.bearings(bearings(j)).h
            BearingComponents.bearings(bearings(j)).DrawBearing(xp + bearLocation(j).x, yp + bearLocation(j).y, zp, xp + bearLocation(j).x, yp + bearLocation(j).y, zp + hb, 0, 0, 0, 0, 0, 0, camera)
        Next
    End Sub
    ''' <summary>
    ''' Only predefined layouts are written. Gap sizes are written only when both gap flags are
    ''' true, in the order gapdx then gapdy, which is the order load reads them back. The rotation
    ''' is not written, and load receives it as a parameter.
    ''' </summary>
    Public Sub save()
        If predefined Then
            If hasGapX And hasgapy Then
                PrintLine(1, "AbutmentDeckConnection Bearings " & bearings(0) & " " & Sx & " " & Sy & " " & nx & " " & ny & " " & gapdx & " " & gapdy)
            Else
                PrintLine(1, "AbutmentDeckConnection Bearings " & bearings(0) & " " & Sx & " " & Sy & " " & nx & " " & ny)
            End If
        End If
    End Sub
    ''' <summary>
    ''' words(0) and words(1) are the two leading tokens written by save. More than seven tokens
    ''' means both gaps are present, and fewer means both are off.
    ''' </summary>
    Public Sub load(words() As Object, rzo As Object)
        predefined = True
        bearid = words(2)
        Sx = words(3)
        Sy = words(4)
        nx = words(5)
        ny = words(6)
        If words.GetUpperBound(0) > 6 Then
            hasGapX = True
            hasgapy = True
            Me.gapdx = words(7)
            Me.gapdy = words(8)
        Else
            hasGapX = False
            hasgapy = False
        End If
        ' The stored rotation is the negative of the rzo argument, and the bearing offsets below
        ' are rotated by this negated value.
        Me.rzo = -rzo
        Dim bx As New List(Of Double)
        Dim by As New List(Of Double)
        Dim spanx, spany As Double
        spanx = (nx - 1) * Sx
        spany = (ny - 1) * Sy
        ' Bearings are appended, not replaced, so this is meant for an empty instance. As in the
        ' constructors, each bearing gets its own statistic set and fragility.
        For i As Integer = 1 To nx
            For j As Integer = 1 To ny
                bearings.Add(bearid)
                Dim xb As Double = -spanx / 2 + (i - 1) * Sx
                Dim yb As Double = -spany / 2 + (j - 1) * Sy
                rotatePointLORNETIA(xb, yb, 0, 0, 0, 0, 0, 0, Me.rzo)
                bearLocation.Add(New pointLornetia(xb, yb, 0, 0))
                bearingStatSet.Add(New StatisticSet)
                bearingFragility.Add(New Fragility)
            Next
        Next
    End Sub
End Class
