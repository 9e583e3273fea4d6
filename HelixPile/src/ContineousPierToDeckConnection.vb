''' <summary>
''' Models the bearing layout between a pier top and a deck as bearing type ids with matching plan
''' offsets, built either as a rotated rectangular grid from spacing and counts or from explicit
''' lists. generateNodes turns each offset into a bottom node and a top node, separated by that
''' bearing's height h. The export methods then write the node definitions, rigid links to pier and
''' deck nodes and a displacement recorder as text to file number 1. importDisplacementRecorders
''' reads one time step of that recorder output back into BottomDisps and TopDisps, so generateNodes
''' must run before exporting or importing.
''' </summary>
Public Class ContineousPierToDeckConnection
    ''' <summary>
    ''' nx, ny, Sx, Sy, bearid and rzo describe the grid and are used by copyMe and save to rebuild
    ''' or write it when predefined is True.
    ''' </summary>
    Public nx, ny As Integer
    Public Sx, Sy, rzo As Double
    Public bearid As Integer
    Public predefined As Boolean = True
    'define bearing components
    Public bearings As New List(Of Integer) 'id lista degli appoggi
    ''' <summary>
    ''' Same length and order as bearings: entry i holds the plan offset of the bearing whose type
    ''' id is bearings(i).
    ''' </summary>
    Public bearLocation As New List(Of pointLornetia) 'lista punti di appoggio
    Public TopNodes As New List(Of NodeLORNETIA) 'list of all top nodes
    Public BottomNodes As New List(Of NodeLORNETIA) 'list of all bottom nodes
    Public elements As New List(Of Object) 'list of elements
    Public damperLocation As New List(Of pointLornetia) 'lista punti dumper trasversali
    Public TopDisps As New List(Of Displacement)
    Public BottomDisps As New List(Of Displacement)
    Public Sub New()

    End Sub
    Public Sub New(ByVal sx, ByVal sy, ByVal nx, ByVal ny, ByVal bearId, ByVal rzo) 'pier top support
        predefined = True
        Me.nx = nx
        Me.ny = ny
        Me.Sx = sx
        Me.Sy = sy
        Me.bearid = bearId
        Me.rzo = rzo
        Dim xused As New List(Of Double)
        Dim yused As New List(Of Double)
        ' The grid is centred on the origin: with nx = 3 and sx = 2, Lx = 4 and the x offsets are
        ' -2, 0 and 2. Each point is rotated by rzo before it is stored, and the loop order places
        ' bearing (x, y) at index (x - 1) * ny + (y - 1).
        Dim Lx As Double = (nx - 1) * sx
        Dim ly As Double = (ny - 1) * sy
        For x = 1 To nx
            For y = 1 To ny
                bearings.Add(bearId)
                Dim xc As Double = (-Lx / 2 + (x - 1) * sx)
                Dim yc As Double = (-ly / 2 + (y - 1) * sy)
                rotatePointLORNETIA(xc, yc, 0, 0, 0, 0, 0, 0, rzo)
                bearLocation.Add(New pointLornetia(xc, yc, 0, 0))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Adds the items one by one from the given sequences into this instance's own lists, so
    ''' bearlocation needs at least bearingsId.count items.
    ''' </summary>
    Public Sub New(ByVal bearingsId, ByVal bearlocation) 'deck bearing
        predefined = False
        For i = 0 To bearingsId.count - 1
            bearings.Add(bearingsId(i))
            Me.bearLocation.Add(bearlocation(i))
        Next
    End Sub
    ''' <summary>
    ''' A grid layout is rebuilt from its parameters; otherwise the copy gets new lists filled from
    ''' the current ones. Nodes, displacements and elements are not carried over.
    ''' </summary>
    Public Function copyMe()
        If predefined Then
            Return New ContineousPierToDeckConnection(Sx, Sy, nx, ny, bearid, rzo)
        Else
            Return New ContineousPierToDeckConnection(bearings, bearLocation)
        End If
    End Function
    ''' <summary>
    ''' Clearing first lets repeated calls replace the nodes instead of adding to them. nodeid
    ''' advances by two per bearing: with 4 bearings and nodeid 100, bottom nodes get 100 to 103,
    ''' top nodes 104 to 107, and nodeid comes back as 108.
    ''' </summary>
    Public Sub generateNodes(ByRef nodeid As Integer, ByRef xo As Double, ByRef yo As Double, ByRef zo As Double)
        'define top node for bottom axis
        Me.TopNodes.Clear()
        Me.BottomNodes.Clear()
        Me.TopDisps.Clear()
        Me.BottomDisps.Clear()
        For i = 0 To Me.bearings.Count - 1 'ciclo sugli appoggi
            BottomDisps.Add(New Displacement)
            BottomNodes.Add(New NodeLORNETIA(nodeid, Me.bearLocation(i).x + xo, Me.bearLocation(i).y + yo, Me.bearLocation(i).z + zo, 0, 0, 0, 0))
            nodeid = nodeid + 1
        Next
        For i = 0 To Me.bearings.Count - 1
            ' Each top node sits directly above its bottom node, raised by the height h of that
            ' bearing type.
            Dim z = BearingComponents.bearings(Me.bearings(i)).h
            TopDisps.Add(New Displacement)
            Me.TopNodes.Add(New NodeLORNETIA(nodeid, Me.bearLocation(i).x + xo, Me.bearLocation(i).y + yo, Me.bearLocation(i).z + z + zo, 0, 0, 0, 0))
            nodeid = nodeid + 1
        Next
    End Sub
    ''' <summary>
    ''' Returns the tallest bearing height in the layout, or 0 when there are no bearings.
    ''' </summary>
    Public Function getThickness()
        Dim h As Double = 0
        For i = 0 To Me.bearings.Count - 1
            h = Math.Max(h, BearingComponents.bearings(Me.bearings(i)).h)
        Next
        Return h
    End Function
    Public Sub exportElements()
        For i = 0 To Me.elements.Count - 1
            Me.elements(i).record
        Next
    End Sub

    Public Sub exportMaterials()

    End Sub

    Public Sub exportNodes()
        For i = 0 To Me.BottomNodes.Count - 1
            Me.BottomNodes(i).record
        Next
        For i = 0 To Me.TopNodes.Count - 1
            Me.TopNodes(i).record
        Next

    End Sub
    Public Sub exportDisplacementRecorders(ByVal analysisID, pierId, Optional ByVal c = "")
        ' The node range runs from the first bottom node to the last top node. It covers every
        ' node of this connection because generateNodes numbers them contiguously. If no nodes
        ' have been generated, the indexing fails. With -time, each output line starts with the
        ' time, followed by six values per node.
        PrintLine(1, "recorder Node -file AnalysisResults/eq" & analysisID & "pier" & pierId & c & "conn.out -time -nodeRange " & Me.BottomNodes(0).id & " " & Me.TopNodes(Me.TopNodes.Count - 1).id & " -dof 1 2 3 4 5 6 disp")
    End Sub
    ''' <summary>
    ''' With a single pier node, every bottom node links to it. Otherwise each bottom node links to
    ''' the first pier node whose x and y match when rounded to four decimals, and a bottom node
    ''' with no match gets no link.
    ''' </summary>
    Public Sub InterfacePierStick(ByVal inodes, ByVal DeckInterface)
        PrintLine(1, "##### bottom nodes to pier")
        If inodes.count = 1 Then
            For i = 0 To Me.BottomNodes.Count - 1
                PrintLine(1, " rigidLink beam " & inodes(0).id & "  " & Me.BottomNodes(i).id)
            Next
        Else
            For i = 0 To Me.BottomNodes.Count - 1
                For j = 0 To inodes.count - 1
                    If Math.Round(inodes(j).x, 4) = Math.Round(Me.BottomNodes(i).x, 4) And Math.Round(inodes(j).y, 4) = Math.Round(Me.BottomNodes(i).y, 4) Then
                        PrintLine(1, " rigidLink beam " & inodes(j).id & "  " & Me.BottomNodes(i).id)
                        Exit For
                    End If
                Next
            Next
        End If
        ' Top nodes are linked to the deck only when exactly one deck node is given; for any other
        ' count nothing is written for the deck side.
        If DeckInterface.count = 1 Then
            PrintLine(1, "##### top nodes to deck")
            For i = 0 To Me.TopNodes.Count - 1
                PrintLine(1, " rigidLink beam " & DeckInterface(0).id & "  " & Me.TopNodes(i).id)
            Next
        End If
    End Sub
    Public Sub importDisplacementRecorders(ByVal url, ByVal analysisID, ByVal timestep, ByVal pierid, Optional ByVal c = "")
        Dim filestring As String
        ' Must match the path written by exportDisplacementRecorders for the same analysisID, pier
        ' id and c.
        filestring = url + "/AnalysisResults/eq" & analysisID & "pier" & pierid & c & "conn.out"
        Dim dispFile As New System.IO.StreamReader(filestring)
        Try
        Dim line As String()
        Dim counter As Integer = 0
        Do Until dispFile.EndOfStream = True
            line = dispFile.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            counter = counter + 1
            ' timestep is zero-based, so timestep 0 reads the first line. If the file has fewer
            ' lines, the displacements keep their previous values.
            If counter - 1 = timestep Then
                ' Field 0 is the time, so values start at 1, six per node in node-id order: bottom
                ' nodes first, then top nodes. With 4 bearings a line has 1 + 8 × 6 = 49 fields.
                Dim j = 1
                For i = 0 To Me.BottomNodes.Count - 1
                    Me.BottomDisps(i).ux = line(j)
                    Me.BottomDisps(i).uy = line(j + 1)
                    Me.BottomDisps(i).uz = line(j + 2)
                    Me.BottomDisps(i).rx = line(j + 3)
                    ' Rotation about y is stored with its sign flipped, unlike the other five
                    ' components.
                    Me.BottomDisps(i).ry = -line(j + 4)
                    Me.BottomDisps(i).rz = line(j + 5)
                    j = j + 6
                Next
                For i = 0 To Me.TopNodes.Count - 1
                    Me.TopDisps(i).ux = line(j)
                    Me.TopDisps(i).uy = line(j + 1)
                    Me.TopDisps(i).uz = line(j + 2)
                    Me.TopDisps(i).rx = line(j + 3)
                    Me.TopDisps(i).ry = -line(j + 4)
                    Me.TopDisps(i).rz = line(j + 5)
                    j = j + 6
                Next
                Exit Do
            End If
        Loop
        Finally
        ' Closes the reader even when converting a field or indexing a short line throws.
        dispFile.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Gives the same result as getThickness: the largest bearing height, or 0 when there are no
    ''' bearings.
    ''' </summary>
    Public Function ho()
        Dim h As Double
        For i = 0 To Me.bearings.Count - 1
            h = Math.Max(h, BearingComponents.bearings(Me.bearings(i)).h)
        Next
        Return h
    End Function
    ''' <summary>
    ''' DrawBearing receives end points from zp to zp + h at each bearing's offset; the offsets
    ''' already include the rzo rotation.
    ''' </summary>
    Public Sub draw(ByVal xp, ByVal yp, ByVal zp, ByVal camera)
        For i = 0 To Me.bearings.Count - 1
            Dim h As Double = BearingComponents.bearings(Me.bearings(i)).h
            BearingComponents.bearings(Me.bearings(i)).DrawBearing(xp + Me.bearLocation(i).x, yp + Me.bearLocation(i).y, zp,
                                                                   xp + Me.bearLocation(i).x, yp + Me.bearLocation(i).y, zp + h, 0, 0, 0, 0, 0, 0,
                                                                   camera)
        Next
    End Sub
    Public Sub save()
        ' Only grid layouts are written, as bearing id, Sx, Sy, nx and ny, in the order load reads
        ' them from words(2) to words(6). Explicit layouts write nothing.
        If predefined Then PrintLine(1, "PierDeckConnection Bearings " & bearings(0) & " " & Sx & " " & Sy & " " & nx & " " & ny)
    End Sub
    ''' <summary>
    ''' Builds the same grid as the grid constructor, but rotates it by the negated rzo. Bearings
    ''' and offsets are appended to the existing lists, so load expects an instance whose lists are
    ''' still empty.
    ''' </summary>
    Public Sub load(ByVal words() As Object, ByVal rzo As Object)
        predefined = True
        Me.bearid = words(2)
        Me.Sx = words(3)
        Me.Sy = words(4)
        Me.nx = words(5)
        Me.ny = words(6)
        Me.rzo = -rzo
        Dim xused As New List(Of Double)
        Dim yused As New List(Of Double)
        Dim Lx = (nx - 1) * Sx
        Dim ly = (ny - 1) * Sy
        For x = 1 To nx
            For y = 1 To ny
                bearings.Add(Me.bearid)
                Dim xc As Double = (-Lx / 2 + (x - 1) * Sx)
                Dim yc As Double = (-ly / 2 + (y - 1) * Sy)
                rotatePointLORNETIA(xc, yc, 0, 0, 0, 0, 0, 0, Me.rzo)
                bearLocation.Add(New pointLornetia(xc, yc, 0, 0))
            Next
        Next
    End Sub
End Class
