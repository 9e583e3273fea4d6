''' <summary>
''' Classifies points against an outline held as parallel x and y lists, which the constructor
''' shares with the caller and scans once for bounding-box extremes. Only consecutive pairs form
''' segments, so the outline is closed only when the last point repeats the first. inperimeteR
''' accepts a point when its distances to a segment's two ends sum to that segment's length within
''' 1e-6, e.g. (1,0) on (0,0)-(4,0) gives 1+3-4=0. withinperimeteR runs a segment from the point to
''' a test point past the top-right corner (xmax 10 gives 11.7), counts crossings from
''' SegmentsIntersecting, and reads an odd count as inside; SegmentsIntersecting solves both
''' segments parametrically with cross2D, so (0,0)-(2,0) against (1,-1)-(1,1) gives 0.5 and {3,1,0}.
''' </summary>
Public Class GeomArea


    Public x As New List(Of Double)
    Public y As New List(Of Double)

    Dim xmax As Double
    Dim ymax As Double
    Dim ymin As Double
    Dim xmin As Double

    Sub New()

    End Sub
    Sub New(ByRef xn As List(Of Double), ByRef yn As List(Of Double))
        x = xn
        y = yn
        xmax = -10000
        ymax = -10000
        xmin = 10000
        ymin = 10000
        For i = 0 To x.Count - 1
            xmax = Math.Max(xmax, x(i))
            xmin = Math.Min(xmin, x(i))
            ymax = Math.Max(ymax, y(i))
            ymin = Math.Min(ymin, y(i))
        Next
    End Sub
    Public Function inperimeteR(ByVal xo As Double, ByRef yo As Double) As Boolean

        For i = 0 To x.Count - 2

            If Math.Abs(distance(x(i), y(i), xo, yo) + distance(xo, yo, x(i + 1), y(i + 1)) - distance(x(i), y(i), x(i + 1), y(i + 1))) < 0.000001 Then
                Return True
            End If
        Next

        Return False
    End Function
    Function distance(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Return Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)
    End Function
    Public Function withinperimeteR(xo As Double, yo As Double) As Boolean
        Dim nintersectingsegments As Integer

        nintersectingsegments = 0
        Dim xtestpoint As Double = xmax + Math.Abs(0.17 * xmax)
        Dim ytestpoint As Double = ymax + Math.Abs(0.063 * ymax)
        If (Math.Abs(xtestpoint) <= 1.0E-03) Then
            xtestpoint = 1.0#
        End If
        If (Math.Abs(ytestpoint) <= 1.0E-03) Then
            ytestpoint = 1.0#
        End If

        For i = 0 To x.Count - 2
            Dim v = SegmentsIntersecting(New MeshSegment(New MeshNode(0, x(i), y(i), 0), New MeshNode(0, x(i + 1), y(i + 1), 0)), New MeshSegment(New MeshNode(0, xtestpoint, ytestpoint, 0), New MeshNode(0, xo, yo, 0)))

            ' A ray through a vertex counts once, for the edge whose other end lies on the positive
            ' side of the ray. Other codes 1 and 2 (collinear or touching) end the test at once as
            ' inside.
            If v(0) = 2 AndAlso v.Length = 3 AndAlso v(1) = 2 Then
                Dim k As Integer = If(v(2) = 2, i, i + 1)
                If (xo - xtestpoint) * (y(k) - ytestpoint) - (yo - ytestpoint) * (x(k) - xtestpoint) > 0 Then
                    nintersectingsegments += 1
                End If
            ElseIf v(0) = 1 Or v(0) = 2 Then
                Return True
            ElseIf (v(0) = 3) Then
                nintersectingsegments += 1
            End If
        Next
        If nintersectingsegments Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function SegmentsIntersecting(ByVal seg1 As MeshSegment, ByVal seg2 As MeshSegment)
        'adapted from http://www.geeksforgeeks.org/orientation-3-ordered-points/
        'Return values
        'Integer = 0 Do not intesect
        '1  All of parts overlap
        '2 Part of segment oveRlap
        '{3,IntersecTing x,IntersecTing y} Intersecting
        Dim EPSILON = 0.0000001
        Dim v1 = seg1.n1
        Dim v2 = seg1.n2
        Dim v3 = seg2.n1
        Dim v4 = seg2.n2

        Dim u1 = New MeshNode(0, v2.x - v1.x, v2.y - v1.y, 0)
        Dim u2 = New MeshNode(0, v4.x - v3.x, v4.y - v3.y, 0)
        Dim v13 = New MeshNode(0, v3.x - v1.x, v3.y - v1.y, 0)
        Dim denomT As Double = cross2D(u1, u2)
        Dim numeT As Double = cross2D(v13, u1)
        Dim numeT2 As Double = cross2D(v13, u2)


        If v1.x = v4.x And v1.y = v4.y And v2.x = v3.x And v2.y = v3.y Then

            Return {0}

        ElseIf v1.x = v3.x And v1.y = v3.y And v2.x = v4.x And v2.y = v4.y Then

            Return {0}
        End If

        If (Math.Abs(denomT) <= EPSILON And Math.Abs(numeT) <= EPSILON) Then
            If Math.Max(v1.x, v2.x) < Math.Min(v3.x, v4.x) Or Math.Max(v3.x, v4.x) < Math.Min(v1.x, v2.x) Or Math.Max(v1.y, v2.y) < Math.Min(v3.y, v4.y) Or Math.Max(v3.y, v4.y) < Math.Min(v1.y, v2.y) Then
                Return {0} 'collinear, not overlapping
            End If
            Return {1} 'coincidEnt
        ElseIf (Math.Abs(denomT) <= EPSILON And numeT <> 0) Then
            Return {0} 'Parallel
        Else


            Dim t2 As Double = Math.Round(numeT2 / denomT, 8)
            Dim t1 As Double = Math.Round(numeT / denomT, 8)

            If (t1 = 1 Or t1 = 0) And (t2 = 1 Or t2 = 0) Then

                Return {2} 'EndpoinTs touchiNG// NOT Intersecting
            ElseIf (t2 = 1 And (t1 > 0 And t1 < 1)) Then
                Return {2, 2, 2} 'BoinT 1 toucheS the middle of segment B
            ElseIf (t2 = 0 And (t1 > 0 And t1 < 1)) Then
                Return {2, 2, 1} 'Only point 2 overlaPS

            ElseIf (t1 = 1 And (t2 > 0 And t2 < 1)) Then
                Return {2, 1, 2} 'BoinT 1 toucheS the middle of segment B
            ElseIf (t1 = 0 And (t2 > 0 And t2 < 1)) Then
                Return {2, 1, 1} 'Only point 2 overlaPS
            ElseIf denomT <> 0 And (t2 >= 0 And t2 <= 1) And (t1 >= 0 And t1 <= 1) Then
                'intersect.



                Dim Ix = Math.Round(v1.x + t2 * u1.x, 8)
                Dim Iy = Math.Round(v1.y + t2 * u1.y, 8)
                Return {3, Ix, Iy}
            Else

                Return {0} 'doNT intersect
            End If


        End If


    End Function
    Public Function cross2D(ByVal u, ByVal v)

        Return u.x * v.y - u.y * v.x

    End Function

End Class
