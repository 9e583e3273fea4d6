' Builds a rough route between two stations by chaining road polylines, and supplies geometry
' helpers for angles, projection and circle clearance. getpointsfromroad takes midpoints of each
' station's four points via ReturnPtIN_PTOUT, seeds a route with the first station's reference
' point and calls getnextpoint. getnextpoint appends a whole road whose near end lies within
' errordistance of the route end and whose far end heads toward the target. It keeps its state in
' caller-owned ByRef lists: ban lists of road indexes, and IndexList marking where each appended
' road ends, which it uses to drop the last road when nothing fits. ProjectPointToLine underlies
' both GetAligmentsNearAligment and LineIntersectsPolygon.
Partial Module MOD_SubwayAlignment

    Partial Public Class SubwayOptionNodes

        Public Shared Function getpointsfromroad(ByRef p3 As Project3D_Deep, ByRef station1 As StationTemplate, ByRef station2 As StationTemplate, ByRef exceptionslist As List(Of Integer), ByRef Branches As List(Of List(Of Integer)), ByRef subwayaligment As SubwayAlignment)
            ' temporary function 
            Dim points1 As New List(Of Node3D)
            Dim newpoint As New Node3D
            Dim stationPointsOUT1 As New List(Of Node3D)
            Dim stationPointsOUT2 As New List(Of Node3D)

            ' ReturnPtIN_PTOUT appends two midpoints to each empty list, so both stations need at
            ' least four Points.
            ReturnPtIN_PTOUT(station1.Points, stationPointsOUT1)
            ReturnPtIN_PTOUT(station2.Points, stationPointsOUT2)

            ' The end point is whichever of station2's midpoints lies nearer station1's first
            ' midpoint, and a tie picks index 1. For example, distances of 40 and 55 choose
            ' stationPointsOUT2(0).
            Dim Disttobeat As Double = Mod_Math.Node_Distance(stationPointsOUT2(0), stationPointsOUT1(0))
            Dim Dist2 As Double = Mod_Math.Node_Distance(stationPointsOUT2(1), stationPointsOUT1(0))


            If Disttobeat < Dist2 Then
                newpoint = stationPointsOUT2(0)
            Else

                newpoint = stationPointsOUT2(1)
            End If


            points1.Add(station1.PointOfRef)

            Dim roadIndexList As New List(Of Integer)
            Dim pointIndexList As New List(Of Integer)
            ' pointsout0 is the same list as points1, so road points appended by getnextpoint
            ' appear in points1. pointIndexList is empty, so the back-off branch that would swap
            ' in a new list is not taken here.
            Dim pointsout0 As List(Of Node3D) = points1
            Dim isRoadInitialized As Boolean = True
            Dim carray As New List(Of Integer)
            Dim BoolVar2 As Boolean = False
            Dim banned As New List(Of Integer)
            Dim finishingIndex As Integer
            ' The arguments map exceptionslist to Bannedroads, carray to bannedIndividualRoads and
            ' banned to BannedIndexes. The result is not used, so at most one road is added here.
            getnextpoint(p3.CadMapperRoads.Roads, pointsout0, newpoint, pointIndexList, exceptionslist, carray, banned, finishingIndex, subwayaligment, isRoadInitialized, BoolVar2, 100, 100, True)
            Dim usedirection As New List(Of Boolean)

            For s As Integer = 0 To pointsout0.Count - 1
                usedirection.Add(True)
            Next 'roadDirection list 
            For a As Integer = 0 To pointsout0.Count - 1
                Dim b0 As Integer = a + 1
                For ps As Integer = b0 To pointsout0.Count - 1
                    If pointsout0(a).X = pointsout0(ps).X And pointsout0(a).Y = pointsout0(ps).Y Then 'intersection of one point with other 
                        usedirection(ps) = False
                    End If
                Next
            Next

            ' The chosen station2 midpoint closes the route after any road points.
            points1.Add(newpoint)

            Return points1
        End Function

        ''' <summary>
        ''' Returns True after appending a road or removing the last one, meaning another call can
        ''' continue. Returns False when the target was reached, when nothing fit, or when there was
        ''' nothing to back off. Every ban list and IndexList is changed in place.
        ''' </summary>
        Public Shared Function getnextpoint(ByRef roads As List(Of Road), ByRef points As List(Of Node3D), ByRef endpoint As Node3D, ByRef IndexList As List(Of Integer), ByRef Bannedroads As List(Of Integer), ByRef bannedIndividualRoads As List(Of Integer), ByRef BannedIndexes As List(Of Integer), ByRef finishingindex As Integer, ByRef subwayaligment As SubwayAlignment, ByRef continueLoop As Boolean, ByRef SubwayLineIsAccepted As Boolean, Optional EndingErrorDistance As Double = 100, Optional errordistance As Double = 100, Optional majorroads As Boolean = True)


            ' get next points from road 
            Dim accepted As Boolean = False
            Dim bendAccepted As Boolean = False

            Dim rint As Double = -1
            Dim roadini As Integer = -1
            ' Cleared first, so every path that never sets it returns False.
            continueLoop = False
            For r As Integer = 0 To roads.Count - 1


                ' A road is a candidate only if its index is in none of the three ban lists. When
                ' majorroads is True, its RoadType must also differ from RoadTypeMinor.
                Dim bool1 As Boolean = True
                'if the index is banned IT WILL NOT BE CALCULATED 
                If BannedIndexes.Count > 0 Then
                    For bi As Integer = 0 To BannedIndexes.Count - 1
                        If BannedIndexes(bi) = r Then
                            bool1 = False
                        End If
                    Next
                End If
                If Bannedroads.Count > 0 Then

                    For bi As Integer = 0 To Bannedroads.Count - 1
                        If Bannedroads(bi) = r Then
                            bool1 = False
                        End If
                    Next

                End If
                If bannedIndividualRoads.Count > 0 Then

                    For bi As Integer = 0 To bannedIndividualRoads.Count - 1
                        If bannedIndividualRoads(bi) = r Then
                            bool1 = False
                        End If
                    Next

                End If

                If majorroads Then
                    If roads(r).RoadType = roads(r).RoadTypeMinor Then
                        bool1 = False
                    End If
                End If

                If bool1 Then

                    ' roaddist1 runs from the route end to the road start, RoadDist2 from the
                    ' target to the road end, Roaddist3 from the route end to the road end, and
                    ' roadPLUSdist from the target to the road start.
                    Dim roads2pointstart As Node = roads(r).RoadPoints(0)
                    Dim roadspointend As Node = roads(r).RoadPoints.Last
                    Dim pointtostart As Node = points.Last.ToNode
                    Dim endtofind As Node = endpoint.ToNode

                    Dim roaddist1 As Double = Node_Distance(pointtostart, roads2pointstart)
                    Dim RoadDist2 As Double = Node_Distance(endtofind, roadspointend) 'end of the road finish point
                    Dim Roaddist3 As Double = Node_Distance(pointtostart, roadspointend) 'the pointstart is the end point 
                    Dim roadPLUSdist As Double = Node_Distance(endtofind, roads2pointstart)
                    ' Forward case: the route end touches the road's first point. The road
                    ' qualifies only if its last point is nearer the target than its first.
                    If roaddist1 <= errordistance Then


                        If Node_Distance(endtofind, roads2pointstart) > RoadDist2 Then
                            ' And binds tighter than Or, so this reads (RoadDist2 < rint And more
                            ' than one point) Or rint = -1. The first candidate skips the
                            ' point-count test, and later ones must beat the best far-end distance
                            ' accepted so far.
                            If RoadDist2 < rint And roads(r).RoadPoints.Count > 1 Or rint = -1 Then



                                'checking for angles 
                                If points.Count > 2 Then
                                    ' Turns are checked only once the route has more than two
                                    ' points. The angle from the road's first two points and the
                                    ' route's second-to-last point must fall within 0.6 rad of π.
                                    Dim angle1 As Double = FindAngle_From3Points(roads(r).RoadPoints(0), points(points.Count - 2).ToNode, roads(r).RoadPoints(1))

                                    If acceptible_angle(angle1, 0.6) Then

                                        accepted = True
                                        roadini = r
                                        rint = RoadDist2 'this helps pick the closest point

                                        ' When the far end is already within EndingErrorDistance
                                        ' of the target, the index is banned and False is returned
                                        ' at once. This happens before finishingindex,
                                        ' bannedIndividualRoads or the route points change.
                                        If RoadDist2 < EndingErrorDistance Then


                                            bendAccepted = True : continueLoop = False : BannedIndexes.Add(r) : Return continueLoop

                                        End If

                                    End If
                                Else
                                    accepted = True
                                    roadini = r
                                    rint = RoadDist2 'this helps pick the closest point

                                    If RoadDist2 < EndingErrorDistance Then


                                        bendAccepted = True : continueLoop = False : BannedIndexes.Add(r) : Return continueLoop

                                    End If
                                End If
                                ' end of checking for angles 



                            End If
                        End If


                    ElseIf roaddist1 > errordistance Then
                        ' Reverse case: the road's last point touches the route end. The road must
                        ' get nearer the target toward its first point, and roadPLUSdist takes the
                        ' role RoadDist2 has above.
                        If Roaddist3 <= errordistance Then
                            If RoadDist2 > roadPLUSdist Then
                                If roadPLUSdist < rint And roads(r).RoadPoints.Count > 1 Or rint = -1 Then


                                    If points.Count > 2 Then
                                        'finding the point angle between new line end at the point
                                        Dim angle1 As Double = FindAngle_From3Points(roads(r).RoadPoints(roads(r).RoadPoints.Count - 1), points(points.Count - 2).ToNode, roads(r).RoadPoints(roads(r).RoadPoints.Count - 2))
                                        ' The turn test here uses the road's last two points,
                                        ' which form its near end in this direction.
                                        If acceptible_angle(angle1, 0.6) Then
                                            accepted = True : roadini = r : rint = roadPLUSdist

                                            If roadPLUSdist < EndingErrorDistance Then


                                                bendAccepted = True : continueLoop = False : BannedIndexes.Add(r) : Return continueLoop

                                            End If

                                        End If


                                    Else
                                        accepted = True : roadini = r : rint = roadPLUSdist
                                        If roadPLUSdist < EndingErrorDistance Then

                                            bendAccepted = True : continueLoop = False : BannedIndexes.Add(r) : Return continueLoop

                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If


            Next


            '--adding the segments to the road 
            If roadini > -1 Then 'creating a road 

                ' roadini > -1 exactly when accepted is True, since both are always set together.
                finishingindex = roadini
                ' A used road is always banned from later calls; it also goes into Bannedroads
                ' when ManageExceptionsForAligment returns False.
                bannedIndividualRoads.Add(roadini)
                If Global.SolleNia.MOD_SubwayAlignment.SubwayOptionNodes.ManageExceptionsForAligment(roads(roadini), subwayaligment, 100) = False Then
                    Bannedroads.Add(roadini)
                End If


            End If ' adding the road to the list

            If accepted = False Then
                ' With nothing fitting, the last appended road is dropped so that a later call can
                ' try another. If IndexList is empty or holds one entry, the route stays as it is
                ' and False is returned.
                If IndexList.Count > 0 Then

                    'getting the next number of the list 
                    Dim newlist As New List(Of Integer)
                    If IndexList.Count = 1 Then
                        continueLoop = False
                    Else


                        For i As Integer = 0 To IndexList.Count - 2
                            newlist.Add(IndexList(i))
                        Next
                        Dim ptnewlist As New List(Of Node3D)
                        ' Example: IndexList {3, 7, 12} gives newlist {3, 7}, so route points 0 to
                        ' 7 are kept. IndexList is shortened to match.
                        For j As Integer = 0 To newlist(newlist.Count - 1)
                            ' Keeps the copy in range if the recorded index runs past the route's
                            ' current length.
                            If j <= points.Count - 1 Then
                                ptnewlist.Add(points(j))
                            End If

                        Next
                        ' Because points is ByRef, the caller's variable now refers to the trimmed
                        ' list, and any other reference to the old list still holds the removed
                        ' points.
                        points = ptnewlist
                        IndexList.RemoveAt(IndexList.Count - 1)
                        continueLoop = True
                    End If
                End If
            Else




                ' Starts at 1 because the road's near end already coincides with the route end. A road
                ' reached at its last point is appended in reverse order. Z is left unset.
                Dim reversedRoad As Boolean = Node_Distance(points.Last.ToNode, roads(roadini).RoadPoints(0)) > errordistance
                ' reversedRoad uses the same test as the loop's choice between the forward case
                ' and the reverse case.
                For i As Integer = 1 To roads(roadini).RoadPoints.Count - 1
                    Dim singlepoint As New Node3D
                    ' A reversed road of four points gives k = 2, 1, 0, which skips index 3, the
                    ' end that touches the route.
                    Dim k As Integer = If(reversedRoad, roads(roadini).RoadPoints.Count - 1 - i, i)
                    singlepoint.X = roads(roadini).RoadPoints(k).X
                    singlepoint.Y = roads(roadini).RoadPoints(k).Y
                    points.Add(singlepoint)
                    continueLoop = False
                Next
                ' Records where this road ends, and back-off later trims the route to the previous
                ' entry.
                IndexList.Add(points.Count - 1)


                ' bendAccepted is set only on paths that have already returned, so here
                ' continueLoop always ends True.
                If bendAccepted = False Then
                    continueLoop = True
                End If

            End If


            Return continueLoop
        End Function
        ''' <summary>
        ''' Double Mod keeps the dividend's sign, so for angledif up to π any negative angle fails.
        ''' With angledif 0.6, the window is (2.54, 3.74): 3.0 passes, 9.2 reduces to about 2.92 and
        ''' passes, and 2.5 fails.
        ''' </summary>
        Public Shared Function acceptible_angle(ByRef angle As Double, Optional angledif As Double = Math.PI / 8)
            Dim angl As Double = angle Mod (2 * Math.PI)
            If angl > Math.PI - angledif And angl < Math.PI + angledif Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Averages X and Y over the station points. With no points, both divisions are 0/0 and
        ''' give NaN.
        ''' </summary>
        Public Function getcenterpoint(ByRef station As StationTemplate)
            Dim x As Double
            Dim y As Double
            For h As Integer = 0 To station.Points.Count - 1
                x = x + station.Points(h).Point.X
                y = y + station.Points(h).Point.Y
            Next
            x = x / station.Points.Count
            y = y / station.Points.Count

            Dim node1 As New Node3D()
            node1.X = x
            node1.Y = y
            Return node1
        End Function
        ''' <summary>
        ''' Adds node1 as the midpoint of points 1 and 2, then node2 as the midpoint of points 0 and
        ''' 3, without clearing the list. Corners (0,0), (10,0), (10,4), (0,4) give (10,2) then
        ''' (0,2).
        ''' </summary>
        Public Shared Sub ReturnPtIN_PTOUT(ByRef points As List(Of AlignmentNode), ByRef stationpoints As List(Of Node3D))
            Dim node1 As New Node3D
            Dim node2 As New Node3D
            node1.X = (points(2).Point.X + points(1).Point.X) / 2
            node1.Y = (points(2).Point.Y + points(1).Point.Y) / 2

            node2.X = (points(0).Point.X + points(3).Point.X) / 2
            node2.Y = (points(0).Point.Y + points(3).Point.Y) / 2

            stationpoints.Add(node1)
            stationpoints.Add(node2)


        End Sub

        Public Function calculatecosts(ByRef p3 As Project3D_Deep, ByRef midlist As List(Of List(Of Integer)), ByRef subwayaligment As SubwayAlignment)
            Dim newsubway As MOD_SubwayAlignmentOptimization.SubwayPositionOptimization = p3.SubwayOptimizer.Clone

            For Each branch As List(Of Integer) In midlist

            Next

        End Function

        ''' <summary>
        ''' The ByRef angles are reduced with Mod, so the caller's variables change too. Two angles
        ''' match when their difference, or that difference minus π, is within tolerance: 0.1 and
        ''' 3.2 give a2 ≈ 0.042 and match. The difference is not wrapped, so 0.1 and 6.2 do not
        ''' match.
        ''' </summary>
        Public Shared Function AnglesWithinSelected(ByRef angle1 As Double, ByRef angle2 As Double, Optional angleDiferrence As Double = Math.PI / 8) As Boolean
            angle1 = angle1 Mod (2 * Math.PI)
            angle2 = angle2 Mod (2 * Math.PI)

            Dim a2 As Double
            If angle1 < angle2 Then
                a2 = Math.Abs(angle1 + Math.PI - angle2)
            Else
                a2 = Math.Abs(angle2 + Math.PI - angle1)
            End If
            angleDiferrence = angleDiferrence Mod (2 * Math.PI)

            If Math.Abs(angle1 - angle2) <= angleDiferrence Then
                Return True
            ElseIf a2 <= angleDiferrence Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns the undirected difference in [0, π): the difference is folded to at most π, then
        ''' Mod π makes opposite directions equal. For example, 0.2 and 6.1 give 5.9, which folds to
        ''' about 0.383, and 0 and π give 0. Both caller angles are also reduced.
        ''' </summary>
        Public Shared Function AnglesDif(ByRef angle1 As Double, ByRef angle2 As Double) As Double
            angle1 = angle1 Mod (2 * Math.PI)
            angle2 = angle2 Mod (2 * Math.PI)

            Dim a2 As Double = Math.Abs(angle1 - angle2)
            If a2 > Math.PI Then
                a2 = 2 * Math.PI - a2
            End If
            Return Math.Abs(a2 Mod Math.PI)

        End Function
        ''' <summary>
        ''' Returns True when the station lies within MaxdistanceFromAligment of either end.
        ''' Otherwise its distance to the projection must lie in [Min, Max], and both ends must be
        ''' nearer the station than to each other. For example, ends (0,0) and (200,0) with a
        ''' station at (100,50) give end distances of 111.8 and an offset of 50, so the result is
        ''' True.
        ''' </summary>
        Public Shared Function GetAligmentsNearAligment(ByRef p3 As Project3D_Deep, ByRef AligmentNodeStart As Node3D, AligmentNodeEnd As Node3D, ByRef StationNode As Node3D, Optional MindistanceFromAligment As Double = 0, Optional MaxdistanceFromAligment As Double = 100, Optional StationWidthError As Double = 100)

            Dim ProjectedPoint As Node3D = SubwayOptionNodes.ProjectPointToLine(AligmentNodeStart, AligmentNodeEnd, StationNode)
            Dim distancefromAligment As Double = Math.Abs(Mod_Math.Node_Distance(StationNode, ProjectedPoint))



            If Mod_Math.Node_Distance(StationNode, AligmentNodeStart) <= MaxdistanceFromAligment Or
      Mod_Math.Node_Distance(StationNode, AligmentNodeEnd) <= MaxdistanceFromAligment Then
                Return True
            End If

            If distancefromAligment <= MaxdistanceFromAligment And distancefromAligment >= MindistanceFromAligment Then
                Dim distance1 As Double = Mod_Math.Node_Distance(StationNode, AligmentNodeStart)
                Dim distance2 As Double = Mod_Math.Node_Distance(StationNode, AligmentNodeEnd)
                Dim distance3 As Double = Mod_Math.Node_Distance(AligmentNodeStart, AligmentNodeEnd)
                If distance1 < distance3 And distance2 < distance3 Then
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' The line is infinite and only X and Y are set; coincident nodes give length 0 and NaN
        ''' coordinates. For example, the line (0,0) to (10,0) and the target (3,5) give direction
        ''' (1,0), a dot product of 3 and the result (3,0).
        ''' </summary>
        Public Shared Function ProjectPointToLine(ByRef LineNode1 As Node3D, ByRef LineNode2 As Node3D, ByRef targetPoint As Node3D) As Node3D
            ' Calculate the direction vector of the line
            Dim d1 As Double = LineNode2.X - LineNode1.X
            Dim d2 As Double = LineNode2.Y - LineNode1.Y

            ' Normalize the direction vector
            Dim length As Double = Math.Sqrt(d1 ^ 2 + d2 ^ 2)
            d1 /= length
            d2 /= length

            ' Calculate the vector from the first line node to the target point
            Dim v1 As Double = targetPoint.X - LineNode1.X
            Dim v2 As Double = targetPoint.Y - LineNode1.Y

            ' Calculate the dot product of v and the normalized direction vector
            Dim dotProduct As Double = v1 * d1 + v2 * d2

            ' Calculate the intersection point
            Dim intersectionX As Double = LineNode1.X + dotProduct * d1
            Dim intersectionY As Double = LineNode1.Y + dotProduct * d2
            Dim newnode As New Node3D
            newnode.X = intersectionX
            newnode.Y = intersectionY
            Return newnode
        End Function

        Public Function createStationFromoOPTION()

        End Function

        ''' <summary>
        ''' Each structure becomes a circle at AveLocation, with Radius carried in Z. A hit is any
        ''' circle whose node is within that radius of its projection on the infinite line, so
        ''' structures beyond either end also count. An empty list gives False.
        ''' </summary>
        Public Shared Function LineIntersectsPolygon(point1 As Node3D, point2 As Node3D, ExtrudedStructures As List(Of ExtrudedStructure)) As Boolean

            Dim bool1 As Boolean = False
            Dim circlelist As New List(Of Node3D)

            For i As Integer = 0 To ExtrudedStructures.Count - 1

                Dim circle As New Node3D
                circle.X = ExtrudedStructures(i).AveLocation.X
                circle.Y = ExtrudedStructures(i).AveLocation.Y
                circle.Z = ExtrudedStructures(i).Radius

                circlelist.Add(circle.Clone)
            Next

            For j As Integer = 0 To ExtrudedStructures.Count - 1
                Dim prjpnt As Node3D = SubwayOptionNodes.ProjectPointToLine(point1, point2, circlelist(j)) 'check Z for the radius 
                Dim dist1 As Double = Node_Distance(prjpnt, circlelist(j))

                If Math.Abs(dist1) <= circlelist(j).Z Then
                    bool1 = True
                    Exit For
                End If

            Next

            Return bool1

        End Function


    End Class


End Module
