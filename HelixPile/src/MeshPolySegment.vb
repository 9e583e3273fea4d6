' Models a polyline or polygon of MeshNode objects that also carries per-stage arrays, an area and
' a centroid. The constructor and updateUnits keep Area current through the shoelace sum in
' calcArea, but Xc and Yc change only when calcCentroid is called or updateUnits scales them.
' interiorPoint and onPolyline classify points: the first counts crossings reported by
' SegmentsIntersecting along a segment to a far test point, and the second tests each segment with
' NodeInSegment at 4 decimals. WriteToXML and ReadFromXML store the id, the Active flag and the
' nodes; the stage arrays must be sized by redimStg before use.
Imports System.Xml
Public Class MeshPolySegment
    ''' <summary>
    ''' Segments join consecutive nodes only, so a closed polygon needs its last node to repeat the
    ''' first; calcArea and interiorPoint do not wrap around.
    ''' </summary>
    Public n As New List(Of MeshNode)
    Public Active As Boolean = True

    Public id As Integer

    'class for multiple stages
    'used for drawings
    Public stg_Activity() As Boolean
    ''' <summary>
    ''' Each stage array is Nothing until redimStg sizes it, and is indexed by stage number from 0.
    ''' </summary>
    Public stg_HasPartialActivity() As Boolean
    Public stg_PartialActivity() As Double
    Public stg_HydrostaticPressure() As Double
    Public Area As Double

    'centroid for calculation of the effects of internal pressure of water
    Public Xc As Double
    Public Yc As Double

    Public Sub New()

    End Sub
    Public Sub New(n As List(Of MeshNode))


        ' The list is stored by reference, so later edits to the caller's list or its nodes also
        ' change this object.
        Me.n = n

        Area = calcArea()

    End Sub
    ''' <summary>
    ''' Scales the nodes in place, so any other holder of the same MeshNode objects sees the new
    ''' coordinates; Area scales by the square, e.g. Lconv 1000 turns 2 into 2,000,000.
    ''' </summary>
    Sub updateUnits(ByRef Lconv)

        Xc *= Lconv
        Yc *= Lconv

        For icount = 0 To n.Count - 1
            n(icount).x *= Lconv
            n(icount).y *= Lconv
        Next

        Area = calcArea()

    End Sub
    ''' <summary>
    ''' ReDim without Preserve clears earlier values; nstages 3 gives indices 0 to 2 in all four
    ''' arrays.
    ''' </summary>
    Sub redimStg(nstages As Integer)

        ReDim stg_Activity(nstages - 1)
        ReDim stg_PartialActivity(nstages - 1)
        ReDim stg_HasPartialActivity(nstages - 1)
        ReDim stg_HydrostaticPressure(nstages - 1)


    End Sub
    ''' <summary>
    ''' Builds new nodes from each id, x and y, so the copy's nodes are independent; stage arrays,
    ''' Xc and Yc are not copied, and Area is recomputed by the constructor.
    ''' </summary>
    Public Function copyme() As MeshPolySegment
        Dim locn As New List(Of MeshNode)
        For icount = 0 To n.Count - 1
            locn.Add(New MeshNode(n(icount).id, n(icount).x, n(icount).y, 0))
        Next

        Dim locp As New MeshPolySegment(locn)
        With locp
            .Active = Active
            .id = id
        End With

        Return locp

    End Function
    ''' <summary>
    ''' Returns the index of the first segment that holds the point, so a shared vertex reports the
    ''' earlier segment; -1 means the point is on no segment.
    ''' </summary>
    Public Function onPolyline(xo As Double, yo As Double) As Integer

        For i = 0 To n.Count - 2
            If NodeInSegment(n(i).x, n(i).y, n(i + 1).x, n(i + 1).y, xo, yo) Then Return i
        Next

        Return -1
    End Function
    ''' <summary>
    ''' Every comparison uses values rounded to 4 decimals; vertical and horizontal segments are
    ''' handled first so the slope below never divides by zero.
    ''' </summary>
    Public Function NodeInSegment(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, xo As Double, yo As Double)
        Dim xmax As Double = Math.Max(x1, x2)
        Dim ymax As Double = Math.Max(y1, y2)
        Dim xmin As Double = Math.Min(x1, x2)
        Dim ymin As Double = Math.Min(y1, y2)

        If Math.Round(x2, 4) = Math.Round(x1, 4) Then
            'Vertical Line
            If Math.Round(xo, 4) <> Math.Round(x1, 4) Then
                'different x value. 
                Return False
            End If
            Return Math.Round(yo, 4) <= Math.Round(ymax, 4) And Math.Round(yo, 4) >= Math.Round(ymin, 4)

        ElseIf Math.Round(y2, 4) = Math.Round(y1, 4) Then
            'Horizontal Line
            If Math.Round(yo, 4) <> Math.Round(y1, 4) Then
                Return False
            End If
            Return Math.Round(xo, 4) <= Math.Round(xmax, 4) And Math.Round(xo, 4) >= Math.Round(xmin, 4)
        Else
            'Find Slope
            Dim slope As Double = (y2 - y1) / (x2 - x1)
            ' For example, on (0,0)-(2,2) the point (1,1.00001) has slope 1 and line height 1, and
            ' both round to 1.0000, so the range check decides.
            If Math.Round(yo, 4) = Math.Round(slope * (xo - x1) + y1, 4) Then
                Return Math.Round(yo, 4) <= Math.Round(ymax, 4) And Math.Round(yo, 4) >= Math.Round(ymin, 4) And Math.Round(xo, 4) <= Math.Round(xmax, 4) And Math.Round(xo, 4) >= Math.Round(xmin, 4)
            Else

                Return False
            End If

        End If


    End Function
    ''' <summary>
    ''' Uses the same crossing count as GeomArea.withinperimeteR, with bounds taken from the nodes
    ''' on each call; the two flags choose whether perimeter hits and interior points may return
    ''' True.
    ''' </summary>
    Function interiorPoint(xo As Double, yo As Double, includeperimeter As Boolean, includeinterior As Boolean) As Boolean
        Dim i As Integer
        Dim xmax As Double = -1000000
        Dim ymax As Double = -1000000
        For i = 0 To n.Count - 1
            xmax = Math.Max(xmax, n(i).x)
            ymax = Math.Max(ymax, n(i).y)
        Next
        Dim nintersectingsegments As Integer
        'Return True for interior points and if boundary points when include perimeter is True

        nintersectingsegments = 0
        ' For example, xmax 10 and ymax 5 put the test point at (11.7, 5.315), outside the node
        ' bounds; values near zero are replaced by 1.
        Dim xtestpoint As Double = xmax + Math.Abs(0.17 * xmax)
        Dim ytestpoint As Double = ymax + Math.Abs(0.063 * ymax)
        If (Math.Abs(xtestpoint) < 0.001) Then
            xtestpoint = 1.0#
        End If
        If (Math.Abs(ytestpoint) < 0.001) Then
            ytestpoint = 1.0#
        End If
        For i = 0 To n.Count - 2
            Dim v = SegmentsIntersecting(New MeshSegment(New MeshNode(0, n(i).x, n(i).y, 0), New MeshNode(0, n(i + 1).x, n(i + 1).y, 0)), New MeshSegment(New MeshNode(0, xtestpoint, ytestpoint, 0), New MeshNode(0, xo, yo, 0)))


            ' A touch at the point itself ends the test at once. It returns True with includeperimeter,
            ' and otherwise False even when includeinterior is set.
            If v(0) = 2 AndAlso v.Length = 3 AndAlso v(1) = 2 Then
                ' The test line passes through an end node of this segment; it counts only when the
                ' other end lies on the positive side, so a crossing vertex counts once.
                Dim oth As MeshNode = n(i + 1)
                If v(2) = 2 Then oth = n(i)
                Dim side As Double = (xo - xtestpoint) * (oth.y - ytestpoint) - (yo - ytestpoint) * (oth.x - xtestpoint)
                If side > 0 Then nintersectingsegments += 1
            ElseIf v(0) = 1 AndAlso Not NodeInSegment(n(i).x, n(i).y, n(i + 1).x, n(i + 1).y, xo, yo) Then
                ' Segment lies along the test line away from the point; its neighbours decide the count.
            ElseIf v(0) = 1 Or v(0) = 2 Then
                If includeperimeter Then
                    Return True
                End If

                'all of segment overlap (this is not in polygon)
                Return False

            ElseIf (v(0) = 3) Then


                nintersectingsegments += 1
            End If
        Next

        ' With includeinterior off, only an early perimeter hit can return True.
        If Not includeinterior Then Return False


        If nintersectingsegments Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If



    End Function

    ''' <summary>
    ''' Writes one element holding the id and Active values followed by each node, and passes ID to
    ''' every node's own writer; Active is written as text that CBool reads back.
    ''' </summary>
    Overloads Sub WriteToXML(ByRef v As XmlWriter, ByRef ID As String)

        v.WriteStartElement("MeshPolySegment")
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("id", id)
        v.WriteElementString("Active", Active)
        For i = 0 To n.Count - 1
            n(i).WriteToXML(v, ID)
        Next


        v.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Same layout as the other overload, but with an element name chosen by the caller.
    ''' </summary>
    Overloads Sub WriteToXML(ByRef name As String, ByRef v As XmlWriter, ByRef ID As String)
        v.WriteStartElement(name)
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("id", id)
        v.WriteElementString("Active", Active)
        For i = 0 To n.Count - 1
            n(i).WriteToXML(v, ID)
        Next
        v.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Clears the nodes first and appends them in document order; names it does not know are
    ''' skipped, and Area and centroid are not recomputed here.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xl As XmlNodeList)
        n.Clear()
        For Each x1 As XmlNode In xl

            Select Case x1.LocalName


                Case "id"
                    id = x1.InnerText

                Case "Active"
                    Active = CBool(x1.InnerText)
                Case "MeshNode"
                    Dim dummy As New MeshNode(0, 0, 0, 0)
                    dummy.ReadFromXML(x1.ChildNodes)
                    n.Add(dummy)

            End Select

        Next

    End Sub
    ''' <summary>
    ''' Unlike the GeomArea version, collinear segments always return {1} with no overlap range
    ''' check, and parameters round to 5 decimals instead of 8.
    ''' </summary>
    Public Function SegmentsIntersecting(seg1 As MeshSegment, seg2 As MeshSegment)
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
            Return {1} 'coincidEnt
        ElseIf (Math.Abs(denomT) <= EPSILON And numeT <> 0) Then
            Return {0} 'Parallel
        Else


            ' t2 is the parameter along seg1 and t1 the parameter along seg2; rounding snaps
            ' near-end values, e.g. 0.999996 becomes 1, so a touch at an endpoint is caught by the
            ' exact tests below.
            Dim t2 As Double = Math.Round(numeT2 / denomT, 5)
            Dim t1 As Double = Math.Round(numeT / denomT, 5)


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
    ''' <summary>
    ''' The parameters are untyped, so x and y are resolved at run time on whatever objects are
    ''' passed.
    ''' </summary>
    Public Function cross2D(ByVal u, ByVal v)

        Return u.x * v.y - u.y * v.x

    End Function
    ''' <summary>
    ''' Shoelace sum over consecutive pairs; for (0,0),(1,0),(1,1),(0,1),(0,0) the terms are 0, 1,
    ''' 1, 0, giving 2/2 = 1. Abs makes the node order irrelevant.
    ''' </summary>
    Friend Function calcArea() As Double
        Dim poly_area As Double = 0
        Dim xi, yi, xi1, yi1 As Double
        For iloop = 0 To n.Count - 2
            xi = n(iloop).x
            yi = n(iloop).y

            xi1 = n(iloop + 1).x
            yi1 = n(iloop + 1).y

            poly_area = poly_area + xi * yi1 - xi1 * yi

        Next

        Return Math.Abs(poly_area / 2)
    End Function
    ''' <summary>
    ''' Keeps the signed area so the moment sums and A share one sign; for the unit square SumMx is
    ''' 3 and A is 1, giving Xc 0.5. An area of zero makes Xc and Yc non-finite.
    ''' </summary>
    Public Sub calcCentroid()
        Dim A As Double
        Dim SumMx, SumMy As Double
        Dim xi, yi, xi1, yi1 As Double


        Dim poly_area As Double = 0
        SumMx = 0
        SumMy = 0
        A = 0


        For iloop = 0 To n.Count - 2
            xi = n(iloop).x
            yi = n(iloop).y

            xi1 = n(iloop + 1).x
            yi1 = n(iloop + 1).y

            poly_area = poly_area + xi * yi1 - xi1 * yi
            SumMx += (xi + xi1) * (xi * yi1 - xi1 * yi)
            SumMy += (yi + yi1) * (xi * yi1 - xi1 * yi)

        Next

        A = poly_area / 2

        Xc = 1 / (6 * A) * SumMx
        Yc = 1 / (6 * A) * SumMy

    End Sub

End Class
