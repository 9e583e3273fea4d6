' Represents a 2D polyline as an ordered list of vertices, each carrying a bulge for the segment
' that starts at it, plus a closed flag. It provides geometry on that list: bounding box,
' orientation, area and centroid, length, offsetting, splitting or cutting by lines, point
' containment, hatching and drawing. Vertex-changing methods such as addVertex, move and rotateDeg
' set cacheDirty; getBoundBox recomputes when it sees the flag, and draw rebuilds polylinePath
' through render, which clears it. Segments are read through getSegmentFromIndex, which wraps the
' last index back to vertex 0, so each caller decides from closed whether that closing segment
' counts. Offsetting computes one offset line per segment and rejoins them through addSegment's
' intersect modes. Area, centroid, length, offsets and intersections treat every segment as
' straight; only render draws bulges as arcs.
Imports System.Drawing.Drawing2D
Imports HelixPile.CalnotoCad
Namespace CalnotoCad
Public Class sPolylineType
    Inherits sEntityGeneric

    ''' <summary>
    ''' Import modes for addSegment. ALL appends both endpoints. ALL_IF_NEW appends an endpoint only
    ''' when it does not coincide with the current last vertex. INTERSECT replaces the last vertex
    ''' with the start of the incoming line after modifyExtendToLine adjusts it against the previous
    ''' segment. INTERSECT_AND_CLOSE does the same and also overwrites vertex 0. cutBySurfaceLine
    ''' also passes INTERSECT to calcIntersectionWithLineContained.
    ''' </summary>
    Friend Const IMPORT_LINE_TYPE_ALL As Integer = 0
    Friend Const IMPORT_LINE_TYPE_ALL_IF_NEW As Integer = 1
    Friend Const IMPORT_LINE_TYPE_INTERSECT As Integer = 2
    Friend Const IMPORT_LINE_TYPE_INTERSECT_AND_CLOSE As Integer = 3

    Public Property elevation As Double
    Public Property extrusionHeight As Double
    ''' <summary>
    ''' Each entry's bulge describes the segment from that vertex to the next: zero draws a straight
    ''' line, anything else an arc (see sPolySegmentType).
    ''' </summary>
    Public Property vertex As List(Of sPolylineVertexType)
    Public Property closed As Boolean
    ''' <summary>
    ''' Cached drawing geometry, rebuilt by render whenever cacheDirty is set; otherwise draw reuses
    ''' it as is.
    ''' </summary>
    Public Property polylinePath As GraphicsPath


#Region "Constructors"
    Public Sub New()
        MyBase.New()
        Me.elevation = 0
        Me.extrusionHeight = 0
        Me.vertex = New List(Of sPolylineVertexType)
        Me.closed = False
        Me.layer = "0"
        Me.color = "ByLayer"
    End Sub

    Public Sub New(_layer As String, Optional _color As String = "ByLayer")
        MyBase.New()
        Me.elevation = 0
        Me.extrusionHeight = 0
        Me.vertex = New List(Of sPolylineVertexType)
        Me.closed = False
        layer = _layer
        color = _color
    End Sub
#End Region


    ''' <summary>
    ''' Recomputes when the stored box still equals the default RectangleF or cacheDirty is set;
    ''' otherwise returns the cached box. It scans vertex positions only, so arcs from bulges that
    ''' bow outside the vertices are not included. vertex(0) is read first, so the polyline must
    ''' have at least one vertex. Example: vertices (1,5),(4,2),(3,6) give X=1, Y=2, Width=3,
    ''' Height=4.
    ''' </summary>
    Public Overrides Function getBoundBox() As RectangleF
        If Me.boundBox = Nothing Or Me.cacheDirty Then
            Dim theRect As New RectangleF
            theRect.X = Me.vertex(0).x
            theRect.Y = Me.vertex(0).y
            Dim maxX As Single = theRect.X
            Dim maxY As Single = theRect.Y
            For i = 0 To Me.maxVertex
                theRect.X = Math.Min(theRect.X, vertex(i).x)
                theRect.Y = Math.Min(theRect.Y, vertex(i).y)
                maxX = Math.Max(maxX, vertex(i).x)
                maxY = Math.Max(maxY, vertex(i).y)
            Next
            theRect.Width = maxX - theRect.X
            theRect.Height = maxY - theRect.Y
            Me.boundBox = theRect
        End If
        Return Me.boundBox
    End Function

#Region "Vertex Managment"
    ''' <summary>
    ''' Wraps the point as a vertex with bulge 0, so the segment it starts is straight until its
    ''' bulge is changed.
    ''' </summary>
    Public Sub addVertex(x As Double, y As Double, Optional z As Double = 0)
        Me.vertex.Add(New sPolylineVertexType(New sVertexType(x, y, z), 0))
        Me.cacheDirty = True
    End Sub

    ''' <summary>
    ''' Used for plain points such as crossing points and line endpoints; the new vertex gets bulge
    ''' 0.
    ''' </summary>
    Public Sub addVertex(ByRef ver As sVertexType)
        Me.vertex.Add(New sPolylineVertexType(ver, 0))
        Me.cacheDirty = True
    End Sub

    ''' <summary>
    ''' Stores a clone, so later changes to the caller's vertex do not reach this polyline; the
    ''' bulge is kept.
    ''' </summary>
    Public Sub addVertex(ver As sPolylineVertexType)
        Me.vertex.Add(ver.clone)
        Me.cacheDirty = True
    End Sub

    ''' <summary>
    ''' An out-of-range index throws inside the Try and is swallowed, which leaves both the list and
    ''' cacheDirty unchanged.
    ''' </summary>
    Public Sub removeVertex(index As Integer)
        Try
            Me.vertex.RemoveAt(index)
            Me.cacheDirty = True
        Catch ex As Exception

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Sums (x2-x1)*(y2+y1) over every edge, including the closing edge whatever closed says; a
    ''' positive total means clockwise when y points up. Example: (0,0),(0,1),(1,1),(1,0) gives
    ''' 0+2+0+0 = 2, so True. Bulges are ignored. Fewer than three vertices, or a zero total from
    ''' collinear points, return False.
    ''' </summary>
    Public Function IsClockwise() As Boolean
        If Me.vertex.Count >= 3 Then
            Dim orientation As Double = 0.0
            For i As Integer = 0 To Me.vertex.Count - 2
                Dim p1 As sVertexType = Me.vertex(i)
                Dim p2 As sVertexType = Me.vertex(i + 1)
                orientation += (p2.x - p1.x) * (p2.y + p1.y)
            Next
            ' Add the last segment (connecting the last point to the first point)
            Dim lastPoint As sVertexType = Me.getLastVertex
            Dim firstPoint As sVertexType = Me.vertex(0)
            orientation += (firstPoint.x - lastPoint.x) * (firstPoint.y + lastPoint.y)
            ' Determine orientation
            If orientation > 0 Then
                Return True ' Clockwise
            Else
                Return False ' Counterclockwise
            End If
        Else
            Return False 'not a shape
        End If

    End Function

    ''' <summary>
    ''' Builds a polyline that follows Me's vertices until it crosses xPoly, then follows xPoly's
    ''' vertices until the next crossing, alternating at each crossing. First, every segment pair is
    ''' tested and crossings are numbered into crossList, with CrossMatrix(i, ii) holding that
    ''' number or 0 for none. Then Me's segments are walked starting at firstPointIndex, taken mod
    ''' maxVertA. The result is never marked closed.
    ''' </summary>
    Public Function cutBySurfaceLine(ByRef xPoly As sPolylineType) As sPolylineType
        Dim retPoly As New sPolylineType
        ' maxVertA and maxVertB are segment counts: an open polyline has one fewer segment than
        ' vertices because its closing segment is left out.
        Dim maxVertA As Integer = Me.vertex.Count
        If Me.closed = False Then
            maxVertA = maxVertA - 1
        End If
        Dim maxVertB As Integer = xPoly.vertex.Count
        If xPoly.closed = False Then
            maxVertB = maxVertB - 1
        End If
        Dim CrossMatrix(maxVertA, maxVertB) As Integer
        Dim crossList As New List(Of sVertexType)
        Dim firstPointIndex As Integer = -1
        ' Slot 0 is a placeholder, so crossing numbers start at 1 and a 0 in CrossMatrix can mean
        ' no crossing; cont is the next number to hand out.
        crossList.Add(New sVertexType(-1, -1, 0))
        Dim cont As Integer = 1

        For i As Integer = 0 To maxVertA - 1
            For ii = 0 To maxVertB - 1
                Dim lineA As slineType = Me.getSegmentFromIndex(i)
                Dim lineB As slineType = xPoly.getSegmentFromIndex(ii)
                Dim eqA As sLineEquation = lineA.getEquation
                Dim eqB As sLineEquation = lineB.getEquation
                ' A proper crossing between the two segments is tried first; the overlap fallback
                ' below runs only when none is found.
                Dim theVert As sVertexType = lineA.calcIntersectionWithLineContained(lineB, True, sPolylineType.IMPORT_LINE_TYPE_INTERSECT)
                Dim verts As New List(Of sVertexType)
                If theVert IsNot Nothing Then
                    verts.Add(theVert)
                Else
                    'check for overlapping
                    Dim ovlap As Boolean = False
                    ' Segments that share an endpoint are excluded from the overlap fallback, so
                    ' touching segments are not counted as overlapping.
                    If lineA.vertex(0).checkCoincidence(lineB.vertex(0), True, 0.000001) = True Or lineA.vertex(0).checkCoincidence(lineB.vertex(1), True, 0.000001) = True _
                        Or lineA.vertex(1).checkCoincidence(lineB.vertex(0), True, 0.000001) = True Or lineA.vertex(1).checkCoincidence(lineB.vertex(1), True, 0.000001) = True _
                        Then
                        ovlap = True
                    End If

                    If ovlap = False And eqA.k = 0 And eqB.k = 0 Then 'avoid vertical lines and first line vertical
                        If eqA.V = False And eqB.V = False Then
                            ' Nearly parallel non-vertical segments, with slopes within 0.01, are
                            ' treated as overlapping. The point used is lineA's start if its x
                            ' lies in (minB, maxB], otherwise its end if that lies there, so at
                            ' most one point is recorded per pair.
                            If Math.Abs(eqA.a - eqB.a) < 0.01 Then
                                Dim minB As Double = Math.Min(lineB.vertex(0).x, lineB.vertex(1).x)
                                Dim maxB As Double = Math.Max(lineB.vertex(0).x, lineB.vertex(1).x)
                                If minB < lineA.vertex(0).x And lineA.vertex(0).x <= maxB Then
                                    theVert = lineA.vertex(0).clone()
                                    verts.Add(theVert)
                                ElseIf minB < lineA.vertex(1).x And lineA.vertex(1).x <= maxB Then
                                    theVert = lineA.vertex(1).clone
                                    verts.Add(theVert)
                                End If

                            End If
                        End If
                    End If
                End If
                ' verts holds at most one point, so each segment pair gets at most one crossing
                ' number.
                For Each ver In verts
                    If ver IsNot Nothing Then
                        crossList.Add(ver)
                        CrossMatrix(i, ii) = cont

                        ' Only the first crossing fixes the start. If lineA's start is on side -1
                        ' of lineB, the walk begins at the following vertex; otherwise it begins
                        ' at lineA's start itself.
                        If cont = 1 Then
                            If lineB.pointOnWhichSide(lineA.vertex(0), 0) = -1 Then
                                firstPointIndex = i + 1
                            Else
                                firstPointIndex = i
                            End If
                        End If
                        cont = cont + 1
                    End If
                Next

            Next

        Next
        Dim sideA As Integer = 0
        Dim sideB As Integer = 0
        Dim closeSegment As Integer = -1
        Dim mixsides As Boolean = True
        ' mixsides True means the walk is on Me's side, so Me's vertices are copied. At each
        ' crossing the crossing point is added and the side flips. When flipping back to Me's
        ' side, xPoly's vertices from just after closeSegment up to the current xPoly segment are
        ' inserted first.
        If firstPointIndex >= 0 Then
            For sideA = 0 To maxVertA - 1
                ' Example: with 4 segments and firstPointIndex 2, the walk visits segments 2, 3,
                ' 0, 1.
                Dim actualVertex As Integer = (sideA + firstPointIndex) Mod maxVertA
                If mixsides = True Then
                    retPoly.addVertex(Me.vertex(actualVertex))
                End If
                For sideB = 0 To maxVertB - 1
                    If CrossMatrix(actualVertex, sideB) <> 0 Then
                        If mixsides = False Then
                            For ser = closeSegment + 1 To sideB
                                retPoly.addVertex(xPoly.vertex(ser))
                            Next
                        End If
                        retPoly.addVertex(crossList(CrossMatrix(actualVertex, sideB)))
                        mixsides = Not mixsides
                        closeSegment = sideB
                    End If
                Next

            Next
        Else
            ' No crossing was found, so Me's positions are copied. Because ver is typed
            ' sVertexType, each vertex is added with bulge 0, and closed is not copied.
            For Each ver As sVertexType In Me.vertex
                retPoly.addVertex(ver)
            Next
        End If


        Return retPoly
    End Function

    ''' <summary>
    ''' Replaces all vertices with four corners, starting at (x, y) and going along width first,
    ''' then closes the shape. Example: x=0, y=0, width=2, height=1 gives (0,0),(2,0),(2,1),(0,1).
    ''' The corners get bulge 0, and the addVertex calls set the dirty flag that covers the Clear.
    ''' </summary>
    Public Sub makeRectangle(x As Double, y As Double, width As Double, height As Double)
        Me.vertex.Clear()
        Dim theVert As New sVertexType(x, y, 0)
        Me.addVertex(theVert)
        theVert = New sVertexType(x + width, y, 0)
        Me.addVertex(theVert)
        theVert = New sVertexType(x + width, y + height, 0)
        Me.addVertex(theVert)
        theVert = New sVertexType(x, y + height, 0)
        Me.addVertex(theVert)
        Me.closed = True
    End Sub


    ''' <summary>
    ''' Appends a line to the end of the polyline according to importType (see the IMPORT_LINE_TYPE
    ''' constants); an unrecognised value changes nothing.
    ''' </summary>
    Public Sub addSegment(ByRef lin As slineType, importType As Integer)
        Select Case importType

            Case IMPORT_LINE_TYPE_ALL
                Me.addVertex(lin.vertex(0))
                Me.addVertex(lin.vertex(1))

            Case IMPORT_LINE_TYPE_ALL_IF_NEW

                ' On an empty polyline getLastVertex returns Nothing, so this mode then adds
                ' nothing at all. The last vertex is re-read on each pass, so when the start has
                ' just been added, the line's end is compared with that start.
                Dim lastVertex As sVertexType = Me.getLastVertex
                If lastVertex IsNot Nothing Then
                    For i = 0 To 1
                        If Me.getLastVertex.checkCoincidence(lin.vertex(i), False, 0.000001) = False Then
                            Me.addVertex(lin.vertex(i))
                        End If
                    Next

                End If

            Case IMPORT_LINE_TYPE_INTERSECT

                ' getLastSegment needs two vertices; with fewer, the line is appended as in ALL.
                Dim lastLine As slineType = Me.getLastSegment
                If lastLine IsNot Nothing Then
                    Dim newLine As slineType = lin.clone
                    newLine.modifyExtendToLine(lastLine)
                    ' The old last vertex, which ends the previous segment, is dropped and
                    ' replaced by the adjusted start, so consecutive lines share one joint vertex.
                    Me.vertex.RemoveAt(Me.maxVertex)
                    Me.addVertex(newLine.vertex(0))
                    Me.addVertex(newLine.vertex(1))
                Else
                    Me.addVertex(lin.vertex(0))
                    Me.addVertex(lin.vertex(1))
                End If


            Case IMPORT_LINE_TYPE_INTERSECT_AND_CLOSE

                Dim lastLine As slineType = Me.getLastSegment

                If lastLine IsNot Nothing Then
                    Dim newLine As slineType = lin.clone
                    newLine.modifyExtendToLine(lastLine)
                    Me.vertex.RemoveAt(Me.maxVertex)
                    Me.addVertex(newLine.vertex(0))
                    ' After the last joint is set, the line is adjusted again against segment 0,
                    ' and its end overwrites vertex 0 with bulge 0. The closing and first segments
                    ' then meet at one vertex, and no separate end vertex is appended.
                    Dim firstLine As slineType = Me.getSegmentFromIndex(0)
                    If firstLine IsNot Nothing Then
                        newLine.modifyExtendToLine(firstLine)
                        Me.vertex(0) = New sPolylineVertexType(newLine.vertex(1), 0)
                    Else
                        Me.addVertex(newLine.vertex(1))
                    End If
                Else
                    Me.addVertex(lin.vertex(0))
                    Me.addVertex(lin.vertex(1))
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Offsets each segment through slineType.calcOffset, then chains the lines with INTERSECT so
    ''' neighbours meet at one joint; for a closed polyline the wrap-around segment is joined with
    ''' INTERSECT_AND_CLOSE, which also moves vertex 0. Segments are treated as straight. Example:
    ''' three open vertices give two offset lines. The first adds two vertices; the second replaces
    ''' the last and adds two, ending with three. Fewer than two vertices return Nothing.
    ''' </summary>
    Friend Function calcOffset(distance As Double) As sPolylineType
        If Me.vertex.Count > 1 Then
            Dim lineList As List(Of slineType) = New List(Of slineType)
            For i = 0 To Me.maxVertex - 1
                Dim calced As slineType = Me.getSegmentFromIndex(i).calcOffset(distance)
                lineList.Add(calced)
            Next
            Dim retPline As New sPolylineType
            For Each lin As slineType In lineList
                retPline.addSegment(lin, sPolylineType.IMPORT_LINE_TYPE_INTERSECT)
            Next
            If Me.closed Then
                ' Index maxVertex is the wrap-around segment from the last vertex back to vertex
                ' 0.
                Dim l As slineType = Me.getSegmentFromIndex(Me.maxVertex).calcOffset(distance)
                retPline.addSegment(l, sPolylineType.IMPORT_LINE_TYPE_INTERSECT_AND_CLOSE)
                retPline.closed = True
            End If
            Return retPline
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Shoelace formula over every edge, always including the closing edge regardless of closed, so
    ''' an open polyline is measured as if closed. Example: (0,0),(2,0),(2,1),(0,1) gives cross
    ''' terms 0+2+2+0 = 4, halved to 2. The absolute value makes the result independent of vertex
    ''' order. Bulges are ignored, and an empty list gives 0.
    ''' </summary>
    Friend Function getArea() As Double
        Dim area As Double = 0
        Dim cx As Double = 0
        Dim cy As Double = 0

        For i As Integer = 0 To Me.vertex.Count - 1
            Dim x0 As Double = Me.vertex(i).x
            Dim y0 As Double = Me.vertex(i).y
            Dim x1 As Double
            Dim y1 As Double
            If i = Me.vertex.Count - 1 Then
                x1 = Me.vertex(0).x
                y1 = Me.vertex(0).y
            Else
                x1 = Me.vertex(i + 1).x
                y1 = Me.vertex(i + 1).y
            End If


            ' Calculate the area
            area += x0 * y1 - x1 * y0
            cx += (x0 + x1) * (x0 * y1 - x1 * y0)
            cy += (y0 + y1) * (x0 * y1 - x1 * y0)
        Next

        ' Finalize the area
        area /= 2.0

        ' Return the absolute area value
        Return Math.Abs(area)
    End Function

    ''' <summary>
    ''' Polygon centroid. Cx and Cy sum (x0+x1) and (y0+y1), each weighted by its edge's cross term,
    ''' and are divided by 6 times the signed area, so orientation cancels out. The closing edge is
    ''' always included. Example: the rectangle (0,0),(2,0),(2,1),(0,1) has area 2, Cx 12 and Cy 6,
    ''' giving (1, 0.5). Only x and y are set on the result.
    ''' </summary>
    Friend Function getCentroid() As sVertexType
        Dim A As Double = 0
        Dim Cx As Double = 0
        Dim Cy As Double = 0


        For i As Integer = 0 To Me.vertex.Count - 1
            Dim x0 As Double = Me.vertex(i).x
            Dim y0 As Double = Me.vertex(i).y
            Dim x1 As Double
            Dim y1 As Double
            If i = Me.vertex.Count - 1 Then
                x1 = Me.vertex(0).x
                y1 = Me.vertex(0).y
            Else
                x1 = Me.vertex(i + 1).x
                y1 = Me.vertex(i + 1).y
            End If

            ' Calculate the area
            A += (x0 * y1) - (x1 * y0)
            Cx += (x0 + x1) * ((x0 * y1) - (x1 * y0))
            Cy += (y0 + y1) * ((x0 * y1) - (x1 * y0))
        Next

        ' Divide the centroid coordinates by 6 times the area of the polygon
        Dim area As Double = A / 2
        ' A zero area, from fewer than three vertices or all-collinear ones, would divide by zero,
        ' so vertex 0 is returned instead; this still needs at least one vertex.
        If area = 0 Then
            Return New sVertexType(Me.vertex(0).x, Me.vertex(0).y, 0)
        Else
            Dim retX As Double = (1 / (6 * area)) * Cx
            Dim retY As Double = (1 / (6 * area)) * Cy
            Dim soluz As New sVertexType() With {.x = retX, .y = retY}

            Return soluz
        End If

    End Function
    ''' <summary>
    ''' Each point is cloned and added with bulge 0, so the polyline shares no vertex objects with
    ''' the list.
    ''' </summary>
    Public Sub addVertexArray(ver As List(Of sVertexType))
        For Each v In ver
            Dim this As sVertexType = v.clone
            Me.addVertex(New sPolylineVertexType(this, 0))
        Next
        Me.cacheDirty = True
    End Sub

    ''' <summary>
    ''' Keeps each vertex's bulge. Elements are cloned, so later edits to the source vertices do not
    ''' reach this polyline; splitByLineNew uses this to join pieces.
    ''' </summary>
    Public Sub addVertexArray(ver As List(Of sPolylineVertexType))
        For Each v In ver
            Me.addVertex(v.clone)
        Next
        Me.cacheDirty = True
    End Sub

    ''' <summary>
    ''' A bulge belongs to the segment that starts at its vertex. After the order is reversed, each
    ''' bulge must move one place back and change sign, because the same arc is now traversed the
    ''' other way. Example: bulges b0,b1,b2 on v0,v1,v2 become -b1,-b0,-b2 on v2,v1,v0. The last of
    ''' these is for the closing segment v0 to v2, which used to run v2 to v0.
    ''' </summary>
    Public Sub reverse()
        Me.vertex.Reverse()
        If Me.vertex.Count > 1 Then
            ' The first reversed bulge is saved because the shift overwrites it before the last
            ' vertex can take it.
            Dim firstB As Double = Me.vertex(0).bulge
            For i As Integer = 1 To Me.vertex.Count - 1
                Me.vertex(i - 1).bulge = -Me.vertex(i).bulge
            Next
            Me.vertex(Me.vertex.Count - 1).bulge = -firstB
        End If


        Me.cacheDirty = True
    End Sub

    ''' <summary>
    ''' Sums straight distances between consecutive vertices, adding last-to-first only when closed;
    ''' arcs from bulges count as their chords.
    ''' </summary>
    Public Function length() As Double
        If Me.vertex.Count < 2 Then
            Return 0
        Else
            Dim retVal As Double = 0
            For i = 0 To Me.vertex.Count - 2
                retVal += Me.vertex(i).distanceToVertex(Me.vertex(i + 1))

            Next
            If Me.closed Then
                retVal += Me.vertex(Me.vertex.Count - 1).distanceToVertex(Me.vertex(0))
            End If
            Return retVal
        End If

    End Function

    ''' <summary>
    ''' Flattens the vertices into x, y, z triples in vertex order. Example: two vertices give six
    ''' values x0,y0,z0,x1,y1,z1; with no vertices the upper bound is -1 and the array is empty.
    ''' </summary>
    Public Function getAcadPointArray() As Double()
        Dim ret(Me.maxVertex * 3 + 2) As Double
        For i = 0 To Me.maxVertex
            ret(i * 3) = vertex(i).x
            ret(i * 3 + 1) = vertex(i).y
            ret(i * 3 + 2) = vertex(i).z
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Returns the segment starting at index. An index equal to maxVertex gives the wrap-around
    ''' segment to vertex 0 even on an open polyline, so callers check closed themselves. Example:
    ''' with four vertices, 0 to 2 are ordinary segments, 3 runs from vertex 3 to vertex 0, and 4 or
    ''' more gives Nothing. The segment takes this polyline's layer and color.
    ''' </summary>
    Public Function getSegmentFromIndex(index As Integer) As slineType
        Dim retVal As slineType = Nothing
        Dim limit As Integer = Me.maxVertex
        If index < limit Then
            retVal = New slineType(Me.vertex(index), Me.vertex(index + 1), Me.layer, Me.color)
        ElseIf index = limit Then
            retVal = New slineType(Me.vertex(index), Me.vertex(0), Me.layer, Me.color)
        Else
            retVal = Nothing
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Index of the last vertex, -1 when there are none; many loops here run up to it inclusively.
    ''' </summary>
    Public Function maxVertex() As Integer
        Return Me.vertex.Count - 1
    End Function

    ''' <summary>
    ''' An empty list makes vertex(-1) throw, which is caught and turned into Nothing; addSegment
    ''' relies on this.
    ''' </summary>
    Public Function getLastVertex() As sPolylineVertexType
        Try
            Return Me.vertex(Me.maxVertex)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The segment from the second-to-last vertex to the last; Nothing when there are fewer than
    ''' two vertices.
    ''' </summary>
    Public Function getLastSegment() As slineType
        If Me.vertex.Count > 1 Then
            Return Me.getSegmentFromIndex(vertex.Count - 2)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Drops each vertex whose x and y are within 1e-6 of the vertex before it in the original
    ''' list; z and bulge are not compared, nor the last vertex against the first. Example:
    ''' (0,0),(0,0),(1,0) keeps two vertices and returns 1. vertex(0) is read unconditionally, so
    ''' the list must not be empty. The list is replaced only when something was removed.
    ''' </summary>
    Friend Function removeDuplicateVertices() As Integer
        Dim removed As Integer = 0
        Dim cleanList As New List(Of sPolylineVertexType)
        cleanList.Add(Me.vertex(0))
        For i = 1 To Me.maxVertex
            Dim dx As Double = Math.Abs(Me.vertex(i).x - Me.vertex(i - 1).x)
            Dim dy As Double = Math.Abs(Me.vertex(i).y - Me.vertex(i - 1).y)
            If dx < 0.000001 And dy < 0.000001 Then
                removed = removed + 1
            Else
                cleanList.Add(Me.vertex(i))
            End If
        Next
        If removed > 0 Then
            Me.vertex = cleanList
        End If
        Return removed
    End Function

    ''' <summary>
    ''' Plain mean of vertex coordinates, unlike getCentroid, which weights by area. Example:
    ''' (0,0,0),(2,0,0),(2,2,0) give (4/3, 2/3, 0). No vertices return Nothing.
    ''' </summary>
    Friend Function calcVertexAverage() As sVertexType
        Dim xm, ym, zm As Double

        If Me.vertex.Count > 0 Then
            For Each v In Me.vertex
                xm = xm + v.x
                ym = ym + v.y
                zm = zm + v.z
            Next
            Dim n As Integer = Me.vertex.Count
            Return New sVertexType(xm / n, ym / n, zm / n)
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Collects crossing points of xLine with each segment, the closing one only when closed. What
    ''' counts as a crossing is decided by calcIntersectionWithLineContained with INCLUDE_BOTH. A
    ''' point equal to the one just added is skipped, so a crossing exactly at a vertex shared by
    ''' two consecutive segments is reported once. Bulges are ignored.
    ''' </summary>
    Friend Function calcIntersectPointsWithLine(ByRef xLine As slineType) As List(Of sVertexType)
        Dim retList As New List(Of sVertexType)

        Dim maxv As Integer = Me.maxVertex
        For index = 0 To maxv
            Dim locSeg As slineType
            If index < maxv Then
                locSeg = New slineType(Me.vertex(index), Me.vertex(index + 1))
            Else
                If Me.closed = True Then
                    locSeg = New slineType(Me.vertex(index), Me.vertex(0))
                Else
                    Continue For
                End If

            End If
            Dim calcVert As sVertexType = locSeg.calcIntersectionWithLineContained(xLine, False, slineType.INCLUDE_BOTH)
            If calcVert IsNot Nothing Then
                ' aggiungi True means the point duplicates the previous one, so it is not added.
                Dim aggiungi As Boolean = False
                If retList.Count > 0 Then
                    If calcVert.checkCoincidence(retList(retList.Count - 1), False) = True Then
                        aggiungi = True
                    End If
                End If
                If Not aggiungi Then
                    retList.Add(calcVert)
                End If
            End If


        Next
        Return retList
    End Function

    ''' <summary>
    ''' Ray-casting test. It takes the points where the horizontal line through pnt meets the
    ''' polyline, counts those at or left of pnt and those to its right, and reports inside only
    ''' when both counts are odd. Example: for the square (0,0) to (2,2), if crossings at x=0 and
    ''' x=2 are reported, pnt (1,1) gives 1 and 1, so True, while pnt (3,1) gives 2 and 0, so False.
    ''' </summary>
    Friend Function containsVertex(ByRef pnt As sVertexType) As Boolean
        Dim xLine = New slineType(pnt.x, pnt.y, pnt.x + 1, pnt.y)
        Dim intList As List(Of sVertexType) = Me.calcIntersectPointsWithLine(xLine)
        If intList.Count = 0 Then
            Return False
        Else
            Dim leftCounter As Integer
            Dim rightCounter As Integer
            For Each vert In intList
                If vert.x <= pnt.x Then
                    leftCounter = leftCounter + 1
                Else
                    rightCounter = rightCounter + 1
                End If
            Next
            Dim leftResult As Integer = leftCounter Mod 2
            Dim rightResult As Integer = rightCounter Mod 2
            If leftResult = 1 And rightResult = 1 Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Cuts the polyline at each crossing with xLine. Vertices are copied into a current piece; at
    ''' a crossing the piece ends at the crossing point and is stored, and a new piece starts at the
    ''' crossing followed by the segment's end vertex. Open polylines return these pieces open. For
    ''' closed ones, the first piece is joined with pieces 2, 4 and so on into one polygon, while
    ''' pieces 1, 3 and so on are each closed alone.
    ''' </summary>
    Friend Function splitByLineNew(ByRef xLine As slineType) As List(Of sPolylineType)
        Dim retList As New List(Of sPolylineType)


        ' With one vertex or none there is nothing to cut, so Me itself, not a copy, is returned.
        If Me.maxVertex < 1 Then
            retList.Add(Me)
            Return retList
        End If


        Dim cont As Integer = 0
        Dim activePoly As sPolylineType = New sPolylineType
        activePoly.replicateCommonFrom(Me)
        activePoly.addVertex(Me.vertex(0).clone)
        Dim mv As Integer
        ' mv is the last segment index to test; the wrap-around segment is included only when
        ' closed.
        If Me.closed Then
            mv = Me.maxVertex
        Else
            mv = Me.maxVertex - 1
        End If
        For index = 0 To mv
            Dim locSeg As slineType
            If index < Me.maxVertex Then
                locSeg = New slineType(Me.vertex(index), Me.vertex(index + 1))
            Else
                locSeg = New slineType(Me.vertex(index), Me.vertex(0))
            End If
            Dim calcVert As sVertexType = locSeg.calcIntersectionWithLineContained(xLine, False, 1)
            ' A segment without a crossing just contributes its end vertex to the current piece.
            If calcVert Is Nothing Then
                activePoly.addVertex(locSeg.vertex(1).clone)
            Else
                activePoly.addVertex(calcVert.clone)

                retList.Add(activePoly)
                activePoly = New sPolylineType
                activePoly.replicateCommonFrom(Me)

                activePoly.addVertex(calcVert.clone())
                activePoly.addVertex(locSeg.vertex(1).clone)
                cont = cont + 1
            End If
            ' After the last segment the piece in progress is stored, so retList always ends with
            ' the tail of the walk.
            If index = mv Then
                retList.Add(activePoly)
                cont = cont + 1
            End If

        Next

        If retList.Count = 0 Then
            retList.Add(Me)
            Return retList
        End If

        If Me.closed = False Then
            'apertura
            For Each poli In retList
                poli.closed = False
            Next
            Return retList
        Else
            'closed 

            Dim returnPolyList As New List(Of sPolylineType)

            ' Fewer than two pieces means there was no crossing, so the closed polyline is
            ' returned unchanged.
            If retList.Count < 2 Then
                retList.Clear()
                retList.Add(Me)
                Return retList
            End If
            Dim startPoly As sPolylineType = retList(0)
            Dim startVertex As sPolylineVertexType = retList(1).vertex(0)
            Dim firstSegment As New slineType(retList(0).vertex(0), retList(0).vertex(1))

            Dim vop As New List(Of sortVertex)
            For i = 1 To retList.Count - 1
                Dim act As New sortVertex
                act.index = i
                act.distance = retList(i).vertex(0).distanceToVertex(startVertex)
                act.used = False
                Dim distance = act.distance
                Dim side As Integer = firstSegment.pointOnWhichSide(retList(i).vertex(0), 0)
                act.distance = distance * side
                vop.Add(act)
            Next
            vop.Sort(Function(p1, p2) p1.distance.CompareTo(p2.distance))

            ' Example: a square v0..v3 crossed on segments 0 and 2 at c0 and c2 gives pieces
            ' [v0,c0], [c0,v1,v2,c2] and [c2,v3,v0]. The first and third join into v0,c0,c2,v3,v0,
            ' and the second is closed alone.
            For i = 2 To retList.Count - 1 Step 2
                startPoly.addVertexArray(retList(i).vertex)
            Next
            startPoly.closed = True
            returnPolyList.Add(startPoly)

            For i = 1 To retList.Count - 2 Step 2
                retList(i).closed = True
                returnPolyList.Add(retList(i))
            Next

            Return returnPolyList
        End If

    End Function

    ''' <summary>
    ''' Records each crossing with the index of its segment. It then builds one polyline from the
    ''' vertices outside the crossed stretches, plus one polyline per pair of crossings (j, j+1)
    ''' made of the crossing, the vertices between and the next crossing. All pieces copy Me's
    ''' closed flag, layer and color. Without crossings, Me itself is returned.
    ''' </summary>
    Friend Function splitByLine(ByRef xLine As slineType) As List(Of sPolylineType)
        Dim retList As New List(Of sPolylineType)

        Dim intersPoint As List(Of sPolylineVertexType) = New List(Of sPolylineVertexType)
        Dim intersVertex As List(Of Integer) = New List(Of Integer)
        Dim maxv As Integer = Me.maxVertex
        For index = 0 To maxv
            Dim locSeg As slineType
            If index < maxv Then
                locSeg = New slineType(Me.vertex(index), Me.vertex(index + 1))
            Else
                locSeg = New slineType(Me.vertex(index), Me.vertex(0))
            End If
            Dim calcVert As sVertexType = locSeg.calcIntersectionWithLineContained(xLine, False, 1)
            If calcVert IsNot Nothing Then
                ' A crossing on the wrap-around segment counts only when the polyline is closed.
                If Not (index = maxv And Me.closed = False) Then
                    intersPoint.Add(New sPolylineVertexType(calcVert, 0))
                    intersVertex.Add(index)
                End If

            End If

        Next
        Dim crossSegment As Boolean = False
        ' The sentinel exceeds every segment index, so the crossing lookup stops matching after
        ' the last real crossing. It also lets the pair loop for an odd final crossing run on to
        ' the end, where i <= maxv cuts it off.
        intersVertex.Add(maxv + 100) 'to mark the end
        If intersPoint.Count > 0 Then
            Dim pl As New sPolylineType(Me.layer, Me.color)
            pl.closed = Me.closed
            Dim cont As Integer = 0
            ' Vertex 0 is added here and again by the loop that follows; removeDuplicateVertices
            ' later collapses the repeat.
            pl.addVertex(Me.vertex(0).clone)
            For i = 0 To intersVertex(0)
                pl.addVertex(Me.vertex(i).clone)
            Next
            For i = intersVertex(0) To maxv
                If intersVertex(cont) = i Then
                    pl.addVertex(intersPoint(cont).clone)
                    cont = cont + 1
                    ' crossSegment toggles at each crossing. While it is True, the vertices lie
                    ' between a pair of crossings and are left out of this piece.
                    crossSegment = Not crossSegment
                End If
                If i > 0 And i < maxv Then
                    If crossSegment = False Then
                        pl.addVertex(Me.vertex(i + 1).clone)
                    End If
                End If
            Next
            pl.removeDuplicateVertices()
            retList.Add(pl)
            ' One piece per pair of crossings. Each runs from crossing j through vertices
            ' intersVertex(j)+1 to intersVertex(j+1), and on to crossing j+1 when that crossing
            ' exists.
            For j = 0 To intersPoint.Count - 1 Step 2
                Dim pline2 As New sPolylineType(Me.layer, Me.color)
                pline2.closed = Me.closed
                pline2.addVertex(intersPoint(j).clone)
                For i = intersVertex(j) + 1 To intersVertex(j + 1)
                    If i <= maxv Then
                        pline2.addVertex(Me.vertex(i).clone)

                    End If

                Next
                If j < intersPoint.Count - 1 Then
                    pline2.addVertex(intersPoint(j + 1).clone)
                End If
                retList.Add(pline2)
            Next

        Else
            retList.Add(Me)
        End If


        Return retList
    End Function

    ''' <summary>
    ''' Skips empty polylines, rebuilds polylinePath only when cacheDirty is set, then strokes it
    ''' with the pen the collection derives from this entity and the scale. Any exception is caught
    ''' and answered with render, so the path is rebuilt for the next call.
    ''' </summary>
    Friend Overrides Function draw(ByRef surf As Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean
        Try

            If Me.vertex.Count > 0 Then
                Dim pen As Pen = caller.getPenFromAttributes(Me, scale)
                If Me.cacheDirty Then
                    Me.render()
                End If
                surf.DrawPath(pen, Me.polylinePath)
            End If
        Catch ex As Exception
            Me.render()
        End Try


    End Function

    ''' <summary>
    ''' Rebuilds polylinePath from scratch: one line or arc per consecutive vertex pair via
    ''' sPolySegmentType, plus the closing pair when closed, then clears cacheDirty. draw calls it
    ''' only for polylines that have vertices.
    ''' </summary>
    Public Sub render()
        Me.polylinePath = New GraphicsPath
        For i = 0 To Me.vertex.Count - 2
            Dim newSeg As New sPolySegmentType(Me.vertex(i), Me.vertex(i + 1))
            newSeg.addSegmentToPath(Me.polylinePath)
        Next
        If Me.closed = True Then
            Dim newSeg As New sPolySegmentType(Me.vertex(Me.vertex.Count - 1), Me.vertex(0))
            newSeg.addSegmentToPath(Me.polylinePath)
        End If
        Me.cacheDirty = False
    End Sub

    ''' <summary>
    ''' Produces parallel hatch lines. A base line starts at the bounding box corner (X, Y+Height)
    ''' and runs along angleDeg; copies offset by multiples of txtHt are each cut against the
    ''' polyline, and the crossings are paired into segments. The number of offsets is the box
    ''' diagonal divided by txtHt. Example: a 3 by 4 box with txtHt 1 has diagonal 5, giving offsets
    ''' 0 to 5, which makes six lines.
    ''' </summary>
    Public Function renderLineHatch(txtHt As Double, angleDeg As Double, layerName As String) As sSimpleBlock

        ' In VB a String compares equal to Nothing also when it is empty, so both cases fall back
        ' to the polyline's layer.
        If layerName = Nothing Then
            layerName = Me.layer
        End If

        Dim bRect As RectangleF = Me.getBoundBox


        Dim Vers As New sVertexType(bRect.X, bRect.Y + bRect.Height, 0)
        Dim lin As New slineType(Vers, Vers.themA_deg(angleDeg, 1))
        Dim retBlock As New sSimpleBlock(layerName)
        Dim totalLength As Double = Math.Sqrt(bRect.Height ^ 2 + bRect.Width ^ 2) / txtHt
        For i = 0 To totalLength
            Dim testLine As slineType = lin.calcOffset(i * txtHt)
            For ii = 0 To 0
                Dim insList As List(Of sVertexType) = Me.calcIntersectPointsWithLine(testLine)
                If insList.Count > 1 Then
                    ' Crossings are ordered by x and taken in pairs, first with second and third
                    ' with fourth; an odd leftover point gets no line.
                    insList.Sort(Function(p1, p2) p1.x.CompareTo(p2.x))

                    For iii = 0 To insList.Count - 1 Step 2
                        If iii + 1 < insList.Count Then
                            Dim fl As New slineType(insList(iii), insList(iii + 1))
                            retBlock.addEntity(fl, False)
                        End If
                    Next
                End If
            Next


        Next
        Return retBlock
    End Function

    ''' <summary>
    ''' Translation keeps each arc's shape, so bulges are left as they are and only positions shift.
    ''' </summary>
    Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
        For Each v In Me.vertex
            v.x = v.x + dx
            v.y = v.y + dy
            v.z = v.z + dz
        Next
        Me.cacheDirty = True
    End Sub

    ''' <summary>
    ''' Each vertex rotates itself through its own rotateDeg; bulges stay unchanged, since rotation
    ''' keeps each arc's direction.
    ''' </summary>
    Friend Overrides Sub rotateDeg(angleDeg As Double)
        For Each ver In Me.vertex
            ver.rotateDeg(angleDeg)
        Next

        Me.cacheDirty = True
    End Sub

    ''' <summary>
    ''' Filled by splitByLineNew with a piece index and that piece's distance from the second
    ''' piece's start, signed by which side of the first segment it lies on.
    ''' </summary>
    Public Structure sortVertex
        Dim index As Integer
        Dim distance As Double
        Dim used As Boolean
    End Structure

#Region "Private Classes"

    ''' <summary>
    ''' Turns one vertex pair into a GraphicsPath element; the start vertex's bulge decides between
    ''' a straight line and an arc.
    ''' </summary>
    Private Class sPolySegmentType

        Private v0 As sPolylineVertexType
        Private v1 As sPolylineVertexType

        Public Sub New(ByRef startVertex As sPolylineVertexType, ByRef endVertex As sPolylineVertexType)
            Me.v0 = startVertex
            Me.v1 = endVertex
        End Sub

        ''' <summary>
        ''' A bulge is the tangent of a quarter of the arc's included angle, so that angle is
        ''' 4*atan(bulge). The radius works out to chord / (2*sin(angle/2)), and midCord is the
        ''' sagitta, bulge*chord/2. The centre lies on the perpendicular through the chord midpoint,
        ''' at radius - midCord from it. Example: bulge 1 and chord 2 give a 180 degree arc with
        ''' radius 1 and sagitta 1, so the centre is the midpoint.
        ''' </summary>
        Friend Function addSegmentToPath(ByRef grPath As GraphicsPath) As Boolean
            If v0.bulge = 0 Then
                grPath.AddLine(Me.v0.convert2screenPointF, Me.v1.convert2screenPointF)
            Else
                Dim isclockwise As Boolean = v0.bulge > 0
                Dim mp As New sVertexType((v1.x + v0.x) / 2.0, (v1.y + v0.y) / 2.0, 0)
                Dim v01 As sPolar = v1.ThemBproper(v0)
                Dim directDist As Double = v01.distance
                Dim angSpan As Double = 4 * Math.Atan(Me.v0.bulge)
                Dim angSpanDeg As Double = angSpan * 180 / Math.PI
                Dim midCord As Double = v0.bulge * directDist / 2
                Dim radius As Double = directDist / (2 * Math.Sin(2 * Math.Atan(Me.v0.bulge)) / 2) / 2
                Dim alfa As Double
                If isclockwise Then
                    alfa = v01.getAngleRad - Math.PI / 2
                Else
                    alfa = v01.getAngleRad + Math.PI / 2
                End If
                Dim ctr As sVertexType = mp.themA_rad(alfa, radius - midCord)
                Dim tta As Double = ctr.ThemBproper(v0).getAngleDeg

                Dim sweepangle As Single = CSng(angSpanDeg)
                Dim startAngle As Single = CSng(tta - 90)
                If startAngle < 0 Then
                    startAngle = startAngle + 360
                End If
                ' GDI+ draws an arc inside its bounding square. Here that square's y is mirrored
                ' to -Y-Height, and an exception from AddArc is swallowed, so that segment is
                ' simply missing from the path.
                Dim arcRect = New RectangleF(ctr.x - radius, ctr.y - radius, radius * 2, radius * 2)
                Try
                    If isclockwise Then
                        grPath.AddArc(arcRect.X, -arcRect.Y - arcRect.Height, arcRect.Width, arcRect.Height, startAngle, -sweepangle)
                    Else
                        grPath.AddArc(arcRect.X, -arcRect.Y - arcRect.Height, arcRect.Width, arcRect.Height, startAngle, sweepangle)
                    End If

                Catch ex As Exception

                End Try

            End If
        End Function

    End Class

#End Region


End Class
End Namespace
