' Lets the user drag one node of a subway alignment and carries nearby stations along with it.
' selectstation runs first for the chosen node and sorts each station into three groups: stations
' whose outline surrounds the node, which are translated; stations crossed by a straight segment
' next to the node, which are rotated and scaled about that segment's far end; and stations that
' surround a sample of an arc through the node, which slide along the rebuilt arc. For every entry
' it saves a clone. MoveStation then takes the node's new X and Y and rebuilds each listed station
' from its clone, measuring the drag from selectchangepoint, so both calls must use the same node
' index and the same selectchangepoint. The rest of the file shifts the whole alignment, draws its
' ground profile and expands nodes and arcs into one polyline.
Imports System.IO
Imports System.Math
Imports System.Drawing.Drawing2D
Imports HelixPile.MODGlobal2
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports GeometryLibNet
Imports MathNet.Numerics
Imports GMap.NET.Projections
Imports System.Security
Imports HelixPile.MOD_Bailey.BaileyBridge
Imports TopoMarkMapProjections
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports HelixPile.MOD_SubwayAlignment

Partial Module MOD_SubwayAlignment
    Partial Public Class SubwayAlignment


        ''' <summary>
        ''' Builds the move lists for node selectedpoint. movingstationlistspoint pairs by position
        ''' with selectedstationsWithPoint. movingstationlists pairs with selectedstations and
        ''' rotatingcenters. movingstationlistsArc pairs with selectedstationsArc, arcdistance and
        ''' anglearc.
        ''' </summary>
        Public Sub selectstation(ByRef selectedpoint As Integer)
            ' Every list is emptied together so that index i in one list still matches index i in
            ' its partners. MoveStation relies on that pairing.
            anglearc.Clear()
            ' This value reaches ArcPoints here, in MoveStation and in GenereratePathPointList, so
            ' the arc rebuilt during a drag is sampled the same way as the arc on which distances
            ' were recorded.
            Multiplier = 10
            Dim templist As New List(Of Integer)
            listoferrors.Clear()
            selectedstationsWithPoint.Clear()
            arcdistance.Clear()
            movingstationlists.Clear()
            movingstationlistspoint.Clear()
            rotatingcenters.Clear()
            selectedstations.Clear()
            selectedstationsArc.Clear()
            movingstationlistsArc.Clear()
            Dim foundoneatselectedpoint As Boolean = False
            ' Each station is tested on its own and can land in several lists. The
            ' surrounding-station list can receive the same index more than once, here and inside
            ' LinePassesThroughStation, but every such entry rebuilds the station from an
            ' identical clone to the same place.
            For i = 0 To Stations.Count - 1
                Dim testfinalpoint As Boolean = False
                'so now I need to select the stations that the line from this node to the next one pass through them
                'if the line from next node 
                If selectedpoint < Points.Count - 1 Then
                    ' Shape 0 is a line node and Shape 1 an arc node, so this marks a line node
                    ' that is followed by an arc node.
                    If Points(selectedpoint).Shape = 0 And Points(selectedpoint + 1).Shape = 1 Then
                        testfinalpoint = True
                    End If
                End If
                Dim testprevpoint As Boolean = False
                Dim testnextpoint As Boolean = False
                foundoneatselectedpoint = False
                If selectedpoint > 0 Then
                    If Points(selectedpoint - 1).Shape = 0 Then
                        testprevpoint = True
                    End If
                End If
                If selectedpoint < Points.Count - 1 Then
                    If Points(selectedpoint + 1).Shape = 0 Then
                        testnextpoint = True
                    End If
                End If
                ' The segment to the next node is tested when the selected node or the next node
                ' is a line node. The next node then stays put and becomes the centre that
                ' MoveStation rotates and scales about.
                If Points(selectedpoint).Shape = 0 Or testnextpoint Then
                    If selectedpoint < Points.Count - 1 Then
                        'point1.point and point2.point
                        Dim passedfromnextnode = LinePassesThroughStation(Points(selectedpoint).Point, Points(selectedpoint + 1).Point, Stations(i), i)
                        If passedfromnextnode = True Then
                            'check if it is the same station selected at the beginning one instantenious point

                            For Each j In templist
                                If j = i Then
                                    foundoneatselectedpoint = True
                                End If
                            Next
                            If foundoneatselectedpoint = False Then
                                movingstationlists.Add(i)
                                savestationformove(Stations(i).Clone())
                                ' The whole node is cloned, not just its position, because
                                ' MoveStation also reads its Shape.
                                rotatingcenters.Add(Points(selectedpoint + 1).Clone())
                            End If
                        End If
                    End If
                End If
                ' Mirror of the test above for the segment to the previous node, with the previous
                ' node as the fixed centre.
                If Points(selectedpoint).Shape = 0 Or testprevpoint Then
                    If selectedpoint > 0 Then
                        'point1.point and point2.point
                        foundoneatselectedpoint = False
                        Dim passedfrompreviousnode = LinePassesThroughStation(Points(selectedpoint).Point, Points(selectedpoint - 1).Point, Stations(i), i)
                        If passedfrompreviousnode = True Then
                            'check if it is the same station selected at the beginning one instantenious point
                            For Each j In templist
                                If j = i Then
                                    foundoneatselectedpoint = True
                                End If
                            Next
                            If foundoneatselectedpoint = False Then
                                movingstationlists.Add(i)
                                savestationformove(Stations(i).Clone())
                                rotatingcenters.Add(Points(selectedpoint - 1).Clone())
                            End If
                        End If
                    End If
                End If

                ' Line nodes skip the surround and arc tests unless they start an arc, which is
                ' checked further down. Arc nodes fall straight through to those tests.
                If Not Points(selectedpoint).Shape = 1 Then
                    GoTo 3073
                End If
3071:

                Dim foundleft As Boolean = False
                Dim foundright As Boolean = False
                Dim foundup As Boolean = False
                Dim founddown As Boolean = False
                Dim p As Integer
                Dim selectedpointshape As Double = 0
                Dim numberofarcpoints As Integer
                Dim arclistofpoints As List(Of Node3D)

                ' A station surrounds the node when its points lie on all four sides of it. For
                ' example, points at X 4 and 6 and Y 1 and 3 surround a node at (5,2). Such
                ' stations are only translated.
                For Each k In Stations(i).Points
                    If k.Point.X < Points(selectedpoint).Point.X Then
                        foundleft = True
                    End If
                    If k.Point.X > Points(selectedpoint).Point.X Then
                        foundright = True
                    End If
                    If k.Point.Y < Points(selectedpoint).Point.Y Then
                        foundup = True
                    End If
                    If k.Point.Y > Points(selectedpoint).Point.Y Then
                        founddown = True
                    End If
                Next
                If foundleft = True And foundright = True And foundup = True And founddown = True Then
                    selectedstationsWithPoint.Add(Stations(i).Clone())
                    movingstationlistspoint.Add(i)
                Else
                    foundleft = False
                    foundup = False
                    founddown = False
                    foundright = False
                    ' check if selected point is on the arc and if so move the station according to arc change
                    For p = 0 To selectedpoint
                        If Points(p).Shape = 1 Then
                            selectedpointshape = selectedpointshape + 1
                        End If
                        If Points(p).Shape = 0 Then
                            selectedpointshape = 0
                        End If
                    Next

                    ' The Double-to-Integer assignment rounds half to even. A count of 1 gives
                    ' 0.5→0, remainder 1. A count of 2 gives 1, remainder 0. A count of 3 gives
                    ' 1.5→2, remainder -1. A count of 4 gives remainder 0 again.
                    numberofarcpoints = selectedpointshape / 2
                    selectedpointshape = selectedpointshape - numberofarcpoints * 2

                    arclistofpoints = New List(Of Node3D)
                    ' The remainder picks which three nodes define the arc. In each case the
                    ' selected node's position is taken from selectchangepoint. ArcPoints receives
                    ' the start, end and middle nodes in that order.
                    Select Case selectedpointshape
                        Case 0
                            ' The selected node starts the arc: the arc runs from it through the
                            ' next node to the one after. The guard avoids reading past the list
                            ' end.
                            If Points(selectedpoint).Shape = 0 AndAlso selectedpoint + 2 < Points.Count Then
                                'be careful selected point shape =0 can be also the last node because I tested previously points(selectedpoint).shape<>1
3072:
                                arclistofpoints = ArcPoints(selectchangepoint, Points(selectedpoint + 2).Point, Points(selectedpoint + 1).Point, 1, Multiplier)
                            ElseIf Points(selectedpoint).Shape = 1 Then
                                arclistofpoints = ArcPoints(Points(selectedpoint - 2).Point, selectchangepoint, Points(selectedpoint - 1).Point, 1, Multiplier)
                            Else
                                'selectedpoinshape<>1, 0
                            End If
                        ' For remainders -1 and 1 the selected node is the middle of an arc
                        ' between its neighbours.
                        Case -1
                            arclistofpoints = ArcPoints(Points(selectedpoint - 1).Point, Points(selectedpoint + 1).Point, selectchangepoint, 1, Multiplier)
                        Case 1
                            ' A last node has no following neighbour. The shape pattern 1, 0, 1
                            ' also leaves this station without an arc entry.
                            If selectedpoint >= Points.Count - 1 OrElse (Points(selectedpoint - 1).Shape = 1 And Points(selectedpoint).Shape = 0 And Points(selectedpoint + 1).Shape = 1) Then
                                GoTo 3076
                            End If
                            arclistofpoints = ArcPoints(Points(selectedpoint - 1).Point, Points(selectedpoint + 1).Point, selectchangepoint, 1, Multiplier)
                    End Select
                    Dim lengtharc As Double = 0
                    ' Walks the arc samples and accumulates the distance along the arc up to
                    ' sample k.
                    For k = 1 To arclistofpoints.Count - 1
                        'make sure that the station is inside the trianglelength 
                        lengtharc = lengtharc + Math.Sqrt((arclistofpoints(k).X - arclistofpoints(k - 1).X) ^ 2 + (arclistofpoints(k).Y - arclistofpoints(k - 1).Y) ^ 2)
                        ' The four flags are not cleared between samples, so a side found at an
                        ' earlier sample still counts at later samples.
                        For Each m In Stations(i).Points
                            If m.Point.X < arclistofpoints(k).X Then
                                foundleft = True
                            End If
                            If m.Point.X > arclistofpoints(k).X Then
                                foundright = True
                            End If
                            If m.Point.Y < arclistofpoints(k).Y Then
                                foundup = True
                            End If
                            If m.Point.Y > arclistofpoints(k).Y Then
                                founddown = True
                            End If
                        Next
                        If foundleft = True And foundright = True And foundup = True And founddown = True Then

                            ' Stores the arc length to sample k minus the straight distance from
                            ' that sample to the station reference. For example, 30 along the arc
                            ' with the reference 4 away gives 26, which MoveStation walks again on
                            ' the new arc.
                            arcdistance.Add(Math.Abs(lengtharc - Math.Sqrt((arclistofpoints(k).X - Stations(i).PointOfRef.X) ^ 2 + (arclistofpoints(k).Y - Stations(i).PointOfRef.Y) ^ 2)))
                            Dim kk = lengtharc
                            Dim kk22 = Math.Sqrt((arclistofpoints(0).X - Stations(i).PointOfRef.X) ^ 2 + (arclistofpoints(0).Y - Stations(i).PointOfRef.Y) ^ 2)
                            ' Heading of the chord at sample k, pointing back toward the start
                            ' of the arc. MoveStation turns the station by the change between
                            ' this heading and the new one.
                            anglearc.Add(ArcHeadingBack(arclistofpoints, k))

                            ' Jumping to the next station as soon as one sample matches gives each
                            ' station at most one arc entry.
                            movingstationlistsArc.Add(i)
                            savestationformoveArc(Stations(i).Clone())
                            GoTo 3075
                        End If
                    Next
                    If testfinalpoint = True Then
                        testfinalpoint = False
                        GoTo 3072
                    End If

3076:
                End If
                ' Stations handled above go on to the next station without the arc-start test
                ' below.
                GoTo 3075
3073:
                ' A line node that starts an arc also gets the surround and arc tests, which it
                ' enters with testfinalpoint cleared.
                If selectedpoint < Points.Count - 1 Then
                    If Points(selectedpoint).Shape = 0 And Points(selectedpoint + 1).Shape = 1 Then
                        testfinalpoint = False
                        GoTo 3071
                    End If
                End If
3075:
            Next

        End Sub
        ''' <summary>
        ''' Appends a clone of the given station to selectedstations. Its position must match the
        ''' index just added to movingstationlists.
        ''' </summary>
        Public Sub savestationformove(ByRef station As StationTemplate)

            selectedstations.Add(New StationTemplate)
            selectedstations(selectedstations.Count - 1) = station.Clone
        End Sub
        ''' <summary>
        ''' Same as savestationformove, but for selectedstationsArc, whose position must match
        ''' movingstationlistsArc.
        ''' </summary>
        Public Sub savestationformoveArc(ByRef station As StationTemplate)

            selectedstationsArc.Add(New StationTemplate)
            selectedstationsArc(selectedstationsArc.Count - 1) = station.Clone
        End Sub
        ''' <summary>
        ''' Tests a segment against one station and returns a boxed Boolean. It may also put the
        ''' station on the translation lists when the station surrounds point1.
        ''' </summary>
        Public Function LinePassesThroughStation(ByRef point1 As Node3D, ByRef point2 As Node3D, ByRef station As StationTemplate, ByRef stationnumber As Integer)
            Dim returnvalue As Object
            Dim mayshouldberemoved As Boolean = True
            Dim foundinthischeck As Boolean = False
            Dim foundonmaybebutterfly1 As Double = 0
            Dim foundonmaybebutterfly2 As Double = 0
            ' On a vertical segment this divides by zero, giving an infinite slope, or NaN if the
            ' points coincide. That is why the vertical case below replaces both test values.
            Dim slope = (point1.Y - point2.Y) / (point1.X - point2.X)
            Dim constant = -slope * point1.X + point1.Y
            Dim foundleft As Boolean = False
            Dim foundright As Boolean = False
            Dim foundup As Boolean = False
            Dim founddown As Boolean = False
            Dim secondfoundleft As Boolean = False
            Dim secondfoundright As Boolean = False
            Dim secondfoundup As Boolean = False
            Dim secondfounddown As Boolean = False
            Dim num As Integer
            ' A station with one point or none skips all tests and returns False.
            If station.Points.Count > 1 Then
                foundonmaybebutterfly1 = station.PointOfRef.X
                foundonmaybebutterfly2 = foundonmaybebutterfly1 * slope + constant
                If point1.X = point2.X Then
                    foundonmaybebutterfly1 = point1.X
                    foundonmaybebutterfly2 = station.PointOfRef.Y
                End If
                ' The line's Y at the reference X (the reference Y on a vertical segment) must lie
                ' between the endpoint Y values, and that X between the endpoint X values, ends
                ' included. Otherwise the station is skipped.
                If (foundonmaybebutterfly2 <= point1.Y And foundonmaybebutterfly2 >= point2.Y) Or (foundonmaybebutterfly2 >= point1.Y And foundonmaybebutterfly2 <= point2.Y) Then
                Else
                    GoTo LinePassesThroughStation321
                End If
                ' Example: with point1 (0,0), point2 (100,50) and reference (40,22), the line's Y
                ' at X 40 is 20. That lies within 0..50, 40 lies within 0..100 and the gap is 2,
                ' so the near branch runs.
                If (foundonmaybebutterfly1 <= point1.X And foundonmaybebutterfly1 >= point2.X) Or (foundonmaybebutterfly1 >= point1.X And foundonmaybebutterfly1 <= point2.X) Then

                Else
                    GoTo LinePassesThroughStation321
                End If

                ' On a sloped segment foundonmaybebutterfly1 equals the reference X, so only the
                ' vertical gap to the line is tested; on a vertical segment only the horizontal gap.
                If Math.Abs(foundonmaybebutterfly2 - station.PointOfRef.Y) < 10 And Math.Abs(foundonmaybebutterfly1 - station.PointOfRef.X) < 10 Then
                    num = 0
                    For Each pt In station.Points
                        If pt.Point.X < point1.X Then
                            foundleft = True
                        End If
                        If pt.Point.X > point1.X Then
                            foundright = True
                        End If
                        If pt.Point.Y < point1.Y Then
                            foundup = True
                        End If
                        If pt.Point.Y > point1.Y Then
                            founddown = True
                        End If
                        If pt.Point.X < point2.X Then
                            secondfoundleft = True
                        End If
                        If pt.Point.X > point2.X Then
                            secondfoundright = True
                        End If
                        If pt.Point.Y < point2.Y Then
                            secondfoundup = True
                        End If
                        If pt.Point.Y > point2.Y Then
                            secondfounddown = True
                        End If

                        num = num + 1
                    Next
                    ' A station surrounding point1, the selected node in every call from
                    ' selectstation, goes on the translation lists and the result becomes False.
                    If foundleft = True And foundright = True And foundup = True And founddown = True Then
                        selectedstationsWithPoint.Add(Stations(stationnumber).Clone())
                        movingstationlistspoint.Add(stationnumber)
                        mayshouldberemoved = False
                    End If
                    ' Surrounding point2 only forces a False result. Nothing is added, because
                    ' that end does not move.
                    If secondfoundleft = True And secondfoundright = True And secondfoundup = True And secondfounddown = True Then
                        mayshouldberemoved = False
                    End If
                    ' Only this near branch can lead to a True result.
                    foundinthischeck = True
                Else
                    ' A station that is farther than 10 from the line always returns False. It can
                    ' still be added for translation when it surrounds point1.
                    For Each pt In station.Points
                        If pt.Point.X < point1.X Then
                            foundleft = True
                        End If
                        If pt.Point.X > point1.X Then
                            foundright = True
                        End If
                        If pt.Point.Y < point1.Y Then
                            foundup = True
                        End If
                        If pt.Point.Y > point1.Y Then
                            founddown = True
                        End If
                        If pt.Point.X < point2.X Then
                            secondfoundleft = True
                        End If
                        If pt.Point.X > point2.X Then
                            secondfoundright = True
                        End If
                        If pt.Point.Y < point2.Y Then
                            secondfoundup = True
                        End If
                        If pt.Point.Y > point2.Y Then
                            secondfounddown = True
                        End If
                    Next
                    If foundleft = True And foundright = True And foundup = True And founddown = True Then
                        selectedstationsWithPoint.Add(Stations(stationnumber).Clone())
                        movingstationlistspoint.Add(stationnumber)
                        mayshouldberemoved = False
                    End If
                    If secondfoundleft = True And secondfoundright = True And secondfoundup = True And secondfounddown = True Then
                        mayshouldberemoved = False

                    End If
                End If

            End If

LinePassesThroughStation321:
            ' The result is True exactly when the near test passed and neither end was surrounded.
            ' Every other path returns False.
            If mayshouldberemoved = True Then
                returnvalue = foundinthischeck
            Else
                returnvalue = mayshouldberemoved
            End If
            Return returnvalue
        End Function
        ''' <summary>
        ''' Shifts every alignment node and every station by the same offset, so their relative
        ''' layout is unchanged.
        ''' </summary>
        Public Sub Move(ByRef DX As Double, ByRef DY As Double, ByRef DZ As Double)
            For Each Pt In Points
                Pt.Point.Move(DX, DY, DZ)
            Next
            For Each s In Stations
                s.Move(DX, DY, DZ)
            Next
        End Sub
        ''' <summary>
        ''' Rebuilds every station listed by selectstation for the selected node's new position
        ''' (pointx, pointy). Every result is computed from the saved clones, so repeated calls
        ''' during a drag do not accumulate error.
        ''' </summary>
        Public Sub MoveStation(ByRef pointx As Double, ByRef pointy As Double, ByRef selectedpoint As Integer)


            ' p1 to p4 are scratch nodes shared by all three passes and are overwritten before
            ' each use.
            Dim p1, p2, p3, p4, refpoint As New Node3D
            For i = 0 To movingstationlistspoint.Count - 1

                p1.X = pointx
                p1.Y = pointy
                ' Pure translation by the drag. With selectchangepoint (100,50), saved reference
                ' (104,53) and new node (110,50), the offset is (4,3) and the new reference is
                ' (114,53). Each point keeps its saved offset from the reference.
                Dim offsetX As Double = selectedstationsWithPoint(i).PointOfRef.X - selectchangepoint.X
                Dim offsetY As Double = selectedstationsWithPoint(i).PointOfRef.Y - selectchangepoint.Y

                For j = 0 To selectedstationsWithPoint(i).Points.Count - 1
                    Stations(movingstationlistspoint(i)).Points(j).Point.X = offsetX + pointx + selectedstationsWithPoint(i).Points(j).Point.X - selectedstationsWithPoint(i).PointOfRef.X
                    Stations(movingstationlistspoint(i)).Points(j).Point.Y = offsetY + pointy + selectedstationsWithPoint(i).Points(j).Point.Y - selectedstationsWithPoint(i).PointOfRef.Y
                Next
                Stations(movingstationlistspoint(i)).PointOfRef.X = offsetX + pointx
                Stations(movingstationlistspoint(i)).PointOfRef.Y = offsetY + pointy
            Next

            For i = 0 To movingstationlists.Count - 1
                ' Only pairs that involve a line node are rotated. Entries saved from an arc node
                ' next to an arc node are left where they are.
                If Points(selectedpoint).Shape = 0 Or rotatingcenters(i).Shape = 0 Then
                    p1.X = rotatingcenters(i).Point.X
                    p1.Y = rotatingcenters(i).Point.Y
                    p2.X = selectchangepoint.X - p1.X
                    p2.Y = selectchangepoint.Y - p1.Y
                    p3.X = pointx - p1.X
                    p3.Y = pointy - p1.Y
                    ' Example: centre (0,0), old node (10,0), new node (0,20) gives a ratio of 2
                    ' and a turn of π/2. If the old node coincided with the centre, Magp2 would be
                    ' zero and the ratio infinite or NaN.
                    Dim Magp2 = Math.Sqrt((p2.X) ^ 2 + (p2.Y) ^ 2)
                    Dim ratiomagp2top3 = Math.Sqrt((p3.X) ^ 2 + (p3.Y) ^ 2) / Magp2
                    Dim thetap2 As Double = ATan2(p2.Y, p2.X)
                    Dim thetap3 = ATan2(p3.Y, p3.X)
                    Dim finaltheta = thetap3 - thetap2
                    Dim newp2 As New Node3D
                    ' The reference point's offset from the centre is scaled by the ratio and
                    ' turned by the same angle. In the example, a reference at (5,0) moves to
                    ' (0,10).
                    newp2.X = selectedstations(i).PointOfRef.X - p1.X
                    newp2.Y = selectedstations(i).PointOfRef.Y - p1.Y
                    Dim theta As Double = ATan2(newp2.Y, newp2.X)
                    Dim newtheta = finaltheta + theta
                    Dim newMagP2 = Math.Sqrt((newp2.X) ^ 2 + (newp2.Y) ^ 2) * ratiomagp2top3
                    p4.X = newMagP2 * Math.Cos(newtheta)
                    p4.Y = newMagP2 * Math.Sin(newtheta)

                    Stations(movingstationlists(i)).PointOfRef.X = p4.X + rotatingcenters(i).Point.X
                    Stations(movingstationlists(i)).PointOfRef.Y = p4.Y + rotatingcenters(i).Point.Y


                    ' Station points are only turned about the new reference, not scaled. In the
                    ' example, a point at (6,0) ends at (0,11).
                    For j = 0 To Stations(movingstationlists(i)).Points.Count - 1
                        p3.X = selectedstations(i).Points(j).Point.X - selectedstations(i).PointOfRef.X
                        p3.Y = selectedstations(i).Points(j).Point.Y - selectedstations(i).PointOfRef.Y
                        Dim thetaoriginal As Double = ATan2(p3.Y, p3.X)
                        thetaoriginal = thetaoriginal + finaltheta
                        Dim magp3 = Math.Sqrt(p3.X ^ 2 + p3.Y ^ 2)
                        p4.X = magp3 * Math.Cos(thetaoriginal) + Stations(movingstationlists(i)).PointOfRef.X
                        p4.Y = magp3 * Math.Sin(thetaoriginal) + Stations(movingstationlists(i)).PointOfRef.Y
                        Stations(movingstationlists(i)).Points(j).Point.X = p4.X
                        Stations(movingstationlists(i)).Points(j).Point.Y = p4.Y

                    Next

                End If
            Next
            ' Each station is slid along the reshaped arc so that it keeps its recorded distance
            ' from the arc's start.
            For i = 0 To movingstationlistsArc.Count - 1
                Dim numberofarcpoints As Integer
                Dim selectedpointshape As Double
                Dim arclistofpoints As List(Of Node3D)

                ' Any failure here is swallowed and leaves that station where it was.
                Try

                    ' Repeats the remainder count from selectstation, so the same case is chosen
                    ' as long as selectedpoint is unchanged.
                    selectedpointshape = 0
                    For p = 0 To selectedpoint
                        If Points(p).Shape = 1 Then
                            selectedpointshape = selectedpointshape + 1
                        End If
                        If Points(p).Shape = 0 Then
                            selectedpointshape = 0
                        End If
                    Next

                    numberofarcpoints = selectedpointshape / 2
                    selectedpointshape = selectedpointshape - numberofarcpoints * 2

                    ' The arc is rebuilt with the node's new position, node4d, in the same role
                    ' that selectchangepoint had in selectstation.
                    arclistofpoints = New List(Of Node3D)
                    Dim node4d As New Node3D
                    node4d.X = pointx
                    node4d.Y = pointy
                    Select Case selectedpointshape
                        Case 0
                            ' This case has no bounds check. Any out-of-range read lands in the
                            ' Catch and leaves the station unmoved.
                            If Points(selectedpoint).Shape = 0 Then
                                arclistofpoints = ArcPoints(node4d, Points(selectedpoint + 2).Point, Points(selectedpoint + 1).Point, 1, Multiplier)
                            ElseIf Points(selectedpoint).Shape = 1 Then
                                arclistofpoints = ArcPoints(Points(selectedpoint - 2).Point, node4d, Points(selectedpoint - 1).Point, 1, Multiplier)
                            End If
                        Case -1
                            arclistofpoints = ArcPoints(Points(selectedpoint - 1).Point, Points(selectedpoint + 1).Point, node4d, 1, Multiplier)
                        Case 1
                            arclistofpoints = ArcPoints(Points(selectedpoint - 1).Point, Points(selectedpoint + 1).Point, node4d, 1, Multiplier)
                    End Select
                    Dim arclength = arcdistance(i)
                    Dim runninglength As Double = 0
                    Dim j As Integer = 0
                    ' Finds the first sample whose running distance passes the saved arcdistance.
                    ' If none does, j stays 0 and runninglength ends as the whole arc length.
                    For k = 1 To arclistofpoints.Count - 1
                        'make sure that the station is inside the trianglelength 
                        runninglength = runninglength + Math.Sqrt((arclistofpoints(k).X - arclistofpoints(k - 1).X) ^ 2 + (arclistofpoints(k).Y - arclistofpoints(k - 1).Y) ^ 2)


                        If runninglength > arclength Then
                            j = k
                            Exit For
                        End If
                    Next
                    ' Example: samples 10 apart and a saved distance of 26 give running lengths of
                    ' 10, 20 and 30. That makes j 3 and restdistance 4, so the station lands 4
                    ' back from sample 3, at arc distance 26.
                    Dim restdistance = Math.Abs(arclength - runninglength)
                    Dim thetaline As Double = 0
                    Dim arcstationcenter As New Node3D
                    Dim relativeofstaonarc As New Node3D
                    If j > 0 Then
                        ' This heading points from sample j+1 back to sample j (on the last sample,
                        ' from sample j toward sample j-1), so the station is
                        ' placed restdistance back from sample j toward the start of the arc.
                        thetaline = ArcHeadingBack(arclistofpoints, j)
                        arcstationcenter.X = selectedstationsArc(i).PointOfRef.X - arclistofpoints(j).X
                        arcstationcenter.Y = selectedstationsArc(i).PointOfRef.Y - arclistofpoints(j).Y
                        Dim tempangle As Double = ATan2(arcstationcenter.Y, arcstationcenter.X)
                        relativeofstaonarc.X = restdistance * Cos(thetaline) + arclistofpoints(j).X
                        relativeofstaonarc.Y = restdistance * Sin(thetaline) + arclistofpoints(j).Y
                    Else
                        ' When no sample passed the distance, the station is placed restdistance
                        ' forward from sample 0. An arc with fewer than two samples throws here
                        ' and is caught.
                        thetaline = ATan2(arclistofpoints(j + 1).Y - arclistofpoints(j).Y, arclistofpoints(j + 1).X - arclistofpoints(j).X)
                        arcstationcenter.X = selectedstationsArc(i).PointOfRef.X - arclistofpoints(j).X
                        arcstationcenter.Y = selectedstationsArc(i).PointOfRef.Y - arclistofpoints(j).Y
                        Dim tempangle As Double = ATan2(arcstationcenter.Y, arcstationcenter.X)
                        relativeofstaonarc.X = restdistance * Cos(thetaline) + arclistofpoints(j).X
                        relativeofstaonarc.Y = restdistance * Sin(thetaline) + arclistofpoints(j).Y
                        ' The turn below uses the heading in the same direction as anglearc.
                        thetaline = ArcHeadingBack(arclistofpoints, j)

                    End If

                    ' Each point's saved offset from the reference is turned by the change in
                    ' heading. For example, anglearc π and a new heading of 5π/6 turn the station
                    ' by -π/6.
                    For j = 0 To Stations(movingstationlistsArc(i)).Points.Count - 1
                        p3.X = selectedstationsArc(i).Points(j).Point.X - selectedstationsArc(i).PointOfRef.X
                        p3.Y = selectedstationsArc(i).Points(j).Point.Y - selectedstationsArc(i).PointOfRef.Y
                        Dim thetaoriginal As Double = ATan2(p3.Y, p3.X)
                        thetaoriginal = thetaoriginal + (thetaline - anglearc(i))
                        Dim magp3 = Math.Sqrt(p3.X ^ 2 + p3.Y ^ 2)
                        p4.X = magp3 * Math.Cos(thetaoriginal) + relativeofstaonarc.X
                        p4.Y = magp3 * Math.Sin(thetaoriginal) + relativeofstaonarc.Y
                        Stations(movingstationlistsArc(i)).Points(j).Point.X = p4.X
                        Stations(movingstationlistsArc(i)).Points(j).Point.Y = p4.Y
                        ' The reference is set inside the point loop, so a station with no points
                        ' keeps its old reference.
                        Stations(movingstationlistsArc(i)).PointOfRef.X = relativeofstaonarc.X
                        Stations(movingstationlistsArc(i)).PointOfRef.Y = relativeofstaonarc.Y
                    Next
                Catch ex As Exception

                End Try
            Next


        End Sub
        ''' <summary>
        ''' Heading of the arc at sample k, pointing back toward the start of the arc: from sample
        ''' k+1 to sample k, or on the last sample from sample k to sample k-1. selectstation and
        ''' MoveStation both use it, so their headings share one direction convention.
        ''' </summary>
        Private Shared Function ArcHeadingBack(ByVal arclistofpoints As List(Of Node3D), ByVal k As Integer) As Double
            ' Example: with samples (0,0), (10,0) and (20,0), both k = 1 and the last sample give
            ' atan2(0, -10) = π, pointing back toward the start.
            If k < arclistofpoints.Count - 1 Then
                Return ATan2(arclistofpoints(k).Y - arclistofpoints(k + 1).Y, arclistofpoints(k).X - arclistofpoints(k + 1).X)
            End If
            Return ATan2(arclistofpoints(k - 1).Y - arclistofpoints(k).Y, arclistofpoints(k - 1).X - arclistofpoints(k).X)
        End Function
        ''' <summary>
        ''' Plan distance between two nodes, ignoring Z, returned untyped.
        ''' </summary>
        Public Function det(ByVal point1 As Node3D, ByVal point2 As Node3D)
            Return Math.Sqrt((point1.X - point2.X) ^ 2 + (point1.Y - point2.Y) ^ 2)
        End Function
        ''' <summary>
        ''' Draws the ground profile as a polyline of chainage against ground elevation. Fewer than
        ''' two nodes draws nothing.
        ''' </summary>
        Public Sub DrawGround(ByVal g As System.Drawing.Graphics, ByVal MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByVal MyPen As System.Drawing.Pen)
            Dim x As Integer
            Dim y As Integer
            If Points.Count > 1 Then
                ' Elevation is subtracted from Ymax so that higher ground plots higher on screen.
                ' For example, Xo 50, StationX 120, Xmin 100 and ScaleX 2 give x = 90.
                Dim Px As Integer = Xo + (Points(0).StationX - MyG.Xmin) * MyG.ScaleX
                Dim Py As Integer = Yo + (MyG.Ymax - Points(0).GroundEL) * MyG.ScaleY
                For i = 1 To Points.Count - 1
                    x = Xo + (Points(i).StationX - MyG.Xmin) * MyG.ScaleX
                    y = Yo + (MyG.Ymax - Points(i).GroundEL) * MyG.ScaleY
                    g.DrawLine(MyPen, Px, Py, x, y)
                    Px = x
                    Py = y
                Next
            End If

        End Sub
        ''' <summary>
        ''' Expands the nodes into one polyline for the path. Line nodes are copied, and each arc is
        ''' replaced by its ArcPoints samples. A node that matches the last added point in plan is
        ''' skipped, so no duplicate vertices appear.
        ''' </summary>
        Public Function GenereratePathPointList() As List(Of Node3D)
            'generates the two list of lines and arcs '' two list of true and false each element shows that the equivalent style is an arc or not.
            'the second part is to genrate the list of x and y and z 
            Dim ListOfNode3D As New List(Of Node3D)
            ' The polyline always starts at the first node, so Points must not be empty.
            ListOfNode3D.Add(Points(0).Point.Clone)
            'this is the insertion rule 

            Dim la As Integer
            Dim c As Integer
            c = Points.Count - 1

            For i = 1 To c
                la = ListOfNode3D.Count - 1
                Select Case Points(i).Shape
                    Case 0  ' this is line
                        ' A line node is added unless it repeats the previous vertex in plan.
                        If NodesMatchPlan(ListOfNode3D(la), Points(i).Point) = True Then
                            'if hey are the same then no need to insert
                        Else
                            ListOfNode3D.Add(Points(i).Point.Clone)
                        End If
                    Case 1 ' this is arc
                        ' An arc node with a node after it is the middle of an arc from the
                        ' previous node to the next one.
                        If i < c Then
                            If Points(i).Shape = 1 Then
                                Try
                                    Dim BeforeArcPoint As Node3D = Points(i - 1).Point.Clone
                                    Dim AfterArcPoint As Node3D = Points(i + 1).Point.Clone
                                    Dim MiddleArcPoint As Node3D = Points(i).Point.Clone
                                    Dim templistofpoints As List(Of Node3D)
                                    ' ArcPoints takes the start, end and middle nodes in that
                                    ' order. The same order is used throughout this file.
                                    templistofpoints = ArcPoints(BeforeArcPoint, AfterArcPoint, MiddleArcPoint, Points(i).Shape, Multiplier)
                                    ' The first sample usually equals the vertex already added, so
                                    ' it is dropped.
                                    If NodesMatchPlan(ListOfNode3D(la), templistofpoints(0)) = True Then
                                        templistofpoints.RemoveAt(0)
                                    End If
                                    ListOfNode3D.AddRange(templistofpoints)
                                    'last aaded point is added to the end the arc points
                                    la = ListOfNode3D.Count - 1
                                    ' The end node follows the samples unless it repeats the last
                                    ' one. The loop counter is then advanced past it, because the
                                    ' arc has already used it.
                                    If NodesMatchPlan(ListOfNode3D(la), Points(i + 1).Point) = True Then
                                    Else
                                        ListOfNode3D.Add(Points(i + 1).Point.Clone)
                                    End If
                                    'updating the last aaded line (the insertion point in dxf path is the end point of the arc
                                    'but the insertion point to the track in the model is the center of the arc)
                                    i = i + 1
                                Catch ex As Exception
                                    ' If the arc cannot be built, the middle node is kept as a
                                    ' plain vertex instead.
                                    ListOfNode3D.Add(Points(i).Point.Clone)
                                End Try
                            Else
                                'so the next point of this arc is a line and  exit arc is the same point as line
                                ListOfNode3D.Add(Points(i).Point.Clone)
                            End If
                        ElseIf c > 1 Then
                            ' An arc node in the last place ends an arc whose start and middle are
                            ' the two nodes before it.
                            Dim BeforeArcPoint As Node3D = Points(i - 2).Point.Clone
                            Dim AfterArcPoint As Node3D = Points(i).Point.Clone
                            Dim MiddleArcPoint As Node3D = Points(i - 1).Point.Clone
                            Dim templistofpoints As List(Of Node3D)
                            templistofpoints = ArcPoints(BeforeArcPoint, AfterArcPoint, MiddleArcPoint, Points(i).Shape, Multiplier)
                            ' AddLimitedArchPoints appends the samples. When ArcPoints returns
                            ' Nothing, only the end node below is added.
                            If templistofpoints IsNot Nothing Then AddLimitedArchPoints(ListOfNode3D, templistofpoints, Points(i - 1).Point)
                            'last aaded point is added to the end the arc points
                            la = ListOfNode3D.Count - 1
                            If NodesMatchPlan(ListOfNode3D(la), Points(i).Point) = True Then
                            Else
                                ListOfNode3D.Add(Points(i).Point.Clone)
                            End If
                        Else
                            ' With only two nodes there is no room for an arc, so the second node
                            ' is added as is.
                            ListOfNode3D.Add(Points(i).Point.Clone)
                        End If
                End Select
            Next
            Return ListOfNode3D
        End Function
    End Class

End Module
