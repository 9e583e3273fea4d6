''' <summary>
''' A boundary polyline whose vertices may carry a step. At vertex i, yL(i) is the height reached
''' from the segment on its left and yR(i) the height leaving to its right. Segment i runs from
''' (x(i), yR(i)) to (x(i+1), yL(i+1)). The lookups that scan segments in order expect x ascending;
''' SortX restores that order.
''' </summary>
Public Class FEsurfaces

    ''' <summary>
    ''' The three lists are parallel and must keep the same count and order, since every method
    ''' indexes them together.
    ''' </summary>
    Public x As New List(Of Double)
    Public yL As New List(Of Double)
    Public yR As New List(Of Double)

    ''' <summary>
    ''' Mesh size used for x between xmeshi and xmeshF while hascorectedMesh is set; filled by
    ''' CheckcorectedMesh.
    ''' </summary>
    Public CorrectedMesh As Double
    Public xmeshi As Double
    Public xmeshF As Double
    Public hascorectedMesh As Boolean = False
    Public UseRayCast As Boolean = False
    ''' <summary>
    ''' Used as the bottom of the closing polygon only in isBellowOrOnSurface_Raycast;
    ''' isbellow_Raycast closes one unit below the lowest vertex instead.
    ''' </summary>
    Public ModelBot As Double = 0
    Dim tol_RayCast As Double = 0.00000001
    Public Sub addPoint(x As Double, yL As Double, yR As Double)
        ' Values are stored rounded to 8 decimals. The lookups test xp = x(i) exactly, so a query
        ' x must equal the rounded value to hit a vertex.
        Me.x.Add(Math.Round(x, 8))
        Me.yL.Add(Math.Round(yL, 8))
        Me.yR.Add(Math.Round(yR, 8))
    End Sub
    ''' <summary>
    ''' Adds nothing when xo equals an existing vertex, lies outside the first-to-last x, or the
    ''' surface has fewer than two points. Unlike addPoint, the values are not rounded.
    ''' </summary>
    Public Sub addPointAndPosition(xo As Double, yL As Double, yR As Double)


        For i As Integer = 0 To x.Count - 2
            If (xo = x(i)) Then
                Exit For
            ElseIf (xo = x(i + 1)) Then

                Exit For

            End If

            If (xo > x(i)) And (xo < x(i + 1)) Then

                Me.x.Insert(i + 1, xo)
                Me.yL.Insert(i + 1, yL)
                Me.yR.Insert(i + 1, yR)
                Exit For
            End If

        Next

    End Sub
    ''' <summary>
    ''' True when any x is smaller than the one before it, meaning the points are not in the
    ''' ascending order the segment-scanning lookups need.
    ''' </summary>
    Public Function CheckIfBiDirectionalDefinition() As Boolean
        For i As Integer = 1 To x.Count - 1
            If x(i) < x(i - 1) Then Return True
        Next
        Return False
    End Function
    Public Sub addPointAndPositionKeepTop(xo, yL, yR)

    End Sub
    Public Sub addPointAndPosition(xo As Double)


        For i As Integer = 0 To x.Count - 2

            If (xo = x(i)) Then
                Exit For
            ElseIf (xo = x(i + 1)) Then

                Exit For

            End If

            If (xo > x(i)) And (xo < x(i + 1)) Then

                Me.x.Insert(i + 1, xo)

                ' The new vertex takes the mean of the segment's end heights, not the height at
                ' xo, and gets no step. Example: yR(i)=2 and yL(i+1)=4 give 3 for any xo inside
                ' the segment.
                Dim yMean As Double = (yR(i) + yL(i + 1)) / 2
                Me.yL.Insert(i + 1, yMean)
                Me.yR.Insert(i + 1, yMean)

                Exit For
            End If

        Next

    End Sub
    ''' <summary>
    ''' Heights are compared after rounding to 4 decimals, so a point within about 0.00005 of the
    ''' line counts as on it. At a vertex, side 0 uses yL and any other value uses yR.
    ''' </summary>
    Public Function isaboveOrOnSurface(xp As Double, yp As Double, Optional side As Integer = 0)
        ' The ray-cast branch reports points outside the polygon's bounding box as above, because
        ' isbellow_Raycast returns False there.
        If UseRayCast Then Return Not isbellow_Raycast(xp, yp)
        For i As Integer = 0 To x.Count - 2
            Dim ytemp As Double
            If (xp > x(i) And xp < x(i + 1)) Then
                ytemp = yR(i) + (yL(i + 1) - yR(i)) * (xp - x(i)) / (x(i + 1) - x(i))
                If (Math.Round(yp, 4) >= Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False

                End If
            ElseIf (xp = x(i)) Then
                If (side = 0) Then
                    ytemp = yL(i)
                Else


                    ytemp = yR(i)
                End If
                If (Math.Round(yp, 4) >= Math.Round(ytemp, 4)) Then


                    Return True
                Else

                    Return False


                End If
            ElseIf (xp = x(i + 1)) Then

                If (side = 0) Then
                    ytemp = yL(i + 1)
                Else


                    ytemp = yR(i + 1)
                End If
                If (Math.Round(yp, 4) >= Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False


                End If

            End If
        Next
        ' Outside the x range a modal message is shown and 0 is returned, which a Boolean test
        ' reads as False.
        MsgBox("outside boundaries!!!!")
        Return 0
    End Function
    Public Function isabove(xp, yp, Optional side = 0)
        If UseRayCast Then Return Not isBellowOrOnSurface_Raycast(xp, yp)
        For i As Integer = 0 To x.Count - 2
            Dim ytemp As Double
            If (xp > x(i) And xp < x(i + 1)) Then
                ytemp = yR(i) + (yL(i + 1) - yR(i)) * (xp - x(i)) / (x(i + 1) - x(i))
                If (Math.Round(yp, 4) > Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False

                End If
            ElseIf (xp = x(i)) Then
                ' With side 2 the point is compared against the higher of the two heights, so it
                ' must clear both to count as above.
                If (side = 0) Then
                    ytemp = yL(i)
                ElseIf (side = 1) Then
                    ytemp = yR(i)
                ElseIf (side = 2) Then
                    ytemp = Math.Max(yL(i), yR(i))

                End If
                If (Math.Round(yp, 4) > Math.Round(ytemp, 4)) Then
                    Return True
                Else

                    Return False


                End If
            ElseIf (xp = x(i + 1)) Then
                If (side = 0) Then
                    ytemp = yL(i + 1)
                ElseIf (side = 1) Then
                    ytemp = yR(i + 1)
                ElseIf (side = 2) Then
                    ytemp = Math.Max(yL(i + 1), yR(i + 1))


                End If
                If (Math.Round(yp, 4) > Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False


                End If

            End If
        Next
        MsgBox("outside boundaries!!!!")
        Return 0
    End Function
    Public Function isbelowOrOnSurface(xp, yp, Optional side = 0)
        If UseRayCast Then Return isBellowOrOnSurface_Raycast(xp, yp)
        For i As Integer = 0 To x.Count - 2
            Dim ytemp As Double
            If (xp > x(i) And xp < x(i + 1)) Then
                ytemp = yR(i) + (yL(i + 1) - yR(i)) * (xp - x(i)) / (x(i + 1) - x(i))
                If (Math.Round(yp, 4) <= Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False

                End If
            ElseIf (xp = x(i)) Then
                If (side = 0) Then
                    ytemp = yL(i)
                ElseIf (side = 1) Then
                    ytemp = yR(i)
                ElseIf (side = 2) Then
                    ' With side 2 the point is compared against the higher height, so any point up
                    ' to the top of a step counts as below or on.
                    ytemp = Math.Max(yR(i), yL(i))


                End If
                If (Math.Round(yp, 4) <= Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False


                End If
            ElseIf (xp = x(i + 1)) Then
                If (side = 0) Then
                    ytemp = yL(i + 1)
                ElseIf (side = 1) Then
                    ytemp = yR(i + 1)
                ElseIf (side = 2) Then
                    ytemp = Math.Max(yL(i + 1), yR(i + 1))

                End If
                If (Math.Round(yp, 4) <= Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False


                End If

            End If
        Next
        MsgBox("outside boundaries!!!!")
        Return 0
    End Function
    Public Function isonSurface(xp, yp, Optional side = 0)
        If UseRayCast Then Return isonSurface_Raycast(xp, yp)
        For i As Integer = 0 To x.Count - 2
            Dim ytemp As Double
            If (xp > x(i) And xp < x(i + 1)) Then
                ytemp = yR(i) + (yL(i + 1) - yR(i)) * (xp - x(i)) / (x(i + 1) - x(i))
                If (Math.Round(yp, 4) = Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False

                End If
            ElseIf (xp = x(i)) Then
                If (side = 0) Then
                    ytemp = yL(i)
                Else
                    ytemp = yR(i)
                End If
                If (Math.Round(yp, 4) = Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False


                End If
            ElseIf (xp = x(i + 1)) Then
                If (side = 0) Then
                    ytemp = yL(i + 1)
                Else
                    ytemp = yR(i + 1)
                End If
                If (Math.Round(yp, 4) = Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False


                End If

            End If
        Next
        MsgBox("outside boundaries!!!!")
        Return 0
    End Function
    ''' <summary>
    ''' At a vertex the point matches if it sits at either height. A point between yL and yR, on the
    ''' vertical step itself, is not on the surface here.
    ''' </summary>
    Public Function isonSurfaceBothSides(xp, yp)
        If UseRayCast Then Return isonSurface_Raycast(xp, yp)
        For i As Integer = 0 To x.Count - 2
            Dim ytemp As Double
            If (xp > x(i) And xp < x(i + 1)) Then
                ytemp = yR(i) + (yL(i + 1) - yR(i)) * (xp - x(i)) / (x(i + 1) - x(i))
                If (Math.Round(yp, 4) = Math.Round(ytemp, 4)) Then

                    Return True
                Else

                    Return False

                End If
            ElseIf (xp = x(i)) Then


                If (Math.Round(yp, 4) = Math.Round(yL(i), 4)) Then
                    Return True
                End If
                If (Math.Round(yp, 4) = Math.Round(yR(i), 4)) Then
                    Return True
                End If

                Return False

            ElseIf (xp = x(i + 1)) Then
                If (Math.Round(yp, 4) = Math.Round(yL(i + 1), 4)) Then

                    Return True

                End If

                If (Math.Round(yp, 4) = Math.Round(yR(i + 1), 4)) Then

                    Return True

                End If

                Return False

            End If
        Next
        MsgBox("outside boundaries!!!!")
        Return 0
    End Function
    Public Function isbelow(xp, yp, Optional side = 0)
        If UseRayCast Then Return isbellow_Raycast(xp, yp)
        For i As Integer = 0 To x.Count - 2
            Dim ytemp As Double
            If (xp > x(i) And xp < x(i + 1)) Then
                ytemp = yR(i) + (yL(i + 1) - yR(i)) * (xp - x(i)) / (x(i + 1) - x(i))
                ' Unlike the other tests this comparison is not rounded. A point within rounding
                ' distance of the line can be below here yet on the surface for isonSurface.
                If yp < ytemp Then

                    Return True
                Else

                    Return False

                End If
            ElseIf (xp = x(i)) Then
                If (side = 0) Then
                    ytemp = yL(i)
                Else
                    ytemp = yR(i)
                End If
                If yp < ytemp Then
                    Return True
                Else

                    Return False


                End If
            ElseIf (xp = x(i + 1)) Then
                If (side = 0) Then
                    ytemp = yL(i + 1)
                Else
                    ytemp = yR(i + 1)
                End If
                If yp < ytemp Then
                    Return True

                Else

                    Return False


                End If

            End If
        Next
        MsgBox("outside boundaries!!!!")
        Return 0
    End Function
    Public Function isBellowOrOnSurface_Raycast(ByRef xp As Double, ByRef yp As Double) As Boolean
        Dim tol = tol_RayCast
        ' 1) Prepare Polygones Point Coordinates
        Dim polyXr As New List(Of Double), polyYr As New List(Of Double)

        ' A) Extract x and y coordinates from the original segments.
        For i As Integer = 0 To x.Count - 1
            ' A vertex with a step adds two polygon points, yL then yR, forming a vertical edge; a
            ' flat vertex adds one. Differences under 0.000001 count as flat.
            If Math.Abs(yL(i) - yR(i)) < 0.000001 Then
                polyXr.Add(x(i))
                polyYr.Add(yL(i))
            Else
                polyXr.Add(x(i))
                polyYr.Add(yL(i))

                polyXr.Add(x(i))
                polyYr.Add(yR(i))
            End If
        Next


        Dim minCount As Integer = Math.Min(polyXr.Count, polyYr.Count)
        ' Fewer than three polygon points returns False. This also covers an empty surface before
        ' polyXr(0) is read.
        If (minCount) < 3 Then
            Return False ' A polygon needs at least 3 distinct vertices to be visible.
        End If

        ' 2) Determine the bounding box of the polygon and BELLOW extension
        Dim minX As Double = polyXr(0)
        Dim maxX As Double = polyXr(0)
        Dim minY As Double = polyYr(0)
        Dim maxY As Double = polyYr(0)

        For i As Integer = 1 To minCount - 1
            If polyXr(i) < minX Then minX = polyXr(i)
            If polyXr(i) > maxX Then maxX = polyXr(i)
            If polyYr(i) < minY Then minY = polyYr(i)
            If polyYr(i) > maxY Then maxY = polyYr(i)
        Next

        ' Closes the polygon with two points at ModelBot, right end first. The outline then runs
        ' along the boundary, down at maxX, across, and back up to the first vertex through the
        ' wrap of j. This forms a single outline only when x is ascending.
        polyXr.Add(maxX) : polyYr.Add(ModelBot)
        polyXr.Add(minX) : polyYr.Add(ModelBot)
        minY = ModelBot 'extent bellow GS

        ' If the point is outside the bounding box, it's not visible.
        minCount = Math.Min(polyXr.Count, polyYr.Count)
        If xp < minX - tol OrElse xp > maxX + tol OrElse yp < minY - tol OrElse yp > maxY + tol Then
            Return False
        End If
        ' Points on the boundary polyline return True before the parity test. The closing edges
        ' and the bottom are not part of this check.
        If isonSurface_Raycast(xp, yp) Then Return True
        ' 3) Apply the Ray-Casting algorithm

        ' Initialize an odd/even crossing counter. If it is odd, the point is inside.
        ' If it is even, the point is outside.
        Dim crossingOddEven As Boolean = False
        ' j starts at the last point, so the first edge tested joins it back to point 0 and closes
        ' the polygon.
        Dim j As Integer = minCount - 1 ' j represents the previous vertex index.
        ' Traverse the polygon: For each vertex i, calculate the point (i, j), relevant for cycling previous vertex index
        For i As Integer = 0 To minCount - 1
            ' Get the coordinates of the current vertex (i).
            Dim xi As Double = polyXr(i)
            Dim yi As Double = polyYr(i)
            ' Get the coordinates of the previous vertex (j).
            Dim xj As Double = polyXr(j)
            Dim yj As Double = polyYr(j)

            ' Check if the ray (horizontal line to the right from the point) intersects the edge (i, j).
            ' Conditions for an intersection:
            ' 1. The edge must cross the horizontal line of the point (yi > yp != yj).
            ' 2. Verify that the edge is on both sides of the ray.
            ' 3. The edge must be to the right of the point.

            'has to be on both side od the point based on Y

            If (yi > yp) = (yj > yp) Then
                ' Skipping edges with both ends on the same side of yp also guarantees yj <> yi in
                ' the division below.
                GoTo CONTINUE_NextPoint
            End If

            ' Calculate the intersect variable to determine the edge side.
            Dim intersectState As Boolean
            'left side
            If xp < (xj - xi) * (yp - yi) / (yj - yi) + xi Then
                ' True means the edge crosses the point's horizontal line at an x to the right of
                ' the point.
                intersectState = True
            Else
                intersectState = False

            End If
            'has to be on left side

            ' If the intersectState is false, the point is on the right side of the edge.
            If intersectState = False Then
                GoTo CONTINUE_NextPoint
            End If


            ' If we passed all the conditions, then the ray intersects the current edge. Toggle the odd/even counter.
            crossingOddEven = Not crossingOddEven

            ' Save the current vertex index (i) as the next previous index (j) for the next iteration.
CONTINUE_NextPoint:
            ' The jump lands on this line, so j advances on every iteration whether or not the
            ' edge was counted.
            j = i
        Next i

        ' 4) Return the odd/even counter result.
        ' If the counter is odd (True), the point is inside (and thus visible).
        ' If the counter is even (False), the point is outside.
        Return crossingOddEven

    End Function
    Public Function isonSurface_Raycast(ByRef xp As Double, ByRef yp As Double) As Boolean
        Dim tol = tol_RayCast

        ' 1) Prepare Polygones Point Coordinates
        Dim polyXr As New List(Of Double), polyYr As New List(Of Double)

        ' A) Extract x and y coordinates from the original segments.
        For i As Integer = 0 To x.Count - 1
            ' Builds the same points as the ray casts, but only consecutive polyline pairs are
            ' tested and the closing edges are not. With zero or one point the result is False.
            If Math.Abs(yL(i) - yR(i)) < 0.000001 Then
                polyXr.Add(x(i))
                polyYr.Add(yL(i))
            Else
                polyXr.Add(x(i))
                polyYr.Add(yL(i))

                polyXr.Add(x(i))
                polyYr.Add(yR(i))
            End If
        Next

        Dim minCount As Integer = Math.Min(polyXr.Count, polyYr.Count)


        For i As Integer = 0 To minCount - 2


            If PointOnSegment(polyXr(i), polyYr(i), polyXr(i + 1), polyYr(i + 1), xp, yp, tol) Then
                Return True
            End If

        Next
        Return False


    End Function
    ''' <summary>
    ''' Needs at least one point, because polyXr(0) is read without a count check. The polygon is
    ''' closed one unit below the lowest vertex regardless of ModelBot.
    ''' </summary>
    Public Function isbellow_Raycast(ByRef xp As Double, ByRef yp As Double) As Boolean
        Dim tol = tol_RayCast
        ' 1) Prepare Polygones Point Coordinates
        Dim polyXr As New List(Of Double), polyYr As New List(Of Double)

        ' A) Extract x and y coordinates from the original segments.

        For i As Integer = 0 To x.Count - 1
            If Math.Abs(yL(i) - yR(i)) < 0.000001 Then
                polyXr.Add(x(i))
                polyYr.Add(yL(i))
            Else
                polyXr.Add(x(i))
                polyYr.Add(yL(i))

                polyXr.Add(x(i))
                polyYr.Add(yR(i))
            End If
        Next

        Dim minCount As Integer = Math.Min(polyXr.Count, polyYr.Count)

        ' 2) Determine the bounding box of the polygon and BELLOW extension
        Dim minX As Double = polyXr(0)
        Dim maxX As Double = polyXr(0)
        Dim minY As Double = polyYr(0)
        Dim maxY As Double = polyYr(0)


        For i As Integer = 1 To minCount - 1
            If polyXr(i) < minX Then minX = polyXr(i)
            If polyXr(i) > maxX Then maxX = polyXr(i)
            If polyYr(i) < minY Then minY = polyYr(i)
            If polyYr(i) > maxY Then maxY = polyYr(i)
        Next

        polyXr.Add(maxX)
        polyYr.Add(minY - 1)


        polyXr.Add(minX)
        polyYr.Add(minY - 1)


        minY = minY - 1
        ' If the point is outside the bounding box, it's not visible.
        minCount = Math.Min(polyXr.Count, polyYr.Count)
        If xp < minX - tol OrElse xp > maxX + tol OrElse yp < minY - tol OrElse yp > maxY + tol Then
            Return False
        End If

        ' Boundary points count as not below, the opposite of isBellowOrOnSurface_Raycast.
        If isonSurface_Raycast(xp, yp) Then Return False
        ' 3) Apply the Ray-Casting algorithm

        ' Initialize an odd/even crossing counter. If it is odd, the point is inside.
        ' If it is even, the point is outside.
        Dim crossingOddEven As Boolean = False
        Dim j As Integer = minCount - 1 ' j represents the previous vertex index.

        ' Traverse the polygon: For each vertex i, calculate the point (i, j), relevant for cycling previous vertex index
        For i As Integer = 0 To minCount - 1
            ' Get the coordinates of the current vertex (i).
            Dim xi As Double = polyXr(i)
            Dim yi As Double = polyYr(i)
            ' Get the coordinates of the previous vertex (j).
            Dim xj As Double = polyXr(j)
            Dim yj As Double = polyYr(j)

            ' Check if the ray (horizontal line to the right from the point) intersects the edge (i, j).
            ' Conditions for an intersection:
            ' 1. The edge must cross the horizontal line of the point (yi > yp != yj).
            ' 2. Verify that the edge is on both sides of the ray.
            ' 3. The edge must be to the right of the point.

            'has to be on both side od the point based on Y

            If (yi > yp) = (yj > yp) Then
                GoTo CONTINUE_NextPoint
            End If

            ' Calculate the intersect variable to determine the edge side.
            Dim intersectState As Boolean
            'left side
            If xp < (xj - xi) * (yp - yi) / (yj - yi) + xi Then
                intersectState = True
            Else
                intersectState = False

            End If
            'has to be on left side

            ' If the intersectState is false, the point is on the right side of the edge.
            If intersectState = False Then
                GoTo CONTINUE_NextPoint
            End If


            ' If we passed all the conditions, then the ray intersects the current edge. Toggle the odd/even counter.
            crossingOddEven = Not crossingOddEven

            ' Save the current vertex index (i) as the next previous index (j) for the next iteration.
CONTINUE_NextPoint:
            j = i
        Next i

        ' 4) Return the odd/even counter result.
        ' If the counter is odd (True), the point is inside (and thus visible).
        ' If the counter is even (False), the point is outside.
        Return crossingOddEven

    End Function
    Private Function PointOnSegment(ax As Double, ay As Double, bx As Double, by As Double, px As Double, py As Double, epsilon As Double) As Boolean
        ' Check if the point lies within the rectangle formed by segment endpoints (with epsilon tolerance).
        If px < Math.Min(ax, bx) - epsilon OrElse px > Math.Max(ax, bx) + epsilon Then Return False
        If py < Math.Min(ay, by) - epsilon OrElse py > Math.Max(ay, by) + epsilon Then Return False

        ' If the point is within the bounding box and the cross product is near zero (collinear), it is on the segment.
        Dim abx As Double = bx - ax
        Dim aby As Double = by - ay
        Dim apx As Double = px - ax
        Dim apy As Double = py - ay

        ' Compute the cross product of (ab) x (ap). If zero, then A, B, and P are collinear.
        Dim cross As Double = abx * apy - aby * apx
        ' The cross product equals the segment length times the perpendicular distance, so the
        ' allowed distance is epsilon divided by the length. For a segment of length 10 that is
        ' 1e-9.
        If Math.Abs(cross) > epsilon Then
            Return False ' Not collinear (beyond the threshold), so not on the segment.
        End If

        ' Finally, check if P is between A and B by comparing the dot product to the squared length of AB.
        Dim dot As Double = apx * abx + apy * aby
        ' A dot product between 0 and the squared length means the projection of P falls between A
        ' and B.
        If dot < -epsilon Then
            Return False
        End If
        Dim lenSq As Double = abx * abx + aby * aby
        If dot > lenSq + epsilon Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Intersects the full line through (x1,y1)-(x2,y2) with the boundary segment found at their
    ''' midpoint. It returns where that line is cut, as a fraction of its length measured from
    ''' (x1,y1). Example: (0,0)-(2,2) against a segment from (0,2) to (2,0) meets at (1,1), giving
    ''' 0.5.
    ''' </summary>
    Public Function getr(x1, y1, x2, y2, side)
        Dim xn As Double, yn As Double, x3 As Double, y3 As Double, x4 As Double, y4 As Double
        'center point
        Dim xp
        Dim yp
        xp = (x1 + x2) / 2
        yp = (y1 + y2) / 2
        ' figure out which line is to be used
        getLine(xp, yp, x3, y3, x4, y4, side)

        ' Parallel lines return -1. If getLine finds no segment for the midpoint, x3 to y4 stay 0,
        ' the determinant is 0, and -1 is returned as well.
        If (x1 - x2) * (y3 - y4) - (y1 - y2) * (x3 - x4) = 0 Then

            Return -1
        End If

        xn = ((x1 * y2 - y1 * x2) * (x3 - x4) - (x1 - x2) * (x3 * y4 - y3 * x4)) / ((x1 - x2) * (y3 - y4) - (y1 - y2) * (x3 - x4))
        yn = ((x1 * y2 - y1 * x2) * (y3 - y4) - (y1 - y2) * (x3 * y4 - y3 * x4)) / ((x1 - x2) * (y3 - y4) - (y1 - y2) * (x3 - x4))
        'get the projection distance from x1, y1
        If Math.Round(xn, 5) >= Math.Round(Math.Min(x1, x2), 5) And Math.Round(xn, 5) <= Math.Round(Math.Max(x1, x2), 5) Then
            If Math.Round(yn, 5) >= Math.Round(Math.Min(y1, y2), 5) And Math.Round(yn, 5) <= Math.Round(Math.Max(y1, y2), 5) Then
                Return Math.Sqrt((xn - x1) ^ 2 + (yn - y1) ^ 2) / Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            End If
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Outside the x range, or on an empty surface, this returns 0 with no message, which cannot be
    ''' told apart from a real height of 0.
    ''' </summary>
    Public Function getY(xp, Optional side = 0)


        For i As Integer = 0 To x.Count - 2
            Dim ytemp As Double
            If (xp > x(i) And xp < x(i + 1)) Then

                ytemp = yR(i) + (yL(i + 1) - yR(i)) * (xp - x(i)) / (x(i + 1) - x(i))
                Return ytemp

            ElseIf (xp = x(i)) Then

                If (side = 0) Then
                    ytemp = yL(i)
                Else
                    ytemp = yR(i)
                End If
                Return ytemp

            ElseIf (xp = x(i + 1)) Then


                If (side = 0) Then
                    ytemp = yL(i + 1)
                Else
                    ytemp = yR(i + 1)

                End If
                Return ytemp
            End If
        Next


        Return 0
    End Function
    ''' <summary>
    ''' Each segment is added from (x(i), yR(i)) to (x(i+1), yL(i+1)), so both heights at a step
    ''' vertex are passed as separate points. Each end gets the corrected mesh size when its x lies
    ''' in the corrected range.
    ''' </summary>
    Public Sub AddinMesh(ByRef mesh As meshGMSH, meshD As Double)
        Dim meshi As Integer 'mesh start point index
        Dim meshF As Integer 'mesh end point index
        Dim meshCorected As Double = meshD
        For i As Integer = 0 To x.Count - 2
            meshCorected = getCorrectedMesh(x(i), meshD)
            meshi = mesh.CheckIfExistingElseNewPoint(x(i), yR(i), meshCorected, True)

            meshCorected = getCorrectedMesh(x(i + 1), meshD)
            meshF = mesh.CheckIfExistingElseNewPoint(x(i + 1), yL(i + 1), meshCorected, True)


            mesh.addsegment(New MeshSegment(mesh.points(meshi), mesh.points(meshF)))
        Next

    End Sub
    ''' <summary>
    ''' Fills the outputs only when xp lies strictly between two vertices. At a vertex or outside
    ''' the range, the ByRef arguments keep their values.
    ''' </summary>
    Public Sub getSegment(xp, yp, ByRef x1, ByRef x2, ByRef y1, ByRef y2)


        For i As Integer = 0 To x.Count - 2
            Dim ytemp As Double
            If (xp > x(i) And xp < x(i + 1)) Then

                ytemp = yR(i) + (yL(i + 1) - yR(i)) * (xp - x(i)) / (x(i + 1) - x(i))
                x1 = x(i)
                x2 = x(i + 1)
                y1 = yR(i)
                y2 = yL(i + 1)
                Exit For
            End If

        Next


    End Sub
    ''' <summary>
    ''' At a vertex, side 0 picks the segment to its left and any other side the segment to its
    ''' right. The first vertex always takes the first segment and the last vertex the last one.
    ''' Interior vertices are matched by the xp = x(i + 1) test, which the loop reaches before i
    ''' advances to the vertex. Outside the range the outputs are unchanged.
    ''' </summary>
    Public Sub getLine(xp, yp, ByRef x1, ByRef y1, ByRef x2, ByRef y2, side)
        For i As Integer = 0 To x.Count - 2
            If (xp > x(i) And xp < x(i + 1)) Then

                x1 = x(i) : x2 = x(i + 1)
                y1 = yR(i) : y2 = yL(i + 1)
                Exit For

            ElseIf (xp = x(i)) Then


                If (i = 0 Or side = 1) Then


                    x1 = x(i) : x2 = x(i + 1)
                    y1 = yR(i) : y2 = yL(i + 1)
                Else

                    x1 = x(i - 1) : x2 = x(i)
                    y1 = yR(i - 1) : y2 = yL(i)
                End If
                Exit For

            ElseIf (xp = x(i + 1)) Then
                If (i + 1 = x.Count - 1 Or side = 0) Then

                    x1 = x(i) : x2 = x(i + 1)
                    y1 = yR(i) : y2 = yL(i + 1)
                Else

                    x1 = x(i + 1) : x2 = x(i + 2)
                    y1 = yR(i + 1) : y2 = yL(i + 2)
                End If
                Exit For

            End If
        Next


    End Sub
    Public Sub AddInMeshol(mesh As meshGMSH, meshD As Double)
        Dim npointsstart As Integer = mesh.points.Count
    End Sub
    Public Function getCorrectedMesh(x, meshd)
        If hascorectedMesh Then


            ' Both ends of the range are inclusive, compared after rounding to 7 decimals.
            If (Math.Round(xmeshi, 7) <= Math.Round(x, 7) And Math.Round(x, 7) <= Math.Round(xmeshF, 7)) Then

                Return CorrectedMesh
            End If

        End If


        Return meshd
    End Function
    ''' <summary>
    ''' Appends to the given lists without clearing them. x1 takes the right-hand height and x2 the
    ''' left-hand one, so a step at either end is read from inside the interval; interior vertices
    ''' use yR.
    ''' </summary>
    Public Sub getSurfaceSegment(x1 As Double, x2 As Double, ByRef xsuri As List(Of Double), ByRef ysuri As List(Of Double))
        xsuri.Add(x1) : ysuri.Add(getY(x1, 1))
        For i As Integer = 0 To x.Count - 1
            If x(i) > x1 And x(i) < x2 Then

                xsuri.Add(x(i)) : ysuri.Add(getY(x(i), 1))


            End If
        Next
        xsuri.Add(x2) : ysuri.Add(getY(x2, 0))

    End Sub
    ''' <summary>
    ''' Samples 41 evenly spaced x values over the overlap of both surfaces' x ranges; for example,
    ''' 0 to 20 gives steps of 0.5.
    ''' </summary>
    Public Sub CheckcorectedMesh(surface, DistMax)
        Dim xbeg As Double = Math.Max(Me.x(0), surface.x(0))
        Dim xFinal As Double = Math.Min(Me.x(Me.x.Count - 1), surface.x(surface.x.count - 1))
        Dim FlagCorected As Boolean = False
        'ypxCheck first YL of the soil layer
        Dim NSegments As Integer = 40
        For j = 0 To NSegments
            Dim xp As Double = xbeg + j / NSegments * (xFinal - xbeg)
            Dim ysl As Double, yslICorectionPoint As Double
            Dim ysi As Double, ysiICorectionPoint As Double

            ysl = getY(xp, 0) : yslICorectionPoint = surface.getY(xp)
            ysi = getY(xp, 1) : ysiICorectionPoint = surface.getY(xp, 1)

            ' The start is the first sample where the gap on either side is nonzero and at most 5%
            ' of DistMax. Each branch sizes the mesh from the gap it tested. Example: DistMax 10
            ' gives a threshold of 0.5, and a gap of 0.2 gives a mesh size of 0.3.
            If (Math.Abs(ysi - ysiICorectionPoint) <= 0.05 * DistMax) And (Math.Round(Math.Abs(ysi - ysiICorectionPoint), 7) > 0) Then
                xmeshi = xp
                CorrectedMesh = 1.5 * Math.Abs(ysi - ysiICorectionPoint)
                hascorectedMesh = True
                FlagCorected = True
                Exit For
            End If

            If (Math.Abs(ysl - yslICorectionPoint) <= 0.05 * DistMax) And (Math.Round(Math.Abs(ysl - yslICorectionPoint), 7) > 0) Then
                xmeshi = xp
                CorrectedMesh = 1.5 * Math.Abs(ysl - yslICorectionPoint)
                hascorectedMesh = True
                FlagCorected = True
                Exit For
            End If

        Next


        ' The end is the last sample whose gap is within the threshold, zero gaps included. This
        ' loop runs even when no start was found, so xmeshF can change while the other fields keep
        ' earlier values.
        For j = 0 To NSegments
            Dim xp As Double = xbeg + j / NSegments * (xFinal - xbeg)
            Dim ysl As Double, yslICorectionPoint As Double
            Dim ysi As Double, ysiICorectionPoint As Double

            ysl = getY(xp, 0) : yslICorectionPoint = surface.getY(xp)
            ysi = getY(xp, 1) : ysiICorectionPoint = surface.getY(xp, 1)

            If (Math.Abs(ysi - ysiICorectionPoint) <= 0.05 * DistMax) Then

                xmeshF = xp
            End If
            If (Math.Abs(ysl - yslICorectionPoint) <= 0.05 * DistMax) Then

                xmeshF = xp
            End If
        Next

        ' The other surface receives the same range and size only when a start was found.
        If FlagCorected Then
            surface.hascorectedMesh = hascorectedMesh
            surface.CorrectedMesh = CorrectedMesh
            surface.xmeshi = xmeshi
            surface.xmeshF = xmeshF
        End If
    End Sub
    ''' <summary>
    ''' Insertion sort on x that carries yL and yR along. The strict &gt; keeps points with equal x
    ''' in their original order.
    ''' </summary>
    Public Sub SortX()

        For i As Integer = 1 To Me.x.Count - 1
            Dim tempX As Double = Me.x(i)
            Dim tempYL As Double = yL(i)
            Dim tempYR As Double = yR(i)
            Dim j As Integer = i - 1
            While j >= 0 AndAlso Me.x(j) > tempX
                yL(j + 1) = yL(j)
                yR(j + 1) = yR(j)
                Me.x(j + 1) = Me.x(j)

                j = j - 1
            End While
            yL(j + 1) = tempYL
            yR(j + 1) = tempYR
            Me.x(j + 1) = tempX
        Next
    End Sub
End Class
