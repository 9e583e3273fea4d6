' Builds a Gmsh geometry script for a rectangular domain that holds an embedded polygon perimeter
' and extra line segments, then reads back the MSH 2.2 mesh file and filters it. Geometry points
' live in points, where each id equals its list index. The rectangle sides go into externalLoop
' and interior edges into segments, and an edge that is split is marked inactive rather than
' removed. The usual order is: construct, add segments and sole nodes, call adjustSoleNodes and
' EliminateDegenerates, then call an out method. The writers share lineId so that boundary lines,
' the line loop, interior lines and arcs get consecutive Gmsh ids, and readAndAdjustOutput later
' parses MeshOutput.msh and keeps only what lies inside the perimeter.
Imports System.IO
Imports System.Globalization
Public Class meshGMSH
    ''' <summary>
    ''' Holds the four rectangle sides in separate top, right, bottom and left lists, so a side can
    ''' end up as several pieces; outExternalLoop writes them in that order as the outer line loop.
    ''' </summary>
    Public externalLoop As New MultiMeshSegment
    ''' <summary>
    ''' Every geometry point. The code keeps points(k).id = k: the constructors add ids 0..3 and
    ''' then 4+i, and CheckIfExistingElseNewPoint uses points.Count as the new id. The split
    ''' routines rely on this when they look nodes up with points(id). Gmsh numbers are id + 1.
    ''' </summary>
    Public points As New List(Of MeshNode)
    ''' <summary>
    ''' Interior edges. Replaced edges only get Active = False and are never removed, so the indices
    ''' i and j used in EliminateDegenerates stay valid while new pieces are appended at the end.
    ''' </summary>
    Public segments As New List(Of MeshSegment)
    Public arcsegments As New List(Of meshArcSegment)
    ''' <summary>
    ''' Closed polygon tested by isinperimeter; it is the same list object the caller passed to the
    ''' constructor, not a copy.
    ''' </summary>
    Public perimeter As New List(Of MeshNode)
    ''' <summary>
    ''' meshpoints, meshtriangles and meshQuads receive only the nodes and elements AdjustMesh finds
    ''' inside the perimeter.
    ''' </summary>
    Public meshpoints As New List(Of MeshNode)
    Public meshtriangles As New List(Of meshTriangle)
    Public meshQuads As New List(Of MeshQuad)
    ''' <summary>
    ''' meshpointsSoil and meshQuadsSoil hold the whole mesh as read, before any perimeter
    ''' filtering.
    ''' </summary>
    Public meshpointsSoil As New List(Of MeshNode)
    Public meshQuadsSoil As New List(Of MeshQuad)
    Dim meshDsoil As Double
    Dim meshDpilegroup As Double
    ''' <summary>
    ''' Running Gmsh line id. outExternalLoop resets it to 1, and outSegments and outarcSegments
    ''' continue from where it stops.
    ''' </summary>
    Dim lineId As Integer
    ''' <summary>
    ''' left and top give the reference corner for SortBydistanceWithId and the ray origin in
    ''' isinperimeter.
    ''' </summary>
    Dim left As Double
    Public top As Double
    ''' <summary>
    ''' SoleNodes and SoleNodesActivity are parallel lists: entry k of the second list is filled by
    ''' adjustSoleNodes for entry k of the first.
    ''' </summary>
    Public SoleNodes As New List(Of Integer)
    Public SoleNodesActivity As New List(Of Boolean)
    Public meshEdgeFields As New List(Of MeshFieldedge)

    ''' <summary>
    ''' Points 0..3 are the rectangle corners (top-left, top-right, bottom-right, bottom-left) at
    ''' the soil mesh size. The perimeter vertices follow as ids 4.. at the pile-group size and are
    ''' joined into a closed polygon.
    ''' </summary>
    Public Sub New(ByRef left As Double, bottom As Double, right As Double, top As Double, meshDsoil As Double, meshdpilegroup As Double, perimeter As List(Of MeshNode))
        Me.meshDsoil = meshDsoil
        Me.meshDpilegroup = meshdpilegroup
        Me.perimeter = perimeter
        Me.left = left
        Me.top = top
        addPoint(0, left, top, meshDsoil)
        addPoint(1, right, top, meshDsoil)
        addPoint(2, right, bottom, meshDsoil)
        addPoint(3, left, bottom, meshDsoil)
        ' Each side is built from two consecutive corners, so the loop runs clockwise when y grows
        ' upward: 0→1→2→3→0.
        externalLoop.AddTopSegment(New MeshSegment(points(0), points(1)))
        externalLoop.AddrightSegment(New MeshSegment(points(1), points(2)))
        externalLoop.AddbottomSegment(New MeshSegment(points(2), points(3)))
        externalLoop.AddleftSegment(New MeshSegment(points(3), points(0)))

        ' Perimeter vertex i becomes point 4 + i. For example, three vertices become ids 4, 5 and
        ' 6.
        For i = 0 To perimeter.Count - 1
            addPoint(4 + i, perimeter(i).x, perimeter(i).y, meshdpilegroup)
        Next
        ' Joins consecutive perimeter vertices. With three vertices this gives 4-5 and 5-6, and
        ' the next line closes the polygon with 6-4.
        For i = 0 To perimeter.Count - 2
            addsegment(New MeshSegment(points(4 + i), points(5 + i)))
        Next
        addsegment(New MeshSegment(points(4 + perimeter.Count - 1), points(4)))
    End Sub
    ''' <summary>
    ''' Rectangle only: no perimeter polygon and no interior segments are added here.
    ''' </summary>
    Public Sub New(ByRef left As Double, bottom As Double, right As Double, top As Double, meshDsoil As Double)
        Me.meshDsoil = meshDsoil
        Me.meshDpilegroup = meshDpilegroup
        Me.left = left
        Me.top = top
        addPoint(0, left, top, meshDsoil)
        addPoint(1, right, top, meshDsoil)
        addPoint(2, right, bottom, meshDsoil)
        addPoint(3, left, bottom, meshDsoil)
        externalLoop.AddTopSegment(New MeshSegment(points(0), points(1)))
        externalLoop.AddrightSegment(New MeshSegment(points(1), points(2)))
        externalLoop.AddbottomSegment(New MeshSegment(points(2), points(3)))
        externalLoop.AddleftSegment(New MeshSegment(points(3), points(0)))
    End Sub
    ''' <summary>
    ''' Same as the first constructor except that the perimeter vertices take meshDsoil instead of a
    ''' separate pile-group size.
    ''' </summary>
    Public Sub New(ByRef left As Double, top As Double, meshDsoil As Double, perimeter As List(Of MeshNode))
        Me.meshDsoil = meshDsoil
        Me.perimeter = perimeter
        Me.left = left
        Me.top = top
        externalLoop.AddTopSegment(New MeshSegment(points(0), points(1)))
        externalLoop.AddrightSegment(New MeshSegment(points(1), points(2)))
        externalLoop.AddbottomSegment(New MeshSegment(points(2), points(3)))
        externalLoop.AddleftSegment(New MeshSegment(points(3), points(0)))

        For i = 0 To perimeter.Count - 1
            addPoint(4 + i, perimeter(i).x, perimeter(i).y, meshDsoil)
        Next

        For i = 0 To perimeter.Count - 2
            addsegment(New MeshSegment(points(4 + i), points(5 + i)))
        Next
        addsegment(New MeshSegment(points(4 + perimeter.Count - 1), points(4)))
    End Sub
    ''' <summary>
    ''' Adds an interior edge unless an edge with the same endpoint coordinates, in either
    ''' direction, is already in segments. The external loop is first given the chance to react to
    ''' the new edge through EliminateDegeneracies.
    ''' </summary>
    Public Sub addsegment(seg As MeshSegment)
        Dim temp As New List(Of MeshSegment)
        temp.Add(seg)
        externalLoop.EliminateDegeneracies(seg)

        ' Compares coordinates, not ids, so two distinct point objects at the same place still
        ' count as a duplicate edge.
        For i = 0 To segments.Count - 1
            If segmentsTheSame(seg, segments(i)) = True Then
                Exit Sub
            End If
        Next
        segments.Add(seg)
    End Sub
    ''' <summary>
    ''' The caller must pass id = points.Count to keep the id-equals-index rule.
    ''' </summary>
    Public Sub addPoint(ByVal id, ByVal x, ByVal y, ByVal meshD)
        points.Add(New MeshNode(id, x, y, meshD))
    End Sub
    ''' <summary>
    ''' Returns the id of a point at (x, y), comparing coordinates rounded to 7 decimals. If no
    ''' point matches, it appends a new one with id = points.Count. When a match is found and
    ''' correctMeshD is True, the stored size only ever shrinks to the smaller of the two values.
    ''' For example, stored 0.5 and requested 0.2 gives 0.2; stored 0.2 and requested 0.5 leaves
    ''' 0.2.
    ''' </summary>
    Public Function CheckIfExistingElseNewPoint(ByVal x, ByVal y, ByVal meshD, Optional correctMeshD = True)
        For i = 0 To points.Count - 1
            If Math.Round(points(i).x, 7) = Math.Round(x, 7) And Math.Round(points(i).y, 7) = Math.Round(y, 7) Then
                If correctMeshD Then
                    If points(i).meshD > meshD Then
                        points(i).meshD = meshD
                    End If

                End If
                CheckIfExistingElseNewPoint = points(i).id
                Exit Function
            End If
        Next
        points.Add(New MeshNode(points.Count, x, y, meshD))
        CheckIfExistingElseNewPoint = points(points.Count - 1).id
    End Function
    ''' <summary>
    ''' Records a point id that must appear in the final mesh; repeated ids are ignored.
    ''' </summary>
    Public Sub addSoleNode(ByVal id)
        Dim isnew As Boolean = True
        For i = 0 To SoleNodes.Count - 1
            If SoleNodes(i) = id Then
                isnew = False
            End If
        Next
        If isnew = True Then SoleNodes.Add(id)
    End Sub
    ''' <summary>
    ''' Call once, after all addSoleNode calls and before outSolePoints. Each call appends one
    ''' activity flag per sole node, and outSolePoints reads the flags by the same index.
    ''' </summary>
    Public Sub adjustSoleNodes()
        For i = 0 To SoleNodes.Count - 1
            SoleNodesActivity.Add(AdjustSegmentsDuetoSoleNode(SoleNodes(i)))
        Next
    End Sub
    ''' <summary>
    ''' Splits every active segment whose interior holds the sole node into two pieces that meet at
    ''' the node. Returns True only when no segment was split, meaning the node is not yet on any
    ''' line and must be embedded as a lone point by outSolePoints.
    ''' </summary>
    Public Function AdjustSegmentsDuetoSoleNode(ByVal id)
        Dim allinactive As Boolean = True

        ' The For bound is evaluated once, so pieces appended here are not rechecked in this call.
        For i = 0 To segments.Count - 1
            If AdjustSegmentsDuetoSoleNode(points(id).x, points(id).y, segments(i)) And segments(i).Active Then
                segments(i).Active = False
                addNewsegment(segments(i).n1, points(id))
                addNewsegment(points(id), segments(i).n2)
                allinactive = False
            End If
        Next
        AdjustSegmentsDuetoSoleNode = allinactive
    End Function

    ''' <summary>
    ''' Returns True when (x1, y1) lies strictly inside seg. Collinearity is tested with the
    ''' triangle-area determinant rounded to 7 decimals. Example: the point (1,0) with seg
    ''' (0,0)-(2,0) gives 1·0 + 0·0 + 2·0 = 0, and 0 &lt; 1 &lt; 2, so the result is True. An
    ''' endpoint fails both strict range tests.
    ''' </summary>
    Public Function AdjustSegmentsDuetoSoleNode(ByVal x1 As Double, ByVal y1 As Double, seg As MeshSegment)
        Dim x2, y2, x3, y3 As Double
        x2 = seg.n1.x
        y2 = seg.n1.y
        x3 = seg.n2.x
        y3 = seg.n2.y
        If Math.Round(x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2), 7) = 0 Then
            ' Either axis is enough, so vertical and horizontal segments both work. For a vertical
            ' segment the x test always fails and the y test decides.
            If (x1 < Math.Max(x2, x3) And x1 > Math.Min(x2, x3)) Or (y1 < Math.Max(y2, y3) And y1 > Math.Min(y2, y3)) Then
                AdjustSegmentsDuetoSoleNode = True
            Else
                AdjustSegmentsDuetoSoleNode = False
            End If
        Else
            AdjustSegmentsDuetoSoleNode = False
        End If
    End Function

    ''' <summary>
    ''' Debug dump of active segments as 1-based node pairs, one per line.
    ''' </summary>
    Sub printSegments()
        FileOpen(1, "C:\Users\user1\Documents\RenveVoTemporaryFiles\GMSH\segments.txt", OpenMode.Output)
        For i = 0 To segments.Count - 1
            If segments(i).Active Then
                PrintLine(1, segments(i).n1.id + 1 & " " & segments(i).n2.id + 1)
            End If
        Next
        FileClose(1)
    End Sub

    ''' <summary>
    ''' Pairwise sweep that resolves every touching, crossing or overlapping pair of active interior
    ''' edges, then assigns line ids. The Do Until conditions re-read segments.Count, so pieces
    ''' appended during the sweep are compared as well. Any exception ends the sweep and control
    ''' goes straight on to AddsegmentIds.
    ''' </summary>
    Sub EliminateDegenerates()
        Dim i As Integer
        Try
            Do Until i >= segments.Count
                Dim j As Integer = 0
                Do Until j >= segments.Count
                    If segments(j).Active And segments(i).Active And j <> i Then
                        Dim intersec As Object
                        ' Same endpoints by id, in either direction. Both entries are turned off
                        ' and one fresh copy is appended, leaving exactly one active edge.
                        If segments(j).n1.id = segments(i).n1.id And segments(j).n2.id = segments(i).n2.id Then
                            segments(i).Active = False
                            segments(j).Active = False
                            addNewsegment(segments(i).n1, segments(i).n2)
                        ElseIf segments(j).n1.id = segments(i).n2.id And segments(j).n2.id = segments(i).n1.id Then
                            segments(i).Active = False
                            segments(j).Active = False
                            addNewsegment(segments(i).n1, segments(i).n2)
                        Else
                            ' Codes from SegmentsIntersecting: 0 means nothing to do, 1 means
                            ' collinear overlap, 2 means an endpoint of one edge lies inside the
                            ' other, and 3 means a proper crossing with the point's x and y in
                            ' elements 1 and 2.
                            intersec = SegmentsIntersecting(segments(i), segments(j))
                            If intersec(0) = 0 Then
                            ElseIf intersec(0) = 1 Then
                                EliminateCollinearSegments(intersec, i, j)
                            ElseIf intersec(0) = 2 Then
                                EliminateEndpoints(intersec, i, j)
                            ElseIf intersec(0) = 3 Then
                                EliminateIntersection(intersec(1), intersec(2), i, j)
                            End If
                        End If
                    End If
                    j = j + 1
                Loop
                i = i + 1
            Loop
        Catch ex As Exception

        End Try
        AddsegmentIds()
    End Sub
    ''' <summary>
    ''' Replaces two overlapping collinear edges with up to three edges by ordering their four
    ''' endpoints along the line. Example, with the reference corner at (-10, 0): i = (0,0)-(4,0)
    ''' and z = (2,0)-(6,0) sort to 0, 2, 4, 6 and become 0-2, 2-4 and 4-6.
    ''' </summary>
    Public Sub EliminateCollinearSegments(ByVal intersec, ByVal i, ByVal z)
        ' They lie on the same line, either partially or completely.
        ' In either case, separate into up to three non-overlapping edges
        ' by removing the original two edges and introducing up to three new edges.
        Dim segnodes As List(Of MeshNode)

        ' Check for complete overlap
        If (segments(i).n1.x = segments(z).n1.x And segments(i).n2.x = segments(z).n2.x) Then
            ' Only the y coordinates need to be compared 
            Dim seg1ymax As Double = Math.Max(segments(i).n1.y, segments(i).n2.y)
            ' Used when the edges share the same n1 and n2 x values (for example both vertical at
            ' the same x); if their y ranges do not touch, nothing is changed.
            Dim seg1ymin As Double = Math.Min(segments(i).n1.y, segments(i).n2.y)
            Dim seg2ymax As Double = Math.Max(segments(z).n1.y, segments(z).n2.y)
            Dim seg2ymin As Double = Math.Min(segments(z).n1.y, segments(z).n2.y)

            If seg1ymin > seg2ymax Or seg2ymin > seg1ymax Then
                ' no intersection
                Exit Sub
            End If
        Else
            ' Can't compare equality of slope between vertical lines.  Therefore, compare x values instead.
            Dim seg1xmax As Double = Math.Max(segments(i).n1.x, segments(i).n2.x)
            ' Otherwise disjoint x ranges mean the edges do not overlap.
            Dim seg1xmin As Double = Math.Min(segments(i).n1.x, segments(i).n2.x)
            Dim seg2xmax As Double = Math.Max(segments(z).n1.x, segments(z).n2.x)
            Dim seg2xmin As Double = Math.Min(segments(z).n1.x, segments(z).n2.x)

            If seg1xmin > seg2xmax Or seg2xmin > seg1xmax Then
                Exit Sub
            End If
        End If
        segnodes = New List(Of MeshNode)
        segnodes.Add(segments(i).n1)
        segnodes.Add(segments(i).n2)
        segnodes.Add(segments(z).n1)
        segnodes.Add(segments(z).n2)
        ' Sorting by distance from the top-left reference point orders collinear nodes along the
        ' line. Only id, x and y travel through the sort, so the new edges take the real nodes
        ' from points(id).
        segnodes = SortBydistanceWithId(left, top, segnodes)
        ' If the two middle nodes coincide, the edges only meet end to end and are left unchanged.
        If segnodes(1).x <> segnodes(2).x Or segnodes(1).y <> segnodes(2).y Then
            ' A shared first node means two pieces are enough, for example 0-2 and 2-4 when i =
            ' 0-4 and z = 0-2.
            If segnodes(0).x = segnodes(1).x And segnodes(0).y = segnodes(1).y Then
                segments(z).Active = False
                segments(i).Active = False
                addNewsegment(points(segnodes(1).id), points(segnodes(2).id))
                addNewsegment(points(segnodes(2).id), points(segnodes(3).id))
            ElseIf segnodes(2).x = segnodes(3).x And segnodes(2).y = segnodes(3).y Then
                segments(z).Active = False
                segments(i).Active = False
                addNewsegment(points(segnodes(0).id), points(segnodes(1).id))
                addNewsegment(points(segnodes(1).id), points(segnodes(2).id))
            Else
                segments(z).Active = False
                segments(i).Active = False
                addNewsegment(points(segnodes(0).id), points(segnodes(1).id))
                addNewsegment(points(segnodes(1).id), points(segnodes(2).id))
                addNewsegment(points(segnodes(2).id), points(segnodes(3).id))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Insertion sort on copies of the nodes, in ascending distance from (xo, yo); the input list
    ''' is not modified. Shifts move only id, x and y, so meshD on the returned copies is not
    ''' reliable.
    ''' </summary>
    Public Function SortBydistanceWithId(ByRef xo As Double, ByRef yo As Double, ByRef nodelist As List(Of MeshNode))
        Dim i, j As Integer
        Dim previousDistance As Double
        Dim xback, yback As Double
        Dim idback As Integer
        Dim newlist As New List(Of MeshNode)
        For i = 0 To nodelist.Count - 1
            newlist.Add(New MeshNode(nodelist(i).id, nodelist(i).x, nodelist(i).y, nodelist(i).meshD))
        Next
        For i = 1 To newlist.Count - 1
            previousDistance = Math.Sqrt((newlist(i).y - yo) ^ 2 + (newlist(i).x - xo) ^ 2)
            idback = newlist(i).id
            xback = newlist(i).x
            yback = newlist(i).y
            For j = i - 1 To 0 Step -1
                If Math.Sqrt((newlist(j).y - yo) ^ 2 + (newlist(j).x - xo) ^ 2) > previousDistance Then
                    newlist(j + 1).y = newlist(j).y
                    newlist(j + 1).id = newlist(j).id
                    newlist(j + 1).x = newlist(j).x
                Else
                    Exit For
                End If
            Next j
            ' After the inner loop, j + 1 is the slot for the held node: either the loop stopped
            ' at a nearer node, or it ran down to j = -1.
            newlist(j + 1).y = yback
            newlist(j + 1).x = xback
            newlist(j + 1).id = idback
        Next i
        SortBydistanceWithId = newlist
    End Function
    ''' <summary>
    ''' Appends without a duplicate check; a zero-length edge (the same id at both ends) is reported
    ''' and skipped.
    ''' </summary>
    Public Sub addNewsegment(ByRef node1, ByRef node2)
        If node1.id = node2.id Then
            MsgBox("Error!! double points in mesh.", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        segments.Add(New MeshSegment(node1, node2))
    End Sub
    ''' <summary>
    ''' Handles code 2 from SegmentsIntersecting: one edge is split at the other's endpoint, which
    ''' lies inside it. intersec(1) = 1 splits i at an endpoint of z (n1 when intersec(2) = 1, n2
    ''' when it is 2). intersec(1) = 2 splits z at n1 or n2 of i. The endpoint is looked up with
    ''' correctMeshD False, so its size is kept.
    ''' </summary>
    Public Sub EliminateEndpoints(ByVal intersec, ByVal i, ByVal z)

        If intersec(1) = 1 And intersec(2) = 1 Then

            'p1 and p3
            segments(i).Active = False
            Dim ptIndex As Double = CheckIfExistingElseNewPoint(segments(z).n1.x, segments(z).n1.y, 0, False)
            addNewsegment(segments(i).n1, points(ptIndex))
            addNewsegment(points(ptIndex), segments(i).n2)
        ElseIf intersec(1) = 1 And intersec(2) = 2 Then
            'p1 And p4
            segments(i).Active = False
            Dim ptIndex As Double = CheckIfExistingElseNewPoint(segments(z).n2.x, segments(z).n2.y, 0, False)
            addNewsegment(segments(i).n1, points(ptIndex))
            addNewsegment(points(ptIndex), segments(i).n2)
        ElseIf intersec(1) = 2 And intersec(2) = 1 Then
            'p2 And p3
            segments(z).Active = False
            Dim ptIndex As Double = CheckIfExistingElseNewPoint(segments(i).n1.x, segments(i).n1.y, 0, False)
            addNewsegment(segments(z).n1, points(ptIndex))
            addNewsegment(points(ptIndex), segments(z).n2)

        ElseIf intersec(1) = 2 And intersec(2) = 2 Then
            'p2 And p4
            segments(z).Active = False
            Dim ptIndex As Double = CheckIfExistingElseNewPoint(segments(i).n2.x, segments(i).n2.y, 0, False)
            addNewsegment(segments(z).n1, points(ptIndex))
            addNewsegment(points(ptIndex), segments(z).n2)
        End If
    End Sub
    ''' <summary>
    ''' Handles a proper crossing: both edges are turned off and replaced by four pieces that meet
    ''' at a node at (x, y). That node takes the smallest size of the four endpoints, for example
    ''' min(2, 2, 0.5, 0.5) = 0.5, and it is reused if a point already exists there.
    ''' </summary>
    Public Sub EliminateIntersection(ByVal x, y, ByVal i, ByVal z)
        segments(z).Active = False
        segments(i).Active = False
        Dim meshdhelp As Double = Math.Min(Math.Min(segments(i).n1.meshD, segments(i).n2.meshD), Math.Min(segments(z).n1.meshD, segments(z).n2.meshD))
        Dim pnew As Double = CheckIfExistingElseNewPoint(x, y, meshdhelp)
        addNewsegment(segments(i).n1, points(pnew))
        addNewsegment(points(pnew), segments(i).n2)
        addNewsegment(segments(z).n1, points(pnew))
        addNewsegment(points(pnew), segments(z).n2)
    End Sub
    ''' <summary>
    ''' True when both segments have the same endpoint coordinates, in the same order or reversed;
    ''' exact Double comparison.
    ''' </summary>
    Public Function segmentsTheSame(ByVal seg1 As MeshSegment, ByVal seg2 As MeshSegment)
        ' In theory, you should only need to check in one direction; but I find
        ' that comparing them both ways is more reliable due to potential confusion
        ' with the start and end nodes if the intersection point is an endpoint.
        Dim seg1nodes As MeshNode(), seg2nodes As MeshNode()
        seg1nodes = {seg1.n1, seg1.n2}
        seg2nodes = {seg2.n1, seg2.n2}

        ' Check for complete overlap
        If seg1nodes(0).x = seg2nodes(1).x And seg1nodes(0).y = seg2nodes(1).y And seg1nodes(1).x = seg2nodes(0).x And seg1nodes(1).y = seg2nodes(0).y Then
            segmentsTheSame = True
            Exit Function
        ElseIf seg1nodes(0).x = seg2nodes(0).x And seg1nodes(0).y = seg2nodes(0).y And seg1nodes(1).x = seg2nodes(1).x And seg1nodes(1).y = seg2nodes(1).y Then
            segmentsTheSame = True
            Exit Function
        End If
        segmentsTheSame = False

    End Function
    ''' <summary>
    ''' Variant of SegmentsIntersecting used only by isinperimeter. Here collinearity returns 1 with
    ''' no overlap test, and a meeting at an endpoint of both segments returns 2, so a ray through a
    ''' polygon vertex counts as on the boundary.
    ''' </summary>
    Public Function SegmentsIntersectingForPerimeter(ByVal seg1 As MeshSegment, ByVal seg2 As MeshSegment)
        ' Fast Line Segment Intersection Algorithm

        ' Determine if lines are parallel or collinear, within an arbitrarily small constant.
        Dim ac As Double = 0.0000001

        ' a = p_end - p_start  // fromPointAtoB
        ' b = q_end - q_start // fromPointCtoD
        ' c = q_start - p_start // fromPointAtoPointC
        Dim AtoB, CtoD, AtoC As MeshNode
        Dim seg1nodes As MeshNode(), seg2nodes As MeshNode()
        seg1nodes = {seg1.n1, seg1.n2}
        seg2nodes = {seg2.n1, seg2.n2}
        AtoB = New MeshNode(0, seg1nodes(1).x - seg1nodes(0).x, seg1nodes(1).y - seg1nodes(0).y, 0)
        CtoD = New MeshNode(0, seg2nodes(1).x - seg2nodes(0).x, seg2nodes(1).y - seg2nodes(0).y, 0)
        AtoC = New MeshNode(0, seg2nodes(0).x - seg1nodes(0).x, seg2nodes(0).y - seg1nodes(0).y, 0)

        ' cross2d( u, v ) returns scalar value given by (u.x * v.y) - (u.y * v.x)
        Dim cross2DAtoBandCtoD, cross2DAtoCandAtoB, cross2DAtoCandCtoD As Double
        cross2DAtoBandCtoD = cross2D(AtoB, CtoD)
        cross2DAtoCandAtoB = cross2D(AtoC, AtoB)
        cross2DAtoCandCtoD = cross2D(AtoC, CtoD)

        ' Check for complete overlap
        If seg1nodes(0).x = seg2nodes(1).x And seg1nodes(0).y = seg2nodes(1).y And seg1nodes(1).x = seg2nodes(0).x And seg1nodes(1).y = seg2nodes(0).y Then
            ' The lines are identical 
            Return New Integer(0) {0}
        ElseIf seg1nodes(0).x = seg2nodes(0).x And seg1nodes(0).y = seg2nodes(0).y And seg1nodes(1).x = seg2nodes(1).x And seg1nodes(1).y = seg2nodes(1).y Then
            ' The lines are identical
            Return New Integer(0) {0}
        ElseIf Math.Abs(cross2DAtoBandCtoD) <= ac And Math.Abs(cross2DAtoCandAtoB) <= ac Then
            ' The lines are collinear (although not identical).  Further investigation required.
            Return New Integer(0) {1}
        ElseIf Math.Abs(cross2DAtoBandCtoD) <= ac And Not cross2DAtoCandAtoB = 0 Then
            ' The lines are parallel, and not collinear.  No intersection.
            Return New Integer(0) {0}
        End If

        ' p is the parameter along seg1 and q the parameter along seg2 where the lines meet.
        ' Rounding to 8 decimals lets endpoint hits compare exactly equal to 0 or 1.
        Dim p As Double = Math.Round(cross2DAtoCandCtoD / cross2DAtoBandCtoD, 8)
        Dim q As Double = Math.Round(cross2DAtoCandAtoB / cross2DAtoBandCtoD, 8)
        'zero denotes start point And one denotes endpoint of line.
        'Two lines will always intersect at start and/or end points;
        'therefore, any intersection within their segments will be a non-zero decimal value.
        If (p = 1 Or p = 0) And (q = 1 Or q = 0) Then
            ' The intersect point is one of the endpoints of both lines.
            Return New Integer(0) {2}
        ElseIf p = 1 And (q > 0 And q < 1) Then
            'The intersect point is the start of line 1
            Return New Integer(2) {2, 2, 2}
        ElseIf p = 0 And (q > 0 And q < 1) Then
            'The intersect point is the end of line 1
            Return New Integer(2) {2, 2, 1}
        ElseIf q = 1 And (p > 0 And p < 1) Then
            'The intersect point is the start of line 2
            Return New Integer(2) {2, 1, 2}
        ElseIf q = 0 And (p > 0 And p < 1) Then
            'the intersect point is the end of line 2
            Return New Integer(2) {2, 1, 1}
        ElseIf cross2DAtoBandCtoD <> 0 And (p >= 0 And p <= 1) And (q >= 0 And q <= 1) Then
            ' The point of intersection is contained within both segments; therefore, the line segments intersect.
            Return New Double(2) {3, Math.Round(seg1nodes(0).x + (p * AtoB.x), 8), Math.Round(seg1nodes(0).y + (p * AtoB.y), 8)}
        Else
            ' The intersect point is not contained within both segments; therefore, the segments do not intersect.
            Return New Integer(0) {0}
        End If
    End Function

    ''' <summary>
    ''' Classifies two segments for EliminateDegenerates. Identical segments, segments that merely
    ''' share an endpoint, and parallel or non-meeting segments all return {0}. Collinear overlap
    ''' returns {1}. An endpoint of one segment inside the other returns a three-element code for
    ''' EliminateEndpoints, and a proper crossing returns {3, x, y}. Example: (0,0)-(2,0) and
    ''' (1,-1)-(1,1) give cross(AtoB, CtoD) = 4 and p = q = 2/4 = 0.5, so the result is {3, 1, 0}.
    ''' </summary>
    Public Function SegmentsIntersecting(ByVal seg1 As MeshSegment, ByVal seg2 As MeshSegment)

        ' Fast Line Segment Intersection Algorithm

        ' Segments intersect iff either 1 or 2 holds:

        ' 1) cross2d(r, s) = 0 and cross2d(c - a, r) = 0 and 0 <= (c - a) * r <= r * r or 0 <= (c - a) * s <= s * s

        ' 2) cross2d(r, s) <> 0 and 0 <= cross2d(c - a, r) / cross2d(r, s) <= 1 and
        '    0 <= cross2d(c - a, s) / cross2d(r, s) <= 1,
        '    where each  cross term is nonzero and denotes an intersection point

        ' Determine if lines are parallel or collinear, within an arbitrarily small constant.
        Dim ac As Double = 0.0000001

        ' r = NodeA1 - NodeA0  // fromPointAtoB
        ' s = NodeC1 - NodeC0 // fromPointCtoD
        ' t = NodeC0 - NodeA0 // fromPointAtoPointC
        Dim AtoB, CtoD, AtoC As MeshNode
        Dim seg1nodes As MeshNode(), seg2nodes As MeshNode()
        seg1nodes = {seg1.n1, seg1.n2}
        seg2nodes = {seg2.n1, seg2.n2}
        AtoB = New MeshNode(0, seg1nodes(1).x - seg1nodes(0).x, seg1nodes(1).y - seg1nodes(0).y, 0)
        CtoD = New MeshNode(0, seg2nodes(1).x - seg2nodes(0).x, seg2nodes(1).y - seg2nodes(0).y, 0)
        AtoC = New MeshNode(0, seg2nodes(0).x - seg1nodes(0).x, seg2nodes(0).y - seg1nodes(0).y, 0)

        ' cross2d( r, s ) returns scalar value given by (r.x * s.y) - (r.y * s.x)
        Dim cross2DAtoBandCtoD, cross2DAtoCandAtoB, cross2DAtoCandCtoD As Double
        cross2DAtoBandCtoD = cross2D(AtoB, CtoD)
        cross2DAtoCandAtoB = cross2D(AtoC, AtoB)
        cross2DAtoCandCtoD = cross2D(AtoC, CtoD)

        ' Check for complete overlap
        If seg1nodes(0).x = seg2nodes(1).x And seg1nodes(0).y = seg2nodes(1).y And seg1nodes(1).x = seg2nodes(0).x And seg1nodes(1).y = seg2nodes(0).y Then
            ' The lines are identical 
            Return New Integer(0) {0}
        ElseIf seg1nodes(0).x = seg2nodes(0).x And seg1nodes(0).y = seg2nodes(0).y And seg1nodes(1).x = seg2nodes(1).x And seg1nodes(1).y = seg2nodes(1).y Then
            ' The lines are identical
            Return New Integer(0) {0}
        ElseIf Math.Abs(cross2DAtoBandCtoD) <= ac And Math.Abs(cross2DAtoCandAtoB) <= ac Then
            ' The lines are collinear (although not identical).  Further investigation required.
            If (0 <= dotProduct(AtoC, AtoB) And dotProduct(AtoC, AtoB) <= dotProduct(AtoB, AtoB)) Or (0 <= dotProduct(AtoC, CtoD) And dotProduct(AtoC, CtoD) <= dotProduct(CtoD, CtoD)) Then
                'If segments overlap, zero denotes start point and one denotes the end point of their intersection
                Return New Integer(0) {1}
            Else
                Return New Integer(0) {0}
            End If
        ElseIf Math.Abs(cross2DAtoBandCtoD) <= ac And Not cross2DAtoCandAtoB = 0 Then
            ' The lines are parallel, and not collinear.  No intersection.
            Return New Integer(0) {0}
        End If
        ' Two lines will always intersect at start and/or end points;
        ' therefore, any intersection point will be a node value in the range of 0..1.
        Dim p As Double = Math.Round(cross2DAtoCandCtoD / cross2DAtoBandCtoD, 8)
        Dim q As Double = Math.Round(cross2DAtoCandAtoB / cross2DAtoBandCtoD, 8)
        'zero denotes start point And one denotes endpoint of line.
        'Two lines will always intersect at start and/or end points;
        'therefore, any intersection within their segments will be a non-zero decimal value.
        If (p = 1 Or p = 0) And (q = 1 Or q = 0) Then
            ' The intersect point is one of the endpoints of both lines.
            Return New Integer(0) {0}
        ElseIf p = 1 And (q > 0 And q < 1) Then
            'With Math.Round function, all the intersections between two lines in the end nodes are 1 or 0.
            'The intersect point is the start of line 1
            Return New Integer(2) {2, 2, 2}
        ElseIf p = 0 And (q > 0 And q < 1) Then
            'The intersect point is the end of line 1
            Return New Integer(2) {2, 2, 1}
        ElseIf q = 1 And (p > 0 And p < 1) Then
            'The intersect point is the start of line 2
            Return New Integer(2) {2, 1, 2}
        ElseIf q = 0 And (p > 0 And p < 1) Then
            'the intersect point is the end of line 2
            Return New Integer(2) {2, 1, 1}
        ElseIf cross2DAtoBandCtoD <> 0 And (p >= 0 And p <= 1) And (q >= 0 And q <= 1) Then
            ' The point of intersection is contained within both segments; therefore, the line segments intersect.
            Return New Double(2) {3, Math.Round(seg1nodes(0).x + (p * AtoB.x), 8), Math.Round(seg1nodes(0).y + (p * AtoB.y), 8)}
        Else
            ' The intersect point is not contained within both segments; therefore, the segments do not intersect.
            Return New Integer(0) {0}
        End If
    End Function
    ''' <summary>
    ''' Late bound: u and v can be any objects with x and y members.
    ''' </summary>
    Public Function dotProduct(ByVal u, ByVal v)
        Return (u.x * v.x) + (u.y * v.y)
    End Function
    Public Function cross2D(ByVal u, ByVal v)
        Return (u.x * v.y) - (u.y * v.x)
    End Function
    ''' <summary>
    ''' Numbers active lines in the same order the writers emit them: the four sides from 1 upward,
    ''' then one id skipped for the line loop, then interior segments and arcs. Example: 4 sides
    ''' give ids 1..4, the loop is 5, and the first interior segment is 6.
    ''' </summary>
    Public Sub AddsegmentIds()
        lineId = 1
        For i = 0 To externalLoop.Topsegments.Count - 1
            If externalLoop.Topsegments(i).Active = True Then
                externalLoop.Topsegments(i).id = lineId
                lineId = lineId + 1
            End If
        Next
        For i = 0 To externalLoop.rightsegments.Count - 1
            If externalLoop.rightsegments(i).Active = True Then
                externalLoop.rightsegments(i).id = lineId
                lineId = lineId + 1
            End If
        Next
        For i = 0 To externalLoop.Bottomsegments.Count - 1
            If externalLoop.Bottomsegments(i).Active = True Then
                externalLoop.Bottomsegments(i).id = lineId
                lineId = lineId + 1
            End If
        Next
        For i = 0 To externalLoop.leftsegments.Count - 1
            If externalLoop.leftsegments(i).Active = True Then
                externalLoop.leftsegments(i).id = lineId
                lineId = lineId + 1
            End If
        Next
        ' This skipped id is the one outExternalLoop gives to the Line Loop.
        lineId = lineId + 1
        For i = 0 To segments.Count - 1
            If segments(i).Active = True Then
                segments(i).id = lineId
                lineId = lineId + 1
            End If
        Next
        For i = 0 To arcsegments.Count - 1
            If arcsegments(i).Active = True Then
                arcsegments(i).id = lineId
                lineId = lineId + 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Multiplies every stored point size by meshfactor before writing. The change is permanent, so
    ''' each call compounds: 0.5 with factor 0.5 becomes 0.25, then 0.125 on a second call. Arcs and
    ''' mesh fields are not written by this variant.
    ''' </summary>
    Public Sub outMeshFinerMesh(ByVal outputfile, ByVal meshfactor)
        For i = 0 To points.Count - 1
            points(i).meshD = meshfactor * points(i).meshD
        Next
        outPoints(outputfile)
        outExternalLoop(outputfile)
        outSegments(outputfile)
        outSolePoints(outputfile)
        ' Recombination asks Gmsh for quads, and format version 2.2 is the layout ReadMesh parses.
        outputfile.WriteLine("Recombine Surface{1};")
        outputfile.WriteLine("Physical Surface(1) = {1};")
        outputfile.WriteLine("Mesh.MshFileVersion = 2.2;")
    End Sub

    ''' <summary>
    ''' Same size scaling as outMeshFinerMesh, plus arcs, mesh-size fields and optional
    ''' recombination and meshing algorithm numbers; a value of -1 means the setting is not written.
    ''' </summary>
    Public Sub outMeshFinerMeshFEM(ByVal outputfile, ByVal meshfactor, Optional recombAlgo = -1, Optional meshalgo = -1)
        For i = 0 To points.Count - 1
            points(i).meshD = meshfactor * points(i).meshD
        Next
        outPoints(outputfile)
        outExternalLoop(outputfile)
        outSegments(outputfile)
        outarcSegments(outputfile)
        outSolePoints(outputfile)

        If meshEdgeFields.Count > 0 Then
            ' Implicit conversion: the string starts as "2". For n fields the list becomes
            ' "2,4,...,2n" and the Min field is numbered 2n + 1. For example, with n = 3 the list
            ' is 2,4,6 and the Min field is 7.
            Dim allmeshEdgeLines As String = 2

            meshEdgeFields(0).recordField(outputfile)

            For i = 1 To meshEdgeFields.Count - 1
                meshEdgeFields(i).recordField(outputfile)
                allmeshEdgeLines = allmeshEdgeLines & "," & 2 * i + 2
            Next
            outputfile.WriteLine("Field[" & 2 * meshEdgeFields.Count + 1 & "] = Min;")
            outputfile.WriteLine("Field[" & 2 * meshEdgeFields.Count + 1 & "].FieldsList = {" & allmeshEdgeLines & "};")
            outputfile.WriteLine("Background Field = " & 2 * meshEdgeFields.Count + 1 & ";")
            ' Turning off sizes taken from the boundary, the points and curvature leaves the
            ' background field as the only source of element size.
            outputfile.WriteLine("Mesh.CharacteristicLengthExtendFromBoundary = 0;")
            outputfile.WriteLine("Mesh.CharacteristicLengthFromPoints = 0;")
            outputfile.WriteLine("Mesh.CharacteristicLengthFromCurvature = 0;")

        End If
        outputfile.WriteLine("Recombine Surface{1};")
        outputfile.WriteLine("Physical Surface(1) = {1};")

        If recombAlgo > -1 Then
            outputfile.WriteLine("Mesh.RecombinationAlgorithm = " & recombAlgo & ";")
        End If

        If meshalgo > -1 Then
            outputfile.WriteLine("Mesh.Algorithm = " & meshalgo & ";")
        End If

        outputfile.WriteLine("Recombine Surface{1};")
        outputfile.WriteLine("Physical Surface(1) = {1};")


        outputfile.WriteLine("Mesh.MshFileVersion = 2.2;")
    End Sub


    ''' <summary>
    ''' Writes the script unchanged in size: points, outer loop and surface, embedded lines, arcs,
    ''' sole points, then the optional size fields. The order is needed because outExternalLoop
    ''' resets lineId, and the later writers count on from it.
    ''' </summary>
    Public Sub outMesh(ByVal outputfile)
        outPoints(outputfile)
        outExternalLoop(outputfile)
        outSegments(outputfile)
        outarcSegments(outputfile)
        outSolePoints(outputfile)
        If meshEdgeFields.Count > 0 Then
            Dim allmeshEdgeLines As String = 2

            meshEdgeFields(0).recordField(outputfile)

            For i = 1 To meshEdgeFields.Count - 1
                meshEdgeFields(i).recordField(outputfile)
                allmeshEdgeLines = allmeshEdgeLines & "," & 2 * i + 2
            Next
            outputfile.WriteLine("Field[" & 2 * meshEdgeFields.Count + 1 & "] = Min;")
            outputfile.WriteLine("Field[" & 2 * meshEdgeFields.Count + 1 & "].FieldsList = {" & allmeshEdgeLines & "};")
            outputfile.WriteLine("Background Field = " & 2 * meshEdgeFields.Count + 1 & ";")
            outputfile.WriteLine("Mesh.CharacteristicLengthExtendFromBoundary = 0;")
            outputfile.WriteLine("Mesh.CharacteristicLengthFromPoints = 0;")
            outputfile.WriteLine("Mesh.CharacteristicLengthFromCurvature = 0;")

        End If
        outputfile.WriteLine("Recombine Surface{1};")
        outputfile.WriteLine("Physical Surface(1) = {1};")
        outputfile.WriteLine("Mesh.MshFileVersion = 2.2;")
    End Sub

    ''' <summary>
    ''' Removes inactive boundary pieces first. It then writes each side's active pieces as Gmsh
    ''' lines, collects their ids into the loop list, and defines Plane Surface 1 from a Line Loop
    ''' whose id is the next free lineId.
    ''' </summary>
    Public Sub outExternalLoop(ByVal outputfile)
        Dim j As Integer
        Dim loop_string As String = ""
        lineId = 1
        externalLoop.ClearDeactiveSegments()
        For j = 0 To externalLoop.Topsegments.Count - 1
            If externalLoop.Topsegments(j).Active = True Then
                outputfile.WriteLine("Line(" & lineId & ") = {" & externalLoop.Topsegments(j).n1.id + 1 & ", " & externalLoop.Topsegments(j).n2.id + 1 & "};")
                loop_string = loop_string & lineId & ","
                lineId = lineId + 1
            End If
        Next
        For j = 0 To externalLoop.rightsegments.Count - 1
            If externalLoop.rightsegments(j).Active = True Then
                outputfile.WriteLine("Line(" & lineId & ") = {" & externalLoop.rightsegments(j).n1.id + 1 & ", " & externalLoop.rightsegments(j).n2.id + 1 & "};")
                loop_string = loop_string & lineId & ","
                lineId = lineId + 1
            End If
        Next
        For j = 0 To externalLoop.Bottomsegments.Count - 1
            If externalLoop.Bottomsegments(j).Active = True Then
                outputfile.WriteLine("Line(" & lineId & ") = {" & externalLoop.Bottomsegments(j).n1.id + 1 & ", " & externalLoop.Bottomsegments(j).n2.id + 1 & "};")
                loop_string = loop_string & lineId & ","
                lineId = lineId + 1
            End If
        Next
        For j = 0 To externalLoop.leftsegments.Count - 1
            If externalLoop.leftsegments(j).Active = True Then
                outputfile.WriteLine("Line(" & lineId & ") = {" & externalLoop.leftsegments(j).n1.id + 1 & ", " & externalLoop.leftsegments(j).n2.id + 1 & "};")
                ' Only the last left piece skips the trailing comma. The loop ends with the left
                ' side, so the earlier sides always add a comma.
                loop_string = loop_string & lineId
                If j <> externalLoop.leftsegments.Count - 1 Then
                    loop_string = loop_string & ","
                End If
                lineId = lineId + 1
            End If
        Next
        outputfile.WriteLine("Line Loop(" & lineId & ") = {" & loop_string & "};")
        outputfile.WriteLine("Plane Surface(1) = {" & lineId & "} ;")
        ' Leaves lineId at loop id + 1, which is where outSegments starts numbering.
        lineId = lineId + 1
    End Sub
    ''' <summary>
    ''' Each active interior edge becomes a Gmsh line embedded in surface 1, so the mesh must
    ''' conform to it without it being part of the boundary.
    ''' </summary>
    Public Sub outSegments(ByVal outputfile)
        For i = 0 To segments.Count - 1
            If segments(i).Active = True Then
                outputfile.WriteLine("Line(" & lineId & ") = {" & segments(i).n1.id + 1 & ", " & segments(i).n2.id + 1 & "};")
                outputfile.WriteLine("Line{" & lineId & "} In Surface {1};")
                lineId = lineId + 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Embeds only the sole nodes that adjustSoleNodes found on no segment; a node already on a
    ''' line is meshed through that line.
    ''' </summary>
    Public Sub outSolePoints(ByVal outputfile)
        For i = 0 To SoleNodes.Count - 1
            If SoleNodesActivity(i) = True Then
                outputfile.WriteLine("Point{" & SoleNodes(i) + 1 & "} In Surface {1};")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes each point as Gmsh point id + 1 with z = 0 and its size. The invariant culture keeps
    ''' "." as the decimal separator whatever the locale.
    ''' </summary>
    Public Sub outPoints(ByVal outputfile)
        For i = 0 To points.Count - 1
            outputfile.WriteLine("Point(" & points(i).id + 1 & ") = {" & Convert.ToString(points(i).x, CultureInfo.InvariantCulture) & ", " & Convert.ToString(points(i).y, CultureInfo.InvariantCulture) & ", " & 0 & ", " & Convert.ToString(points(i).meshD, CultureInfo.InvariantCulture) & "};")
        Next
    End Sub
    ''' <summary>
    ''' Writes each active arc as a Gmsh Circle from n1 to n3 with n2 as the centre argument,
    ''' embedded in surface 1 and numbered after the straight lines.
    ''' </summary>
    Public Sub outarcSegments(ByVal outputfile)
        For i = 0 To arcsegments.Count - 1
            If arcsegments(i).Active = True Then

                outputfile.WriteLine("Circle(" & lineId & ") = {" & arcsegments(i).n1.id + 1 & ", " & arcsegments(i).n2.id + 1 & ", " & arcsegments(i).n3.id + 1 & "};")
                outputfile.WriteLine("Line{" & lineId & "} In Surface {1};")
                lineId = lineId + 1
            End If
        Next
    End Sub
    Sub AdjustDiscritization(ByVal Zcutoff)
        For i = 0 To points.Count - 1
            If points(i).y >= Zcutoff Then
            End If
        Next
        For i = 0 To SoleNodes.Count - 1
        Next
    End Sub
    ''' <summary>
    ''' Linear size ramp between xs and xe, with the end points excluded. Example: xs = 0, xe = 10,
    ''' meshS = 1, meshE = 3 and x = 5 give 2. Outside that range the current size is returned
    ''' unchanged.
    ''' </summary>
    Function Meshd(ByVal xs, ByVal xe, ByVal x, meshcurrent, ByVal meshS, ByVal meshE)
        If x > xs And x < xe Then
            Return meshS + (meshE - meshS) * (x - xs) / (xe - xs)
        End If
        Return meshcurrent
    End Function

    ''' <summary>
    ''' True when (xp, yp) lies on the closed segment from (x1, y1) to (x2, y2), with every
    ''' comparison rounded to 4 decimals, so endpoints count.
    ''' </summary>
    Function NodeInSegment(ByRef xp As Double, ByRef yp As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)

        Dim slope, maxX, maxY, minX, minY As Double

        ' Vertical segment: the slope would divide by zero, so only equal x and the y range are
        ' checked.
        If Math.Round(x2, 4) = Math.Round(x1, 4) Then
            maxX = Math.Max(x1, x2)
            maxY = Math.Max(y1, y2)
            minX = Math.Min(x1, x2)
            minY = Math.Min(y1, y2)
            If Math.Round(xp, 4) = Math.Round(x1, 4) Then
                If Math.Round(yp, 4) <= Math.Round(maxY, 4) And Math.Round(yp, 4) >= Math.Round(minY, 4) Then
                    NodeInSegment = True
                    Exit Function
                End If
            End If
            NodeInSegment = False
            Exit Function
        End If
        slope = (y2 - y1) / (x2 - x1)

        maxX = Math.Max(x1, x2)
        maxY = Math.Max(y1, y2)
        minX = Math.Min(x1, x2)
        minY = Math.Min(y1, y2)
        ' Checks that the point is on the line y = slope·(xp − x1) + y1, then inside the bounding
        ' box. Example: (1,1) on (0,0)-(2,2) matches since 1 = 1·1 + 0 and lies inside
        ' [0,2]×[0,2].
        If Math.Round(yp, 4) = Math.Round(slope * (xp - x1) + y1, 4) Then
            If Math.Round(yp, 4) <= Math.Round(maxY, 4) And Math.Round(yp, 4) >= Math.Round(minY, 4) Then
                If Math.Round(xp, 4) <= Math.Round(maxX, 4) And Math.Round(xp, 4) >= Math.Round(minX, 4) Then
                    NodeInSegment = True
                    Exit Function
                End If
            End If
        End If
        NodeInSegment = False
    End Function
    ''' <summary>
    ''' Reads the mesh and keeps both the full soil mesh and the part inside the perimeter.
    ''' </summary>
    Public Sub readAndAdjustOutput(ByVal meshdir)
        Dim meshpointstemp As New List(Of MeshNode)
        Dim meshTrianglesTemp As New List(Of meshTriangle)
        Dim meshQuadsTemp As New List(Of MeshQuad)
        ReadMesh(meshdir, meshpointstemp, meshTrianglesTemp, meshQuadsTemp)
        AdjustMesh(meshpointstemp, meshTrianglesTemp, meshQuadsTemp)

    End Sub
    ''' <summary>
    ''' Reads the mesh and keeps only the unfiltered soil mesh.
    ''' </summary>
    Public Sub readAndAdjustOutputSingle(ByVal meshdir)
        Dim meshpointstemp As New List(Of MeshNode)
        Dim meshTrianglesTemp As New List(Of meshTriangle)
        Dim meshQuadsTemp As New List(Of MeshQuad)
        ReadMesh(meshdir, meshpointstemp, meshTrianglesTemp, meshQuadsTemp)
        AdjustMeshSingle(meshpointstemp, meshTrianglesTemp, meshQuadsTemp)

    End Sub

    ''' <summary>
    ''' Parses an MSH 2.2 file. Before the "$Elements" line, any line with exactly four tokens is
    ''' taken as a node "id x y z". Header lines such as "2.2 0 8" (three tokens) and the node count
    ''' (one token) are skipped this way. After that line, element lines are read, and nodes are
    ''' looked up by 1-based id, which relies on nodes being listed in order from 1.
    ''' </summary>
    Public Sub ReadMesh(ByVal meshdir, ByRef meshpointsTemp, ByRef meshTrianglesTemp, ByRef meshQuadTemp)

        Dim meshoutput As String = meshdir + "\MeshOutput.msh"
        Dim oRead As StreamReader = New StreamReader(meshoutput)
        Try
        Dim writepoint As Boolean = True
        While Not oRead.EndOfStream
            Dim line As String = oRead.ReadLine

            Dim lparts As String() = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If writepoint And lparts.GetUpperBound(0) = 3 Then
                meshpointsTemp.Add(New MeshNode(lparts(0), lparts(1), lparts(2), 0))
            ElseIf Not writepoint And (lparts.GetUpperBound(0) = 7 Or lparts.GetUpperBound(0) = 8) Then
                If lparts(1) = 2 Then
                    Dim xc As Double = (meshpointsTemp(lparts(5) - 1).x + meshpointsTemp(lparts(6) - 1).x + meshpointsTemp(lparts(7) - 1).x) / 3
                    Dim yc As Double = (meshpointsTemp(lparts(5) - 1).y + meshpointsTemp(lparts(6) - 1).y + meshpointsTemp(lparts(7) - 1).y) / 3
                    ' Stores the triangle with its last two nodes swapped, which reverses its
                    ' orientation, along with the centroid that AdjustMesh uses for the inside
                    ' test.
                    meshTrianglesTemp.Add(New meshTriangle(lparts(5), lparts(7), lparts(6), xc, yc))
                ElseIf lparts(1) = 3 Then
                    Dim xc As Double = (meshpointsTemp(lparts(5) - 1).x + meshpointsTemp(lparts(6) - 1).x + meshpointsTemp(lparts(7) - 1).x + meshpointsTemp(lparts(8) - 1).x) / 4
                    Dim yc As Double = (meshpointsTemp(lparts(5) - 1).y + meshpointsTemp(lparts(6) - 1).y + meshpointsTemp(lparts(7) - 1).y + meshpointsTemp(lparts(8) - 1).y) / 4
                    ' Takes the quad's nodes in reverse order as p1..p4.
                    Dim p1 As Object() = {meshpointsTemp(lparts(5) - 1).x, meshpointsTemp(lparts(5) - 1).y}
                    Dim p2 As Object() = {meshpointsTemp(lparts(8) - 1).x, meshpointsTemp(lparts(8) - 1).y}
                    Dim p3 As Object() = {meshpointsTemp(lparts(7) - 1).x, meshpointsTemp(lparts(7) - 1).y}
                    Dim p4 As Object() = {meshpointsTemp(lparts(6) - 1).x, meshpointsTemp(lparts(6) - 1).y}
                    ' For each cyclic start, sums the two opposite edges that run in the same
                    ' direction; for case 1 that is (p2 − p1) + (p3 − p4). Acos of its x share
                    ' gives its angle from +x, between 0 and π.
                    Dim case1 As Double = Math.Sqrt((((p3(0) + p2(0)) - p4(0)) - p1(0)) ^ 2 + (((p3(1) + p2(1)) - p4(1)) - p1(1)) ^ 2)
                    Dim angleCase1 As Double = Math.Abs(Math.Acos((((p3(0) + p2(0)) - p4(0)) - p1(0)) / case1))
                    Dim case2 As Double = Math.Sqrt((((p4(0) + p3(0)) - p1(0)) - p2(0)) ^ 2 + (((p4(1) + p3(1)) - p1(1)) - p2(1)) ^ 2)
                    Dim angleCase2 As Double = Math.Abs(Math.Acos((((p4(0) + p3(0)) - p1(0)) - p2(0)) / case2))
                    Dim case3 As Double = Math.Sqrt((((p1(0) + p4(0)) - p2(0)) - p3(0)) ^ 2 + (((p1(1) + p4(1)) - p2(1)) - p3(1)) ^ 2)
                    Dim angleCase3 As Double = Math.Abs(Math.Acos((((p1(0) + p4(0)) - p2(0)) - p3(0)) / case3))
                    Dim case4 As Double = Math.Sqrt((((p2(0) + p1(0)) - p3(0)) - p4(0)) ^ 2 + (((p2(1) + p1(1)) - p3(1)) - p4(1)) ^ 2)
                    Dim angleCase4 As Double = Math.Abs(Math.Acos((((p2(0) + p1(0)) - p3(0)) - p4(0)) / case4))
                    Dim minofAng As Integer
                    ' The start whose edge pair points closest to +x wins, and ties go to the
                    ' earliest case. A zero-length sum gives NaN, every comparison with NaN is
                    ' False, and the choice falls to a later case.
                    If angleCase1 <= angleCase2 And angleCase1 <= angleCase3 And angleCase1 <= angleCase4 Then
                        minofAng = 0
                    ElseIf angleCase2 <= angleCase1 And angleCase2 <= angleCase3 And angleCase2 <= angleCase4 Then
                        minofAng = 1
                    ElseIf angleCase3 <= angleCase1 And angleCase3 <= angleCase2 And angleCase3 <= angleCase4 Then
                        minofAng = 2
                    Else
                        minofAng = 3
                    End If
                    If minofAng = 0 Then
                        ' Each branch stores the quad rotated so that the chosen start node comes
                        ' first, keeping the reversed winding.
                        meshQuadTemp.Add(New MeshQuad(lparts(5), lparts(8), lparts(7), lparts(6), xc, yc))
                    ElseIf minofAng = 1 Then
                        meshQuadTemp.Add(New MeshQuad(lparts(8), lparts(7), lparts(6), lparts(5), xc, yc))
                    ElseIf minofAng = 2 Then
                        meshQuadTemp.Add(New MeshQuad(lparts(7), lparts(6), lparts(5), lparts(8), xc, yc))
                    ElseIf minofAng = 3 Then
                        meshQuadTemp.Add(New MeshQuad(lparts(6), lparts(5), lparts(8), lparts(7), xc, yc))

                    End If
                End If
            End If

            ' Checked after the line is handled, so the "$Elements" line itself is never read as a
            ' node.
            If lparts(0) = "$Elements" Then
                writepoint = False
            End If

        End While
        Finally
            oRead.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the nodes and elements inside the perimeter and renumbers the kept nodes 1, 2, 3... in
    ''' read order. Elements are kept by centroid, and their node references are rewritten to the
    ''' new numbers. Results are appended; the target lists are not cleared first.
    ''' </summary>
    Public Sub AdjustMesh(ByRef meshpointsTemp As List(Of MeshNode), ByRef meshTrianglesTemp As List(Of meshTriangle), ByRef meshquadsTemp As List(Of MeshQuad))
        meshpointsSoil = meshpointsTemp
        meshQuadsSoil.Clear()

        ' Copies are needed because the element loops below rewrite node numbers on the same quad
        ' objects; the soil copies keep the original numbering.
        For i = 0 To meshquadsTemp.Count - 1
            meshQuadsSoil.Add(New MeshQuad(meshquadsTemp(i).node1, meshquadsTemp(i).node2, meshquadsTemp(i).node3, meshquadsTemp(i).node4, meshquadsTemp(i).xc, meshquadsTemp(i).yc))
        Next


        ' Indexed by original 1-based id, so it has Count + 1 slots. Example: if nodes 2, 4 and 5
        ' are inside, they become 1, 2 and 3.
        Dim newnumbering(meshpointsTemp.Count) As Double
        Dim index As Integer = 1
        For i = 0 To meshpointsTemp.Count - 1
            If isinperimeter(meshpointsTemp(i).x, meshpointsTemp(i).y) Then
                ' The kept node objects keep their original id; the new number is their position
                ' in meshpoints plus one.
                meshpoints.Add(meshpointsTemp(i))
                newnumbering(meshpointsTemp(i).id) = index
                index = index + 1
            End If
        Next
        For i = 0 To meshTrianglesTemp.Count - 1

            If isinperimeter(meshTrianglesTemp(i).xc, meshTrianglesTemp(i).yc) Then
                meshtriangles.Add(meshTrianglesTemp(i))
                meshtriangles(meshtriangles.Count - 1).node1 = newnumbering(meshtriangles(meshtriangles.Count - 1).node1)
                meshtriangles(meshtriangles.Count - 1).node2 = newnumbering(meshtriangles(meshtriangles.Count - 1).node2)
                meshtriangles(meshtriangles.Count - 1).node3 = newnumbering(meshtriangles(meshtriangles.Count - 1).node3)
            End If
        Next
        For i = 0 To meshquadsTemp.Count - 1
            If isinperimeter(meshquadsTemp(i).xc, meshquadsTemp(i).yc) Then
                meshQuads.Add(meshquadsTemp(i))
                meshQuads(meshQuads.Count - 1).node1 = newnumbering(meshQuads(meshQuads.Count - 1).node1)
                meshQuads(meshQuads.Count - 1).node2 = newnumbering(meshQuads(meshQuads.Count - 1).node2)
                meshQuads(meshQuads.Count - 1).node3 = newnumbering(meshQuads(meshQuads.Count - 1).node3)
                meshQuads(meshQuads.Count - 1).node4 = newnumbering(meshQuads(meshQuads.Count - 1).node4)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Keeps the whole mesh as the soil mesh with its original numbering; nothing is filtered or
    ''' renumbered.
    ''' </summary>
    Public Sub AdjustMeshSingle(ByRef meshpointsTemp As List(Of MeshNode), ByRef meshTrianglesTemp As List(Of meshTriangle), ByRef meshquadsTemp As List(Of MeshQuad))
        meshpointsSoil = meshpointsTemp
        meshQuadsSoil.Clear()
        For i = 0 To meshquadsTemp.Count - 1
            meshQuadsSoil.Add(New MeshQuad(meshquadsTemp(i).node1, meshquadsTemp(i).node2, meshquadsTemp(i).node3, meshquadsTemp(i).node4, meshquadsTemp(i).xc, meshquadsTemp(i).yc))
        Next


    End Sub
    ''' <summary>
    ''' Ray-casting test: it counts proper crossings between the perimeter edges and a segment from
    ''' a fixed reference point, built from left and top, to (x, y). An odd count means inside. A
    ''' collinear or endpoint contact counts as on the boundary and returns True at once. The
    ''' perimeter must not be empty.
    ''' </summary>
    Public Function isinperimeter(ByVal x, ByVal y)
        Dim x1(perimeter.Count) As Double
        Dim y1(perimeter.Count) As Double
        For i = 0 To perimeter.Count - 1
            x1(i) = perimeter(i).x
            y1(i) = perimeter(i).y
        Next
        ' The extra last slot repeats vertex 0, so edge i always runs from slot i to slot i + 1,
        ' including the closing edge.
        x1(perimeter.Count) = perimeter(0).x
        y1(perimeter.Count) = perimeter(0).y
        Dim intersect_count As Integer = 0
        Dim refx As Double = 1.17 * left
        Dim refy As Double = 1.06 * top
        For i = 0 To perimeter.Count - 1

            Dim intersec As Object = SegmentsIntersectingForPerimeter(New MeshSegment(New MeshNode(0, x1(i), y1(i), 0), New MeshNode(0, x1(i + 1), y1(i + 1), 0)), New MeshSegment(New MeshNode(0, refx, refy, 0), New MeshNode(0, x, y, 0)))
            If intersec(0) = 1 Or intersec(0) = 2 Then
                Return True
            End If
            If intersec(0) = 3 Then
                intersect_count += 1
            End If
        Next
        If intersect_count Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Debug dump of the filtered mesh into three text files: nodes with their original ids, then
    ''' triangles and quads with the new node numbers and their centroids.
    ''' </summary>
    Public Sub WriteMeshTEST(ByVal dir)
        FileOpen(1, dir & "\POINTS.txt", OpenMode.Output)
        For i = 0 To meshpoints.Count - 1
            PrintLine(1, meshpoints(i).id & " " & meshpoints(i).x & " " & meshpoints(i).y)
        Next

        FileClose(1)
        FileOpen(1, dir & "\TRIANGLES.txt", OpenMode.Output)
        For i = 0 To meshtriangles.Count - 1
            PrintLine(1, meshtriangles(i).node1 & " " & meshtriangles(i).node2 & " " & meshtriangles(i).node3 & " " & meshtriangles(i).xc & " " & meshtriangles(i).yc)
        Next

        FileClose(1)

        FileOpen(1, dir & "\QUADS.txt", OpenMode.Output)
        For i = 0 To meshQuads.Count - 1
            PrintLine(1, meshQuads(i).node1 & " " & meshQuads(i).node2 & " " & meshQuads(i).node3 & " " & meshQuads(i).node4 & " " & meshQuads(i).xc & " " & meshQuads(i).yc)
        Next
        FileClose(1)
    End Sub

End Class
