''' <summary>
''' Holds horizontal distributed loads for each stage as lists of segments, each running from xi to
''' xf at height zo with intensity q. It turns them into mesh geometry and into traction records.
''' redimStgs must run first, because it gives every stage an empty list in all four arrays, and
''' those arrays are read in parallel by index. AddinMesh puts each segment's end points and edge
''' into the mesh. activateLoad then scans a stage's triangles, finds the element edges lying on a
''' segment and writes one Traction line for each matched edge.
''' </summary>
Class ExtrudedBuildingLoad
    'output plaxis
    Public PointLoad As Boolean = False 'if false distributed load
    Public Onwall As Boolean = False
    Public active As Boolean = False
    Public meshDensitySoil As Double
    'inputs
    Public q() As List(Of Double) 'load separated in triangles
    Public xi() As List(Of Double)
    Public xf() As List(Of Double)
    Public zo() As List(Of Double)
    ''' <summary>
    ''' Allocates stages 0 to n, so each array gets n+1 new empty lists and any existing loads are
    ''' dropped.
    ''' </summary>
    Public Sub redimStgs(ByVal n As Integer)
        ReDim q(n)
        ReDim xi(n)
        ReDim xf(n)
        ReDim zo(n)
        For i = 0 To n
            q(i) = New List(Of Double)
            xi(i) = New List(Of Double)
            zo(i) = New List(Of Double)
            xf(i) = New List(Of Double)
        Next
    End Sub
#Region "mesh"
    ''' <summary>
    ''' Loops over every stage, not just one, so each segment of each stage becomes a mesh edge; end
    ''' points are passed to CheckIfExistingElseNewPoint rather than always created.
    ''' </summary>
    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        For i = 0 To q.GetUpperBound(0)
            For j = 0 To q(i).Count - 1
                Dim id1 As Integer = mesh.CheckIfExistingElseNewPoint(xi(i)(j), zo(i)(j), meshdensitysOIL, True)
                Dim id2 As Integer = mesh.CheckIfExistingElseNewPoint(xf(i)(j), zo(i)(j), meshdensitysOIL, True)
                mesh.addsegment(New MeshSegment(mesh.points(id1), mesh.points(id2)))
            Next
        Next
    End Sub
    Public Sub addMeshField(ByRef mesh As meshGMSH, ByVal lsoil As Double)

    End Sub
#End Region
#Region "Receive load"
    ''' <summary>
    ''' Passes straight through to activateLoad without checking active.
    ''' </summary>
    Public Sub recordStage(ByVal factor, ByRef trianglelist, ByVal outputFile, ByVal stg)

        activateLoad(factor, trianglelist, outputFile, stg)

    End Sub
    Public Sub activateLoad(ByVal factor, ByRef trianglelist, ByVal outputFile, ByVal stg)

        For i = 0 To q(stg).Count - 1
            ' Pairs node rev with node reorder(rev): 0 with 2, 1 with 0 and 2 with 1, so each of
            ' the three triangle edges is tested once.
            Dim reorder() As Integer = {2, 0, 1}
            Dim area = Math.Sqrt((xf(stg)(i) - xi(stg)(i)) ^ 2)

            ' The slope numerator is zero, so m1 = 0 and m2 = zo: the load line is horizontal at
            ' the load height.
            Dim m1 As Double = 0 / (xf(stg)(i) - xi(stg)(i)) ' vertical projected of load
            Dim m2 As Double = zo(stg)(i) - (0 / (xf(stg)(i) - xi(stg)(i))) * xi(stg)(i)
            ' Edges already written for this segment; it is reset for each segment so an edge
            ' shared by two triangles yields one Traction line.
            Dim list As New List(Of MeshSegment)
            For j = 0 To trianglelist.Count - 1
                For rev = 0 To 2
                    Dim x1 As Double = trianglelist(j).getNode(rev).X
                    Dim x2 As Double = trianglelist(j).getNode(reorder(rev)).X
                    Dim y1 As Double = trianglelist(j).getNode(rev).Y
                    Dim y2 As Double = trianglelist(j).getNode(reorder(rev)).Y
                    ' A vertical edge (x1 = x2) gives an infinite or NaN slope here and so never
                    ' matches the horizontal load line.
                    Dim m3 As Double = (y2 - y1) / (x2 - x1)
                    Dim m4 As Double = y1 - ((y2 - y1) / (x2 - x1)) * x1
                    'project into x-z , condition: y values must be equal and "x" must be the same after projection
                    If Math.Abs(m3 - m1) <= 0.00001 And Math.Abs(m4 - m2) <= 0.00001 Then
                        ' The edge must also lie within the segment's x range, with a 1e-5
                        ' tolerance. Example: with xi=0, xf=2 and zo=5, edge (0.5,5)-(1,5) has
                        ' m3=0 and m4=5 and passes every test.
                        If (Math.Min(x1, x2) - Math.Min(xi(stg)(i), xf(stg)(i))) >= -0.00001 And (Math.Max(x1, x2) - Math.Max(xi(stg)(i), xf(stg)(i))) <= 0.00001 Then ' if x1 and x2 fall between xi and xf
                            'And projected z must be equal to the load level
                            If (Math.Min(y1, y2) - zo(stg)(i)) >= -0.00001 And (Math.Max(y1, y2) - zo(stg)(i)) <= 0.00001 Then
                                If checkreoccurance(x1, y1, x2, y2, list) Then
                                    'evaluate load
                                    Dim l1 As Double = Math.Sqrt((x1 - xi(stg)(i)) ^ 2 + (y1 - zo(stg)(i)) ^ 2)
                                    Dim l2 As Double = Math.Sqrt((x2 - xi(stg)(i)) ^ 2 + (y2 - zo(stg)(i)) ^ 2)

                                    ' Both ends of the edge carry the same factored intensity,
                                    ' e.g. factor 1.5 and q=10 give 15, written as -15; qc3 and
                                    ' qc4 are always zero.
                                    Dim qc1 As Double = factor * q(stg)(i)
                                    Dim qc2 As Double = factor * q(stg)(i)
                                    Dim qc3 As Double = factor * 0
                                    Dim qc4 As Double = factor * 0


                                    ' The edge index rev decides which value slots of the Traction
                                    ' line receive the load, and j+1 is written as the element
                                    ' number.
                                    If rev = 0 Then
                                        outputFile.WriteLine("Traction " & j + 1 & " 0 0 " & qc3 & " " & qc4 & " 0 0  0 0 " & -qc1 & " " & -qc2 & " 0 0 ")
                                    ElseIf rev = 1 Then
                                        outputFile.WriteLine("Traction " & j + 1 & " " & qc4 & " " & qc3 & " 0 0 0 0 " & -qc2 & " " & -qc1 & " 0 0 0 0 ") 'node 1 eA -> node 2 wB -> node 3 sC
                                    Else
                                        outputFile.WriteLine("Traction " & j + 1 & " 0 0 0 0 " & qc4 & " " & qc3 & " 0 0 0 0 " & -qc2 & " " & -qc1) 'node 1 eA -> node 2 wB -> node 3 sC
                                    End If
                                    list.Add(New MeshSegment(New MeshNode(0, x1, y1, 0), New MeshNode(0, x2, y2, 0)))
                                    ' Stops at the first matching edge of this triangle.
                                    Exit For
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns False when list already holds a segment with exactly the same x and y extents in
    ''' either node order; the comparison is exact, not within a tolerance.
    ''' </summary>
    Function checkreoccurance(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef list As List(Of MeshSegment))
        'xy are relative with respect to soil origin
        checkreoccurance = True
        For i = 0 To list.Count - 1
            If Math.Min(x1, x2) = Math.Min(list(i).n1.x, list(i).n2.x) And Math.Max(x1, x2) = Math.Max(list(i).n1.x, list(i).n2.x) Then
                If Math.Min(y1, y2) = Math.Min(list(i).n1.y, list(i).n2.y) And Math.Max(y1, y2) = Math.Max(list(i).n1.y, list(i).n2.y) Then
                    checkreoccurance = False
                    Exit For
                End If
            End If
        Next
    End Function
#End Region
End Class
