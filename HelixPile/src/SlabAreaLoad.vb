''' <summary>
''' Holds a uniform slab pressure qz and writes it as OpenSees nodal loads, either on every
''' triangular slab element or only on those whose centroid lies inside a polygon. The polygon
''' constructor copies vertices into closed x and y lists and tracks their maxima. withinperimeter
''' counts how often a segment from the test point to a far point beyond those maxima crosses the
''' edges, using the coded arrays from SegmentsIntersecting. recordOpensees writes to file number 1,
''' which the caller must have opened.
''' </summary>
Class SlabAreaLoad
    Public qz As Double
    Public applyOnWholeArea As Boolean = True
    Public PT() As Dpoint
    ''' <summary>
    ''' These start far below any expected coordinate, so the first vertex sets each maximum; the
    ''' far point in withinperimeter is built from them.
    ''' </summary>
    Public xmax As Double = -1000000
    Public ymax As Double = -1000000
    ''' <summary>
    ''' These hold the vertices with the first one repeated at the end, so edge i runs from index i
    ''' to i+1. With no polygon they stay empty and withinperimeter returns False.
    ''' </summary>
    Public x As New List(Of Double)
    Public y As New List(Of Double)
    Sub New(qz, wholeArea)
        Me.qz = qz
        applyOnWholeArea = wholeArea
    End Sub
    Sub New(qz As Double, wholeArea As Boolean, ByRef pts() As Dpoint)
        PT = pts
        Me.qz = qz
        applyOnWholeArea = wholeArea
        For i As Integer = 0 To PT.GetUpperBound(0)
            xmax = Math.Max(xmax, PT(i).X)
            ymax = Math.Max(ymax, PT(i).Y)
            x.Add(PT(i).X)
            y.Add(PT(i).Y)
        Next
        x.Add(PT(0).X)
        y.Add(PT(0).Y)
    End Sub
    Function isInArea(x As Double, y As Double)
        Return withinperimeter(x, y)
    End Function
    Function withinperimeter(ByVal xo As Double, ByVal yo As Double) As Boolean
        ' (ss, tt) lies beyond every vertex in x and y, so it is outside the polygon; xmax 10 and
        ' ymax 10 give (11.7, 10.63).
        Dim count = 0, ss As Double = xmax + Math.Abs(0.17 * xmax)
        If ss = 0 Then ss = 1
        Dim tt As Double = ymax + Math.Abs(0.063 * ymax)
        If tt = 0 Then tt = 1
        For i As Integer = 0 To x.Count - 2
            Dim result = SegmentsIntersecting(New dpSegment(New dpNode(0, x(i), y(i), 0), New dpNode(0, x(i + 1), y(i + 1), 0)), New dpSegment(New dpNode(0, ss, tt, 0), New dpNode(0, xo, yo, 0)))
            ' When the point is collinear with the edge, it counts as inside if it lies within the
            ' edge's bounding box.
            If result(0) = 1 Then
                If xo >= Math.Min(x(i), x(i + 1)) And xo <= Math.Max(x(i), x(i + 1)) And yo >= Math.Min(y(i), y(i + 1)) And yo <= Math.Max(y(i), y(i + 1)) Then Return True
            ElseIf result(0) = 2 Then
                ' A one-element result means the two segments meet at endpoints, and result(1) = 1
                ' means an end of the ray lies inside the edge; both cases are treated as on the
                ' boundary.
                If result.Length = 1 OrElse result(1) = 1 Then Return True
                ' The ray passes through a vertex: the edge counts only if its other end lies on the positive side.
                Dim k As Integer = If(result(2) = 2, i, i + 1)
                If (xo - ss) * (y(k) - tt) - (yo - tt) * (x(k) - ss) > 0 Then count += 1
            End If
            If result(0) = 3 Then count += 1
        Next
        ' An odd crossing count means inside; in the square (0,0)-(4,4), the point (2,2) crosses
        ' only the right edge.
        If count Mod 2 = 0 Then Return False Else Return True
    End Function
    ''' <summary>
    ''' Each node of a selected triangle gets -area/3*qz as the third of six components, so area 0.6
    ''' and qz 5 give -1.0. Shared nodes receive one line per element.
    ''' </summary>
    Sub recordOpensees(ByRef slabelements As List(Of FElinearTriangle3D))
        For i As Integer = 0 To slabelements.Count - 1
            If applyOnWholeArea Then
                Dim a As Double = slabelements(i).area / 3.0#
                PrintLine(1, "load " & slabelements(i).N1.id & " " & 0 & " " & 0 & " " & -a * qz & " " & 0 & " " & 0 & " " & 0)
                PrintLine(1, "load " & slabelements(i).N2.id & " " & 0 & " " & 0 & " " & -a * qz & " " & 0 & " " & 0 & " " & 0)
                PrintLine(1, "load " & slabelements(i).N3.id & " " & 0 & " " & 0 & " " & -a * qz & " " & 0 & " " & 0 & " " & 0)
            Else
                ' Elements are chosen by their centroid, so an element straddling the boundary is
                ' loaded fully or not at all.
                If isInArea(slabelements(i).xc, slabelements(i).yc) Then
                    Dim a As Double = slabelements(i).area / 3.0#
                    PrintLine(1, "load " & slabelements(i).N1.id & " " & 0 & " " & 0 & " " & -a * qz & " " & 0 & " " & 0 & " " & 0)
                    PrintLine(1, "load " & slabelements(i).N2.id & " " & 0 & " " & 0 & " " & -a * qz & " " & 0 & " " & 0 & " " & 0)
                    PrintLine(1, "load " & slabelements(i).N3.id & " " & 0 & " " & 0 & " " & -a * qz & " " & 0 & " " & 0 & " " & 0)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Solves n1 + u*v1 = n3 + v*v2, with u along seg1 and v along seg2. It returns {0} for none,
    ''' identical or parallel segments, {1} for collinear, {2,...} for a touch at an end, and {3, x,
    ''' y} for a crossing.
    ''' </summary>
    Function SegmentsIntersecting(ByVal seg1 As dpSegment, ByVal seg2 As dpSegment)
        Dim EPS = 0.0000001
        Dim n1 As dpNode = seg1.n1
        Dim n2 As dpNode = seg1.n2
        Dim n3 As dpNode = seg2.n1
        Dim n4 As dpNode = seg2.n2
        Dim v1, v2, v3 As dpNode
        v1 = New dpNode(0, n2.x - n1.x, n2.y - n1.y, 0)
        v2 = New dpNode(0, n4.x - n3.x, n4.y - n3.y, 0)
        v3 = New dpNode(0, n3.x - n1.x, n3.y - n1.y, 0)
        Dim c As Double = cross2D(v1, v2)
        Dim a As Double = cross2D(v3, v1)
        Dim b As Double = cross2D(v3, v2)
        If n1.x = n4.x And n1.y = n4.y And n2.x = n3.x And n2.y = n3.y Then        'identical segment
            Return New Integer() {0}
        ElseIf n1.x = n3.x And n1.y = n3.y And n2.x = n4.x And n2.y = n4.y Then       'identical segment
            Return New Integer() {0}
        ElseIf Math.Abs(c) <= EPS And Math.Abs(a) <= EPS Then                          'colinear segments
            Return New Integer() {1}
        ElseIf Math.Abs(c) <= EPS And a <> 0 Then                                               'no intersection needed
            Return New Integer() {0}
        Else
            ' Rounding lets values that are numerically near 0 or 1 match exactly.
            Dim u As Double = Math.Round(b / c, 8)
            Dim v As Double = Math.Round(a / c, 8)
            If (u = 1 Or u = 0) And (v = 1 Or v = 0) Then           'intersection at edge point(s)
                Return New Integer() {2}
            ElseIf (u = 1 And (v > 0 And v < 1)) Then                       'need detailed case to determine which node should be cut off
                Return New Integer() {2, 2, 2}
            ElseIf (u = 0 And (v > 0 And v < 1)) Then
                Return New Integer() {2, 2, 1}
            ElseIf (v = 1 And (u > 0 And u < 1)) Then
                Return New Integer() {2, 1, 2}
            ElseIf (v = 0 And (u > 0 And u < 1)) Then
                Return New Integer() {2, 1, 1}
            ElseIf c <> 0 And (u >= 0 And u <= 1) And (v >= 0 And v <= 1) Then
                Return New Double() {3, Math.Round(n1.x + u * v1.x, 8), Math.Round(n1.y + u * v1.y, 8)}
            Else                                                    'non-intersecting segments
                Return New Integer() {0}
            End If
        End If
    End Function
    Function dotProduct(ByVal u, ByVal v)
        Return (u.x * v.x + u.y * v.y)     'u,v : dpNode
    End Function
    ''' <summary>
    ''' The sign tells which side of u the vector v lies on.
    ''' </summary>
    Function cross2D(ByVal u, ByVal v)
        Return (u.x * v.y - u.y * v.x)
    End Function
    Function distance(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Return Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)
    End Function
End Class
